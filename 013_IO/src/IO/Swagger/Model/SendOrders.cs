using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// List of orders to send
    /// </summary>
    [DataContract]
    public partial class SendOrders
    {
    }
}
