/*
 * XmlSerializer mappings for an export document with root element HISEXPORT, which holds a date, a
 * time, a Mandant value and repeated article records. Each article carries flat string fields plus
 * a BestaendeDetails element; inside it, each BestaendeDetail groups Bestand entries under a
 * Filiale attribute. Element and attribute names come from the attributes, not from field
 * spellings. Elements are written unqualified, so they carry no namespace.
 */
namespace HisCydetecExport
{
    using System.Xml;
    using System.Xml.Serialization;

    [XmlRoot(ElementName = "HISEXPORT")]
    public class AI_CydetecXMLArtikel
    {
        [XmlElement("Datum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Datum;
        [XmlElement("Zeit", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zeit;
        [XmlElement("Mandant", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Mandant;
        /// <summary>
        /// An XmlElement on an array writes no wrapper element: each item becomes its own
        /// Artikeldaten element directly under HISEXPORT.
        /// </summary>
        [XmlElement("Artikeldaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikeldaten[] Artikeldaten;

        /// <summary>
        /// Datum and Zeit start empty, so they are written as empty elements rather than nil ones.
        /// Artikeldaten stays null, so no article elements appear until it is assigned.
        /// </summary>
        public AI_CydetecXMLArtikel()
        {
            Datum = "";
            Zeit = "";
            Mandant = "01";
        }
    }

    /// <summary>
    /// Field order follows declaration order. String fields left null are written as elements
    /// marked xsi:nil="true" because IsNullable is set.
    /// </summary>
    public class AI_CydetecArtikeldaten
    {
        [XmlElement("IArtNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string IArtNr;
        [XmlElement("Artikelnummer", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Artikelnummer;
        [XmlElement("SaisonNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonNr;
        [XmlElement("Saisontext", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonText;
        [XmlElement("Marke", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Marke;
        [XmlElement("Kurzbeschreibung", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Kurzbeschreibung;
        [XmlElement("Beschreibung", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Beschreibung;
        /// <summary>
        /// The XML name Modellfamilie is fixed here, so renaming or respelling the field leaves the
        /// output unchanged.
        /// </summary>
        [XmlElement("Modellfamilie", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Modellfammilie;
        [XmlElement("Farbe-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbeWeb;
        [XmlElement("Obermaterial-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ObermaterialWeb;
        [XmlElement("Sohle-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SohleWeb;
        [XmlElement("Futter-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FutterWeb;
        [XmlElement("Absatzhoehe-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AbsatzhoeheWeb;
        [XmlElement("Weite-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteWeb;
        [XmlElement("Etikettentext-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EtikettentextWeb;
        [XmlElement("Set1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Set1;
        [XmlElement("WGW-Web", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WGWWeb;
        [XmlElement("Artikelkennzeichen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Artikelkennzeichen;
        /// <summary>
        /// The element is named BestaendeDetails even though the field is BestaendeFilialen.
        /// </summary>
        [XmlElement("BestaendeDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikelBestaendeFilialen BestaendeFilialen;

        /// <summary>
        /// Only IArtNr and Artikelnummer start empty, and BestaendeFilialen is always created. Its
        /// array is still null, so an untouched article gets an empty BestaendeDetails element.
        /// </summary>
        public AI_CydetecArtikeldaten()
        {
            IArtNr = "";
            Artikelnummer = "";
            BestaendeFilialen = new AI_CydetecArtikelBestaendeFilialen();
        }
    }

    /// <summary>
    /// Each VKPreis item is written as a repeated VKPreis element with no wrapper.
    /// </summary>
    public class AI_CydetecArtikelVKPreise
    {
        [XmlElement("VKPreis", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikelVKPreis[] VKPreis;
    }

    public class AI_CydetecArtikelVKPreis
    {
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create instances when reading.
        /// </summary>
        public AI_CydetecArtikelVKPreis()
        {
        }

        /// <summary>
        /// Attributes with no name take the field's name, so these appear as GrIndex="…",
        /// Groesse="…" and so on.
        /// </summary>
        [XmlAttribute]
        public string GrIndex;
        [XmlAttribute]
        public string Groesse;
        [XmlAttribute]
        public string Waehrung;
        [XmlAttribute]
        public string VK1Preis;
        [XmlAttribute]
        public string VK2Preis;
        [XmlAttribute]
        public string VK3Preis;
        /// <summary>
        /// The price string becomes the element's text content, next to the attributes above.
        /// </summary>
        [XmlText]
        public string VKPreis;
    }

    public class AI_CydetecArtikelBestaende
    {
        [XmlElement("Bestand", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikelBestand[] Bestand;
    }

    public class AI_CydetecArtikelBestand
    {
        [XmlAttribute]
        public string Groesse;
        [XmlAttribute]
        public string Waehrung;
        [XmlAttribute]
        public string VKPreis;
        /// <summary>
        /// Menge is written as the element text, e.g. &lt;Bestand
        /// Groesse="38"&gt;3&lt;/Bestand&gt;. When reading, text that is not an integer makes
        /// deserialization fail.
        /// </summary>
        [XmlText]
        public int Menge;
    }

    public class AI_CydetecArtikelBestaendeFilialen
    {
        /// <summary>
        /// Each array item becomes a BestaendeDetail element inside BestaendeDetails.
        /// </summary>
        [XmlElement("BestaendeDetail", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikelBestandFiliale[] BestandFiliale;
    }

    public class AI_CydetecArtikelBestandFiliale
    {
        [XmlAttribute]
        public string Filiale;

        /// <summary>
        /// Bestand entries repeat directly inside their BestaendeDetail element, with no wrapper.
        /// </summary>
        [XmlElement("Bestand", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_CydetecArtikelBestand[] Bestand;
    }
}
