/*
 * XmlSerializer shapes for a stock list: the container holds repeated Bestand elements, and each
 * element is tagged with size attributes.
 */
namespace BrimeNia
{
    using System.Xml.Serialization;

    public class AI_ZenmevelArtikelBestaende
    {

        [System.Xml.Serialization.XmlElementAttribute("Bestand", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_ZenmevelArtikelBestand[] Bestand;
    }

    public class AI_ZenmevelArtikelBestand
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Groesse;

        /// <summary>
        /// The text must parse as an unsigned integer; a negative or non-numeric value makes
        /// deserialization throw.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public uint Menge;
    }


}
