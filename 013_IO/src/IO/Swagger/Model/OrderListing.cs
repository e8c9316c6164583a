using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// A page of orders
    /// </summary>
    [DataContract]
    public partial class OrderListing
    {
    }
}
