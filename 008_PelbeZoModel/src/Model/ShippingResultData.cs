using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A shipping of an order
    /// </summary>
    [DataContract]
    public partial class ShippingResultData
    {
    }
}
