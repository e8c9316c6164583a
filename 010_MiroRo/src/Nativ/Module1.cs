using System;
using System.Collections.Generic;
using MiroRo;

/// <summary>
/// The native module's functions that the managed half calls: constants and caches, string and
/// maths helpers, the cached collections of the catalogue tables with their lookups, and the
/// operations of the sale, exchange and mail-order objects.
/// </summary>
internal static unsafe partial class Module1
{
	// The lazy caches of AI_VersandBestellung: loaded by their callers while below zero.
	public static int ayy = -1, ayz = -1, aza = -1, azb = -1, azc = -1, azd = -1, aze = -1, azf = -1, azg = -1,
		azh = -1, azi = -1, azj = -1, azk = -1;

	// Mode and type numbers whose values the code does not show.
	// The DZV modes of a branch (FILIALEN.OR_MODUS; 0, what an empty field reads, is none), numbered
	// in the order AI_Filiale declares them.
	public static int bax => 1;
	public static int baw => 2;
	public static int bav => 3;
	public static int bau => 4;
	// The fixed seasons, as 007's season list takes them (-2, -1, 0 ahead of the catalogue).
	public static int bcc => -2;
	public static int bcd => -1;
	public static int bce => 0;

	// Copy and teardown routines of the native value types (TransferBlockA-I, SFilialPreise,
	// SFilialEti, std helpers): these structs hold no managed state, so there is nothing to copy.
	public static void dcq(TransferBlockA* b, TransferBlockA* d) { }
	public static void dcx(TransferBlockB* b, TransferBlockB* d) { }
	public static void ddd(TransferBlockC* b, TransferBlockC* d) { }
	public static void ddk(TransferBlockD* b, TransferBlockD* d) { }
	public static void deg(TransferBlockE* b, TransferBlockE* d) { }
	public static void deo(TransferBlockF* b, TransferBlockF* d) { }
	public static void ddq(TransferBlockG* b, TransferBlockG* d) { }
	public static void dur(TransferBlockH* b, TransferBlockH* d) { }
	public static void eap(TransferBlockI* b, TransferBlockI* d) { }
	public static void daa(SFilialPreise* b, SFilialPreise* d) { }
	public static void dab(SFilialPreise* b) { }
	public static void dac(SFilialEti* b, SFilialEti* d) { }
	public static void dad(SFilialEti* b) { }
	public static void fbx(std.CopyAssignHelper* rhs, std.CopyAssignHelper* x) { }
	public static void fce(std.CopyConstructHelper* rhs, std.CopyConstructHelper* x) { }
	public static void ffs(std.MoveAssignHelper* rhs, std.MoveAssignHelper* x) { }

	// Strings and maths.

	/// <summary>
	/// The characters of a native string (Nativ.Text).
	/// </summary>
	public static char* getStr(NativeChar* p) => (char*)p;
	public static char* glu(NativeChar* p) => (char*)p;
	public static char* glu(char* p) => p;

	public static double pow(double d, int i) => Math.Pow(d, i);

	/// <summary>
	/// Rounds to iAnzFrac decimals, halves away from zero (commercial rounding), on the decimal
	/// value the double stands for: 1.005 gives 1.01, not the 1.00 its binary form would round to.
	/// </summary>
	public static double AIRoundFrac(double d, int iAnzFrac)
	{
		if (double.IsNaN(d) || double.IsInfinity(d) || Math.Abs(d) >= 1e15 || iAnzFrac < 0 || iAnzFrac > 15)
			return Math.Round(d, Math.Max(0, Math.Min(15, iAnzFrac)), MidpointRounding.AwayFromZero);
		return (double)Math.Round((decimal)d, iAnzFrac, MidpointRounding.AwayFromZero);
	}

	/// <summary>
	/// The HIS decade of a day of the month: 1 for days 1-10, 2 for 11-20, 3 from the 21st on.
	/// </summary>
	public static int MakeHisAltDekade(int iTag) => iTag <= 10 ? 1 : iTag <= 20 ? 2 : 3;

