using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using TaldeVik;

namespace MiroRo.Drucken
{
	/// <summary>
	/// Printing through the WINDRUCK print engine (the stand-in WinDruck.Druckdienst): a list is
	/// the name of a list folder below the lists folder, whose *.lst files are its layouts; its
	/// data are the AUSW*.DBF tables the caller wrote into the temp folder. The global INI's
	/// [WINDRUCK] names the lists folder (Listen=, default N_SCHUH LISTEN), the printers' folder
	/// (Drucker=, default N_USER DRUCKER; each printer a folder in it), the default printer
	/// (Standarddrucker=) and the PDF viewer (PDFAnzeige=, a program started with the file). The
	/// layout, printer and orientation chosen per list are kept in WINDRUCK.INI in the workstation
	/// folder.
	/// </summary>
	partial class AI_DruckBasis
	{
		/// <summary>
		/// The native object: the folders of the print settings, read when the object is made.
		/// </summary>
		private sealed class Ordner
		{
			public readonly string Listen = ListenOrdner, Drucker = DruckerOrdner;
		}

		private static string Einstellung(string strKey, string strDefault) => MiroRoNET.GetIniGlobal("WINDRUCK", strKey, strDefault).Trim();
		private static string MitTrenner(string s) => s.EndsWith("/") || s.EndsWith("\\") ? s : s + Path.DirectorySeparatorChar;
		private static string ListenOrdner => MitTrenner(Einstellung("Listen", DBCode.GetSCHUH() + "LISTEN"));
		private static string DruckerOrdner => MitTrenner(Einstellung("Drucker", DBCode.GetUSER() + "DRUCKER"));
		private static string WinDruckIni => DBCode.GetARBEITSPLATZ() + "WINDRUCK.INI";

		public unsafe void initPtr()
		{
			this.m_pDruckBasis = Nativ.Zeiger<CDruckBasisHelper>(new Ordner());
		}

		public unsafe void finalizeNative()
		{
			Nativ.Freigeben(this.m_pDruckBasis);
			this.m_pDruckBasis = null;
		}

		/// <summary>
		/// The workstation's temp folder for print data (TEMP in the workstation folder, made when
		/// missing), with its closing separator. bRefresh (getTmpDir() too) hands it out for a new
		/// print: the AUSW* tables an earlier print left there are removed, since the engine
		/// prints every AUSW table of the folder.
		/// </summary>
		public unsafe static string getTmpDir(bool bRefresh)
		{
			string strTmpDir = DBCode.GetARBEITSPLATZ() + "TEMP" + Path.DirectorySeparatorChar;
			Directory.CreateDirectory(strTmpDir);
			if (bRefresh)
				foreach (string strAlt in Directory.GetFiles(strTmpDir, "*"))
					if (Path.GetFileName(strAlt).StartsWith("AUSW", StringComparison.OrdinalIgnoreCase))
						File.Delete(strAlt);
			return strTmpDir;
		}

		/// <summary>
		/// The change stamp AZ (4 bytes, the seconds since 1 Jan 1992) as the time it holds.
		/// </summary>
		private static string AZText(DBDatei db) => db.GetTrim("AZ") == "" ? "" : new DateTime(1992, 1, 1).AddSeconds(db.GetAZ()).ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);

