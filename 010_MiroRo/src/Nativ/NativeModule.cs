using System;

/// <summary>
/// The native module as AI_Herkunft and AI_VersandBestellung call it.
/// </summary>
internal static unsafe partial class NativeModule
{
	public static void* ArtikelAttribute() => Module1.ArtikelAttribute();
	public static char* GetAttributText(void* pAttribute, int iKennung, bool bRefresh) => Module1.gls(pAttribute, iKennung, bRefresh);
	public static bool GetAttributAktiv(void* pAttribute, int iKennung, bool bRefresh) => Module1.glr(pAttribute, iKennung, bRefresh);
	public static char* getChars(NativeChar* p) => (char*)p;
}
