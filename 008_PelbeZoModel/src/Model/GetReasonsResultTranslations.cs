/*
 * Holds one reason's text per language code; each property maps to a lowercase JSON key, and a
 * language missing from the answer stays null.
 */
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Text of a reason per language (country variants as CH_FR)
    /// </summary>
    [DataContract]
    public partial class GetReasonsResultTranslations
    {
        [DataMember(Name = "ch", EmitDefaultValue = false)]
        public string CH { get; set; }

        /// <summary>
        /// Country variants put the country and language together in lowercase with an underscore,
        /// ch_fr here; the plain ch key has no language part.
        /// </summary>
        [DataMember(Name = "ch_fr", EmitDefaultValue = false)]
        public string CH_FR { get; set; }

        [DataMember(Name = "ch_it", EmitDefaultValue = false)]
        public string CH_IT { get; set; }

        [DataMember(Name = "de", EmitDefaultValue = false)]
        public string DE { get; set; }

        [DataMember(Name = "en", EmitDefaultValue = false)]
        public string EN { get; set; }

        [DataMember(Name = "fr", EmitDefaultValue = false)]
        public string FR { get; set; }

        [DataMember(Name = "fr_be", EmitDefaultValue = false)]
        public string FR_BE { get; set; }

        [DataMember(Name = "it", EmitDefaultValue = false)]
        public string IT { get; set; }

        [DataMember(Name = "nl", EmitDefaultValue = false)]
        public string NL { get; set; }

        [DataMember(Name = "nl_be", EmitDefaultValue = false)]
        public string NL_BE { get; set; }
    }
}
