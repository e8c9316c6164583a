using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Body of POST line_return/{line_id}: the code of one of the return reasons
    /// </summary>
    [DataContract]
    public partial class ReturnLineIdBody
    {
        public ReturnLineIdBody(string reason = null)
        {
            Reason = reason;
        }

        [DataMember(Name = "reason", EmitDefaultValue = false)]
        public string Reason { get; set; }
    }
}
