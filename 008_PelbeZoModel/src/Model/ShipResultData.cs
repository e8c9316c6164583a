using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// The shipping a POST shipping/{order_id} made
    /// </summary>
    [DataContract]
    public partial class ShipResultData
    {
        [DataMember(Name = "shipping_id", EmitDefaultValue = false)]
        public long? ShippingId { get; set; }
    }
}
