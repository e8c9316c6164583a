/*
 * Defines the shape of an iShop export document that can be written as XML under the HISEXPORT
 * root or as JSON, with each field carrying matching element and property names. The root object
 * holds header strings, shop data with its languages, an article list and optional sections.
 * ShouldSerialize methods, each paired with a boolean flag, decide whether Stammdaten,
 * StammdatenMCDLL and GeloeschteArtikel appear at all. The flags and the three update counters are
 * excluded from both formats.
 */
using System;
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace VelnoVan
{
    [XmlRoot("HISEXPORT")]
    public class AI_IShopDataExport
    {
        [XmlElement("Schnittstelle", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Schnittstelle")]
        public string Schnittstelle;

        [XmlElement("Datum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Datum")]
        public string Datum;

        [XmlElement("Zeit", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Zeit")]
        public string Zeit;

        [XmlElement("Update", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Update")]
        public string Update;

        /// <summary>
        /// Starts true, so Stammdaten is written unless a caller clears it; the flags for the other
        /// two optional sections start false.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public bool StammdatenSpecified = true;

        /// <summary>
        /// These three counters are kept out of both the XML and JSON output and live only in
        /// memory.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public int Update_Produktdaten;
        [XmlIgnore]
        [JsonIgnore]
        public int Update_Preise;
        [XmlIgnore]
        [JsonIgnore]
        public int Update_Bestand;

        [XmlElement("Shopdaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Shopdaten")]
        public AI_IShopDaten ShopDaten;

        [XmlElement("StammdatenMCDLL", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("StammdatenMCDLL")]
        public AI_IShopStammdaten StammdatenMCDLL;

        [XmlIgnore]
        [JsonIgnore]
        public bool StammdatenMCDLLSpecified;

        /// <summary>
        /// Both XmlSerializer and Json.NET look up ShouldSerialize methods by member name;
        /// returning false drops the StammdatenMCDLL element entirely instead of writing it as a
        /// nil element.
        /// </summary>
        public bool ShouldSerializeStammdatenMCDLL()
        {
            return StammdatenMCDLLSpecified;
        }

        [XmlElement("GeloeschteArtikel", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("GeloeschteArtikel")]
        public AI_IShopGeloeschteArtikel GeloeschteArtikel;
        
        [XmlIgnore]
        [JsonIgnore]
        public bool GeloeschteArtikelSpecified;
        
        /// <summary>
        /// GeloeschteArtikel is omitted until a caller sets GeloeschteArtikelSpecified, since that
        /// flag defaults to false.
        /// </summary>
        public bool ShouldSerializeGeloeschteArtikel()
        {
            return GeloeschteArtikelSpecified;
        }

        [XmlElement("Artikeldaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Artikeldaten")]
        public AI_IShopArtikeldaten Artikeldaten;

        [XmlElement("Stammdaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Stammdaten")]
        public AI_IShopStammdaten Stammdaten;

        public bool ShouldSerializeStammdaten()
        {
            return StammdatenSpecified;
        }
    }

    public class AI_IShopDaten
    {
        [XmlElement("ShopNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopNr")]
        public string ShopNr;

        /// <summary>
        /// The C# field is FilialNr but the element and JSON name are ShopFiliale; only the
        /// attribute names appear in the output.
        /// </summary>
        [XmlElement("ShopFiliale", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopFiliale")]
        public string FilialNr;

        [XmlElement("ShopKurztext", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopKurztext")]
        public string Kurztext;

        [XmlElement("ShopName1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopName1")]
        public string Name1;

        [XmlElement("ShopName2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopName2")]
        public string Name2;

        [XmlElement("ShopSprachen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopSprachen")]
        public AI_IShopSprachen Sprachen;
    }

    public class AI_IShopSprachen
    {
        /// <summary>
        /// An array marked with XmlElement is written as repeated ShopSprache elements directly
        /// inside ShopSprachen, with no extra wrapper element.
        /// </summary>
        [XmlElement("ShopSprache", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopSprache")]
        public AI_IShopSprache[] Sprache;
    }

    public class AI_IShopSprache
    {
        /// <summary>
        /// Index is written as an attribute and SprachNr as the element's text; these two fields
        /// carry no JSON names, so JSON uses the field names as they stand.
        /// </summary>
        [XmlAttribute()]
        public string Index;

        [XmlText()]
        public string SprachNr;
    }

    public class AI_IShopArtikeldaten
    {
        /// <summary>
        /// Each article becomes its own Artikel element directly inside Artikeldaten.
        /// </summary>
        [XmlElement("Artikel", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Artikel")]
        public AI_IShopArtikel[] Artikel;

    }
}
