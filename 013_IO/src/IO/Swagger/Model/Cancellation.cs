using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Id of a cancellation
    /// </summary>
    [DataContract]
    public partial class Cancellation
    {
        [DataMember(Name = "cancellationId", EmitDefaultValue = false)]
        public int? CancellationId { get; set; }
    }
}