		/// <summary>
		/// The tables AUSW*.DBF of the temp folder, in name order, as the engine's data.
		/// </summary>
		private static List<WinDruck.Tabelle> Daten(string strTempVerz)
		{
			List<WinDruck.Tabelle> l = new List<WinDruck.Tabelle>();
			if (string.IsNullOrEmpty(strTempVerz) || !Directory.Exists(strTempVerz))
				return l;
			List<string> dateien = new List<string>(Directory.GetFiles(strTempVerz));
			dateien.RemoveAll(d => !Path.GetFileName(d).StartsWith("AUSW", StringComparison.OrdinalIgnoreCase) || !d.EndsWith(".DBF", StringComparison.OrdinalIgnoreCase));
			dateien.Sort(StringComparer.OrdinalIgnoreCase);
			foreach (string strDatei in dateien)
			{
				using (DBDatei db = new DBDatei())
				{
					if (db.Open(strDatei, DBDatei.SHARED, 1) != DBCode.__r4success)
						continue;
					WinDruck.Tabelle t = new WinDruck.Tabelle { Name = Path.GetFileNameWithoutExtension(strDatei).ToUpperInvariant() };
					t.Spalten = new string[db.numFields()];
					for (int j = 1; j <= t.Spalten.Length; j++)
					{
						string strTyp;
						t.Spalten[j - 1] = db.GetFeldName(j, out strTyp);
					}
					db.select();
					for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					{
						string[] z = new string[t.Spalten.Length];
						for (int j = 1; j <= z.Length; j++)
						{
							string strTyp;
							db.GetFeldName(j, out strTyp);
							z[j - 1] = strTyp == "D" ? db.GetDatum4(j) : t.Spalten[j - 1] == "AZ" ? AZText(db) : db.GetTrim(j);
						}
						t.Zeilen.Add(z);
					}
					db.close();
					l.Add(t);
				}
			}
			return l;
		}

