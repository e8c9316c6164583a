/*
 * Describes one article record for XmlSerializer. It covers manufacturer and supplier identifiers,
 * article numbers, and group, colour, material, width, form, season, label and signal codes, plus
 * a nested list of sales prices per size. The constructor presets most strings to empty and
 * creates the price container, so a fresh instance writes those fields as empty elements and
 * writes a VKPreise element. XmlSerializer calls that constructor before reading, so elements
 * missing from the input leave the preset values in place. Each price entry keeps its data in
 * attributes and its main price in the element text.
 */
namespace BrimeNia
{
    using System.Xml.Serialization;

    public class SyroTix
    {
        #region Felder, Eigenschaften

        /// <summary>
        /// With IsNullable true, a null string is written as an empty element with xsi:nil rather
        /// than left out, so null and empty strings differ in the output.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerHDSNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerILN;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerName;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantHDSNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantILN;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantName;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string IArtNr;

        /// <summary>
        /// The constructor does not preset Artikelnummer, so it stays null until assigned and is
        /// written with xsi:nil, unlike IArtNr, which is written as an empty element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Artikelnummer;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Bild;

        /// <summary>
        /// The tag is FabrikartikelNr with a lower-case a; XML names are case-sensitive, so input
        /// using FabrikArtikelNr would not fill this field.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("FabrikartikelNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FabrikArtikelNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Fabrikbezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WarengruppenNr;

        /// <summary>
        /// The constructor leaves WarengruppenText null, and likewise the Text fields for colour,
        /// material, width and form, while their Nr and Bezeichnung siblings start empty.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WarengruppenText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EASWarengruppenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbBezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialBezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WeiteBezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FormNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FormText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FormBezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SaisonText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AbwEtiNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AbwEtiText;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string KatalogNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zusatztext;

        /// <summary>
        /// The constructor presets none of the four signal codes or their texts, so they stay null
        /// and are written as nil elements until assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal1;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal1Text;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal2;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal2Text;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal3;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal3Text;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal4;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Signal4Text;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Artikelart;

        /// <summary>
        /// This is preset to a new instance, so it is non-null unless assigned null or read from a
        /// nil element; the instance's VKPreis array starts null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelVKPreise VKPreise;
        #endregion Felder, Eigenschaften


        #region Konstruktoren, Destruktoren
        /// <summary>
        /// Strings are set to empty rather than left null so they are written as plain empty
        /// elements; a new string field needs an assignment here if it should start empty instead
        /// of null.
        /// </summary>
        public SyroTix()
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
            // Creating the container here means a VKPreise element is written even when no prices
            // have been added.
            VKPreise = new AI_ZenmevelArtikelVKPreise();
        }
        #endregion Konstruktoren, Destruktoren
    }

    /// <summary>
    /// This wrapper lists the price entries as repeated VKPreis child elements directly under
    /// VKPreise.
    /// </summary>
    public class AI_ZenmevelArtikelVKPreise
    {
        #region Felder, Eigenschaften

        /// <summary>
        /// A null array writes no VKPreis children; deserialization builds the array from each
        /// VKPreis element in document order.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("VKPreis", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelVKPreis[] VKPreis;

        #endregion //Felder, Eigenschaften

        #region Konstruktoren, Destruktoren
        /// <summary>
        /// This leaves VKPreis null, so callers that add prices must create the array first.
        /// </summary>
        public AI_ZenmevelArtikelVKPreise()
        {
        }
        #endregion //Konstruktoren, Destruktoren
    }

    /// <summary>
    /// One sales price line: the identifiers, the currency and three further values VK1Preis to
    /// VK3Preis sit in attributes, and the main price is in the element text.
    /// </summary>
    public class AI_ZenmevelArtikelVKPreis
    {
        #region Felder, Eigenschaften

        /// <summary>
        /// Attributes cannot carry nil, so a null value in any of these fields is simply omitted
        /// from the element, while an empty string writes an empty attribute.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Groesse;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string EAN;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Barcode;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Waehrung;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK1Preis;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK2Preis;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK3Preis;

        /// <summary>
        /// This is held as a string and written as the element's text, so its format is kept
        /// exactly as given.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string VKPreis;
        #endregion //Felder, Eigenschaften
    }
}
