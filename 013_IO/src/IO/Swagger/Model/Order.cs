using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Order with its lines, as the API sends it
    /// </summary>
    [DataContract]
    public partial class Order
    {
    }
}
