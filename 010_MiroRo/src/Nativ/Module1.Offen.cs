using System;

internal static unsafe partial class Module1
{
	public unsafe static double jvl(int iVSKosten) => throw new NotImplementedException("Module1.jvl");
	public unsafe static int jvk() => throw new NotImplementedException("Module1.jvk");
	public unsafe static int jvj() => throw new NotImplementedException("Module1.jvj");
	public unsafe static int jvi() => throw new NotImplementedException("Module1.jvi");
	public unsafe static NativeChar* jvh(bool bRefresh) => throw new NotImplementedException("Module1.jvh");
	public unsafe static NativeChar* jvf(bool bRefresh) => throw new NotImplementedException("Module1.jvf");
	public unsafe static NativeChar* jvd(bool bRefresh) => throw new NotImplementedException("Module1.jvd");
	public unsafe static NativeChar* jvb(bool bRefresh) => throw new NotImplementedException("Module1.jvb");
	public unsafe static NativeChar* hyd(bool bRefresh) => throw new NotImplementedException("Module1.hyd");
	public unsafe static int jqo() => throw new NotImplementedException("Module1.jqo");
	public unsafe static void jqn(int iLastNr) => throw new NotImplementedException("Module1.jqn");
	public unsafe static bool AI_VersandBestellung_load(CAI_VersandBestellung* m_pVerBest, long iBestellNr) => throw new NotImplementedException("Module1.AI_VersandBestellung_load");
	public unsafe static bool AI_VersandBestellung_loadWithRechNr(CAI_VersandBestellung* m_pVerBest, int iNr) => throw new NotImplementedException("Module1.AI_VersandBestellung_loadWithRechNr");
	public unsafe static bool AI_VersandBestellung_loadWithLiefNr(CAI_VersandBestellung* m_pVerBest, int iNr) => throw new NotImplementedException("Module1.AI_VersandBestellung_loadWithLiefNr");
	public unsafe static void AI_VersandBestellung_reset(CAI_VersandBestellung* m_pVerBest) => throw new NotImplementedException("Module1.AI_VersandBestellung_reset");
	public unsafe static int AI_VersandBestellung_getAnzRechnungen(int iJahr) => throw new NotImplementedException("Module1.AI_VersandBestellung_getAnzRechnungen");
	public unsafe static NativeChar* AI_VersandBestellung_getBestNr(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getBestNr");
	public unsafe static NativeChar* AI_VersandBestellung_getFremdId(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getFremdId");
	public unsafe static NativeChar* AI_VersandBestellung_getFremdId2(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getFremdId2");
	public unsafe static NativeChar* AI_VersandBestellung_getFremdId3(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getFremdId3");
	public unsafe static NativeChar* AI_VersandBestellung_getKundMand(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getKundMand");
	public unsafe static NativeChar* AI_VersandBestellung_getKundNr(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getKundNr");
	public unsafe static NativeChar* AI_VersandBestellung_getBenutz1(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getBenutz1");
	public unsafe static NativeChar* AI_VersandBestellung_getBenutz2(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getBenutz2");
	public unsafe static NativeChar* AI_VersandBestellung_getBenutz3(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getBenutz3");
	public unsafe static NativeChar* AI_VersandBestellung_getBenutz4(CAI_VersandBestellung* m_pVerBest, bool bRefresh) => throw new NotImplementedException("Module1.AI_VersandBestellung_getBenutz4");
}
