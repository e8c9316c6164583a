using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Parcel options a store supports
    /// </summary>
    [DataContract]
    public partial class ParcelOptions
    {
    }
}
