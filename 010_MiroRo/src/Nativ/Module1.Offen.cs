using System;

internal static unsafe partial class Module1
{
	public unsafe static double ifo(CAI_Artikel* m_pArtikel, int iGroesseInGG, bool bRefresh) => throw new NotImplementedException("Module1.ifo");
	public unsafe static double ifn(CAI_Artikel* m_pArtikel, int iGroesseInGG, bool bRefresh) => throw new NotImplementedException("Module1.ifn");
	public unsafe static double hyf(CAI_Artikel* m_pArtikel, int iGruppe) => throw new NotImplementedException("Module1.hyf");
	public unsafe static double hye(CAI_Artikel* m_pArtikel, int iGruppe) => throw new NotImplementedException("Module1.hye");
	public unsafe static NativeChar* hyd(bool bRefresh) => throw new NotImplementedException("Module1.hyd");
	public unsafe static NativeChar* jjd(CAI_Umtausch* m_pUmtausch, bool bRefresh) => throw new NotImplementedException("Module1.jjd");
	public unsafe static NativeChar* jjc(CAI_Umtausch* m_pUmtausch, bool bRefresh) => throw new NotImplementedException("Module1.jjc");
	public unsafe static bool jiy(CAI_Umtausch* m_pUmtausch, uint ulBelegNr, bool bWrite) => throw new NotImplementedException("Module1.jiy");
	public unsafe static bool ffe(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.ffe");
	public unsafe static bool ffd(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.ffd");
	public unsafe static bool jix(CAI_Umtausch* m_pUmtausch, int iBelegPos, bool bWrite) => throw new NotImplementedException("Module1.jix");
	public unsafe static bool ffc(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.ffc");
	public unsafe static bool ffb(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.ffb");
	public unsafe static bool jiw(CAI_Umtausch* m_pUmtausch, int lKK, bool bWrite) => throw new NotImplementedException("Module1.jiw");
	public unsafe static bool ffa(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.ffa");
	public unsafe static bool fez(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.fez");
	public unsafe static bool jis(CAI_Umtausch* m_pUmtausch, double dPraemie) => throw new NotImplementedException("Module1.jis");
	public unsafe static NativeChar* fey(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.fey");
	public unsafe static bool jir(CAI_Umtausch* m_pUmtausch, double dPraemie) => throw new NotImplementedException("Module1.jir");
	public unsafe static bool jka(CAI_Verkauf* m_pVerkauf, double dVkAktiv) => throw new NotImplementedException("Module1.jka");
	public unsafe static bool jiq(CAI_Umtausch* m_pUmtausch, double dPraemie, bool bWrite) => throw new NotImplementedException("Module1.jiq");
	public unsafe static bool jjz(CAI_Verkauf* m_pVerkauf, double dEKB) => throw new NotImplementedException("Module1.jjz");
	public unsafe static bool jjy(CAI_Verkauf* m_pVerkauf, double dEKN) => throw new NotImplementedException("Module1.jjy");
	public unsafe static bool jin(CAI_Umtausch* m_pUmtausch, int iVkStrorno, bool bWrite) => throw new NotImplementedException("Module1.jin");
	public unsafe static bool jjx(CAI_Verkauf* m_pVerkauf, int lKK, bool bWrite) => throw new NotImplementedException("Module1.jjx");
	public unsafe static bool jjv(CAI_Verkauf* m_pVerkauf, uint ulBelegNr, bool bWrite) => throw new NotImplementedException("Module1.jjv");
	public unsafe static bool jju(CAI_Verkauf* m_pVerkauf, int iBelegPos, bool bWrite) => throw new NotImplementedException("Module1.jju");
	public unsafe static bool fet(CAI_Umtausch* m_pUmtausch, bool bMitBuchen) => throw new NotImplementedException("Module1.fet");
	public unsafe static bool fes(CAI_Umtausch* m_pUmtausch) => throw new NotImplementedException("Module1.fes");
	public unsafe static bool jjq(CAI_Verkauf* m_pVerkauf, double dPraemie) => throw new NotImplementedException("Module1.jjq");
	public unsafe static bool fer(CAI_Umtausch* m_pUmtausch) => throw new NotImplementedException("Module1.fer");
	public unsafe static bool jjp(CAI_Verkauf* m_pVerkauf, double dPraemie) => throw new NotImplementedException("Module1.jjp");
	public unsafe static bool feq(CAI_Umtausch* m_pUmtausch) => throw new NotImplementedException("Module1.feq");
	public unsafe static bool jjo(CAI_Verkauf* m_pVerkauf, double dPraemie, bool bWrite) => throw new NotImplementedException("Module1.jjo");
	public unsafe static bool fep(CAI_Umtausch* m_pUmtausch) => throw new NotImplementedException("Module1.fep");
	public unsafe static bool jjn(CAI_Verkauf* m_pVerkauf, bool bReklamiert, bool bWrite) => throw new NotImplementedException("Module1.jjn");
	public unsafe static bool jjm(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.jjm");
	public unsafe static bool jjl(CAI_Verkauf* m_pVerkauf, bool bMitBuchen) => throw new NotImplementedException("Module1.jjl");
	public unsafe static bool jjk(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.jjk");
	public unsafe static bool jjj(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.jjj");
	public unsafe static bool jji(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.jji");
	public unsafe static bool jjh(CAI_Verkauf* m_pVerkauf, bool bMitBuchen) => throw new NotImplementedException("Module1.jjh");
	public unsafe static bool jjg(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.jjg");
	public unsafe static int few(CAI_Verkauf* m_pVerkauf) => throw new NotImplementedException("Module1.few");
}
