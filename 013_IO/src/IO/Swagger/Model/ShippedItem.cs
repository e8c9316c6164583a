using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Shipping id of a shipped order or line
    /// </summary>
    [DataContract]
    public partial class ShippedItem
    {
        [DataMember(Name = "shippingId", EmitDefaultValue = false)]
        public int? ShippingId { get; set; }
    }
}
