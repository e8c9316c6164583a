/*
 * Defines the object shapes that XmlSerializer maps to and from the article export XML.
 * AI_NortaNorArtikeldaten holds one article as child elements and nests a VKPreise element. Inside
 * it, each size becomes one repeated VKPreis element, with the size data as attributes and the
 * active price as text. The remaining classes follow the same pattern: wrapper classes hold an
 * array that is written as repeated sibling elements, and leaf classes combine attributes with
 * element text. Every mapped element is unqualified and nullable, so a null reference is written
 * as an element marked xsi:nil rather than left out.
 */
using System.Xml.Serialization;

namespace VelnoVan
{
    /// <summary>
    /// One article record. Element names come from the XmlElement attributes, so renaming a field
    /// leaves the XML unchanged, while changing an attribute's name changes the output and breaks
    /// existing readers.
    /// </summary>
    public class AI_NortaNorArtikeldaten
    {
        /// <summary>
        /// Manufacturer and supplier data are plain strings. The export fills them with trimmed
        /// values or empty strings, so in files it writes they appear as empty elements rather than
        /// nil ones.
        /// </summary>
        [XmlElement("HerstellerHDSNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string HerstellerHDSNr; //HerstellerHDSNr
        [XmlElement("HerstellerILN", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string HerstellerILN; //HerstellerILN
        [XmlElement("HerstellerNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string HerstellerNr; //HerstellerNr
        [XmlElement("HerstellerName", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string HerstellerName; //HerstellerName
        [XmlElement("LieferantHDSNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LieferantHDSNr; //LieferantHDSNr
        [XmlElement("LieferantILN", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LieferantILN; //LieferantILN
        [XmlElement("LieferantNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LieferantNr; //LieferantNr
        [XmlElement("LieferantName", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LieferantName; //LieferantName

        /// <summary>
        /// Internal article number, as passed to getArtikelDaten. The masked number used for
        /// display is stored separately in Artikelnummer.
        /// </summary>
        [XmlElement("IArtNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IArtNr; //IArtikelnummer
        [XmlElement("Artikelnummer", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Artikelnummer; //Artikelnummer
        [XmlElement("Bild", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Bild; //Bild        
        /// <summary>
        /// The element name is "FabrikartikelNr" with a lower-case a, unlike the field name; code
        /// that reads the file must use the element name.
        /// </summary>
        [XmlElement("FabrikartikelNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FabrikArtikelNr; //FabrikArtikelNr
        [XmlElement("Fabrikbezeichnung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Fabrikbezeichnung; //Fabrikbezeichnung

        /// <summary>
        /// Group number and text come from the article itself, and the EAS group number is a
        /// separate key of the article.
        /// </summary>
        [XmlElement("WarengruppenNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string WarengruppenNr; //WarengruppenNr
        [XmlElement("WarengruppenText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string WarengruppenText; //Warengruppenbezeichnung
        [XmlElement("EASWarengruppenNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EASWarengruppenNr; //EASWarengruppenNr

        /// <summary>
        /// Colour, material, width and form each come as a number, a short text and a longer
        /// description; the numbers are numeric article keys converted to text.
        /// </summary>
        [XmlElement("FarbNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FarbNr; //FarbNr
        [XmlElement("FarbText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FarbText; //FarbText
        [XmlElement("FarbBezeichnung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FarbBezeichnung; //Farbbezeichnung
        [XmlElement("MaterialNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string MaterialNr; //MaterialNr
        [XmlElement("MaterialText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string MaterialText; //MaterialText
        [XmlElement("MaterialBezeichnung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string MaterialBezeichnung; //Materialbezeichnung
        [XmlElement("WeiteNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string WeiteNr; //WeiteNr
        [XmlElement("WeiteText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string WeiteText; //WeiteText
        [XmlElement("WeiteBezeichnung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string WeiteBezeichnung; //Weitebezeichnung

        [XmlElement("FormNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FormNr; //FormNr
        [XmlElement("FormText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FormText; //FormText
        [XmlElement("FormBezeichnung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FormBezeichnung; //Formbezeichnung

        /// <summary>
        /// Season number as text plus its description.
        /// </summary>
        [XmlElement("SaisonNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SaisonNr; //SaisonNr
        [XmlElement("SaisonText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SaisonText; //SaisonText

        /// <summary>
        /// AbwEtiNr "0" is the case in which the export takes the label type from the article type
        /// instead.
        /// </summary>
        [XmlElement("AbwEtiNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string AbwEtiNr; //AbwEtiNr
        [XmlElement("AbwEtiText", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string AbwEtiText; //AbwEtiText

        /// <summary>
        /// Catalogue number and additional text are copied trimmed from the article.
        /// </summary>
        [XmlElement("KatalogNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string KatalogNr; //KatalogNr
        [XmlElement("Zusatztext", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Zusatztext; //Zusatztext
        /// <summary>
        /// The four signal pairs are number and text; their sources are shifted by one against the
        /// article's own signal getters.
        /// </summary>
        [XmlElement("Signal1", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal1; //Signal1
        [XmlElement("Signal1Text", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal1Text; //Signal1Text
        [XmlElement("Signal2", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal2; //Signal2
        [XmlElement("Signal2Text", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal2Text; //Signal2Text
        [XmlElement("Signal3", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal3; //Signal3
        [XmlElement("Signal3Text", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal3Text; //Signal3Text
        [XmlElement("Signal4", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal4; //Signal4
        [XmlElement("Signal4Text", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Signal4Text; //Signal4Text

        /// <summary>
        /// Article type key as text.
        /// </summary>
        [XmlElement("Artikelart", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Artikelart; //Artikelart

        /// <summary>
        /// Holds the per-size price entries. A null value here would be written as a nil element.
        /// </summary>
        [XmlElement("VKPreise", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelVKPreise VKPreise; //VKPreise

        /// <summary>
        /// Sets every mapped string field to an empty string except Artikelnummer,
        /// WarengruppenText, FarbText, MaterialText, WeiteText, FormText and the eight Signal
        /// fields. Those stay null and would become nil elements if nothing sets them. VKPreise
        /// starts as an empty wrapper whose array is null.
        /// </summary>
        public AI_NortaNorArtikeldaten()
        {
            HerstellerHDSNr = "";
            HerstellerILN = "";
            HerstellerNr = "";
            HerstellerName = "";
            LieferantHDSNr = "";
            LieferantILN = "";
            LieferantNr = "";
            LieferantName = "";
            IArtNr = "";
            Bild = "";
            FabrikArtikelNr = "";
            Fabrikbezeichnung = "";
            WarengruppenNr = "";
            EASWarengruppenNr = "";
            FarbNr = "";
            FarbBezeichnung = "";
            MaterialNr = "";
            MaterialBezeichnung = "";
            WeiteNr = "";
            WeiteBezeichnung = "";
            FormNr = "";
            FormBezeichnung = "";
            SaisonNr = "";
            SaisonText = "";
            KatalogNr = "";
            Zusatztext = "";
            Artikelart = "";
            AbwEtiNr = "";
            AbwEtiText = "";
            VKPreise = new AI_NortaNorArtikelVKPreise();
        }
    }
    /// <summary>
    /// Wrapper for the size entries. XmlElement on an array writes each item as a sibling VKPreis
    /// element directly inside VKPreise, with no extra container, and a null array writes no
    /// children.
    /// </summary>
    public class AI_NortaNorArtikelVKPreise
    {
        [XmlElement("VKPreis", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelVKPreis[] VKPreis;
    }

    /// <summary>
    /// One size of an article. All values except the price are attributes, and an attribute whose
    /// string is null is omitted. The active price is the element text, for example &lt;VKPreis
    /// GrIndex="7" VK1Preis="49.90"&gt;49.90&lt;/VKPreis&gt;, with the other attributes alongside.
    /// </summary>
    public class AI_NortaNorArtikelVKPreis
    {
        [XmlAttribute()]
        public string GrIndex;
        [XmlAttribute()]
        public string Groesse;
        [XmlAttribute()]
        public string EAN;
        [XmlAttribute()]
        public string Barcode;
        [XmlAttribute()]
        public string Waehrung;
        [XmlAttribute()]
        public string VK1Preis;
        [XmlAttribute()]
        public string VK2Preis;
        [XmlAttribute()]
        public string VK3Preis;
        /// <summary>
        /// XmlText puts the active price into the element content instead of an attribute or child
        /// element.
        /// </summary>
        [XmlText]
        public string VKPreis;
    }

    /// <summary>
    /// Wrapper holding one Bestand element per entry, in the same flattened array form as VKPreise.
    /// </summary>
    public class AI_NortaNorArtikelBestaende
    {
        [XmlElement("Bestand", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelBestand[] Bestand;
    }

    public class AI_NortaNorArtikelBestand
    {
        [XmlAttribute()]
        public string GrIndex;
        [XmlAttribute()]
        public string Groesse;

        /// <summary>
        /// Quantity written as element text. As a uint it is never null, so an unset value is
        /// written as 0.
        /// </summary>
        [XmlText]
        public uint Menge;
    }

    /// <summary>
    /// Wrapper that writes each array item as a sibling Festsortiment element.
    /// </summary>
    public class AI_NortaNorArtikelFestsortimente
    {
        [XmlElement("Festsortiment", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelFestsortiment[] Festsortiment;
    }

    public class AI_NortaNorArtikelFestsortiment
    {
        /// <summary>
        /// The element names differ from the fields: FestsorimentsTxt is written as
        /// "FestsortimentsTxt", and the Menge array is written as repeated "Sortiment" elements.
        /// </summary>
        [XmlElement("FestsortimentsNr", IsNullable = true, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FestsortimentsNr;
        [XmlElement("FestsortimentsTxt", IsNullable = true, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FestsorimentsTxt;
        [XmlElement("Sortiment", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelFestsorimentMenge[] Menge;
    }
    /// <summary>
    /// Quantity for one size index: the index is an attribute and the quantity is the element text,
    /// kept as a string.
    /// </summary>
    public class AI_NortaNorArtikelFestsorimentMenge
    {
        [XmlAttribute()]
        public string GrIndex;
        [XmlText]
        public string Menge;
    }

    public class AI_NortaNorArtikelVPE
    {
        /// <summary>
        /// ElementName given by name has the same effect as the positional form used elsewhere; the
        /// element is "Mindesanzahl", exactly like the field.
        /// </summary>
        [XmlElement(ElementName = "Mindesanzahl", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Mindesanzahl;
        [XmlElement("AnzahlProGroesse", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string AnzahlProGroesse;
        [XmlElement("AnzahlProSortiment", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string AnzahlProSortiment;
    }

    /// <summary>
    /// Wrapper that writes each array item as a sibling Preisgruppe element.
    /// </summary>
    public class AI_NortaNorArtikelPreisgruppen
    {
        [XmlElement("Preisgruppe", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelPreisgruppe[] Preisgruppe;
    }

    /// <summary>
    /// One price group, bounded by a start and end size index given as text. All amounts are
    /// strings, so number format and decimal separator depend on whoever fills them.
    /// </summary>
    public class AI_NortaNorArtikelPreisgruppe
    {
        [XmlElement("GruppenNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string GruppenNr;
        [XmlElement("VonGrIndex", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string VonGrIndex;
        [XmlElement("BisGrIndex", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string BisGrIndex;

        [XmlElement("EKFremdwaehrung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EKFremdwaehrung;
        [XmlElement("Fremdwaehrung", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Fremdwaehrung;
        [XmlElement("Waehrung", IsNullable = true, Form =System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Waehrung;

        [XmlElement("EKBrutto", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EKBrutto;
        [XmlElement("EKNetto", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EKNetto;
        [XmlElement("VKPreis", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string VKPreis;
    }

    /// <summary>
    /// Size run with number, text and one Groesse element per size. Its element names
    /// "GrossengangNr" and "GrossengangTxt" differ from the field names.
    /// </summary>
    public class AI_NortaNorArtikelGroessengang
    {
        [XmlElement("GrossengangNr", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string GroessengangNr;
        [XmlElement("GrossengangTxt", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string GroessengangTxt;
        [XmlElement("Groesse", IsNullable = true, Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public AI_NortaNorArtikelGroesse[] Groesse;
    }
    /// <summary>
    /// One size: the index and EAN are attributes, and the size text is the element content.
    /// </summary>
    public class AI_NortaNorArtikelGroesse
    {
        [XmlAttribute]
        public string GrIndex;
        [XmlAttribute]
        public string EAN;
        [XmlText]
        public string Text;
    }

}
