/*
 * Holds one natural person's general details (tax ID, salutation code, names, birth date,
 * salutation text) for XML and JSON serialization, and formats them as text. Every string setter
 * trims its input. The Namenszusatz setter keeps NamenszusatzSpecified in step, so the suffix is
 * written only when it is non-empty. HIS_FelderSpecified alone decides, through
 * HIS_AnredeTextSpecified, whether HIS_AnredeText goes into the XML.
 */
using Newtonsoft.Json;
using System;
using System.Xml.Serialization;

namespace MiroRo.ELSTER
{
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
    public class Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson
    {
        private int anredeField;
        private bool namenszusatzSpecifiedField;
        /// <summary>
        /// Backs both HIS_FelderSpecified and HIS_AnredeTextSpecified, so setting the first also
        /// switches the second.
        /// </summary>
        private bool HIS_FelderSpecifiedField;

        public string IdNr
        {
            get
            {
                return this.idNrField;
            }
            set
            {
                // Trim runs on the incoming value, so assigning null throws a
                // NullReferenceException; the same holds for every string setter here.
                this.idNrField = value.Trim();
            }
        }

        public int Anrede
        {
            get
            {
                return this.anredeField;
            }
            set
            {
                this.anredeField = value;
            }
        }

        public string Name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value.Trim(); ;
            }
        }

        public string Vorname
        {
            get
            {
                return this.vornameField;
            }
            set
            {
                this.vornameField = value.Trim();
            }
        }

        public string Namenszusatz
        {
            get
            {
                return this.namenszusatzField;
            }
            set
            {
                this.namenszusatzField = value.Trim();
                // Derived from the trimmed text: assigning "  " stores "" and sets the flag false,
                // so XmlSerializer's Specified convention omits the element.
                NamenszusatzSpecified = (this.namenszusatzField != null && this.namenszusatzField != string.Empty);
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnore]
        public bool NamenszusatzSpecified
        {
            get
            {
                return this.namenszusatzSpecifiedField;
            }
            set
            {
                this.namenszusatzSpecifiedField = value;
            }
        }

        public string Geburtsdatum
        {
            get
            {
                return this.geburtsdatumField;
            }
            set
            {
                this.geburtsdatumField = value.Trim();
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnore]
        public bool HIS_FelderSpecified
        {
            get
            {
                return this.HIS_FelderSpecifiedField;
            }
            set
            {
                this.HIS_FelderSpecifiedField = value;
            }
        }

        public string HIS_AnredeText
        {
            get
            {
                return this.HIS_AnredeTextField;
            }
            set
            {
                this.HIS_AnredeTextField = value.Trim();
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnore]
        public bool HIS_AnredeTextSpecified
        {
            get
            {
                // Has no field or setter of its own, so the salutation text reaches the XML only
                // after HIS_FelderSpecified is set true.
                return this.HIS_FelderSpecifiedField;
            }
        }

        public Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson DeepCopy()
        {
            // A memberwise clone is enough because every field is a string, int or bool, and
            // strings are immutable.
            return (Aufzeichnung146aAufzeichnung146aAllgAngabenNatuerlichePerson)this.MemberwiseClone();
        }

        public string getInfoText()
        {
            String b = "";

            b += "Anrede: " + this.HIS_AnredeText + " / Vorname: " + this.Vorname + "\r\n";
            b += "Name: " + this.Name;
            // Tests the flag rather than the text, so it follows the last non-empty assignment or
            // a direct set of the flag.
            if (NamenszusatzSpecified)
            {
                b += " / Namenszusatz: " + this.Namenszusatz;
            }
            b += "\r\n";
            b += "IdNr: " + this.IdNr + " / Geburtsdatum: " + this.Geburtsdatum + "\r\n";

            return b;
        }

        public string getInfoText1Zeile()
        {
            // Example: "Frau", "Anna", "Muster", empty Namenszusatz and "01.01.1980" give "Frau
            // Anna Muster  (01.01.1980)", with two spaces before the parenthesis.
            return this.HIS_AnredeText
                            + " "
                            + this.Vorname
                            + " "
                            + this.Name
                            + " "
                            + (this.Namenszusatz != string.Empty ? this.Namenszusatz + " " : "")
                            + " (" + this.Geburtsdatum + ")";
        }
        /// <summary>
        /// Starting as "" keeps getters and both text builders from returning or concatenating null
        /// before any setter runs.
        /// </summary>
        private string idNrField = "";
        private string nameField = "";
        private string vornameField = "";
        private string namenszusatzField = "";
        private string geburtsdatumField = "";
        private string HIS_AnredeTextField = "";
    }
}
