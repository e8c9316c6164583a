/*
 * XmlSerializer shapes for an article's packaging units, price groups and size run. A Groessengang
 * lists Groesse elements that each have a GrIndex attribute; the same attribute name also appears
 * on the stock, assortment and sales price records. A Preisgruppe carries VonGrIndex and
 * BisGrIndex values next to its prices. Every value here, prices included, is held as a string, so
 * no number or currency format is checked or changed when reading or writing.
 */
namespace BrimeNia
{
    using System.Xml.Serialization;

    public class AI_ZenmevelArtikelVPE
    {
        /// <summary>
        /// Because IsNullable is true, each element here is written even when null, as an empty
        /// element marked xsi:nil; a non-null empty string gives a plain empty element instead.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Mindesanzahl;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AnzahlProGroesse;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string AnzahlProSortiment;
    }

    public class AI_ZenmevelArtikelPreisgruppen
    {

        [System.Xml.Serialization.XmlElementAttribute("Preisgruppe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelPreisgruppe[] Preisgruppe;
    }

    public class AI_ZenmevelArtikelPreisgruppe
    {

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GruppenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string VonGrIndex;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string BisGrIndex;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKFremdwaehrung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Fremdwaehrung;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Waehrung;

        /// <summary>
        /// Prices stay strings, so decimal separators and empty values pass through exactly as
        /// received.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKBrutto;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string EKNetto;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string VKPreis;
    }

    public class AI_ZenmevelArtikelGroessengang
    {

        /// <summary>
        /// The XML tags are GrossengangNr and GrossengangTxt, while the fields use the oe spelling;
        /// anything that matches on tag names must use the attribute strings.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("GrossengangNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangNr;

        [System.Xml.Serialization.XmlElementAttribute("GrossengangTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string GroessengangTxt;

        [System.Xml.Serialization.XmlElementAttribute("Groesse", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelGroesse[] Groesse;
    }

    public class AI_ZenmevelArtikelGroesse
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string EAN;

        /// <summary>
        /// This is the Groesse element's text content; GrIndex and EAN are read from its
        /// attributes.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Text;
    }


}
