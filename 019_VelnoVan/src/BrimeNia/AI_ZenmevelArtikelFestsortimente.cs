/*
 * XmlSerializer shapes for fixed assortments: each Festsortiment element carries a number, a text
 * and repeated Sortiment entries that pair a GrIndex attribute with a quantity.
 */
namespace BrimeNia
{
    using System.Xml.Serialization;

    public class AI_ZenmevelArtikelFestsortimente
    {

        [System.Xml.Serialization.XmlElementAttribute("Festsortiment", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelFestsortiment[] Festsortiment;
    }

    public class AI_ZenmevelArtikelFestsortiment
    {

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FestsortimentsNr;

        /// <summary>
        /// The element name given in the attribute decides the XML tag, not the field name, so
        /// renaming the field leaves the format unchanged.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("FestsortimentsTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FestsorimentsTxt;

        [System.Xml.Serialization.XmlElementAttribute("Sortiment", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelFestsorimentMenge[] Menge;
    }

    public class AI_ZenmevelArtikelFestsorimentMenge
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        /// <summary>
        /// This is kept as a string, so the quantity text is read without any numeric check, unlike
        /// the unsigned count in a stock entry.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Menge;
    }


}
