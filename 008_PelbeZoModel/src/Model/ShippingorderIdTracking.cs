using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// The ERP's own tracking of a shipping
    /// </summary>
    [DataContract]
    public partial class ShippingorderIdTracking
    {
    }
}
