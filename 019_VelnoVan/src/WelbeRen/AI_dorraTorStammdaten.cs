/*
 * Defines XmlSerializer mappings for master-data lists: product groups, colours, materials,
 * categories, size ranges, manufacturers and image categories. Each list class holds an array
 * marked with XmlElement, which serializes as repeated sibling elements with no extra wrapper.
 * Most item classes pair a number with language texts of the shared
 * AI_dorraTorStammdatenSprachTexte type. Element and attribute names come from the attribute
 * arguments or, where none is given, from the field name, so the XML shape changes when those
 * strings or unnamed fields change.
 */
using System.Xml.Serialization;
using System.Xml.Schema;

namespace WelbeRen
{
    #region Warengruppe
    public class AI_dorraTorStammdatenWarengruppe
    {
        /// <summary>
        /// The element is written as WarengruppeNr while the field is named WarengruppenNr;
        /// IsNullable makes a null value appear as an empty element with xsi:nil="true" instead of
        /// being left out.
        /// </summary>
        [XmlElement("WarengruppeNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string WarengruppenNr;
        [XmlElement("WarengruppeTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenSprachTexte[] Sprache;
    }
    /// <summary>
    /// Serializes as its enclosing element, with a Sprache attribute and the text as content, for
    /// example &lt;FarbeTxt Sprache="x"&gt;y&lt;/FarbeTxt&gt;.
    /// </summary>
    public class AI_dorraTorStammdatenSprachTexte
    {
        [XmlAttribute]
        public string Sprache;
        [XmlText]
        public string Text;
    }
    #endregion

    #region Farben
    public class AI_dorraTorStammdatenFarben
    {
        [XmlElement("Farbe", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenFarbe[] Farbe;
    }
    public class AI_dorraTorStammdatenFarbe
    {
        [XmlElement("FarbeNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FarbNr;

        [XmlElement("FarbeTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenSprachTexte[] Sprache;
    }
    #endregion

    #region Materialien
    public class AI_dorraTorStammdatenMaterialien
    {
        [XmlElement("Material", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenMaterial[] Material;
    }
    public class AI_dorraTorStammdatenMaterial
    {
        [XmlElement("MaterialNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MaterialNr;

        [XmlElement("MaterialTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenSprachTexte[] Sprache;
    }
    #endregion

    #region Kategorien
    public class AI_dorraTorStammdatenKategorien
    {
        [XmlElement("Kategorie", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenKategorie[] Kategorie;
    }
    public class AI_dorraTorStammdatenKategorie
    {
        [XmlElement("KategorieNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string KategorieNr;

        [XmlElement("KategorieTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenSprachTexte[] Sprache;
    }
    #endregion

    #region Grössengänge
    public class AI_dorraTorStammdatenGrossengaenge
    {
        [XmlElement("Groessengang", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenGroessengang[] Groessengang;
    }
    public class AI_dorraTorStammdatenGroessengang
    {
        /// <summary>
        /// The element names are spelled Grossengang, unlike the field and class names, so
        /// consumers must read GrossengangNr and GrossengangTxt.
        /// </summary>
        [XmlElement("GrossengangNr", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangNr;

        
        [XmlElement("GrossengangTxt", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangTxt;

        /// <summary>
        /// Unlike the flat arrays elsewhere, sizes sit inside one Groessen element that wraps the
        /// repeated Groesse elements.
        /// </summary>
        [XmlElement("Groessen", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenGroessen Groessen;
    }
    public class AI_dorraTorStammdatenGroessen
    {
        [XmlElement("Groesse", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenGroesse[] Groesse;
    }
    /// <summary>
    /// Carries the index and both print texts as attributes and its own text as element content.
    /// </summary>
    public class AI_dorraTorStammdatenGroesse
    {
        [XmlAttribute]
        public string GrIndex;

        [XmlAttribute]
        public string Drucktext;

        [XmlAttribute]
        public string GesamtGGText;

        [XmlText]
        public string Text;
    }
    #endregion

    #region Hersteller
    public class AI_dorraTorStammdatenHersteller
    {
        [XmlElement("HerstellerItem", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenHerstellerItem[] HerstellerItem;
    }
    /// <summary>
    /// Manufacturer and image category items put their number in an attribute and their text in
    /// element content, unlike colours or materials, which use child elements and language texts.
    /// </summary>
    public class AI_dorraTorStammdatenHerstellerItem
    {
        [XmlAttribute]
        public string HerstellerNr;
        
        [XmlText]
        public string Text;
    }
    #endregion
    #region Bildkategorien
    public class AI_dorraTorStammdatenBildkategorien
    {
        [XmlElement("Bildkategorie", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenBildkategorie[] Bildkategorie;
    }
    public class AI_dorraTorStammdatenBildkategorie
    {
        [XmlAttribute]
        public string BildkategorieNr;

        [XmlText]
        public string Text;
    }
    #endregion
}
