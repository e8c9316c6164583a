using System;
using MiroRo.DrareFen;
using TaldeVik;

/// <summary>
/// Module1's part of the mail order (AI_VersandBestellung, AI_DrareFen): the order record, its
/// numbers and the shop's number length.
/// </summary>
internal static unsafe partial class Module1
{
	// Mail triggers (VS_MAIL.TRIGGER): invoice printed 1 and delivery note printed 3, as
	// sendMailToCustomer maps them; the others follow in their declaration order.
	public static int bdd => 1;
	public static int bdc => 2;
	public static int bdb => 3;
	public static int bda => 4;
	public static int bcz => 5;
	public static int bcy => 6;

	/// <summary>
	/// AI_DrareFen.LenShopNummer: the length of ISHOP.ISHOPNR.
	/// </summary>
	public static int cxg() => AI_VersandBestellung.FeldLaenge("ISHOP", "ISHOPNR");

	// The lengths of the order, invoice and delivery note numbers: their key fields.
	public static int jvk() => AI_VersandBestellung.FeldLaenge("VSK_BEST", "BESTNR");
	public static int jvj() => AI_VersandBestellung.FeldLaenge("VSK_RECH", "RECHNR");
	public static int jvi() => AI_VersandBestellung.FeldLaenge("VSK_LIEF", "LIEFNR");

	/// <summary>
	/// The shipping cost of a cost code (0 to 4 and the shipping types of VS_ARTEN).
	/// </summary>
	public static double jvl(int iVSKosten) => AI_VersandParam.getVersandartBetrag(iVSKosten);

	// The labels of the free order fields BENUTZ1 to BENUTZ4: [Versand] BezeichnungBenutz1..4 in
	// the application INI, empty when not set.
	public static NativeChar* jvh(bool bRefresh) => (NativeChar*)Nativ.Text(MiroRo.MiroRoNET.GetIniApp("Versand", "BezeichnungBenutz1", ""));
	public static NativeChar* jvf(bool bRefresh) => (NativeChar*)Nativ.Text(MiroRo.MiroRoNET.GetIniApp("Versand", "BezeichnungBenutz2", ""));
	public static NativeChar* jvd(bool bRefresh) => (NativeChar*)Nativ.Text(MiroRo.MiroRoNET.GetIniApp("Versand", "BezeichnungBenutz3", ""));
	public static NativeChar* jvb(bool bRefresh) => (NativeChar*)Nativ.Text(MiroRo.MiroRoNET.GetIniApp("Versand", "BezeichnungBenutz4", ""));

	/// <summary>
	/// The last delivery note number used: the counter VORGANG_VERSANDLIEF.
	/// </summary>
	public static int jqo()
	{
		using (MiroRo.Misc.AI_Zaehler z = new MiroRo.Misc.AI_Zaehler(MiroRo.Misc.AI_Zaehler.ZAEHLER_ID.VORGANG_VERSANDLIEF, false))
			return z.HoleZaehler();
	}
	public static void jqn(int iLastNr)
	{
		using (MiroRo.Misc.AI_Zaehler z = new MiroRo.Misc.AI_Zaehler(MiroRo.Misc.AI_Zaehler.ZAEHLER_ID.VORGANG_VERSANDLIEF, false))
			z.PutZaehler(iLastNr);
	}

	private static DBSatz Kopf(CAI_VersandBestellung* p) => Nativ.Objekt<DBSatz>(p);

	public static bool AI_VersandBestellung_load(CAI_VersandBestellung* m_pVerBest, long iBestellNr) => AI_VersandBestellung.LadeKopf(Kopf(m_pVerBest), iBestellNr.ToString());
	public static bool AI_VersandBestellung_loadWithRechNr(CAI_VersandBestellung* m_pVerBest, int iNr) => AI_VersandBestellung.LadeUeber(Kopf(m_pVerBest), "VSK_RECH", "VSK_RN", "RECHNR", iNr.ToString());
	public static bool AI_VersandBestellung_loadWithLiefNr(CAI_VersandBestellung* m_pVerBest, int iNr) => AI_VersandBestellung.LadeUeber(Kopf(m_pVerBest), "VSK_LIEF", "VSK_LN", "LIEFNR", iNr.ToString());
	public static void AI_VersandBestellung_reset(CAI_VersandBestellung* m_pVerBest) => Kopf(m_pVerBest).Leere();

