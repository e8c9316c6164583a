/*
 * Holds the general-information part of a 146a record as XML-serializable classes: a legal-entity
 * block with company name and legal form, and an address block that holds an optional domestic and
 * an optional foreign address. Every string property trims its input in the setter, and each
 * boolean ending in Specified follows the XmlSerializer pattern that decides whether the matching
 * element is written. DeepCopy on the address block copies both child addresses, so a copy can be
 * edited without touching the original. The getInfoText methods build CRLF-separated preview text,
 * and the address block passes its natural-person flag down to whichever child addresses exist.
 */
using System.Xml.Serialization;

namespace MiroRo.ELSTER
{
	/// <summary>
	/// Company name and numeric legal form of a non-natural person, plus a legal-form text that is
	/// only serialized when HIS_FelderSpecified is set.
	/// </summary>
	[XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
	public class Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson
	{
		private int rechtsformField;

		/// <summary>
		/// Backs both HIS_FelderSpecified and the read-only HIS_RechtsformTextSpecified, so setting
		/// HIS_FelderSpecified to true is the only way to make XmlSerializer emit
		/// HIS_RechtsformText. It defaults to false, so the text is left out of the XML.
		/// </summary>
		private bool HIS_FelderSpecifiedField = false;

		private string firmennameField = "";

		private string HIS_RechtsformTextField = "";

		public string Firmenname
		{
			get
			{
				return firmennameField;
			}
			set
			{
				// The string fields start as "" and the setters call Trim on the value, so a null
				// value throws instead of being stored, and the getters never return null.
				firmennameField = value.Trim();
			}
		}

		public int Rechtsform
		{
			get
			{
				return rechtsformField;
			}
			set
			{
				rechtsformField = value;
			}
		}

		[Newtonsoft.Json.JsonIgnore]
		[XmlIgnore]
		public bool HIS_FelderSpecified
		{
			get
			{
				return HIS_FelderSpecifiedField;
			}
			set
			{
				HIS_FelderSpecifiedField = value;
			}
		}

		public string HIS_RechtsformText
		{
			get
			{
				return HIS_RechtsformTextField;
			}
			set
			{
				HIS_RechtsformTextField = value.Trim();
			}
		}

		/// <summary>
		/// Read-only, so XmlSerializer can test it but never set it on deserialization; the flag
		/// only changes through HIS_FelderSpecified.
		/// </summary>
		[Newtonsoft.Json.JsonIgnore]
		[XmlIgnore]
		public bool HIS_RechtsformTextSpecified
		{
			get
			{
				return HIS_FelderSpecifiedField;
			}
		}

		public Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson DeepCopy()
		{
			// A shallow clone is enough here because the class holds only an int, a bool and
			// immutable strings.
			return (Aufzeichnung146aAufzeichnung146aAllgAngabenNichtNatuerlichePerson)MemberwiseClone();
		}
		/// <summary>
		/// Enthält alle Felder, die für die PDF-Erzeugung (Vorschau-Ausdruck) wichtig sind
		/// </summary>
		public string getInfoText()
		{
			string sText = "";
			sText += "Firmenname: " + this.Firmenname + "\r\n";
			// For example, Rechtsform 5 with text "X" gives "Rechtsform: 5 - X". If the text is
			// empty the line still ends in " - ".
			sText += "Rechtsform: " + this.Rechtsform.ToString() + " - " + this.HIS_RechtsformText + "\r\n";

			return sText;
		}
	}

	[XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
	public class Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse
	{
		/// <summary>
		/// Either address, both or neither may be set, and null means that address is absent.
		/// </summary>
		private Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl adrInlField;

		private Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl adrAuslField;


		public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl AdrInl
		{
			get
			{
				return this.adrInlField;
			}
			set
			{
				this.adrInlField = value;
			}
		}

		public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl AdrAusl
		{
			get
			{
				return this.adrAuslField;
			}
			set
			{
				this.adrAuslField = value;
			}
		}

		public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse DeepCopy()
		{
			Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse copy = (Aufzeichnung146aAufzeichnung146aAllgAngabenAdresse)MemberwiseClone();
			// Each child address is cloned, so the copy shares no mutable address object with the
			// original.
			copy.adrInlField = this.adrInlField != null ? this.adrInlField.DeepCopy() : null;
			copy.adrAuslField = this.adrAuslField != null ? this.adrAuslField.DeepCopy() : null;

			return copy;
		}

		public string getInfoText( bool bNatuerlichePerson )
		{
			string sText = "";
			// Domestic text comes before foreign text when both are set, and the result is "" when
			// neither is.
			if (this.AdrInl != null) sText += this.AdrInl.getInfoText(bNatuerlichePerson);
			if (this.AdrAusl != null) sText += this.AdrAusl.getInfoText(bNatuerlichePerson);

			return sText;
		}
	}

	[XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
	public class Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl
	{
		/// <summary>
		/// Kept in step with Hausnummernzusatz by its setter, but it can also be set directly and
		/// so drift from the stored value.
		/// </summary>
		private bool hausnummernzusatzSpecifiedField = false;

		private string strasseField = "";

		private string hausnummerField = "";

		private string hausnummernzusatzField = "";

		private string postleitzahlField = "";

		private string ortField = "";

		public string Strasse
		{
			get
			{
				return this.strasseField;
			}
			set
			{
				this.strasseField = value.Trim();
			}
		}

		public string Hausnummer
		{
			get
			{
				return this.hausnummerField;
			}
			set
			{
				this.hausnummerField = value.Trim();
			}
		}

		public string Hausnummernzusatz
		{
			get
			{
				return this.hausnummernzusatzField;
			}
			set
			{
				this.hausnummernzusatzField = value.Trim();
				// The flag is computed from the trimmed value, so "  a " stores "a" and sets the
				// flag to true, while "   " stores "" and sets it to false.
				this.HausnummernzusatzSpecified = (this.hausnummernzusatzField != null && this.hausnummernzusatzField != System.String.Empty );
			}
		}

		[Newtonsoft.Json.JsonIgnore]
		[XmlIgnore]
		public bool HausnummernzusatzSpecified
		{
			get
			{
				return this.hausnummernzusatzSpecifiedField;
			}
			set
			{
				this.hausnummernzusatzSpecifiedField = value;
			}
		}

		public string Postleitzahl
		{
			get
			{
				return this.postleitzahlField;
			}
			set
			{
				this.postleitzahlField = value.Trim();
			}
		}

		public string Ort
		{
			get
			{
				return this.ortField;
			}
			set
			{
				this.ortField = value.Trim();
			}
		}

		public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl DeepCopy()
		{
			return (Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrInl)MemberwiseClone();
		}
		/// <summary>
		/// Enthält alle Felder, die für die PDF-Erzeugung (Vorschau-Ausdruck) wichtig sind
		/// </summary>
		public string getInfoText( bool bNatuerlichePerson )
		{
			string sText = "";
			sText += "Straße: " + this.Strasse + "\r\n";
			sText += "Hausnummer: " + this.Hausnummer;
			// The suffix depends on the flag, not on the text, so a house-number suffix set while
			// the flag was later turned off is not printed.
			if( this.HausnummernzusatzSpecified)
				sText += " / Hausnummernzusatz: " + this.Hausnummernzusatz;
			sText += "\r\n";
			// For a natural person, Postleitzahl "12345" and Ort "Y" give the single line "PLZ:
			// 12345 / Ort: Y". Otherwise the two fields go on separate lines with the full label.
			if( bNatuerlichePerson)
				sText += "PLZ: " + this.Postleitzahl + " / Ort: " + this.Ort + "\r\n";
			else
			{
				sText += "Postleitzahl: " + this.Postleitzahl + "\r\n";
				sText += "Ort: " + this.Ort + "\r\n";
			}

			return sText;
		}
	}

	[XmlType(AnonymousType = true, Namespace = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1")]
	public class Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl
	{
		/// <summary>
		/// Same flag handling as the domestic address: it is set by the Hausnummernzusatz setter
		/// and read by getInfoText and XmlSerializer.
		/// </summary>
		private bool hausnummernzusatzSpecifiedField = false;

		private string strasseField = "";

		private string hausnummerField = "";

		private string hausnummernzusatzField = "";

		private string postleitzahlField = "";

		private string ortField = "";

		private string landField = "";

		public string Strasse
		{
			get
			{
				return this.strasseField;
			}
			set
			{
				this.strasseField = value.Trim();
			}
		}

		public string Hausnummer
		{
			get
			{
				return this.hausnummerField;
			}
			set
			{
				this.hausnummerField = value.Trim();

			}
		}

		public string Hausnummernzusatz
		{
			get
			{
				return this.hausnummernzusatzField;
			}
			set
			{
				this.hausnummernzusatzField = value.Trim();
				// As in the domestic address, a value that is blank after trimming clears the
				// flag, so no suffix element is written.
				this.HausnummernzusatzSpecified = (this.hausnummernzusatzField != null && this.hausnummernzusatzField != System.String.Empty );
			}
		}

		[Newtonsoft.Json.JsonIgnore]
		[XmlIgnore]
		public bool HausnummernzusatzSpecified
		{
			get
			{
				return this.hausnummernzusatzSpecifiedField;
			}
			set
			{
				this.hausnummernzusatzSpecifiedField = value;
			}
		}

		public string Postleitzahl
		{
			get
			{
				return this.postleitzahlField;
			}
			set
			{
				this.postleitzahlField = value.Trim();
			}
		}

		public string Ort
		{
			get
			{
				return this.ortField;
			}
			set
			{
				this.ortField = value.Trim();
			}
		}

		public string Land
		{
			get
			{
				return this.landField;
			}
			set
			{
				this.landField = value.Trim();
			}
		}

		public Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl DeepCopy()
		{
			return (Aufzeichnung146aAufzeichnung146aAllgAngabenAdresseAdrAusl)MemberwiseClone();
		}
		/// <summary>
		/// Enthält alle Felder, die für die PDF-Erzeugung (Vorschau-Ausdruck) wichtig sind
		/// </summary>
		public string getInfoText( bool bNatuerlichePerson )
		{
			string sText = "";
			sText += "Straße: " + this.Strasse + "\r\n";
			sText += "Hausnummer: " + this.Hausnummer;
			if( this.HausnummernzusatzSpecified)
				sText += " / Hausnummernzusatz: " + this.Hausnummernzusatz;
			sText += "\r\n";
			if( bNatuerlichePerson)
				sText += "PLZ: " + this.Postleitzahl + " / Ort: " + this.Ort + "\r\n";
			else
			{
				sText += "Postleitzahl: " + this.Postleitzahl + "\r\n";
				sText += "Ort: " + this.Ort + "\r\n";
			}
			// The country line is appended after either postal-code layout, so it is always the
			// last line of the foreign address text.
			sText += "Land: " + this.Land + "\r\n";

			return sText;
		}
	}
}
