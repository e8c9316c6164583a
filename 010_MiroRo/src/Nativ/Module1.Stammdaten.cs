using System;
using System.Collections.Generic;

/// <summary>
/// The cached master-data tables and attribute catalogues and their lookups. The catalogues the
/// code names no table for keep their entries in a table of their own, NUMMER and TEXT first (the
/// layouts are in data/make_data.py).
/// </summary>
internal static unsafe partial class Module1
{
	public static readonly DBSatzListe Firmen = new DBSatzListe("firmen");
	public static readonly DBSatzListe Mandanten = new DBSatzListe("mandant");
	public static readonly DBSatzListe Personal = new DBSatzListe("personal");
	public static readonly DBSatzListe Waehrungen = new DBSatzListe("waehrung");
	public static readonly DBSatzListe Preisaktionen = new DBSatzListe("preisakt");
	public static readonly DBSatzListe Kassen = new DBSatzListe("filstat");
	public static readonly DBSatzListe Lieferanten = new DBSatzListe("lieferer");
	public static readonly DBSatzListe Warengruppen = new DBSatzListe("wargrp");
	public static readonly DBSatzListe Zielgruppen = new DBSatzListe("zielgrp");
	public static readonly DBSatzListe Saisons = new DBSatzListe("saisons");
	public static readonly DBSatzListe Farben = new DBSatzListe("farben");
	public static readonly DBSatzListe Formen = new DBSatzListe("formen");
	public static readonly DBSatzListe Weiten = new DBSatzListe("weiten");
	public static readonly DBSatzListe Materialien = new DBSatzListe("material");
	public static readonly DBSatzListe Signale = new DBSatzListe("signale");
	public static readonly DBSatzListe Preisklassen = new DBSatzListe("preiskl");
	public static readonly DBSatzListe EtikettArten = new DBSatzListe("etikart");
	public static readonly DBSatzListe Fedas = new DBSatzListe("fedas");
	public static readonly DBSatzListe EckVK = new DBSatzListe("eckvk");
	public static readonly DBSatzListe Herkuenfte = new DBSatzListe("herkunft");
	public static readonly DBSatzListe ILNImporte = new DBSatzListe("ilnimprt");
	public static readonly DBSatzListe Laender = new DBSatzListe("laender");
	public static readonly DBSatzListe Anreden = new DBSatzListe("anrede");
	public static readonly DBSatzListe Rechtsformen = new DBSatzListe("rechtsfo");

	private static void VerwirfStammdaten()
	{
		foreach (DBSatzListe l in new[] { Firmen, Mandanten, Personal, Waehrungen, Preisaktionen, Kassen, Lieferanten, Warengruppen, Zielgruppen,
			Saisons, Farben, Formen, Weiten, Materialien, Signale, Preisklassen, EtikettArten, Fedas, EckVK, Herkuenfte, ILNImporte, Laender, Anreden, Rechtsformen })
			l.Verwirf();
	}

	/// <summary>
	/// The records of a catalogue in ascending order of a number field.
	/// </summary>
	public static List<DBSatz> NachNummer(DBSatzListe liste, string strFeld, bool bRefresh)
	{
		List<DBSatz> l = new List<DBSatz>(liste.Saetze(bRefresh));
		l.Sort((x, y) => DBSatz.VergleicheNr(x, y, strFeld));
		return l;
	}

	/// <summary>
	/// The lNo-th record (from 1) of a catalogue in ascending order of NUMMER: colours, forms,
	/// materials and widths are fetched by position, one above the number an article stores, and
	/// the callers keep the record's own getNr().
	/// </summary>
	public static DBSatz Position(void* pColl, int lNo, bool bRefresh)
	{
		List<DBSatz> l = NachNummer(Nativ.Objekt<DBSatzListe>(pColl), "nummer", bRefresh);
		return lNo >= 1 && lNo <= l.Count ? l[lNo - 1] : null;
	}

	public static void* SaisonsColl() => Nativ.Zeiger<jj>(Saisons);
	public static CAI_Saison* esk(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Saison>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("nummer", lNo, bRefresh));
	public static void* MaterialColl() => Nativ.Zeiger<jj>(Materialien);
	public static CAI_Material* eki(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Material>(Position(pColl, lNo, bRefresh));
	public static void* PreisklassenColl() => Nativ.Zeiger<jj>(Preisklassen);
	public static CAI_Preisklasse* eno(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Preisklasse>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("nummer", lNo, bRefresh));
	public static void* WeitenColl() => Nativ.Zeiger<jj>(Weiten);
	public static CAI_Weite* ewe(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Weite>(Position(pColl, lNo, bRefresh));
	public static void* FarbenColl() => Nativ.Zeiger<jj>(Farben);
	public static CAI_Farbe* dxw(jj* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Farbe>(Position(pColl, lNo, bRefresh));
	public static void* FormenColl() => Nativ.Zeiger<FormCollection>(Formen);
	public static CAI_Form* ebf(FormCollection* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Form>(Position(pColl, lNo, bRefresh));
	public static void* EtikettArtColl() => Nativ.Zeiger<jw>(EtikettArten);
	public static CAI_EtikettArt* dvd(jw* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_EtikettArt>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("nummer", lNo, bRefresh));
	public static void* LiefColl() => Nativ.Zeiger<jj>(Lieferanten);

	/// <summary>
	/// Makes the caller's supplier object hold the supplier table's record number lSatz; false
	/// when there is no such record (or it is deleted).
	/// </summary>
	public static bool LoadRecord(void* pColl, int lSatz, CAI_Lieferant* pLief)
	{
		DBSatz quelle = Nativ.Objekt<DBSatzListe>(pColl).Suche(s => s.SatzNr == lSatz, false);
		DBSatz ziel = Nativ.Objekt<DBSatz>(pLief);
		if (quelle == null || ziel == null)
			return false;
		ziel.SatzNr = lSatz;
		ziel.Aktualisiere();
		return true;
	}

	/// <summary>
	/// The width of the FEDAS number: its four levels (KAT, ERLEB, WHG, WARGRP) together.
	/// </summary>
	public static int irs()
	{
		int iLen = 0;
		foreach (string strFeld in new[] { "kat", "erleb", "whg", "wargrp" })
			iLen += TaldeVik.DBCode.DBGetFeldLen("fedas", strFeld);
		return iLen;
	}

	/// <summary>
	/// The text of a legal form (table RECHTSFO: NUMMER, TEXT); empty when it has none.
	/// </summary>
	public static NativeChar* gza(int iRechtsForm)
	{
		DBSatz satz = Rechtsformen.SucheNr("nummer", iRechtsForm, false);
		return (NativeChar*)Nativ.Text(satz == null ? "" : satz.GetTrim("text", false));
	}
}