	/// <summary>
	/// The invoices of a year (by invoice date); -1 counts all invoices.
	/// </summary>
	public static int AI_VersandBestellung_getAnzRechnungen(int iJahr)
	{
		int n = 0;
		using (DBDatei db = DBSatz.Oeffne("VSK_RECH"))
		{
			db.select();
			for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				if (iJahr < 0 || db.GetDatum("RECHDAT").Year == iJahr)
					n++;
		}
		return n;
	}

	private static NativeChar* Feld(CAI_VersandBestellung* p, string strFeld, bool bRefresh) => (NativeChar*)Nativ.Text(Kopf(p).GetTrim(strFeld, bRefresh));

	public static NativeChar* AI_VersandBestellung_getBestNr(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "BESTNR", bRefresh);
	public static NativeChar* AI_VersandBestellung_getKundMand(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "MANDANT", bRefresh);
	public static NativeChar* AI_VersandBestellung_getKundNr(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "KUND_NR", bRefresh);
	public static NativeChar* AI_VersandBestellung_getBenutz1(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "BENUTZ1", bRefresh);
	public static NativeChar* AI_VersandBestellung_getBenutz2(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "BENUTZ2", bRefresh);
	public static NativeChar* AI_VersandBestellung_getBenutz3(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "BENUTZ3", bRefresh);
	public static NativeChar* AI_VersandBestellung_getBenutz4(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => Feld(m_pVerBest, "BENUTZ4", bRefresh);

	// The marketplace ids of the order: those of its first VSAMAZON record.
	private static NativeChar* FremdId(CAI_VersandBestellung* p, string strFeld, bool bRefresh)
	{
		string strBestNr = Kopf(p).GetTrim("BESTNR", bRefresh);
		string s = "";
		if (strBestNr.Length > 0)
			foreach (DBSatz a in AI_VersandBestellung.Saetze("VSAMAZON", "VSAMAZON", strBestNr, "BESTNR"))
			{
				s = a.GetTrim(strFeld, false);
				break;
			}
		return (NativeChar*)Nativ.Text(s);
	}
	public static NativeChar* AI_VersandBestellung_getFremdId(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => FremdId(m_pVerBest, "FREMDID", bRefresh);
	public static NativeChar* AI_VersandBestellung_getFremdId2(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => FremdId(m_pVerBest, "FREMDID2", bRefresh);
	public static NativeChar* AI_VersandBestellung_getFremdId3(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => FremdId(m_pVerBest, "FREMDID3", bRefresh);
}

internal static unsafe partial class NativeMethods
{
	public static ATL.NativeChar* VerBestGetVerkFil(CAI_VersandBestellung* p, bool bRefresh) => (ATL.NativeChar*)Nativ.Text(Nativ.Objekt<DBSatz>(p).GetTrim("VERKFIL", bRefresh));
	public static ATL.NativeChar* VerBestGetIShopID(CAI_VersandBestellung* p, bool bRefresh) => (ATL.NativeChar*)Nativ.Text(Nativ.Objekt<DBSatz>(p).GetTrim("ISHOPNR", bRefresh));
	public static ATL.NativeChar* VerBestGetWaehrung(CAI_VersandBestellung* p, bool bRefresh) => (ATL.NativeChar*)Nativ.Text(Nativ.Objekt<DBSatz>(p).GetTrim("WAEHRUNG", bRefresh));
}

/// <summary>
/// The mail-order PDF folder and file names (NativeModule).
/// </summary>
internal static unsafe partial class NativeModule
{
	public static NativeChar* getPDFPathNative() => (NativeChar*)Nativ.Text(AI_VersandBestellung.PDFOrdner());
	public static NativeChar* getPDFFilePathNative(int iModus) => (NativeChar*)Nativ.Text(AI_VersandBestellung.PDFOrdner(iModus));
}
