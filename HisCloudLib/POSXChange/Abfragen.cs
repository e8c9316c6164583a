using System.Collections.Generic;
using System.Runtime.Serialization;

namespace HisCloudLib.POSXChange
{
	/// <summary>
	/// A till asks for an article's stock in the given branches (none: all branches).
	/// </summary>
	[DataContract]
	public class Abfrage_Bestand
	{
		[DataMember] public string IArtNr { get; set; }
		[DataMember] public List<string> Filialen { get; set; }
	}

	[DataContract]
	public class Antwort_Abfrage_Bestand
	{
		[DataMember] public string IArtNr { get; set; }
		[DataMember] public List<FilialBestand> FilialBestaende { get; set; } = new List<FilialBestand>();
		[DataMember] public int errorcode { get; set; }
		[DataMember] public bool resend { get; set; }
	}

	/// <summary>
	/// The stock of one branch, size by size (sizes with no stock are left out).
	/// </summary>
	[DataContract]
	public class FilialBestand
	{
		[DataMember] public string Filiale { get; set; }
		[DataMember] public List<GroesseMenge> GroesseMengen { get; set; }

		public FilialBestand(string strFiliale, List<GroesseMenge> listGroesseMengen)
		{
			Filiale = strFiliale;
			GroesseMengen = listGroesseMengen;
		}
	}

	[DataContract]
	public class GroesseMenge
	{
		[DataMember] public int Groesse { get; set; }
		[DataMember] public int Menge { get; set; }

		public GroesseMenge(int iGroesse, int iMenge)
		{
			Groesse = iGroesse;
			Menge = iMenge;
		}
	}

	/// <summary>
	/// A named query parameter; its value is sent as text, Datentyp says which type it holds
	/// (an Enums.Abfrage_Parameter_Wert_Datentyp).
	/// </summary>
	[DataContract]
	public class Abfrage_Parameter
	{
		[DataMember] public string Name { get; set; }
		[DataMember] public int Datentyp { get; set; }
		[DataMember] public string Wert { get; set; }
	}

	/// <summary>
	/// A till asks for the bookings of one voucher (number and issuing till) that it has not
	/// booked yet: KassenVerbuchungsstand holds, per till, the last receipt it has booked.
	/// Parameters: "Kasse" (string, the asking till) and "MitAbfrageKasse" (bool).
	/// </summary>
	[DataContract]
	public class Abfrage_GutscheinBuchungen
	{
		[DataMember] public string GutscheinNummer { get; set; }
		[DataMember] public string GutscheinKasse { get; set; }
		[DataMember] public List<KasseVerbuchungsstand> KassenVerbuchungsstand { get; set; }
		[DataMember] public List<Abfrage_Parameter> AbfrageParameter { get; set; }

		private Abfrage_Parameter findeAbfrageParameter(string strName)
		{
			if (AbfrageParameter != null)
			{
				foreach (Abfrage_Parameter oParameter in AbfrageParameter)
				{
					if (oParameter != null && oParameter.Name == strName)
					{
						return oParameter;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// The type of the named parameter; false, with iDatentyp unchanged, when it is missing.
		/// </summary>
		public bool getAbfrageParameter_Datatyp(string strName, ref int iDatentyp)
		{
			Abfrage_Parameter oParameter = findeAbfrageParameter(strName);
			if (oParameter == null)
			{
				return false;
			}
			iDatentyp = oParameter.Datentyp;
			return true;
		}

		public bool getAbfrageParameter_WertString(string strName, ref string strWert)
		{
			Abfrage_Parameter oParameter = findeAbfrageParameter(strName);
			if (oParameter == null)
			{
				return false;
			}
			strWert = oParameter.Wert ?? "";
			return true;
		}

		public bool getAbfrageParameter_WertBool(string strName, ref bool bWert)
		{
			Abfrage_Parameter oParameter = findeAbfrageParameter(strName);
			bool b;
			if (oParameter == null || !bool.TryParse(oParameter.Wert, out b))
			{
				return false;
			}
			bWert = b;
			return true;
		}
	}

	[DataContract]
	public class KasseVerbuchungsstand
	{
		[DataMember] public string Kasse { get; set; }
		[DataMember] public int BelegB_Verbucht { get; set; }
	}

	[DataContract]
	public class Antwort_Abfrage_GutscheinBuchungen
	{
		[DataMember] public string GutscheinNummer { get; set; }
		[DataMember] public string GutscheinKasse { get; set; }
		[DataMember] public List<GutscheinBuchung> GutscheinBuchungen { get; set; } = new List<GutscheinBuchung>();
		[DataMember] public int errorcode { get; set; }
		[DataMember] public bool resend { get; set; }
	}

	/// <summary>
	/// One booking of a voucher (a GUTSTEMP record); Datum is dd.MM.yyyy.
	/// </summary>
	[DataContract]
	public class GutscheinBuchung
	{
		[DataMember] public string GutscheinNummer { get; set; }
		[DataMember] public string GutscheinKasse { get; set; }
		[DataMember] public string Kasse { get; set; }
		[DataMember] public string Filiale { get; set; }
		[DataMember] public int BelegNr { get; set; }
		[DataMember] public int Pos { get; set; }
		[DataMember] public int BewegungArt { get; set; }
		[DataMember] public double Betrag { get; set; }
		[DataMember] public string Waehrung { get; set; }
		[DataMember] public string Datum { get; set; }
		[DataMember] public string Zeit { get; set; }

		public GutscheinBuchung(string strGutscheinNummer, string strGutscheinKasse, string strKasse, string strFiliale, int iBelegNr, int iPos,
			int iBewegungArt, double dBetrag, string strWaehrung, string strDatum, string strZeit)
		{
			GutscheinNummer = strGutscheinNummer;
			GutscheinKasse = strGutscheinKasse;
			Kasse = strKasse;
			Filiale = strFiliale;
			BelegNr = iBelegNr;
			Pos = iPos;
			BewegungArt = iBewegungArt;
			Betrag = dBetrag;
			Waehrung = strWaehrung;
			Datum = strDatum;
			Zeit = strZeit;
		}
	}
}
