using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// A page of stores
    /// </summary>
    [DataContract]
    public partial class StoreListing
    {
    }
}
