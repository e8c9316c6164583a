using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Store details
    /// </summary>
    [DataContract]
    public partial class Store
    {
    }
}
