using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Umlagern
{
	partial class AI_Umlager
	{
		public unsafe void jwz()
		{
			Nativ.Freigeben(this.m_pUmlager);
			this.m_pUmlager = null;
		}
		public unsafe int checkAndCompress(bool bUmlagern, System.Collections.ArrayList alImport, out System.Collections.SortedList vMapImport, bool bRefresh, out string rfStrFehler, bool bMitProtokoll, bool bRefresh6) => throw new NotImplementedException("AI_Umlager.checkAndCompress");
		public unsafe int importWarenverschieb(System.Collections.SortedList rfmapImport, out string rfStrFehler, bool bMitProtokoll, bool bUmlagern, bool bLiefDruck, bool bMitBestaetigung) => throw new NotImplementedException("AI_Umlager.importWarenverschieb");
		public unsafe bool erzeugeWarenverschiebung(string rfStrIartNr, int iVonFil, int iAnFil, int[] lVector, string rfStrWVArt, bool bLiefDruck, out string rfStrVerschienr, bool bMitBestand, bool bBestaetUml, System.DateTime dtJetzt) => throw new NotImplementedException("AI_Umlager.erzeugeWarenverschiebung");
		public unsafe bool erzeugeWarenverschiebung(string rfStrIartNr, int iVonFil, int iAnFil, int[] lVector, string rfStrWVArt, bool bLiefDruck, string* rfStrVerschienr, bool bMitBestand, bool bBestaetUml, System.DateTime dtJetzt) => throw new NotImplementedException("AI_Umlager.erzeugeWarenverschiebung");
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getVerschiebungen(MiroRo.Umlagern.AI_Umlager.SWVFilter Filter, bool bMitMengen, bool bNurBenutzerfilialen, bool bRefresh) => throw new NotImplementedException("AI_Umlager.getVerschiebungen");
		public unsafe System.Collections.Generic.List<int> VersandteAnforderungen(string strIArtNr, string strFiliale, bool bRefresh) => throw new NotImplementedException("AI_Umlager.VersandteAnforderungen");
		public unsafe void VersandteAnforderungen(string strIArtNr,  System.Collections.Generic.SortedList<int, System.Collections.Generic.List<int>> vList, bool bRefresh) => throw new NotImplementedException("AI_Umlager.VersandteAnforderungen");
		public unsafe bool versendeAnforderungen(string strIartNr, string strVerschi_Nr, int iGrPos, string strKontrollNr, System.DateTime dtAbDatumZeit, int iAnz, bool bRefresh) => throw new NotImplementedException("AI_Umlager.versendeAnforderungen");
		public unsafe bool EingangAnforderungen(string strIartNr, string strVerschi_Nr, int iGrPos, string strKontrollNr, System.DateTime dtAnDatumZeit, int iAnz, bool bRefresh) => throw new NotImplementedException("AI_Umlager.EingangAnforderungen");
		public unsafe static bool druckeLieferscheine(string strLayout, string strDrucker, string strAusricht, string[] vVerschieb, string strKeyWINDRUCK, bool bErstdruck, int iSofort, bool bRefresh) => throw new NotImplementedException("AI_Umlager.druckeLieferscheine");
		public unsafe static bool druckeLieferscheine(string[] vVerschieb, string strKeyWINDRUCK, bool bErstdruck, int iSofort, bool bRefresh) => throw new NotImplementedException("AI_Umlager.druckeLieferscheine");
		public unsafe static bool druckeRechnungen(string[] vVerschieb, int i1) => throw new NotImplementedException("AI_Umlager.druckeRechnungen");
		public static string ArtAnforder => "AN";
		public unsafe bool VerbuchArtdat(string strIArtNr, string str2, string strAnFil, System.Collections.ArrayList alMenge, bool bRefresh) => throw new NotImplementedException("AI_Umlager.VerbuchArtdat");
		public static string StatErldigt => "ER";
		public static string StatTeilErl => "TE";
		public unsafe bool sperreLiefDru(string strLager) => throw new NotImplementedException("AI_Umlager.sperreLiefDru");
		public unsafe int werSperrtLiefDru(string strLager) => throw new NotImplementedException("AI_Umlager.werSperrtLiefDru");
		public unsafe static bool druckeLieferscheine(string strLayout, string strDrucker, string strFormat, System.Collections.SortedList list2, string str4, int i5) => throw new NotImplementedException("AI_Umlager.druckeLieferscheine");
		public unsafe void entsperreLiefDru() => throw new NotImplementedException("AI_Umlager.entsperreLiefDru");
		public static string ArtAutoAnf => "AA";
		public static string ArtKassAnf => "KA";
		public static string ArtAutoUml => "AU";
		public static string ArtUmlager => "UM";
		public static string ArtKassUml => "KU";
		public static string StatStorn => "ST";
		public static string StatOffen => "  ";
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getAnzunehmendeVerschiebungen(string m_strIArtNr, int i1, string m_strVonFiliale, string m_strAnFiliale) => throw new NotImplementedException("AI_Umlager.getAnzunehmendeVerschiebungen");
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getAbzugebendeVerschiebungen(string m_strIArtNr, int i1, string m_strVonFiliale, string m_strAnFiliale) => throw new NotImplementedException("AI_Umlager.getAbzugebendeVerschiebungen");
		public unsafe void setBemerkung(string str0, string str1) => throw new NotImplementedException("AI_Umlager.setBemerkung");
		public unsafe int VerbuchBestaet(MiroRo.Umlagern.AI_Umlager.SWVFilDataNet dVonFilResBestUmlageruen, bool bRefresh) => throw new NotImplementedException("AI_Umlager.VerbuchBestaet");
		public static string ArtWarenein => "WE";
		public unsafe bool erledigeOffeneAnforderung(string str0) => throw new NotImplementedException("AI_Umlager.erledigeOffeneAnforderung");
	}
}
