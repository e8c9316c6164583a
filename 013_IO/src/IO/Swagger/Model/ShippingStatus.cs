/*
 * Answer of OrdersShippingShippingIdGet: a status read from the texts pending, success or error,
 * plus nested objects for the document addresses and the tracking numbers.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Status of a shipping with the addresses of its documents and its tracking numbers
    /// </summary>
    [DataContract]
    public partial class ShippingStatus
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "pending")]
            Pending = 1,
            [EnumMember(Value = "success")]
            Success = 2,
            [EnumMember(Value = "error")]
            Error = 3
        }

        /// <summary>
        /// Null when the JSON has no status. Pending, success and error map to 1, 2 and 3, so 0 is
        /// left unused.
        /// </summary>
        [DataMember(Name = "status", EmitDefaultValue = false)]
        public StatusEnum? Status { get; set; }

        [DataMember(Name = "path", EmitDefaultValue = false)]
        public ShippingStatusPath Path { get; set; }

        [DataMember(Name = "trackings", EmitDefaultValue = false)]
        public ShippingStatusTrackings Trackings { get; set; }
    }
}
