/*
 * Status answer of an order, and also the status enum that Order uses. StringEnumConverter reads
 * and writes the lower-case EnumMember texts, and because numbering starts at 1, the enum's
 * default value 0 matches no member.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Status of an order
    /// </summary>
    [DataContract]
    public partial class OrderStatus
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "open")]
            Open = 1,
            [EnumMember(Value = "exported")]
            Exported = 2,
            [EnumMember(Value = "shipped")]
            Shipped = 3,
            [EnumMember(Value = "cancelled")]
            Cancelled = 4
        }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public StatusEnum? Status { get; set; }
    }
}
