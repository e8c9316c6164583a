using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Body of PATCH booking_id/{booking_id}: true marks the booking as synchronized into the ERP,
    /// false takes the mark back
    /// </summary>
    [DataContract]
    public partial class BookingIdBody
    {
        public BookingIdBody(bool? exported = null)
        {
            Exported = exported;
        }

        [DataMember(Name = "exported", EmitDefaultValue = false)]
        public bool? Exported { get; set; }
    }
}
