using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Drucken
{
	partial class AI_DruckBasis
	{
		public unsafe void initPtr() => throw new NotImplementedException("AI_DruckBasis.initPtr");  // AI_DruckBasis.cs:25 CS1061
		public unsafe void finalizeNative()
		{
			Nativ.Freigeben(this.m_pDruckBasis);
			this.m_pDruckBasis = null;
		}
		public unsafe static string getTmpDir(bool bRefresh) => throw new NotImplementedException("AI_DruckBasis.getTmpDir");  // AI_DruckBasis.cs:49 CS1501
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, bool bOnlyOne, object p13) => throw new NotImplementedException("AI_DruckBasis.druckeListe");  // AI_DruckBasis.cs:60 CS1501
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, object p9) => throw new NotImplementedException("AI_DruckBasis.druckeListe");  // AI_DruckBasis.cs:141 CS1503
		public unsafe static bool setWINDRUCKData(string[] vstrDaten, bool bOnlyOne) => throw new NotImplementedException("AI_DruckBasis.setWINDRUCKData");  // AI_DruckBasis.cs:206 CS1501
		public unsafe static bool druckePDF(string strPDF, string strDrucker, bool bRefresh) => throw new NotImplementedException("AI_DruckBasis.druckePDF");  // AI_DruckBasis.cs:265 CS1501
		public unsafe static bool zeigePDF(string strSrcPDF) => throw new NotImplementedException("AI_DruckBasis.zeigePDF");  // AI_VersandBestellung.7.cs:113 CS0117
		public unsafe static string sucheGeeignetenDruckerAusListe(string s_Printer4Bestellung) => throw new NotImplementedException("AI_DruckBasis.sucheGeeignetenDruckerAusListe");  // AI_VersandBestellung.7.cs:318 CS0117
		public unsafe static string[] getWINDRUCKData(string m_strReportVerzeichnis) => throw new NotImplementedException("AI_DruckBasis.getWINDRUCKData");  // frmDruckOptionen.cs:262 CS0117
		public unsafe static string[] getReports(string m_strReportVerzeichnis) => throw new NotImplementedException("AI_DruckBasis.getReports");  // frmDruckOptionen.cs:302 CS0117
	}
}
