/*
 * Request body for cancelling an order line. Json.NET uses the DataMember names, so the fields go
 * out as lineId and reason, and EmitDefaultValue false drops any member that is still null.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Line of an order to cancel, with the reason
    /// </summary>
    [DataContract]
    public partial class CancelLine
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum ReasonEnum
        {
            /// <summary>
            /// Sent as its EnumMember text, not as the number 1.
            /// </summary>
            [EnumMember(Value = "outofstock")]
            Outofstock = 1
        }

        public CancelLine(string lineId = null, ReasonEnum? reason = null)
        {
            LineId = lineId;
            Reason = reason;
        }

        [DataMember(Name = "lineId", EmitDefaultValue = false)]
        public string LineId { get; set; }

        [DataMember(Name = "reason", EmitDefaultValue = false)]
        public ReasonEnum? Reason { get; set; }
    }
}
