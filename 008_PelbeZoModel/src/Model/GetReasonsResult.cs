using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A cancel or return reason: its code and its texts per language
    /// </summary>
    [DataContract]
    public partial class GetReasonsResult
    {
        [DataMember(Name = "reason", EmitDefaultValue = false)]
        public string Reason { get; set; }

        [DataMember(Name = "translations", EmitDefaultValue = false)]
        public GetReasonsResultTranslations Translations { get; set; }
    }
}
