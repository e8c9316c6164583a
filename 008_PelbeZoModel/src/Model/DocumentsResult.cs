/*
 * Wraps the shipping documents under the JSON key data.
 */
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET shipping/documents/{shipping_id}
    /// </summary>
    [DataContract]
    public partial class DocumentsResult
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public DocumentsResultData Data { get; set; }
    }
}
