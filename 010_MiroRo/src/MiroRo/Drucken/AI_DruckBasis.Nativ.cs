using System;
using System.IO;
using TaldeVik;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Drucken
{
	partial class AI_DruckBasis
	{
		public unsafe void initPtr() => throw new NotImplementedException("AI_DruckBasis.initPtr");
		public unsafe void finalizeNative()
		{
			Nativ.Freigeben(this.m_pDruckBasis);
			this.m_pDruckBasis = null;
		}
		/// <summary>
		/// The workstation's temp folder for print data (TEMP in the workstation folder, made when
		/// missing), with its closing separator. It is read anew on every call, so bRefresh changes
		/// nothing.
		/// </summary>
		public unsafe static string getTmpDir(bool bRefresh)
		{
			string strTmpDir = DBCode.GetARBEITSPLATZ() + "TEMP" + Path.DirectorySeparatorChar;
			Directory.CreateDirectory(strTmpDir);
			return strTmpDir;
		}
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, bool bOnlyOne, object p13) => throw new NotImplementedException("AI_DruckBasis.druckeListe");
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, object p9) => throw new NotImplementedException("AI_DruckBasis.druckeListe");
		public unsafe static bool setWINDRUCKData(string[] vstrDaten, bool bOnlyOne) => throw new NotImplementedException("AI_DruckBasis.setWINDRUCKData");
		public unsafe static bool druckePDF(string strPDF, string strDrucker, bool bRefresh) => throw new NotImplementedException("AI_DruckBasis.druckePDF");
		public unsafe static bool zeigePDF(string strSrcPDF) => throw new NotImplementedException("AI_DruckBasis.zeigePDF");
		public unsafe static string sucheGeeignetenDruckerAusListe(string s_Printer4Bestellung) => throw new NotImplementedException("AI_DruckBasis.sucheGeeignetenDruckerAusListe");
		public unsafe static string[] getWINDRUCKData(string m_strReportVerzeichnis) => throw new NotImplementedException("AI_DruckBasis.getWINDRUCKData");
		public unsafe static string[] getReports(string m_strReportVerzeichnis) => throw new NotImplementedException("AI_DruckBasis.getReports");
	}
}
