using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET orders: one page of orders
    /// </summary>
    [DataContract]
    public partial class OrdersResult
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<Order> Data { get; set; }

        [DataMember(Name = "meta", EmitDefaultValue = false)]
        public Meta Meta { get; set; }
    }
}
