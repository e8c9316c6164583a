/*
 * Nested path object of ShippingStatus, read from combinedDocuments and combinedShipping. Both are
 * plain strings and stay null when the answer omits them.
 */
using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// Addresses of the shipping documents
    /// </summary>
    [DataContract]
    public partial class ShippingStatusPath
    {
        [DataMember(Name = "combinedDocuments", EmitDefaultValue = false)]
        public string CombinedDocuments { get; set; }

        [DataMember(Name = "combinedShipping", EmitDefaultValue = false)]
        public string CombinedShipping { get; set; }
    }
}
