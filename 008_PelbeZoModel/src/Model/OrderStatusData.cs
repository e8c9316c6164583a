using System.Collections.Generic;
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace PelbeZo.Model
{
    /// <summary>
    /// An order with its items and their lines
    /// </summary>
    [DataContract]
    public partial class OrderStatusData
    {
        /// <summary>
        /// Status of an order; the lower-case names are the status filter of GET orders
        /// </summary>
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "opened")]
            Opened = 1,
            [EnumMember(Value = "processed")]
            Processed = 2
        }

        [DataMember(Name = "items", EmitDefaultValue = false)]
        public List<OrderStatusDataItems> Items { get; set; }
    }
}
