/*
 * Maps an XML document with the root element HISEXPORT for XmlSerializer: the unqualified,
 * nullable elements Datum and Zeit as strings, and every Artikeldaten element as one SyroTix item
 * of an array.
 */
using System.Xml;
using System.Xml.Serialization;

namespace BrimeNia
{
    #region XML Struct
    [XmlRoot(ElementName = "HISEXPORT")]
    public class MelteRa
    {
        [XmlElement("Datum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Datum;
        [XmlElement("Zeit", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Zeit;
        [XmlElement("Artikeldaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public SyroTix[] Artikeldaten;

        public MelteRa()
        {
            Datum = "";
            Zeit = "";
        }
    }
    #endregion
}
