using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace HisCloudLib.MobileApp
{
	/// <summary>
	/// Who the app user is shown as, the ERP version, and which services the user may use.
	/// </summary>
	public class Antwort_Anfrage_APPSTATUS
	{
		public string displayname { get; set; }
		public string erpversion { get; set; }
		public List<Antwort_Anfrage_APPSTATUS_Service> services { get; set; } = new List<Antwort_Anfrage_APPSTATUS_Service>();

		/// <summary>
		/// Adds a service with whether it may be used and the text shown when it may not.
		/// </summary>
		public void addService(string strService, bool bSuccess, string strMessage)
		{
			services.Add(new Antwort_Anfrage_APPSTATUS_Service { service = strService, success = bSuccess, message = strMessage });
		}
	}

	public class Antwort_Anfrage_APPSTATUS_Service
	{
		public string service { get; set; }
		public bool success { get; set; }
		public string message { get; set; }
	}

	/// <summary>
	/// An article with its sizes, prices and stock. The *Specified flags say which of the
	/// optional members are sent (app version 1 gets sizes and the branch/stock tables, later
	/// versions the stock per branch and the related articles).
	/// </summary>
	public class Antwort_Anfrage_ARTIKEL
	{
		public string ArtNr { get; set; }
		public string BildNr { get; set; }
		public string Hersteller { get; set; }
		public string HerstellerArtNr { get; set; }
		public string Bezeichnung { get; set; }
		public int Bestand { get; set; }

		public string[] Groessen { get; set; }
		[JsonIgnore]
		public bool GroessenSpecified { get; set; }

		public Antwort_Anfrage_ARTIKEL_Filiale_Intv[] SVK { get; set; }
		public Antwort_Anfrage_ARTIKEL_Filiale_Intv[] RVK { get; set; }
		public Antwort_Anfrage_ARTIKEL_Filiale_Intv[] UVP { get; set; }

		public int[] Filialen { get; set; }
		[JsonIgnore]
		public bool FilialenSpecified { get; set; }

		public int[][] Filialbestaende { get; set; }
		[JsonIgnore]
		public bool FilialbestaendeSpecified { get; set; }

		public List<Antwort_Anfrage_ARTIKEL_Filialbestand> FilialenBestaende { get; set; } = new List<Antwort_Anfrage_ARTIKEL_Filialbestand>();
		[JsonIgnore]
		public bool FilialenBestaendeSpecified { get; set; }

		public List<Antwort_Anfrage_ARTIKEL_Verwandtschaft> Verwandtschaft { get; set; } = new List<Antwort_Anfrage_ARTIKEL_Verwandtschaft>();
		[JsonIgnore]
		public bool VerwandtschaftSpecified { get; set; }
	}

	/// <summary>
	/// Prices of one branch ("0": the article's own), one JSON object {size: price} per size.
	/// </summary>
	public class Antwort_Anfrage_ARTIKEL_Filiale_Intv
	{
		public string FilNr { get; set; }
		public string FilName { get; set; }
		public string Waehrung { get; set; }
		public List<JObject> Intv { get; set; } = new List<JObject>();

		public Antwort_Anfrage_ARTIKEL_Filiale_Intv(string strFilNr)
		{
			FilNr = strFilNr;
		}
	}

	public class Antwort_Anfrage_ARTIKEL_Filialbestand
	{
		public string FilNr { get; set; }
		public string FilName { get; set; }
		public string FilAdresse { get; set; }
		public string Waehrung { get; set; }
		public int Gesamtbestand { get; set; }
		public List<Antwort_Anfrage_ARTIKEL_Filialbestand_FilialBestandTyp> FilialBestandTyp { get; set; }
	}

	public class Antwort_Anfrage_ARTIKEL_Filialbestand_FilialBestandTyp
	{
		public int GesamtBestTyp { get; set; }
		public List<Antwort_Anfrage_ARTIKEL_Filialbestand_GroessenBestand> GroessenBestaende { get; set; } = new List<Antwort_Anfrage_ARTIKEL_Filialbestand_GroessenBestand>();
	}

	public class Antwort_Anfrage_ARTIKEL_Filialbestand_GroessenBestand
	{
		public int GGIndex { get; set; }
		public string Groesse { get; set; }
		public int Bestand { get; set; }
		public double Preis { get; set; }
	}

	/// <summary>
	/// Related articles of one kind (predecessor, successor, model family).
	/// </summary>
	public class Antwort_Anfrage_ARTIKEL_Verwandtschaft
	{
		public string VerwBezeichnung { get; set; }
		public List<Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt> Produkte { get; set; } = new List<Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt>();
	}

	public class Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt
	{
		public string ArtNr { get; set; }
		public string Hersteller { get; set; }
		public string HerstArtNr { get; set; }
		public string Bezeichnung { get; set; }
		public string Bild { get; set; }
	}

	/// <summary>
	/// The article's picture as Base64 (empty when there is none).
	/// </summary>
	public class Antwort_Anfrage_BILDER
	{
		public string image { get; set; }
	}

	public class Antwort_Anfrage_BILDERUPLOAD
	{
		public List<Antwort_Anfrage_BILDERUPLOAD_Bild> bilder { get; set; } = new List<Antwort_Anfrage_BILDERUPLOAD_Bild>();
	}

	/// <summary>
	/// Whether one uploaded picture was stored, named as it was sent, with the error text.
	/// </summary>
	public class Antwort_Anfrage_BILDERUPLOAD_Bild
	{
		public bool success { get; set; }
		public string nrmodus { get; set; }
		public string nr { get; set; }
		public string dateiname { get; set; }
		public string message { get; set; }

		public Antwort_Anfrage_BILDERUPLOAD_Bild(bool bSuccess, string strNrModus, string strNr, string strDateiname, string strMessage)
		{
			success = bSuccess;
			nrmodus = strNrModus;
			nr = strNr;
			dateiname = strDateiname;
			message = strMessage;
		}
	}

	/// <summary>
	/// Whether the goods movement was booked; it is false only when no line named a known
	/// article.
	/// </summary>
	public class Antwort_Anfrage_WARENVERSCHIEBUNGEN
	{
		public bool success { get; set; } = true;
	}

	/// <summary>
	/// A day's turnover, hour by hour. The turnover pairs are [amount, count] (as text for app
	/// version 1).
	/// </summary>
	public class Antwort_Anfrage_UMSATZ_TAG
	{
		public string Datum { get; set; }
		public string Waehrung { get; set; }
		public List<Antwort_Anfrage_UMSATZ_TAG_Zeitabschnitt> ZeitabschnittUms { get; set; } = new List<Antwort_Anfrage_UMSATZ_TAG_Zeitabschnitt>();
	}

	public class Antwort_Anfrage_UMSATZ_TAG_Zeitabschnitt
	{
		public string Zeitabschnitt { get; set; }
		public object[] RealUms { get; set; } = new object[2];
		public object[] VJUms { get; set; } = new object[2];
	}

	/// <summary>
	/// The last twelve months: the company's turnover per month and, per month, the branches'.
	/// </summary>
	public class Antwort_Anfrage_UMSATZ_JAHR
	{
		public string Waehrung { get; set; }
		public Antwort_Anfrage_UMSATZ_JAHR_Monat_Unternehmen[] Unternehmen { get; set; } = new Antwort_Anfrage_UMSATZ_JAHR_Monat_Unternehmen[12];
		public List<JObject> FilialeUmsatz { get; set; } = new List<JObject>();
	}

	public class Antwort_Anfrage_UMSATZ_JAHR_Monat_Unternehmen
	{
		public string Datum { get; set; }
		public object[] RealUmsatz { get; set; } = new object[2];
		public object[] VJUmsatz { get; set; } = new object[2];
	}

	public class Antwort_Anfrage_UMSATZ_JAHR_Monat_Filiale
	{
		public string Filiale { get; set; }
		public string FilName { get; set; }
		public object[] RealUms { get; set; } = new object[2];
		public object[] VJUms { get; set; } = new object[2];
	}

	/// <summary>
	/// A month's turnover, day by day, with the branches' turnover of each day.
	/// </summary>
	public class Antwort_Anfrage_UMSATZ_MONAT
	{
		public string Waehrung { get; set; }
		public List<Antwort_Anfrage_UMSATZ_MONAT_Datum> Monatsumsatz { get; set; } = new List<Antwort_Anfrage_UMSATZ_MONAT_Datum>();
	}

	public class Antwort_Anfrage_UMSATZ_MONAT_Datum
	{
		public string Datum { get; set; }
		public object[] UnRealUms { get; set; } = new object[2];
		public object[] UnVJUms { get; set; } = new object[2];
		public List<Antwort_Anfrage_UMSATZ_MONAT_Datum_Filiale> FilialeUms { get; set; } = new List<Antwort_Anfrage_UMSATZ_MONAT_Datum_Filiale>();
	}

	public class Antwort_Anfrage_UMSATZ_MONAT_Datum_Filiale
	{
		public string Filiale { get; set; }
		public string FilName { get; set; }
		public object[] RealUms { get; set; } = new object[2];
		public object[] VJUms { get; set; } = new object[2];
	}
}
