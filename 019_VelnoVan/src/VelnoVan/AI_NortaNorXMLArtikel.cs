using System.Xml.Serialization;

namespace VelnoVan
{
    /// <summary>
    /// ISHOPARA-Datensatz zu iArtNr       
    /// </summary>
	[XmlRootAttribute(ElementName="HISEXPORT")]
    public class AI_NortaNorXMLArtikel
    {
        /// <summary>
        /// Datum and Zeit start empty instead of null, so they are written as empty elements rather
        /// than nil elements.
        /// </summary>
        public AI_NortaNorXMLArtikel()
        {
            Datum = "";
            Zeit = "";
        }

        /// <summary>
        /// 8 stelliges Datum, erstellt von HIS Import
        /// </summary>
        [XmlElement("Datum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string Datum;

        /// <summary>
        /// 6 stellige Zeit, erstellt von HIS Import
        /// </summary>
        [XmlElement("Zeit", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string Zeit;

        /// <summary>
        /// Artikeldaten nach NortaNor-XML-Schema
        /// </summary>
        [XmlElement("Artikeldaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_NortaNorArtikeldaten[] Artikeldaten;
    }
}
