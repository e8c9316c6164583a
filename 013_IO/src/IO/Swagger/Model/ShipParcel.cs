using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Parcel to ship an order in
    /// </summary>
    [DataContract]
    public partial class ShipParcel
    {
    }
}
