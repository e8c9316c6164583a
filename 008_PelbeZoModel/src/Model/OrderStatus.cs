using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET orders/{order_id}
    /// </summary>
    [DataContract]
    public partial class OrderStatus
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public OrderStatusData Data { get; set; }
    }
}