	// Article attributes: the attribute table ARTATTRI (KENNUNG, TEXT, KURZ, AKTIV).
	private static readonly DBSatzListe s_ArtikelAttribute = new DBSatzListe("artattri");

	public static void* ArtikelAttribute() => Nativ.Zeiger<jj>(s_ArtikelAttribute);

	private static DBSatz Attribut(void* pAttribute, int iKennung, bool bRefresh) => Nativ.Objekt<DBSatzListe>(pAttribute).SucheNr("kennung", iKennung, bRefresh);

	/// <summary>
	/// The label (TEXT) of the attribute; empty when the table has no such attribute.
	/// </summary>
	public static char* gls(void* pAttribute, int iKennung, bool bRefresh)
	{
		DBSatz satz = Attribut(pAttribute, iKennung, bRefresh);
		return Nativ.Text(satz == null ? "" : satz.GetTrim("text", false));
	}
	public static char* GetAttributeText(void* pAttribute, int iKennung, bool bRefresh) => gls(pAttribute, iKennung, bRefresh);

	/// <summary>
	/// Whether the attribute is switched on (AKTIV); false when the table has no such attribute.
	/// </summary>
	public static bool glr(void* pAttribute, int iKennung, bool bRefresh)
	{
		DBSatz satz = Attribut(pAttribute, iKennung, bRefresh);
		return satz != null && satz.GetBool("aktiv", false);
	}
	public static bool IsAttributeActive(void* pAttribute, int iKennung, bool bRefresh) => glr(pAttribute, iKennung, bRefresh);

	// The cached collections and their lookups by number.
	private static readonly DBSatzListe s_Filialen = new DBSatzListe("filialen");
	private static readonly DBSatzListe s_ArtikelArten = new DBSatzListe("arti_art");
	private static readonly DBSatzListe s_Groessen = new DBSatzListe("groessen");
	private static readonly DBSatzListe s_Konten = new DBSatzListe("konten");
	private static readonly DBSatzListe s_IShops = new DBSatzListe("ishop");

	public static void VerwirfCollections()
	{
		foreach (DBSatzListe l in new[] { s_ArtikelAttribute, s_Filialen, s_ArtikelArten, s_Groessen, s_Konten, s_IShops })
			l.Verwirf();
		VerwirfStammdaten();
	}

	public static List<DBSatz> Liste(void* pColl, bool bRefresh) => Nativ.Objekt<DBSatzListe>(pColl).Saetze(bRefresh);

	public static void* FilialenColl() => Nativ.Zeiger<jj>(s_Filialen);
	public static CAI_Filiale* hca(void* pColl, int iNr, bool bRefresh) => Nativ.Zeiger<CAI_Filiale>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("nummer", iNr, bRefresh));

	public static void* ArtikelArtColl() => Nativ.Zeiger<ju>(s_ArtikelArten);
	// ARTI_ART and KONTEN have no number field: an article kind or account is its record number.
	public static CAI_ArtikelArt* drw(ju* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_ArtikelArt>(Nativ.Objekt<DBSatzListe>(pColl).Suche(s => s.SatzNr == lNo, bRefresh));

	public static void* GroessenColl() => Nativ.Zeiger<GroessenCollection>(s_Groessen);
	public static CAI_Groessen* edx(GroessenCollection* pColl, int lGG, bool bRefresh) => Nativ.Zeiger<CAI_Groessen>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("gg", lGG, bRefresh));

	public static void* KontenColl() => Nativ.Zeiger<KontenCollection>(s_Konten);
	public static CAI_Konto* ehd(KontenCollection* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_Konto>(Nativ.Objekt<DBSatzListe>(pColl).Suche(s => s.SatzNr == lNo, bRefresh));

	public static void* ISShopsColl() => Nativ.Zeiger<jj>(s_IShops);
	public static CAI_DrareFen* imx(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_DrareFen>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("ishopnr", lNo, bRefresh));

	// Number lengths: the width of the number field of the table.
	public static int eng() => TaldeVik.DBCode.DBGetFeldLen("personal", "nummer");
}
