using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Id of a return
    /// </summary>
    [DataContract]
    public partial class ReturnedItem
    {
        [DataMember(Name = "returnId", EmitDefaultValue = false)]
        public int? ReturnId { get; set; }
    }
}
