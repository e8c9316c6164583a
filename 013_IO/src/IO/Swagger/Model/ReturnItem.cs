/*
 * Request body for returning one order line. Unlike CancelLine, its line id is a number, and its
 * single reason is written as "noreason". Null members are left out of the JSON because
 * EmitDefaultValue is false.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Line of an order to return, with the reason
    /// </summary>
    [DataContract]
    public partial class ReturnItem
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum ReasonEnum
        {
            [EnumMember(Value = "noreason")]
            Noreason = 1
        }

        public ReturnItem(int? lineId = null, ReasonEnum? reason = null)
        {
            LineId = lineId;
            Reason = reason;
        }

        [DataMember(Name = "lineId", EmitDefaultValue = false)]
        public int? LineId { get; set; }

        [DataMember(Name = "reason", EmitDefaultValue = false)]
        public ReasonEnum? Reason { get; set; }
    }
}
