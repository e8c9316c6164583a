/*
 * Maps an article export document with root element HISEXPORT for XmlSerializer. AI_HisXMLArtikel
 * holds the flat article fields as strings plus four nested objects (price groups, size run, VPE
 * and fixed assortments), and these in turn hold arrays of repeated child elements. The XML names
 * come from the attribute arguments, not from the C# field names, so the two can differ; for
 * example, the field Menge maps to <Sortiment> elements. Every value, including dates, prices and
 * quantities, is a string, so text passes through unchanged in both directions.
 */
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
    /// <summary>
    /// XmlSerializer writes fields in declaration order, so moving a field here changes the element
    /// order in the output document.
    /// </summary>
    [XmlRoot("HISEXPORT")]
    public class AI_HisXMLArtikel
    {
        /// <summary>
        /// With IsNullable = true, a field set to null is written as an empty element marked
        /// xsi:nil="true" rather than left out. The "" defaults from the constructor give plain
        /// empty elements. When reading, elements missing from the input keep the constructor
        /// value.
        /// </summary>
        [XmlElement("Datum", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Datum;
        [XmlElement("Zeit", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zeit;
        [XmlElement("HerstellerHDSNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerHDSNr;
        [XmlElement("HerstellerILN", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerILN;
        [XmlElement("HerstellerNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerNr;
        [XmlElement("HerstellerName", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerName;
        [XmlElement("LieferantHDSNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantHDSNr;
        [XmlElement("LieferantILN", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantILN;
        [XmlElement("LieferantNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantNr;
        [XmlElement("LieferantName", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantName;
        [XmlElement("IArtNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string IArtNr;
        [XmlElement("Bild", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Bild;
        /// <summary>
        /// The element name is FabrikartikelNr with a lower-case a, while the field is
        /// FabrikArtikelNr. XML names are case-sensitive, so only the attribute string decides what
        /// matches.
        /// </summary>
        [XmlElement("FabrikartikelNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FabrikArtikelNr;
        [XmlElement("Fabrikbezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Fabrikbezeichnung;
        [XmlElement("WarengruppenNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WarengruppenNr;
        [XmlElement("EASWarengruppenNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EASWarengruppenNr;
        [XmlElement("FarbNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbNr;
        [XmlElement("FarbBezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbBezeichnung;
        [XmlElement("MaterialNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialNr;
        [XmlElement("MaterialBezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialBezeichnung;
        [XmlElement("WeiteNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteNr;
        [XmlElement("WeiteBezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteBezeichnung;
        [XmlElement("FormNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FormNr;
        [XmlElement("FormBezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FormBezeichnung;
        [XmlElement("SaisonNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonNr;
        [XmlElement("SaisonBezeichnung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonBezeichnung;
        [XmlElement("KatalogNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string KatalogNr;
        [XmlElement("Zusatztext", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zusatztext;
        [XmlElement("Artikelart", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Artikelart;
        /// <summary>
        /// Because the constructor creates all four nested objects, a newly built article still
        /// writes the four container elements, even when nothing has been put in them.
        /// </summary>
        [XmlElement("Preisgruppen", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelPreisgruppen Preisgruppen;
        [XmlElement("Groessengang", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelGroessengang Groessengang;
        [XmlElement("VPE", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelVPE VPE;
        [XmlElement("Festsortimente", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelFestsortimente Festsortimente;
        [XmlElement("ECC_ID", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ECC_ID;
        [XmlElement("ECC_ARTNR", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ECC_ARTNR;
        /// <summary>
        /// The availability and ordering dates are plain strings. No date format is enforced, so
        /// whatever text is assigned appears as is.
        /// </summary>
        [XmlElement("Lieferbar_ab_Datum", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Lieferbar_ab_Datum;
        [XmlElement("Lieferbar_bis_Datum", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Lieferbar_bis_Datum;
        [XmlElement("Bestellbar_ab_Datum", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Bestellbar_ab_Datum;
        [XmlElement("Bestellbar_bis_Datum", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Bestellbar_bis_Datum;
        [XmlElement("Herkunftsland_ISO", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Herkunftsland_ISO;
        [XmlElement("Zolltarif", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zolltarif;
        [XmlElement("ErsatzArtikel", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ErsatzArtikel;
        [XmlElement("Gewicht", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Gewicht;

        /// <summary>
        /// Sets every string field to "" and creates the four nested objects, so none of them is
        /// null after construction. XmlSerializer needs this public parameterless constructor to
        /// create instances when reading.
        /// </summary>
        public AI_HisXMLArtikel()
        {
            Datum = "";
            Zeit = "";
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
            SaisonBezeichnung = "";
            KatalogNr = "";
            Zusatztext = "";
            Artikelart = "";
            ECC_ID = "";
            ECC_ARTNR = "";
            Lieferbar_ab_Datum = "";
            Lieferbar_bis_Datum = "";
            Bestellbar_ab_Datum = "";
            Bestellbar_bis_Datum = "";
            Herkunftsland_ISO = "";
            Zolltarif = "";
            ErsatzArtikel = "";
            Gewicht = "";

            // The arrays inside these objects stay null here. Code that fills an article must
            // assign them before indexing into them.
            Preisgruppen = new AI_HisArtikelPreisgruppen();
            Groessengang = new AI_HisArtikelGroessengang();
            VPE = new AI_HisArtikelVPE();
            Festsortimente = new AI_HisArtikelFestsortimente();
        }
    }

    //<Festsortimente>
    //  <Festsortiment>
    //    <Aktiv></Aktiv>
    //    <FestsortimentsNr></FestsortimentsNr>
    //    <FestsortimentsTxt></FestsortimentsTxt>
    //    <GesamtMenge></GesamtMenge>
    //    <EAN></EAN>
    //    <Sortiment GrIndex=""></Sortiment>

    public class AI_HisArtikelFestsortimente
    {
        /// <summary>
        /// XmlElement on an array, with no XmlArray attribute, makes each entry a repeated
        /// &lt;Festsortiment&gt; element directly inside &lt;Festsortimente&gt;, with no extra list
        /// element between them.
        /// </summary>
        [XmlElement("Festsortiment", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelFestsortiment[] Festsortiment;
    }
    /// <summary>
    /// One fixed assortment. Its per-size quantities are held in the Menge array.
    /// </summary>
    public class AI_HisArtikelFestsortiment
    {
        [XmlElement("Aktiv", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Aktiv; 
        [XmlElement("FestsortimentsNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FestsortimentsNr; 
        /// <summary>
        /// The element is FestsortimentsTxt, but the field is spelled FestsorimentsTxt. Code must
        /// use the field spelling, while the XML keeps the attribute's.
        /// </summary>
        [XmlElement("FestsortimentsTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FestsorimentsTxt; 
        [XmlElement("GesamtMenge", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GesamtMenge; 
        [XmlElement("EAN", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EAN; 
        /// <summary>
        /// Each &lt;Sortiment&gt; entry becomes one AI_HisArtikelFestsorimentMenge. For
        /// &lt;Sortiment GrIndex="3"&gt;2&lt;/Sortiment&gt;, GrIndex is "3" and Menge is "2".
        /// </summary>
        [XmlElement("Sortiment", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelFestsorimentMenge[] Menge;
    }

    /// <summary>
    /// Describes one element whose attribute and text content carry separate values.
    /// </summary>
    public class AI_HisArtikelFestsorimentMenge
    {
        /// <summary>
        /// With no name given, the attribute takes the field name GrIndex, so renaming this field
        /// also renames the attribute in the XML.
        /// </summary>
        [XmlAttribute]
        public string GrIndex;
        /// <summary>
        /// XmlText maps the element's text content, so the quantity sits between the tags rather
        /// than in a child element.
        /// </summary>
        [XmlText]
        public string Menge;
    }


    /// <summary>
    /// Three counts kept as strings, each an optional child element of &lt;VPE&gt;. The element
    /// name Mindesanzahl is matched exactly as written in its attribute.
    /// </summary>
    public class AI_HisArtikelVPE
    {
        //<VPE>
        //  <Mindesanzahl></Mindesanzahl>
        //  <AnzahlProGroesse></AnzahlProGroesse>
        //  <AnzahlProSortiment></AnzahlProSortiment>
        //</VPE>
        [XmlElement("Mindesanzahl", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Mindesanzahl;
        [XmlElement("AnzahlProGroesse", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AnzahlProGroesse;
        [XmlElement("AnzahlProSortiment", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AnzahlProSortiment;
    }

    /// <summary>
    /// Maps repeated &lt;VKPreise&gt; elements placed directly inside the element that holds this
    /// type. Each entry carries a size index and a currency as attributes and the price as text.
    /// </summary>
    public class AI_HisArtikelVKPreise
    {
        [XmlElement("VKPreise", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelVKPreis[] VKPreis;
    }
    /// <summary>
    /// For &lt;VKPreise GrIndex="2" Waehrung="EUR"&gt;59,90&lt;/VKPreise&gt;, GrIndex is "2",
    /// Waehrung is "EUR" and VKPreis is "59,90". The decimal comma is kept as is because the value
    /// is never parsed.
    /// </summary>
    public class AI_HisArtikelVKPreis
    {
        [XmlAttribute]
        public string GrIndex;
        [XmlAttribute]
        public string Waehrung;
        [XmlText]
        public string VKPreis;
    }

    /// <summary>
    /// Each &lt;Preisgruppe&gt; element inside &lt;Preisgruppen&gt; becomes one array entry, in
    /// document order.
    /// </summary>
    public class AI_HisArtikelPreisgruppen
    {
        [XmlElement("Preisgruppe", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelPreisgruppe[] Preisgruppe;
    }
    //<Preisgruppe>
    //  <GruppenNr></GruppenNr>
    //  <VonGrIndex></VonGrIndex>
    //  <BisGrIndex></BisGrIndex>
    //  <EKFremdwaehrung></EKFremdwaehrung>
    //  <Fremdwaehrung></Fremdwaehrung>
    //  <Waehrung></Waehrung>
    //  <EKBrutto></EKBrutto>
    //  <EKNetto></EKNetto>
    //  <VKPreis></VKPreis>

    public class AI_HisArtikelPreisgruppe
    {
        /// <summary>
        /// One price group. The ten discount slots below are separate numbered fields rather than
        /// an array, so each slot has its own element names, from RabattArt1 to RabattProz10.
        /// </summary>
        [XmlElement("GruppenNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GruppenNr;
        /// <summary>
        /// VonGrIndex and BisGrIndex are stored as two independent strings, and nothing here checks
        /// that they form a consistent pair.
        /// </summary>
        [XmlElement("VonGrIndex", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string VonGrIndex;
        [XmlElement("BisGrIndex", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string BisGrIndex;
        [XmlElement("EKFremdwaehrung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKFremdwaehrung;
        [XmlElement("Fremdwaehrung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Fremdwaehrung;
        [XmlElement("Waehrung", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Waehrung;
        [XmlElement("EKBrutto", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKBrutto;
        [XmlElement("EKNetto", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKNetto;
        [XmlElement("VKPreis", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string VKPreis;
        //  <RabattArt1></RabattArt1>
        //  <RabattText1></RabattText1>
        //  <RabattProz1></RabattProz1>
        [XmlElement("RabattArt1", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt1;
        [XmlElement("RabattText1", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText1;
        /// <summary>
        /// The percentages are strings, so whatever decimal separator or sign the source used is
        /// carried through unchanged.
        /// </summary>
        [XmlElement("RabattProz1", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz1;
        //  <RabattArt2></RabattArt2>
        //  <RabattText2></RabattText2>
        //  <RabattProz2></RabattProz2>
        [XmlElement("RabattArt2", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt2;
        [XmlElement("RabattText2", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText2;
        [XmlElement("RabattProz2", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz2;
        //  <RabattArt3></RabattArt3>
        //  <RabattText3></RabattText3>
        //  <RabattProz3></RabattProz3>
        [XmlElement("RabattArt3", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt3;
        [XmlElement("RabattText3", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText3;
        [XmlElement("RabattProz3", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz3;
        //  <RabattArt4></RabattArt4>
        //  <RabattText4></RabattText4>
        //  <RabattProz4></RabattProz4>
        [XmlElement("RabattArt4", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt4;
        [XmlElement("RabattText4", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText4;
        [XmlElement("RabattProz4", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz4;
        //  <RabattArt5></RabattArt5>
        //  <RabattText5></RabattText5>
        //  <RabattProz5></RabattProz5>
        [XmlElement("RabattArt5", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt5;
        [XmlElement("RabattText5", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText5;
        [XmlElement("RabattProz5", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz5;
        //  <RabattArt6></RabattArt6>
        //  <RabattText6></RabattText6>
        //  <RabattProz6></RabattProz6>
        [XmlElement("RabattArt6", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt6;
        [XmlElement("RabattText6", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText6;
        [XmlElement("RabattProz6", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz6;
        //  <RabattArt7></RabattArt7>
        //  <RabattText7></RabattText7>
        //  <RabattProz7></RabattProz7>
        [XmlElement("RabattArt7", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt7;
        [XmlElement("RabattText7", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText7;
        [XmlElement("RabattProz7", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz7;
        //  <RabattArt8></RabattArt8>
        //  <RabattText8></RabattText8>
        //  <RabattProz8></RabattProz8>
        [XmlElement("RabattArt8", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt8;
        [XmlElement("RabattText8", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText8;
        [XmlElement("RabattProz8", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz8;
        //  <RabattArt9></RabattArt9>
        //  <RabattText9></RabattText9>
        //  <RabattProz9></RabattProz9>
        [XmlElement("RabattArt9", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt9;
        [XmlElement("RabattText9", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText9;
        [XmlElement("RabattProz9", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz9;
        //  <RabattArt10></RabattArt10>
        //  <RabattText10></RabattText10>
        //  <RabattProz10></RabattProz10>
        [XmlElement("RabattArt10", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattArt10;
        [XmlElement("RabattText10", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattText10;
        /// <summary>
        /// This is the last slot. The slot number is part of each element name, so an eleventh slot
        /// would need three new fields with their own attributes.
        /// </summary>
        [XmlElement("RabattProz10", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string RabattProz10;
    }

    //<Groessengang>
    //  <GrossengangNr></GrossengangNr>
    //  <GrossengangTxt></GrossengangTxt>
    //  <Groesse GrIndex="" EAN=""></Groesse>

    public class AI_HisArtikelGroessengang
    {
        /// <summary>
        /// The element GrossengangNr maps to the field GroessengangNr, and GrossengangTxt maps to
        /// GroessengangTxt. The XML spelling comes from the attribute strings.
        /// </summary>
        [XmlElement("GrossengangNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangNr;
        [XmlElement("GrossengangTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangTxt;
        /// <summary>
        /// The Groesse entries repeat directly inside &lt;Groessengang&gt;, after the two text
        /// elements, because fields are written in declaration order.
        /// </summary>
        [XmlElement("Groesse", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_HisArtikelGroesse[] Groesse;
    }

    /// <summary>
    /// For &lt;Groesse GrIndex="1" EAN="12345"&gt;38&lt;/Groesse&gt;, GrIndex is "1", EAN is
    /// "12345" and Text is "38".
    /// </summary>
    public class AI_HisArtikelGroesse
    {
        /// <summary>
        /// The attribute names are taken from the field names GrIndex and EAN, because no name is
        /// passed to XmlAttribute.
        /// </summary>
        [XmlAttribute]
        public string GrIndex;
        [XmlAttribute]
        public string EAN;
        [XmlText]
        public string Text;
    }


}
