using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Cancellation of a line of an order
    /// </summary>
    [DataContract]
    public partial class CancelledLine : Cancellation
    {
    }
}
