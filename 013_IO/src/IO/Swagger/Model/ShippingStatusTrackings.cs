using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Tracking numbers of the parcel and of its return
    /// </summary>
    [DataContract]
    public partial class ShippingStatusTrackings
    {
        [DataMember(Name = "shipping", EmitDefaultValue = false)]
        public string Shipping { get; set; }

        [DataMember(Name = "return", EmitDefaultValue = false)]
        public string _Return { get; set; }
    }
}
