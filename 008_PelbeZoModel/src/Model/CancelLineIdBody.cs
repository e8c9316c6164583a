using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Body of POST line_cancel/{line_id}: the code of one of the cancel reasons
    /// </summary>
    [DataContract]
    public partial class CancelLineIdBody
    {
        public CancelLineIdBody(string reason = null)
        {
            Reason = reason;
        }

        [DataMember(Name = "reason", EmitDefaultValue = false)]
        public string Reason { get; set; }
    }
}
