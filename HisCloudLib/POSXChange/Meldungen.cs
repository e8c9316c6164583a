using System.Runtime.Serialization;

namespace HisCloudLib.POSXChange
{
	/// <summary>
	/// One sales position of a till (for VERKTEMP), from the message file Dateiname. Numbers
	/// come as text; Datum is dd.MM.yyyy. A receipt number in StornoBelegNr cancels that receipt.
	/// </summary>
	[DataContract]
	public class Meldung_VerkTemp
	{
		[DataMember] public string Dateiname { get; set; }
		[DataMember] public string Kasse { get; set; }
		[DataMember] public string Filiale { get; set; }
		[DataMember] public string Art { get; set; }
		[DataMember] public string BelegNr { get; set; }
		[DataMember] public string Pos { get; set; }
		[DataMember] public string StornoBelegNr { get; set; }
		[DataMember] public string AuswahlNr { get; set; }
		[DataMember] public string AuswahlPos { get; set; }
		[DataMember] public string Datum { get; set; }
		[DataMember] public string Zeit { get; set; }
		[DataMember] public string IArtNr { get; set; }
		[DataMember] public string Groesse { get; set; }
		[DataMember] public int Menge { get; set; }
		[DataMember] public double Preis { get; set; }
		[DataMember] public string Waehrung { get; set; }
		[DataMember] public int PersNr { get; set; }
		[DataMember] public int KundeNr { get; set; }
		[DataMember] public int RedGrundPos { get; set; }
		[DataMember] public int RedGrundVorgang { get; set; }
	}

	/// <summary>
	/// One voucher booking of a till (for GUTSTEMP). Datum, GueltigAb and GueltigBis are
	/// dd.MM.yyyy (the validity dates may be empty); the flags are "1"/"0" as in the voucher
	/// table.
	/// </summary>
	[DataContract]
	public class Meldung_GutsTemp
	{
		[DataMember] public string Dateiname { get; set; }
		[DataMember] public string Kasse { get; set; }
		[DataMember] public string Filiale { get; set; }
		[DataMember] public string BelegNr { get; set; }
		[DataMember] public string Pos { get; set; }
		[DataMember] public string StornoBelegNr { get; set; }
		[DataMember] public string GutscheinNummer { get; set; }
		[DataMember] public string GutscheinKasse { get; set; }
		[DataMember] public int GutscheinArt { get; set; }
		[DataMember] public int BewegungArt { get; set; }
		[DataMember] public double Betrag { get; set; }
		[DataMember] public string Waehrung { get; set; }
		[DataMember] public string Datum { get; set; }
		[DataMember] public string Zeit { get; set; }
		[DataMember] public string PersNr { get; set; }
		[DataMember] public int KundeNr { get; set; }
		[DataMember] public string NummerExtern { get; set; }
		[DataMember] public string Barauszahlbar { get; set; }
		[DataMember] public string Teileinloesbar { get; set; }
		[DataMember] public string Aufladbar { get; set; }
		[DataMember] public string GueltigAb { get; set; }
		[DataMember] public string GueltigBis { get; set; }
		[DataMember] public int MwStCode { get; set; }
		[DataMember] public double MwSt { get; set; }
	}

	/// <summary>
	/// One goods receipt line of a till (for WE_TEMP); Datum is yyyyMMdd.
	/// </summary>
	[DataContract]
	public class Meldung_WETemp
	{
		[DataMember] public string Dateiname { get; set; }
		[DataMember] public string Kasse { get; set; }
		[DataMember] public string Filiale { get; set; }
		[DataMember] public string WENummer { get; set; }
		[DataMember] public string Datum { get; set; }
		[DataMember] public string Zeit { get; set; }
		[DataMember] public string IArtNr { get; set; }
		[DataMember] public string Groesse { get; set; }
		[DataMember] public int Menge { get; set; }
		[DataMember] public int PersNr { get; set; }
		[DataMember] public bool Storno { get; set; }
	}

	/// <summary>
	/// One goods movement line of a till (for WV_TEMP); VorgangTyp is WVV, WVA, BAU or BEI.
	/// </summary>
	[DataContract]
	public class Meldung_WVTemp
	{
		[DataMember] public string Dateiname { get; set; }
		[DataMember] public string Kasse { get; set; }
		[DataMember] public string VorgangTyp { get; set; }
		[DataMember] public string Filiale { get; set; }
		[DataMember] public string VonFiliale { get; set; }
		[DataMember] public string AnFiliale { get; set; }
		[DataMember] public string WVNummer { get; set; }
		[DataMember] public string Art { get; set; }
		[DataMember] public string VerschiebeNr { get; set; }
		[DataMember] public string ErfassungDatum { get; set; }
		[DataMember] public string ErfassungZeit { get; set; }
		[DataMember] public string IArtNr { get; set; }
		[DataMember] public string Groesse { get; set; }
		[DataMember] public int Menge { get; set; }
		[DataMember] public int PersNr { get; set; }
		[DataMember] public bool Storno { get; set; }
	}

	/// <summary>
	/// The answer to a message, under its file name: the Errorcode (as int) and whether the till
	/// should send the message again.
	/// </summary>
	[DataContract]
	public class Antwort_Meldung
	{
		[DataMember] public string Dateiname { get; set; }
		[DataMember] public int errorcode { get; set; }
		[DataMember] public bool resend { get; set; }
	}
}
