using System.Runtime.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace PelbeZo.Model
{
    /// <summary>
    /// Order of the list answer, with the booking that marks it as taken into the ERP
    /// </summary>
    [DataContract]
    public partial class Order
    {
        [JsonConverter(typeof(StringEnumConverter))]
        public enum StatusEnum
        {
            [EnumMember(Value = "opened")]
            Opened = 1,
            [EnumMember(Value = "processed")]
            Processed = 2
        }

        [DataMember(Name = "order_id", EmitDefaultValue = false)]
        public long? OrderId { get; set; }

        [DataMember(Name = "booking_id", EmitDefaultValue = false)]
        public long? BookingId { get; set; }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public StatusEnum? Status { get; set; }
    }
}
