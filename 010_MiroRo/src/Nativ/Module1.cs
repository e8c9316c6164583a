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
	public static int bau => throw new NotImplementedException("Module1.bau (AI_Filiale.DZV_Modus_Stockmanager)");
	public static int bav => throw new NotImplementedException("Module1.bav (AI_Filiale.DZV_Modus_Mail)");
	public static int baw => throw new NotImplementedException("Module1.baw (AI_Filiale.DZV_Modus_DZV)");
	public static int bax => throw new NotImplementedException("Module1.bax (AI_Filiale.DZV_Modus_Manuell)");
	public static int bbp => throw new NotImplementedException("Module1.bbp (AI_Artikel.BKorrArtXChangeReklamation)");
	public static int bbq => throw new NotImplementedException("Module1.bbq (AI_Artikel.BKorrArtXChangeOrchest)");
	public static int bbr => throw new NotImplementedException("Module1.bbr (AI_Artikel.BKorrArtXChangeWV)");
	public static int bbs => throw new NotImplementedException("Module1.bbs (AI_Artikel.BKorrArtXChangeVerk)");
	public static int bbt => throw new NotImplementedException("Module1.bbt (AI_Artikel.BKorrArtMinusBest)");
	public static int bbu => throw new NotImplementedException("Module1.bbu (AI_Artikel.BKorrArtAbgang)");
	public static int bbv => throw new NotImplementedException("Module1.bbv (AI_Artikel.BKorrArtManuell2)");
	public static int bbw => throw new NotImplementedException("Module1.bbw (AI_Artikel.BKorrArtManuell1)");
	public static int bcc => throw new NotImplementedException("Module1.bcc (AI_Saison.VORVORSAISON)");
	public static int bcd => throw new NotImplementedException("Module1.bcd (AI_Saison.VORSAISON)");
	public static int bce => throw new NotImplementedException("Module1.bce (AI_Saison.AKTSAISON)");
	public static int bcy => throw new NotImplementedException("Module1.bcy (MailTrigger_TrackImport)");
	public static int bcz => throw new NotImplementedException("Module1.bcz (MailTrigger_Import)");
	public static int bda => throw new NotImplementedException("Module1.bda (MailTrigger_Retoure)");
	public static int bdb => throw new NotImplementedException("Module1.bdb (MailTrigger_LiefDruck)");
	public static int bdc => throw new NotImplementedException("Module1.bdc (MailTrigger_RechErzeug)");
	public static int bdd => throw new NotImplementedException("Module1.bdd (MailTrigger_RechDruck)");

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
	/// Rounds to iAnzFrac decimals, halves away from zero (commercial rounding).
	/// </summary>
	public static double AIRoundFrac(double d, int iAnzFrac) => Math.Round(d, iAnzFrac, MidpointRounding.AwayFromZero);

	/// <summary>
	/// The HIS decade of a day of the month: 1 for days 1-10, 2 for 11-20, 3 from the 21st on.
	/// </summary>
	public static int MakeHisAltDekade(int iTag) => iTag <= 10 ? 1 : iTag <= 20 ? 2 : 3;

	// Article attributes: the attribute table ARTATTRI (KENNUNG, TEXT, KURZ).
	private static readonly DBSatzListe s_ArtikelAttribute = new DBSatzListe("artattri");

	public static void* ArtikelAttribute() => Nativ.Zeiger<jj>(s_ArtikelAttribute);

	private static DBSatz Attribut(void* pAttribute, int iKennung, bool bRefresh)
	{
		if (iKennung < 0)
			throw new NotImplementedException("ARTIKEL_ATTRIBUTE." + (ARTIKEL_ATTRIBUTE)iKennung + ": number unknown");
		return Nativ.Objekt<DBSatzListe>(pAttribute).SucheNr("kennung", iKennung, bRefresh);
	}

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
	/// Whether the attribute is switched on: the field that holds it is not shown by the code.
	/// </summary>
	public static bool glr(void* pAttribute, int iKennung, bool bRefresh)
	{
		Attribut(pAttribute, iKennung, bRefresh);
		throw new NotImplementedException("Module1.glr");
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
		DBSatzListe.VerwirfAlle();
	}

	public static List<DBSatz> Liste(void* pColl, bool bRefresh) => Nativ.Objekt<DBSatzListe>(pColl).Saetze(bRefresh);

	public static void* FilialenColl() => Nativ.Zeiger<jj>(s_Filialen);
	public static CAI_Filiale* hca(void* pColl, int iNr, bool bRefresh) => Nativ.Zeiger<CAI_Filiale>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("nummer", iNr, bRefresh));

	public static void* ArtikelArtColl() => Nativ.Zeiger<ju>(s_ArtikelArten);
	public static CAI_ArtikelArt* drw(ju* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.drw");

	public static void* GroessenColl() => Nativ.Zeiger<GroessenCollection>(s_Groessen);
	public static CAI_Groessen* edx(GroessenCollection* pColl, int lGG, bool bRefresh) => Nativ.Zeiger<CAI_Groessen>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("gg", lGG, bRefresh));

	public static void* KontenColl() => Nativ.Zeiger<KontenCollection>(s_Konten);
	public static CAI_Konto* ehd(KontenCollection* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.ehd");

	public static void* ISShopsColl() => Nativ.Zeiger<jj>(s_IShops);
	public static CAI_DrareFen* imx(void* pColl, int lNo, bool bRefresh) => Nativ.Zeiger<CAI_DrareFen>(Nativ.Objekt<DBSatzListe>(pColl).SucheNr("ishopnr", lNo, bRefresh));

	// Catalogues whose table the code does not name.
	public static void* SaisonsColl() => throw new NotImplementedException("Module1.SaisonsColl");
	public static CAI_Saison* esk(void* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.esk");
	public static void* MaterialColl() => throw new NotImplementedException("Module1.MaterialColl");
	public static CAI_Material* eki(void* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.eki");
	public static void* PreisklassenColl() => throw new NotImplementedException("Module1.PreisklassenColl");
	public static CAI_Preisklasse* eno(void* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.eno");
	public static void* WeitenColl() => throw new NotImplementedException("Module1.WeitenColl");
	public static CAI_Weite* ewe(void* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.ewe");
	public static void* FarbenColl() => throw new NotImplementedException("Module1.FarbenColl");
	public static CAI_Farbe* dxw(jj* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.dxw");
	public static void* FormenColl() => throw new NotImplementedException("Module1.FormenColl");
	public static CAI_Form* ebf(FormCollection* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.ebf");
	public static void* EtikettArtColl() => throw new NotImplementedException("Module1.EtikettArtColl");
	public static CAI_EtikettArt* dvd(jw* pColl, int lNo, bool bRefresh) => throw new NotImplementedException("Module1.dvd");
	public static void* LiefColl() => throw new NotImplementedException("Module1.LiefColl");
	public static bool LoadRecord(void* pColl, int lSatz, CAI_Lieferant* pLief) => throw new NotImplementedException("Module1.LoadRecord");

	// Number lengths.
	public static int eng() => throw new NotImplementedException("Module1.eng (AI_Personal.LenNummer)");
	public static int cxg() => throw new NotImplementedException("Module1.cxg (AI_DrareFen.LenShopNummer)");
	public static int irs() => throw new NotImplementedException("Module1.irs (AI_Fedas.LenFedasNr)");

	// The legal forms of the companies: RECHTSFO (NUMMER, TEXT).
	private static readonly DBSatzListe s_Rechtsformen = new DBSatzListe("rechtsfo");

	/// <summary>
	/// The text of a legal form; empty for a number the table does not hold.
	/// </summary>
	public static NativeChar* gza(int iRechtsForm)
	{
		DBSatz satz = s_Rechtsformen.SucheNr("nummer", iRechtsForm, false);
		return (NativeChar*)Nativ.Text(satz == null ? "" : satz.GetTrim("text", false));
	}
}