		/// <summary>
		/// Prints the list (rfStrListenVerz) with the data of the temp folder through the layout,
		/// printer and orientation ("Q" landscape) given, each left empty taking the one stored
		/// for the list, the printer else the default printer. The PDF goes to rfStrPDFDokuName
		/// when one is named, else to the temp folder; with bVorschau it is shown, else printed.
		/// False when it could not be written, shown or printed. bOnlyOne (one engine at a time)
		/// changes nothing here: the stand-in runs in this process.
		/// </summary>
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, bool bOnlyOne, object p13)
		{
			string[] gespeichert = getWINDRUCKData(rfStrListenVerz);
			WinDruck.Liste liste = new WinDruck.Liste();
			liste.Name = rfStrListenVerz ?? "";
			liste.Layout = !string.IsNullOrEmpty(rfStrReport) ? rfStrReport : gespeichert.Length >= 4 ? gespeichert[1] : "";
			string strAusrichtung = !string.IsNullOrEmpty(rfStrAusrichtung) ? rfStrAusrichtung : gespeichert.Length >= 4 ? gespeichert[3] : "H";
			liste.Quer = strAusrichtung.Trim().ToUpperInvariant() == "Q";
			liste.Titel = rfStrTitel ?? "";
			liste.UnterTitel.AddRange(new[] { rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4 });
			liste.Tabellen = Daten(rfStrTempVerz);
			string strPdf = !string.IsNullOrEmpty(rfStrPDFDokuName) ? rfStrPDFDokuName
				: (string.IsNullOrEmpty(rfStrTempVerz) ? getTmpDir(false) : MitTrenner(rfStrTempVerz)) + (liste.Name != "" ? liste.Name : "Liste") + ".pdf";
			try
			{
				WinDruck.Druckdienst.SchreibePdf(liste, strPdf);
			}
			catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is NotSupportedException)
			{
				return false;
			}
			if (bVorschau)
				return zeigePDF(strPdf);
			string strDrucker = !string.IsNullOrEmpty(rfStrDrucker) ? rfStrDrucker : gespeichert.Length >= 4 ? gespeichert[2] : "";
			return druckePDF(strPdf, strDrucker, false);
		}

		/// <summary>
		/// The same with the layout, printer and orientation stored for the list.
		/// </summary>
		public unsafe static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, object p9)
		{
			return druckeListe(rfStrListenVerz, "", "", "", rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, rfStrPDFDokuName, false, p9);
		}

		/// <summary>
		/// Stores the list's layout, printer and orientation ([0] list, [1] layout, [2] printer,
		/// [3] "H" or "Q"). bOnlyOne changes nothing here (see druckeListe).
		/// </summary>
		public unsafe static bool setWINDRUCKData(string[] vstrDaten, bool bOnlyOne)
		{
			if (vstrDaten == null || vstrDaten.Length < 4 || string.IsNullOrEmpty(vstrDaten[0]))
				return false;
			return MiroRoNET.SetIni(vstrDaten[1] ?? "", vstrDaten[0], "Layout", WinDruckIni)
				&& MiroRoNET.SetIni(vstrDaten[2] ?? "", vstrDaten[0], "Drucker", WinDruckIni)
				&& MiroRoNET.SetIni(vstrDaten[3] ?? "H", vstrDaten[0], "Ausrichtung", WinDruckIni);
		}

		/// <summary>
		/// What is stored for the list: list, layout, printer, orientation; empty when nothing is.
		/// </summary>
		public unsafe static string[] getWINDRUCKData(string m_strReportVerzeichnis)
		{
			if (string.IsNullOrEmpty(m_strReportVerzeichnis) || !File.Exists(WinDruckIni))
				return new string[0];
			string strLayout = MiroRoNET.GetIni(m_strReportVerzeichnis, "Layout", "\u0001", WinDruckIni);
			if (strLayout == "\u0001")
				return new string[0];
			return new[] { m_strReportVerzeichnis, strLayout, MiroRoNET.GetIni(m_strReportVerzeichnis, "Drucker", "", WinDruckIni), MiroRoNET.GetIni(m_strReportVerzeichnis, "Ausrichtung", "H", WinDruckIni) };
		}

		/// <summary>
		/// The layouts of the list: the paths of the *.lst files in its folder.
		/// </summary>
		public unsafe static string[] getReports(string m_strReportVerzeichnis)
		{
			string strOrdner = ListenOrdner + (m_strReportVerzeichnis ?? "");
			if (string.IsNullOrEmpty(m_strReportVerzeichnis) || !Directory.Exists(strOrdner))
				return new string[0];
			List<string> l = new List<string>(Directory.GetFiles(strOrdner));
			l.RemoveAll(f => !f.EndsWith(".lst", StringComparison.OrdinalIgnoreCase));
			return l.ToArray();
		}

		/// <summary>
		/// The printers the engine prints on (the folders of the printers' folder), in name order.
		/// </summary>
		public static string[] getDrucker()
		{
			return WinDruck.Druckdienst.Drucker(DruckerOrdner);
		}

		/// <summary>
		/// Prints the PDF on the printer (empty: the default printer), or with bVorschau shows it.
		/// </summary>
		public unsafe static bool druckePDF(string strPDF, string strDrucker, bool bVorschau)
		{
			if (bVorschau)
				return zeigePDF(strPDF);
			if (string.IsNullOrEmpty(strDrucker))
				strDrucker = Einstellung("Standarddrucker", "");
			return WinDruck.Druckdienst.DruckePdf(strPDF, DruckerOrdner, strDrucker) != null;
		}

		/// <summary>
		/// Shows the PDF with the viewer the settings name; false when none is named or it cannot
		/// be started.
		/// </summary>
		public unsafe static bool zeigePDF(string strSrcPDF)
		{
			string strProgramm = Einstellung("PDFAnzeige", "");
			if (strProgramm == "" || !File.Exists(strSrcPDF))
				return false;
			try
			{
				using (Process p = Process.Start(new ProcessStartInfo(strProgramm, "\"" + strSrcPDF + "\"") { UseShellExecute = false }))
					return p != null;
			}
			catch (System.ComponentModel.Win32Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// The first printer of the list (names separated by ';' or ',') that exists; "" when none
		/// does.
		/// </summary>
		public unsafe static string sucheGeeignetenDruckerAusListe(string s_Printer4Bestellung)
		{
			List<string> drucker = new List<string>(WinDruck.Druckdienst.Drucker(DruckerOrdner));
			foreach (string s in (s_Printer4Bestellung ?? "").Split(';', ','))
			{
				string strName = drucker.Find(d => string.Equals(d, s.Trim(), StringComparison.OrdinalIgnoreCase));
				if (strName != null)
					return strName;
			}
			return string.Empty;
		}
	}
}
