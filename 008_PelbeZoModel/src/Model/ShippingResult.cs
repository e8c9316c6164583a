using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET shipping/{order_id}: the shippings of the order
    /// </summary>
    [DataContract]
    public partial class ShippingResult
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<ShippingResultData> Data { get; set; }
    }
}
