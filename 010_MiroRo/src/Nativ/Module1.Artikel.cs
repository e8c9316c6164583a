using System;
using System.Collections.Generic;
using MiroRo.Artikel;

/// <summary>
/// The native module's article functions: the kinds of stock corrections (BKORRPRT.ART) and the
/// prices of a price group of the article.
/// </summary>
internal static unsafe partial class Module1
{
	// The kinds of stock corrections as BKORRPRT.ART holds them: the code does not show their
	// numbers, so they are numbered in the order AI_Artikel declares them.
	public static int bbw => 1; // BKorrArtManuell1: the stock before a manual correction
	public static int bbv => 2; // BKorrArtManuell2: the stock after it
	public static int bbu => 3; // BKorrArtAbgang: taken out
	public static int bbt => 4; // BKorrArtMinusBest: negative stock set to 0
	public static int bbs => 5; // BKorrArtXChangeVerk
	public static int bbr => 6; // BKorrArtXChangeWV
	public static int bbq => 7; // BKorrArtXChangeOrchest
	public static int bbp => 8; // BKorrArtXChangeReklamation

	private static List<DBSatz> PreisGruppen(CAI_Artikel* pArtikel)
	{
		DBSatz art = Nativ.Objekt<DBSatz>(pArtikel);
		return art == null || !art.IstGueltig ? new List<DBSatz>() : ArtikelTabellen.DesArtikels("preisgrp", art.GetTrim("iartnr", false));
	}
	private static DBSatz GruppeDerGroesse(CAI_Artikel* pArtikel, int iGroesseInGG)
	{
		return PreisGruppen(pArtikel).Find(p => iGroesseInGG >= Math.Max(1, p.GetInt("grvon", false)) && iGroesseInGG <= p.GetInt("grbis", false));
	}
	private static DBSatz Gruppe(CAI_Artikel* pArtikel, int iGruppe) => PreisGruppen(pArtikel).Find(p => p.GetInt("gruppe", false) == iGruppe);

	/// <summary>
	/// The purchase price (EK_PREIS) of the group holding the size; 0 when none does.
	/// </summary>
	public static double ifo(CAI_Artikel* m_pArtikel, int iGroesseInGG, bool bRefresh)
	{
		DBSatz g = GruppeDerGroesse(m_pArtikel, iGroesseInGG);
		return g == null ? 0.0 : g.GetDouble("ek_preis", false);
	}
	/// <summary>
	/// The purchase price after discounts (RED_SKONTO) of the group holding the size.
	/// </summary>
	public static double ifn(CAI_Artikel* m_pArtikel, int iGroesseInGG, bool bRefresh)
	{
		DBSatz g = GruppeDerGroesse(m_pArtikel, iGroesseInGG);
		return g == null ? 0.0 : g.GetDouble("red_skonto", false);
	}
	/// <summary>
	/// The purchase price of a group as it stands today (no dated prices are held).
	/// </summary>
	public static double hyf(CAI_Artikel* m_pArtikel, int iGruppe)
	{
		DBSatz g = Gruppe(m_pArtikel, iGruppe);
		return g == null ? 0.0 : g.GetDouble("ek_preis", false);
	}
	/// <summary>
	/// The active sale price of a group as it stands today.
	/// </summary>
	public static double hye(CAI_Artikel* m_pArtikel, int iGruppe)
	{
		DBSatz g = Gruppe(m_pArtikel, iGruppe);
		return g == null ? 0.0 : g.GetDouble("vk" + PreisGruppe.AktivNr(g.GetStr("pr_aktiv", false)), false);
	}
}
