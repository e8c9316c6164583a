using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A returned line with the booking of its return
    /// </summary>
    [DataContract]
    public partial class ReturnsResultData
    {
        [DataMember(Name = "order_id", EmitDefaultValue = false)]
        public long? OrderId { get; set; }

        [DataMember(Name = "booking_id", EmitDefaultValue = false)]
        public long? BookingId { get; set; }

        [DataMember(Name = "line_id", EmitDefaultValue = false)]
        public long? LineId { get; set; }
    }
}
