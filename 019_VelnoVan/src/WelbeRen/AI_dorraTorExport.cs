/*
 * Runs the export of one shop's articles and images. ExportIShop first loads the shop settings
 * into m_Einstellungen and may run the Fotobox image import. It then collects article data and the
 * image list through GetExportData and writes the XML export. The result goes out either over FTP
 * or to a network share. The FTP route uploads a lock file, the XML and the images, then removes
 * the lock and can fire a URL trigger; the share route copies the XML and images instead. Images
 * that were delivered are recorded in the ISHOPFTP table with the run's start time stamp, and on
 * success that same start time is written back to the INI. Every helper reads m_Einstellungen, so
 * it must be loaded before they are called.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;
using TaldeVik;
using VelnoVan;
using MiroRo;
using MiroRo.DrareFen;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HISForm.Tools;
using System.Linq;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : AI_Modell
    {
		/// <summary>
		/// Version part of the export file name; it is combined with strXMLDateiName below.
		/// </summary>
		private const string strVersion = "0100";
		/// <summary>
		/// Prefix of every export XML name; the full name is prefix + shop number + "_" +
		/// yyyyMMddHHmmss + ".xml", so shop "7" gives "orExport_0100_7_&lt;start time&gt;.xml".
		/// </summary>
		private const string strXMLDateiName = "orExport_" + strVersion + "_";

		#region definitions
        /// <summary>
        /// Protocol path under Debug\DorraTor, built once from dtNow when the object is created;
        /// the D04/D02 formats zero-pad each part, so hour 9, minute 5 and second 3 end the name in
        /// "_09_05_03.TXT".
        /// </summary>
        private string m_strORProtokoll = string.Format(@"Debug\DorraTor\OR_Import_{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}.TXT",
            dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, dtNow.Second);

        private string strORProtokoll_GLN;
        /// <summary>
        /// Public import type codes, numbered 0 to 8, that callers can compare against.
        /// </summary>
        public const int ImportTyp_Standard = 0;
        public const int ImportTyp_Renbelor = 1;
        public const int ImportTyp_Valviza = 2;
        public const int ImportTyp_FEE = 3;
        public const int ImportTyp_Valtalia = 4;
        public const int ImportTyp_Futura = 5;
        public const int ImportTyp_Selritia = 6;
        public const int ImportTyp_Tradebyte = 7;
        public const int ImportTyp_Modehaus = 8;

        /// <summary>
        /// Describes the last export stage reached; the catch block of ExportIShop writes it to the
        /// protocol next to iFStatus.
        /// </summary>
        private string strFehlerStatus;
		private int m_iUPC12zuEAN13;
		/// <summary>
		/// When false, FTP helpers call AI_FTP.setShowErrorMsg(true), so FTP errors are shown to
		/// the user instead of only being returned.
		/// </summary>
		private bool m_bAutoModus = true;
		/// <summary>
		/// Recreated on each ExportIShop call, filled by GetExportData and handed to
		/// SchreibeXMLExport.
		/// </summary>
		private AI_dorraTorDataExport m_Export;
		private SortedList<string, string> m_slistOrHaendlerFilialListe;

        private int m_iBestandLoeschen_Komplett_OR_ARTIK_MaxAnzFilSeek = 5;
        private int m_iAenderung_IArtNr_ArtikelNr;
        private int m_iImportArtikelMehrfach;
        #endregion definitions

        #region private parameters/variables
        /// <summary>
        /// Default only; the constructor replaces it with AI_Einstellungen.MaxGroesse.
        /// </summary>
        private int m_iMaxGroesse = 19;
        private int m_iKorrekturSortierungGroessen;
        private int m_iKorrekturSortierungGroessen_Prot;
        private int m_iLenWarenGrpNr = 4;
        /// <summary>
        /// Default pad format; the constructor rebuilds it from AI_Firma.getLenNummer().
        /// </summary>
        private string m_strFormatStringFirma = "{0:D02}";
        private string m_strFormatStringISWargrp = "{0:D03}";
        private int m_iLenHaendlerFilialNr = 3;
        private string m_strFormatStringHaendlerFilialNr = "{0:D03}";
        private int m_iBildNummerGleichArtikelNr;
        private int m_iMinBestandProGroesse;
        private int m_iZaehlerGesamt;
        private int m_iZaehlerErfolgreich;
        private int m_iZaehlerNeuanlage;
        private int m_iZaehlerAktualisierung;
        private int m_iZaehlerBestand;
        private int m_iAnzahlNeuanlageMax;
        /// <summary>
        /// Image names collected by GetExportData; GetFTPBilder turns them into m_listFTPBilder.
        /// </summary>
        private List<string> m_listBilderliste;
        /// <summary>
        /// Images to deliver; SchreibeFTPBilder clears bStatusOK on entries whose upload failed,
        /// and SchreibeDBBilder records only entries still marked OK.
        /// </summary>
        private List<AI_dorraTorBilder> m_listFTPBilder;
        private List<String> m_listFilialeFehlt = new List<string>();
        private string m_strOR_Firma = "";
        /// <summary>
        /// Settings of the current shop, replaced and reloaded through LeseEinstellungen at the
        /// start of each public run; every FTP, copy and image method reads it.
        /// </summary>
        private AI_dorraTorEinstellungen m_Einstellungen;
        /// <summary>
        /// Filled only when iCustPropExport is 3 or 4; in other modes it is left as it was.
        /// </summary>
        private List<string> m_listCustPropExportIDs;
        private List<string> m_listDorraTorCustPropIDs;

        private int m_iBestandLoeschen_Komplett_OR_ARTIK;
        private int m_iBestandLoeschenNeu_Komplett;
        private int m_iBestandLoeschenNeu_Update;
        private string m_strCustIARTNR_ID = "";
        private string m_strCustARTNR_ID = "";

        private List<string> m_listIArtNrUpdateAlle = new List<string>();
        private List<string> m_listIArtNrBearbeitet = new List<string>();
        private SortedList<string, List<string>> m_slistIShopExportAktiv_WG = new SortedList<string,List<string>>();
        private SortedList<string, List<string>> m_slistIShopExportAktiv_WGAktiv = new SortedList<string, List<string>>();

        /// <summary>
        /// Start of the current run; the XML name, the ISHOPFTP LASTEXPORT value and the INI update
        /// time stamp all derive from this single value.
        /// </summary>
        private DateTime m_dtTimeStampStart;
        private string m_strTimeStampStart_yyyyMMddHHmmss;

        private bool m_bReimport;
        private AI_dorraTorDataExport m_oReimportORData;
        private string m_strReimportImportDat = "";
        private List<string> m_listReimportBildNrArtikelNrToDo = new List<string>();

        #endregion private parameters/variables


        #region public-methods

        // constructor
        public AI_dorraTorExport(bool bAutoModus)
        {
            // In auto mode FTP errors are not shown in dialogs.
            m_bAutoModus = bAutoModus;
            m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
            m_iUPC12zuEAN13 = 0;
            m_iLenWarenGrpNr = MiroRo.Misc.AI_Einstellungen.LenWarenGrpNr;
            // The doubled braces survive string.Format as literal braces, so a length of 2 yields
            // "{0:D02}" and firm 5 later formats as "05".
            m_strFormatStringFirma = string.Format("{{0:D0{0}}}", AI_Firma.getLenNummer());
            using (MiroRo.Misc.AI_Einstellungen oEinstellung = new MiroRo.Misc.AI_Einstellungen())
            {
                // The settings object is disposed as soon as the group length has been read.
                m_strFormatStringISWargrp = string.Format("{{0:D0{0}}}", oEinstellung.getISWargrpLen());
            }
            m_iLenHaendlerFilialNr = 3;
            // With the fixed length of 3 this yields "{0:D03}", so branch 7 formats as "007".
            m_strFormatStringHaendlerFilialNr = string.Format("{{0:D0{0}}}", m_iLenHaendlerFilialNr);
        }

        // dispose-method
        protected override void Dispose(bool disposing)
        {
            // Guard so repeated Dispose calls do nothing a second time.
            if (!m_bDisposed)
            {
                // Managed cleanup runs only on an explicit Dispose, not from a finalizer path.
                if (disposing)
                {
                    // free all managed resources
                    closeDateien();
                }
                // Set whether or not disposing was true, so a later call is a no-op.
                m_bDisposed = true;
            }
        }
        public override void closeDateien()
        {
        }

        public bool getReimport()
        {
            return m_bReimport;
        }

        public AI_dorraTorDataExport ReimportORData
        {
            get
            {
                return m_oReimportORData;
            }
            set
            {
                m_oReimportORData = value;
            }
        }
        public string ReimportImportDat
        {
            get
            {
                return m_strReimportImportDat;
            }
            set
            {
                m_strReimportImportDat = value;
            }
        }

		/// <summary>
		/// Runs only the Fotobox (Shoedex) image import for one shop. It returns -1 when the
		/// settings cannot be read or an exception occurs, returns ShoedexImport's status when that
		/// import is active, and otherwise returns 1.
		/// </summary>
		private int FotoboxImport(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            // Starts at 1, so a shop without an active Fotobox import still reports success.
            int fStatus = 1;
			try
			{
                // Fresh settings object so values from an earlier shop are not reused.
                m_Einstellungen = new AI_dorraTorEinstellungen();
                DBCode.Write_Prot(string.Format("Fotobox-Import Start für iShop {0}.", strIShopNr), strDebugDatei, true);
                if (LeseEinstellungen(strIShopNr, strIniDatei) < 1)
                {
                    DBCode.Write_Prot(string.Format("Fotobox-Import->Fehler Einstellungen konnten nicht gelesen werden!", strIShopNr), strDebugDatei, true);
                    DBCode.Write_Prot(string.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
                    return -1;
                }

                if (m_Einstellungen.bFTPShoedexAktiv)
                {
                    // The import's own status becomes this method's result.
                    fStatus = ShoedexImport(strIShopNr, strDebugDatei, strIniDatei);
                }
                else
                {
                    DBCode.Write_Prot(string.Format("Für den iShop {0} ist kein Fotobox-Import aktiviert!", strIShopNr), strDebugDatei, true);
                }

                DBCode.Write_Prot(string.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
			}
			catch (Exception ex)
			{
				// Exceptions are logged only when the process has command-line arguments;
				// otherwise nothing is logged and only the -1 status reports the failure.
				if (Environment.GetCommandLineArgs().Length > 1)
				{
                    DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                    DBCode.Write_Prot(string.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
				}
                fStatus = -1;
			}
            return fStatus;
        }

        /// <summary>
        /// Returns 1 on success, 0 when the licence limit check stops the export, and -1 on any
        /// failure. iArtikelZaehler receives the article count; iFStatus receives the last stage
        /// code (40 to 50) for diagnostics. iUpdateModus 0 means complete export and 1 means
        /// update; 2 and 3 are mapped onto 1 and 0.
        /// </summary>
        public int ExportIShop(string strIShopNr, ref int iArtikelZaehler, ref int iFStatus, int iUpdateModus, 
            string strDebugDatei, string strIniDatei)
        {
            int iStatus = 1;
            // Outputs are reset first so early returns never leave values from a previous call.
            iArtikelZaehler = 0;
            iFStatus = 0;
            int iMaxArtikel;
            // Licence limit, compared with the article count after data collection.
            iMaxArtikel = AI_Einstellungen.ISMaxArtikel;

            // Per-run state is rebuilt so nothing from an earlier shop or run leaks into this one.
            m_Export = new AI_dorraTorDataExport();
            m_listFTPBilder = new List<AI_dorraTorBilder>();
            m_listBilderliste = new List<string>();
            m_Einstellungen = new AI_dorraTorEinstellungen();

			// Captured once before any data is read; the same instant is later written as the INI
			// update time stamp.
			m_dtTimeStampStart = DateTime.Now;
			// Zero-padded compact form; a start at hour 9, minute 5, second 3 ends in "090503".
			m_strTimeStampStart_yyyyMMddHHmmss = string.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", m_dtTimeStampStart.Year,
				m_dtTimeStampStart.Month, m_dtTimeStampStart.Day, m_dtTimeStampStart.Hour, m_dtTimeStampStart.Minute, 
				m_dtTimeStampStart.Second);
            // An empty debug file name is replaced by one derived from the shop number.
            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            }
            try
            {
                bool bProductivSys = false;
                strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
                // Unreadable settings end the run with -1 before anything is exported or
                // time-stamped.
                if (LeseEinstellungen(strIShopNr, strIniDatei) < 1)
                {
                    return -1;
                }

                // Sofern iCustPropExport 3 oder 4 ist, sind die IDs der Eigenschaften mit dem Trennzeichen ',' abgelegt
                if (m_Einstellungen.iCustPropExport == 3 || m_Einstellungen.iCustPropExport == 4)
                {
                    // Split on ',' without trimming, so "12,15" gives "12" and "15", while "12,
                    // 15" gives "12" and " 15".
                    m_listCustPropExportIDs = new List<string>(m_Einstellungen.strCustPropExportIDs.Split(','));
                }

                // Hier erst den Fotobox-Import starten, weil die zuletzt hinzugefügten Bilder sonst nicht sofort im Export mitgesendet werden.
                if (m_Einstellungen.bFTPShoedexAktiv)
                {
                    // The Fotobox import's status is ignored here; the export continues either
                    // way.
                    ShoedexImport(strIShopNr, strDebugDatei, strIniDatei);
                }

                // An inactive export returns 1 without writing files or the time stamp.
                if (!m_Einstellungen.bAktivExport)
                {
                    DBCode.Write_Prot(string.Format("Der Export für Shop \"{0}\" ist nicht aktiv!", strIShopNr), strDebugDatei, true);
                    return 1;
                }

                // Modes 2 and 3 (stock only) are downgraded to the matching full mode: 2 becomes
                // update (1), 3 becomes complete (0).
                if (iUpdateModus == 2)
                {
                    DBCode.Write_Prot("Export-Modus \"Update-Export (nur Bestand)\" wird für cyvimex nicht unterstützt. Es wird ein normaler Update-Export ausgeführt!",
                        strDebugDatei, true);
                    iUpdateModus = 1;
                }
                if (iUpdateModus == 3)
                {
                    DBCode.Write_Prot("Export-Modus \"Komplett-Export (nur Bestand)\" wird für cyvimex nicht unterstützt. Es wird ein normaler Komplett-Export ausgeführt!",
                        strDebugDatei, true);
                    iUpdateModus = 0;
                }

                AI_DrareFen oShop = AI_DrareFen.getObject(Convert.ToInt32(strIShopNr));
                // Fills m_Export, m_listBilderliste and iArtikelZaehler; any status other than 1
                // ends with -1.
                iStatus = GetExportData(strIShopNr, ref m_Export, ref m_listBilderliste, ref iArtikelZaehler, ref iFStatus, iUpdateModus, strDebugDatei);
                oShop.Dispose();
                if (iStatus == 1)
                {
                    // If bProductivSys is set and the count exceeds the limit, 0 is returned
                    // before writing; a limit of 1000 with 1050 articles logs an excess of 50.
                    if (bProductivSys && (iArtikelZaehler > iMaxArtikel))
                    {
                        DBCode.Write_Prot(string.Format("Die maximale Anzahl ( Lizenz: {0} ) wurde um {1} Artikel überschritten!", iMaxArtikel, iArtikelZaehler - iMaxArtikel),
                            strDebugDatei, true);
                        return 0;
                    }

					// Each later step first sets iFStatus and strFehlerStatus, so the catch block
					// can report the last stage that was reached.
					iFStatus = 40;
					strFehlerStatus = "Der Fehler trat nach dem erfolgreich zusammengestellt der Daten auf!";

                    // With zero articles nothing is written, but iStatus stays 1, so the time
                    // stamp is still updated below.
                    if (iArtikelZaehler >= 1)
                    { 
                        iStatus = SchreibeXMLExport(strIShopNr, m_Export, strDebugDatei, strIniDatei);
						iFStatus = 41;
						strFehlerStatus = "Der Fehler trat nach dem erfolgreichen erstellen der XML / CSV Datei im Schuh-Verzeichnis auf!";
                        // FTP route, in order: lock file upload, XML upload, image upload, lock
                        // removal, then the optional URL trigger.
                        if (iStatus > 0 && !m_Einstellungen.bAustauschNetz)
                        {

							iFStatus = 42;
							// If StartFTP fails, iStatus is set to -1, so no timestamp is written.
							if (StartFTP(strIShopNr, strIniDatei) > 0)
                            {
								iFStatus = 43;
								// A failed XML upload sets -1 and skips the images, but the lock
								// file is still removed below.
								if (SchreibeFTP_XML(strIShopNr) > 0)
                                {
                                    // Builds m_listFTPBilder from the collected image names.
                                    GetFTPBilder(strIShopNr, m_listBilderliste, ref m_listFTPBilder, strIniDatei);
									iFStatus = 44;
									if (m_listFTPBilder.Count > 0)
                                    {
										iFStatus = 45;
										// ISHOPFTP is updated only when the batch upload reports
										// success; single failed images are excluded through
										// bStatusOK.
										if (SchreibeFTPBilder(ref m_listFTPBilder) > 0)
                                        {
                                            SchreibeDBBilder(strIShopNr, m_listFTPBilder, m_strTimeStampStart_yyyyMMddHHmmss);
                                        }
                                    }
                                }
                                else
                                {
                                    iStatus = -1;
                                }

								// Runs whenever StartFTP succeeded, even after a failed XML
								// upload; a failed delete is only logged and does not change
								// iStatus.
								if (EndeFTP(strIShopNr) < 1)
                                {
                                    DBCode.Write_Prot(string.Format("Die Sperrdatei \"upload.aktiv\" konnte für Shop {0} auf dem FTP-Server nicht gelöscht werden!", strIShopNr),
                                        strDebugDatei, true);
                                }
								iFStatus = 46;
                                // The trigger fires only if everything so far succeeded; its
                                // failure is logged but leaves iStatus unchanged.
                                if (iStatus > 0 && m_Einstellungen.bURLTrigger)
                                {
                                    if (URLTrigger(strIShopNr, strDebugDatei, strIniDatei) < 1)
                                    {
                                        DBCode.Write_Prot("Der URL-Trigger verursachte einen Fehler!", strDebugDatei, true);
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot("Der URL-Trigger wurde erfolgreich ausgeführt.", strDebugDatei, true);
                                    }
                                }
                            }
                            else
                            {
                                // The lock file could not be placed, so nothing is uploaded.
                                iStatus = -1;
                            }
                        }
                        else if (iStatus > 0 && m_Einstellungen.bAustauschNetz)
                        {
							iFStatus = 47;
							string strLastExport = m_strTimeStampStart_yyyyMMddHHmmss;
							// The name must match the file written by SchreibeXMLExport, so it is
							// built from the same prefix, shop and start stamp.
							iStatus = SchreibeXMLDatei(strXMLDateiName + strIShopNr + "_" + strLastExport + ".xml", strDebugDatei) > 0 ? 1 : -1;
                            if (iStatus > 0)
                            {
                                GetFTPBilder(strIShopNr, m_listBilderliste, ref m_listFTPBilder, strIniDatei);
								iFStatus = 48;
								if (m_listFTPBilder.Count > 0)
                                {
                                    // Image records are written only when every copy finished
                                    // without an exception.
                                    if (SchreibeBilder(ref m_listFTPBilder, strDebugDatei) > 0)
                                    {
                                        SchreibeDBBilder(strIShopNr, m_listFTPBilder, m_strTimeStampStart_yyyyMMddHHmmss);
                                    }
                                }
                            }
							iFStatus = 49;
							if (iStatus > 0 && m_Einstellungen.bURLTrigger)
                            {
                                if (URLTrigger(strIShopNr, strDebugDatei, strIniDatei) < 1)
                                {
                                    DBCode.Write_Prot("Der URL-Trigger verursachte einen Fehler!", strDebugDatei, true);
                                }
                                else
                                {
                                    DBCode.Write_Prot("Der URL-Trigger wurde erfolgreich ausgeführt.", strDebugDatei, true);
                                }
                            }
							iFStatus = 50;
                        }
                    }
                }
                else
                {
                    iStatus = -1;
                }
            }
            catch (Exception ex)
            {
                // Headless runs (with command-line arguments) log only to the debug file;
                // interactive runs also show a message box.
                if (Environment.GetCommandLineArgs().Length > 1)
                {
                    DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                    DBCode.Write_Prot(strFehlerStatus, strDebugDatei, true);
                    DBCode.Write_Prot(string.Format("Es ist ein Fehler({0}) beim Export der Daten aufgetreten!", iFStatus), strDebugDatei, true);
                }
                else
                {
                    DBCode.Write_Prot(ex.ToString());
                    DBCode.Write_Prot(strFehlerStatus);
                    DBCode.Write_Prot(string.Format("Es ist ein Fehler({0}) beim Export der Daten aufgetreten!", iFStatus), strDebugDatei, true);
                    MessageBox.Show(string.Format("Es ist ein Fehler({1}) beim Export der Daten aufgetreten!\n{0}", strFehlerStatus, iFStatus));
                }
                iStatus = -1;
            }

            // Only a successful run moves the INI time stamp forward, so a failed update export is
            // picked up again next time.
            if (iStatus > 0)
            {
                bool bTimeStampSchreiben = true;
                if (iUpdateModus == 0)
                {
                    // bei Komplett-Export den TimeStamp nur schreiben, wenn alle Bilder exportiert wurden
                    bTimeStampSchreiben = SetzeFlagFuerGesamtExport(strIShopNr);
                }
                if (bTimeStampSchreiben)
                {
                    // Writes the start time, not the end time.
                    schreibeINI_UpdateTimeStamp(strIShopNr, m_dtTimeStampStart, strIniDatei, iUpdateModus);
                }
            }

            return iStatus;
		}
		#endregion public-methods

		#region private methods
		/// <summary>
		/// Copies the images to m_Einstellungen.strNetzPfad under target names rewritten from fixed
		/// character positions (6, 7 and 8) in the source name. Returns 1, or 0 once any exception
		/// stops the loop. Copies made before the exception remain in place.
		/// </summary>
		private int SchreibeBilder(ref List<AI_dorraTorBilder> listFTPBilder, string strDebugDatei)
        {
            int iStatus = 1;
            AI_WaitForm fm = null;
            try
            {
                string strNetzPfad = m_Einstellungen.strNetzPfad;
                // The progress maximum is taken from the m_listFTPBilder field; the loop itself
                // iterates the parameter.
                fm = new AI_WaitForm(null, "Bilder werden kopiert", m_listFTPBilder.Count, true, false);
                fm.TitelText = string.Format("eOrchstrator-Export / {0}", "");
				// Info text with "???" in place of a shop number; a UNC working directory is
				// appended on a new line.
				string strText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
				if (DBCode.GetSCHUH().StartsWith(@"\\"))
				{
					strText = string.Format(@"{0}{1}{2}", strText, Environment.NewLine, DBCode.GetSCHUH());
				}
				fm.InfoText = strText;
                fm.Show();
                string sstrBildCopy;
                string sstrKategorie;

                for (int i = 0; i <= listFTPBilder.Count - 1; i++)
                {
                    sstrBildCopy = listFTPBilder[i].strDatei;
                    bool bKat1Geloescht = false;

                    // An 'O' at position 6 marks a canvas image, which is never copied.
                    if (sstrBildCopy.IndexOf("O", 6,1) == 6)
                    {
                        // Leinwand überspringen
                    }
                    else
                    {
                        // The same applies to names with '_' at 6 and 'O' at 8.
                        if (!((sstrBildCopy.IndexOf("_",6,1) == 6) && (sstrBildCopy.IndexOf("O", 8, 1) == 8)))
                        {
                            // The category is the digit after '_' at position 6; names without
                            // that '_' count as category "0".
                            sstrKategorie = "0";
                            if (sstrBildCopy.Substring(6,1) == "_")
                            {
                                sstrKategorie = sstrBildCopy.Substring(7,1);
                            }
                            // Only categories listed in the settings are copied; names too short
                            // for these fixed positions make IndexOf or Substring throw, which
                            // ends the loop through the catch with status 0.
                            if (m_Einstellungen.listBildKategorien.Contains(sstrKategorie))
                            {
                                // Renumbering happens only when category "0" is not selected; with
                                // "0" selected the names keep their category digit.
                                if (m_Einstellungen.listBildKategorien.Contains("0") == false)
                                {
                                    // Form "xxxxxx_N_…": in Renmebex or compatibility mode "_1_"
                                    // is removed, so "123456_1_a.jpg" becomes "123456_a.jpg", and
                                    // 2 to 9 drop by one, so "123456_3_a.jpg" becomes
                                    // "123456_2_a.jpg".
                                    if (sstrBildCopy.IndexOf("_",6,1) == 6 && sstrBildCopy.IndexOf("_",8,1) == 8)
                                    {
                                        if (m_Einstellungen.bCSVExportRenmebex || m_Einstellungen.bKompBildKatModus)
                                        {
                                            // Bild '_1_' (Bildkategorie 0) überspringen
                                            if (sstrBildCopy.IndexOf("1", 7, 1) == 7)
                                            {
                                                // Removes "1_" at 7 and 8; the flag stops the
                                                // two-digit padding below from acting on the
                                                // shortened name.
                                                sstrBildCopy = sstrBildCopy.Remove(7, 2);
                                                bKat1Geloescht = true;
                                            }
                                            // Bildnummer decrementieren
                                            else
                                            {
                                                int iNeueBildkat = System.Convert.ToInt32(sstrBildCopy.Substring(7, 1));
                                                if ((iNeueBildkat >= 2) && (iNeueBildkat <= 9))
                                                {
                                                    // BildKat >= 2 um 1 decrementieren
                                                    iNeueBildkat--;
                                                    sstrBildCopy = sstrBildCopy.Remove(7, 1);
                                                    sstrBildCopy = sstrBildCopy.Insert(7, iNeueBildkat.ToString());
                                                }
                                            }
                                        }
                                    }
                                    else
                                    // Bildkategorie ist ohne Bildsuffix '_'
                                    {
                                        // evtl Bild mit 2-stelliger Kategorie überspringen
                                        if (sstrBildCopy.IndexOf("_", 6, 1) != 6 || sstrBildCopy.IndexOf(".", 8, 1) != 8)
                                            continue;
                                        // Bild '1.jpg' (Bildkategorie 0) überspringen
                                        if ((sstrBildCopy.IndexOf("1", 7, 1) == 7 && m_Einstellungen.bCSVExportRenmebex)
                                            || (sstrBildCopy.IndexOf("1", 7, 1) == 7 && m_Einstellungen.bKompBildKatModus))
                                        {
                                            // "123456_1.jpg" becomes "123456.jpg"; without '_' at
                                            // 6 the later two-digit padding does not match it.
                                            sstrBildCopy = sstrBildCopy.Remove(6, 2);
                                        }
                                        // Bildkategorie decrementieren
                                        else
                                        {
                                            if (m_Einstellungen.bCSVExportRenmebex || m_Einstellungen.bKompBildKatModus)
                                            {
                                                // Decrements the category, so "123456_4.jpg" becomes
                                                // "123456_3.jpg".
                                                int iNeueBildkat = System.Convert.ToInt32(sstrBildCopy.Substring(7, 1));
                                                if ((iNeueBildkat >= 2) && (iNeueBildkat <= 9))
                                                {
                                                    // BildKat >= 2 um 1 decrementieren
                                                    iNeueBildkat--;
                                                    sstrBildCopy = sstrBildCopy.Remove(7, 1);
                                                    sstrBildCopy = sstrBildCopy.Insert(7, iNeueBildkat.ToString());
                                                }
                                            }
                                        }

                                    }
                                }

                                // Pads one-digit categories to two: "123456_3.jpg" becomes
                                // "123456_03.jpg", and "123456_2_a.jpg" becomes "123456_02_a.jpg".
                                if (m_Einstellungen.bBildKat2Stellig && !bKat1Geloescht)
                                {
                                    //Kategorie 2 stellig exportieren
                                    if (sstrBildCopy.IndexOf("_", 6, 1) == 6 && sstrBildCopy.IndexOf(".", 8, 1) == 8)
                                    {
                                        sstrBildCopy = sstrBildCopy.Insert(7, "0");
                                    }
                                    // After the first insert, position 8 holds a digit, so this
                                    // second check cannot pad the same name again.
                                    if (sstrBildCopy.IndexOf("_", 6, 1) == 6 && sstrBildCopy.IndexOf("_", 8, 1) == 8)
                                    {
                                        sstrBildCopy = sstrBildCopy.Insert(7, "0");
                                    }
                                }

                                // The target is plain concatenation, so strNetzPfad must end with
                                // a path separator; existing files are overwritten.
                                File.Copy(listFTPBilder[i].strDateiMitPfad, strNetzPfad + sstrBildCopy, true);
                                // Progress advances only for copied images.
                                fm.stepIt();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                TaldeVik.DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                iStatus = 0;
            }
            finally
            {
                // The wait form is closed whether copying succeeded or not.
                fm.Close();
                fm.Dispose();
            }
            return iStatus;
        }

        /// <summary>
        /// Copies strDatei, resolved against the current directory, to the same name under
        /// strNetzPfad, overwriting any existing file. Returns 1, or 0 after logging an exception.
        /// </summary>
        private int SchreibeXMLDatei(string strDatei, string strDebugDatei)
        {
            int iStatus = 1;
            try
            {
                string strNetzPfad = m_Einstellungen.strNetzPfad;
                File.Copy(strDatei, strNetzPfad + strDatei, true);
            }
            catch(Exception ex)
            {
				TaldeVik.DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                iStatus = 0;
            }
            return iStatus;
        }

        /// <summary>
        /// Uploads the run's XML from the SCHUH directory to the FTP data directory. Returns 1 or 0
        /// from the connect result; an exception is not caught here and reaches ExportIShop's catch
        /// after the waiter is ended.
        /// </summary>
        private int SchreibeFTP_XML(string strIShopNr)
        {
            int iStatus = -1;
            AI_Waiter oWaiter = new AI_Waiter();
            oWaiter.TitelText = string.Format("dorraTor-Export / {0}", DBCode.DBGetText(114, 1, 6));
			string strText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
			if (DBCode.GetSCHUH().StartsWith(@"\\"))
			{
				strText = string.Format(@"{0}{1}{2}", strText, Environment.NewLine, DBCode.GetSCHUH());
			}
			oWaiter.InfoText = strText;
            try
            {
                string strFTPLocalPath, strFTPRemotePath, strFTPDir;
				string lastExport = m_strTimeStampStart_yyyyMMddHHmmss;
                // Local and remote names are identical and use the run's start stamp, matching the
                // file produced by SchreibeXMLExport.
                strFTPLocalPath = strFTPRemotePath = strXMLDateiName + strIShopNr + "_" + lastExport + ".xml";
                // With base "shop" and data directory "daten" the target is "shop/daten"; a blank
                // or whitespace base leaves just "daten".
                if (m_Einstellungen.strFTPVerzeichnis.Trim().Length > 0)
                {
                    strFTPDir = m_Einstellungen.strFTPVerzeichnis + "/" + m_Einstellungen.strFTPDatenVerzeichnis;
                }
                else
                {
                    strFTPDir = m_Einstellungen.strFTPDatenVerzeichnis;
                }
                oWaiter.BeginWait();
                // The configured integer is cast to the FTP kind, which selects protocol and
                // security mode.
                AI_FTP.AI_FTPArt uArt = (AI_FTP.AI_FTPArt)m_Einstellungen.iFTPArt;
                AI_FTP.setShowErrorMsg(!m_bAutoModus);
                if (AI_FTP.Connect(DBCode.GetSCHUH() + strFTPLocalPath, strFTPRemotePath, m_Einstellungen.strFTPServer, m_Einstellungen.strFTPBenutzer,
                    m_Einstellungen.strFTPPasswort, strFTPDir, m_Einstellungen.iPort, m_Einstellungen.bPassiv,
                    true, false, AI_FTP.getProtokoll(uArt), AI_FTP.getFtpSecure(uArt), m_Einstellungen.iFTPTimeout,
                    m_Einstellungen.strFTPFingerprint, false, ""))
                {
                    iStatus = 1;
                }
                else
                {
                    iStatus = 0;
                }
            }
            finally
            {
                // Errors while closing the waiter are ignored so they cannot replace the upload
                // result.
                try
                {
                    oWaiter.EndWait();
                }
                catch
                {
                }
            }
            return iStatus;
        }

        /// <summary>
        /// Creates a local lock file named "upload.aktiv" plus the shop number, containing the
        /// current time. It tests the connection, saves a newly accepted server fingerprint to the
        /// INI, and uploads the lock as "upload.aktiv" into the base FTP directory. Returns 1 on
        /// success, 0 otherwise.
        /// </summary>
        private int StartFTP(string strIShopNr, string strIniDatei)
        {
            string strFileLocal = "upload.aktiv" + strIShopNr;
            string strFileRemote = "upload.aktiv";
            // An old local lock from an earlier run is deleted before a new one is created.
            if (File.Exists(strFileLocal))
            {
                File.Delete(strFileLocal);
            }
            using (FileStream stream = File.Create(strFileLocal, 1024))
            {
                // GetBytes does not emit the preamble, so the file holds only the UTF-8 text of
                // the time.
                Byte[] info = new UTF8Encoding(true).GetBytes(DateTime.Now.ToString());
                // Add some information to the file.
                stream.Write(info, 0, info.Length);
            }
            AI_FTP.AI_FTPArt uArt = (AI_FTP.AI_FTPArt)m_Einstellungen.iFTPArt;
            bool bNewFingerprint = false;
            AI_FTP.setShowErrorMsg(!m_bAutoModus);
            AI_FTP.setGiveUpSecurity(false);
            // The fingerprint is passed by reference; when the test reports a new one, the updated
            // value is written to the INI before connecting.
            if (AI_FTP.TestConnection(m_Einstellungen.strFTPServer, m_Einstellungen.strFTPBenutzer, 
                 m_Einstellungen.strFTPPasswort, m_Einstellungen.iPort, m_Einstellungen.bPassiv, AI_FTP.getProtokoll(uArt), 
                 AI_FTP.getFtpSecure(uArt), ref m_Einstellungen.strFTPFingerprint, ref bNewFingerprint, 
                 m_Einstellungen.iFTPTimeout, ""))
            {
                if (bNewFingerprint)
                {
                    schreibeINI_FTPFingerprint(strIShopNr, m_Einstellungen.strFTPFingerprint, strIniDatei);
                } 
                // The local path is built from GetSCHUH() while the file was created relative to
                // the current directory; both must point to the same place.
                if (AI_FTP.Connect(DBCode.GetSCHUH() + strFileLocal, strFileRemote, m_Einstellungen.strFTPServer, m_Einstellungen.strFTPBenutzer,
                    m_Einstellungen.strFTPPasswort, m_Einstellungen.strFTPVerzeichnis, m_Einstellungen.iPort, m_Einstellungen.bPassiv,
                    true, false, AI_FTP.getProtokoll(uArt), AI_FTP.getFtpSecure(uArt), m_Einstellungen.iFTPTimeout, 
                    m_Einstellungen.strFTPFingerprint, false, ""))
                {
                    return 1;
                }
                else
                {
                    return 0;
                }
            }
            else
            {
                return 0;
            }
           
        }

        /// <summary>
        /// Deletes "upload.aktiv" from the base FTP directory, the same place StartFTP uploaded it.
        /// Returns 1 or 0.
        /// </summary>
        private int EndeFTP(string strIShopNr)
        {
            string strRemoteName = "upload.aktiv";
            AI_FTP.AI_FTPArt uArt = (AI_FTP.AI_FTPArt)m_Einstellungen.iFTPArt;
            AI_FTP.setShowErrorMsg(!m_bAutoModus);
            if (AI_FTP.LoescheDatei(strRemoteName, m_Einstellungen.strFTPServer, m_Einstellungen.strFTPBenutzer,
                m_Einstellungen.strFTPPasswort, m_Einstellungen.strFTPVerzeichnis, m_Einstellungen.iPort, m_Einstellungen.bPassiv,
                AI_FTP.getProtokoll(uArt), AI_FTP.getFtpSecure(uArt), m_Einstellungen.iFTPTimeout, m_Einstellungen.strFTPFingerprint, ""))
            {
                return 1;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Uploads the images to the FTP image directory using the same canvas skip, category
        /// filter and renaming rules as SchreibeBilder. It then marks failed images through
        /// bStatusOK and returns 1 when the batch upload reports success, else 0. Exceptions are
        /// not caught here.
        /// </summary>
        private int SchreibeFTPBilder(ref List<AI_dorraTorBilder> listFTPBilder)
        {
            bool bfileUploadsOK = false;
            AI_Waiter oWaiter = new AI_Waiter();
            oWaiter.TitelText = string.Format("dorraTor-Export / {0}", DBCode.DBGetText(114, 1, 7));
			string strText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
			if (DBCode.GetSCHUH().StartsWith(@"\\"))
			{
				strText = string.Format(@"{0}{1}{2}", strText, Environment.NewLine, DBCode.GetSCHUH());
			}
			oWaiter.InfoText = strText;
            try
            {
                int i;
                // Parallel arrays: index i holds the source path and its target name; skipped
                // images keep a null target while their source stays set.
                string[] strFiles = new string[listFTPBilder.Count];
                string[] strFilesZiel = new string[listFTPBilder.Count];
                string strBildCopy;
                string strKategorie;

                for (i = 0; i <= listFTPBilder.Count - 1; i++)
                {
                    strFiles[i] = listFTPBilder[i].strDateiMitPfad;

                    strBildCopy = listFTPBilder[i].strDatei;
                    bool bKat1Geloescht = false;

                    // Canvas images ('O' at position 6) get no target name.
                    if (strBildCopy.IndexOf("O", 6, 1) == 6)
                    {
                        // Leinwand überspringen
                    }
                    else
                    {
                        if (!((strBildCopy.IndexOf("_", 6, 1) == 6) && (strBildCopy.IndexOf("O", 8, 1) == 8)))
                        {
                            strKategorie = "0";
                            if (strBildCopy.Substring(6, 1) == "_")
                            {
                                strKategorie = strBildCopy.Substring(7, 1);
                            }
                            // Unlisted categories also leave the target name null.
                            if (m_Einstellungen.listBildKategorien.Contains(strKategorie))
                            {
                                if (m_Einstellungen.listBildKategorien.Contains("0") == false)
                                {
                                    if (strBildCopy.IndexOf("_", 6, 1) == 6 && strBildCopy.IndexOf("_", 8, 1) == 8)
                                    {
                                        if ((m_Einstellungen.bCSVExportRenmebex) ||
                                            (m_Einstellungen.bKompBildKatModus))
                                        {
                                            // Bild '_1_' (Bildkategorie 0) überspringen
                                            if (strBildCopy.Substring(7, 1) == "1")
                                            {
                                                // "123456_1_a.jpg" becomes "123456_a.jpg"; the flag
                                                // blocks two-digit padding for it.
                                                strBildCopy = strBildCopy.Remove(7, 2);
                                                bKat1Geloescht = true;
                                            }
                                            // Bildnummer decrementieren
                                            else
                                            {
                                                // Categories 2 to 9 drop by one, so "123456_5_a.jpg"
                                                // becomes "123456_4_a.jpg"; other digits stay as
                                                // they are.
                                                int iNeueBildkat = System.Convert.ToInt32(strBildCopy.Substring(7, 1));
                                                if ((iNeueBildkat >= 2) && (iNeueBildkat <= 9))
                                                {
                                                    // BildKat >= 2 um 1 decrementieren
                                                    iNeueBildkat--;
                                                    strBildCopy = strBildCopy.Remove(7, 1);
                                                    strBildCopy = strBildCopy.Insert(7, iNeueBildkat.ToString());
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // evtl Bild mit 2-stelliger Kategorie überspringen
                                        if (strBildCopy.IndexOf("_", 6, 1) != 6 || strBildCopy.IndexOf(".", 8, 1) != 8)
                                            continue;
                                        if ((m_Einstellungen.bCSVExportRenmebex) ||
                                            (m_Einstellungen.bKompBildKatModus))
                                        {
                                            // Bild '1.jpg' (Bildkategorie 0) überspringen
                                            if (strBildCopy.Substring(7, 1) == "1")
                                            {
                                                // "123456_1.jpg" becomes "123456.jpg".
                                                strBildCopy = strBildCopy.Remove(6, 2);
                                            }
                                            // Bildkategorie decrementieren
                                            else
                                            {
                                                int iNeueBildkat = System.Convert.ToInt32(strBildCopy.Substring(7, 1));
                                                if ((iNeueBildkat >= 2) && (iNeueBildkat <= 9))
                                                {
                                                    // BildKat >= 2 um 1 decrementieren
                                                    iNeueBildkat--;
                                                    strBildCopy = strBildCopy.Remove(7, 1);
                                                    strBildCopy = strBildCopy.Insert(7, iNeueBildkat.ToString());
                                                }
                                            }
                                        }
                                    }
                                }

                                // Pads to two digits, so "123456_3.jpg" becomes "123456_03.jpg";
                                // the Length check guards only the position-6 test.
                                if (m_Einstellungen.bBildKat2Stellig && !bKat1Geloescht)
                                {
                                    //Kategorie 2 stellig exportieren
                                    if (strBildCopy.Length >= 8 && (strBildCopy.Substring(6, 1) == "_") && (strBildCopy.Substring(8, 1) == "."))
                                    {
                                        strBildCopy = strBildCopy.Insert(7, "0");
                                    }

                                    if (strBildCopy.Length >= 8 && (strBildCopy.Substring(6, 1) == "_") && (strBildCopy.Substring(8, 1) == "_"))
                                    {
                                        strBildCopy = strBildCopy.Insert(7, "0");
                                    }
                                }

                                strFilesZiel[i] = strBildCopy;
                            }
                        }
                    }
                }

                string[] strFilesError;
                string strFTPRemotePath;
                if (m_Einstellungen.strFTPVerzeichnis.Trim().Length > 0)
                {
                    // Base "shop" with image directory "bilder" gives "shop/bilder"; a blank base
                    // leaves just "bilder".
                    strFTPRemotePath = m_Einstellungen.strFTPVerzeichnis + "/" + m_Einstellungen.strFTPBilderVerzeichnis;
                }
                else
                {
                    strFTPRemotePath = m_Einstellungen.strFTPBilderVerzeichnis;
                }
                oWaiter.BeginWait();
                AI_FTP.AI_FTPArt uArt = (AI_FTP.AI_FTPArt)m_Einstellungen.iFTPArt;
                AI_FTP.setShowErrorMsg(!m_bAutoModus);
                bfileUploadsOK = AI_FTP.SendFilesOnFTPServer(ref strFiles, ref strFilesZiel,
                         out strFilesError, m_Einstellungen.strFTPServer, m_Einstellungen.strFTPBenutzer,
                         m_Einstellungen.strFTPPasswort, strFTPRemotePath, m_Einstellungen.iPort, m_Einstellungen.bPassiv,
                         false,
                    AI_FTP.getProtokoll(uArt), AI_FTP.getFtpSecure(uArt), m_Einstellungen.iFTPTimeout, 
                    m_Einstellungen.strFTPFingerprint, false, "");

                // Images are marked as failed by matching their names against strFilesError, so
                // only the files that actually failed get bStatusOK = false. SchreibeDBBilder then
                // skips exactly those entries.
                if (bfileUploadsOK && strFilesError.Length > 0)
                {
                    for (int fileZaehler = 0; fileZaehler < listFTPBilder.Count; fileZaehler++)
                    {
                        string strQuelle = listFTPBilder[fileZaehler].strDateiMitPfad;
                        string strName = listFTPBilder[fileZaehler].strDatei;
                        // Guards against the target array being shorter than the list.
                        string strZiel = fileZaehler < strFilesZiel.Length ? strFilesZiel[fileZaehler] : null;
                        // A match on the source path, the bare name or the renamed target counts,
                        // so any of these forms reported by the upload marks the image.
                        if ((strQuelle != null && strFilesError.Contains(strQuelle))
                            || (strName != null && strFilesError.Contains(strName))
                            || (!string.IsNullOrEmpty(strZiel) && strFilesError.Contains(strZiel)))
                        {
                            listFTPBilder[fileZaehler].bStatusOK = false;
                        }
                    }
                }
            }
            finally
            {
                try
                {
                    oWaiter.EndWait();
                }
                catch
                {
                }
            }
            // The result depends only on the batch flag, not on how many single files failed.
            if (bfileUploadsOK == false)
            {
                return 0;
            }
            else
            {
                return 1;
            }
		}

        /// <summary>
        /// Records each image still marked OK in ISHOPFTP. The key is article number plus shop
        /// number, so "A100" and "7" give "A1007". An existing record gets new TICK and LASTEXPORT
        /// values; otherwise a record is appended with all four fields. Returns -1 if the table
        /// cannot be opened or selected, else 1.
        /// </summary>
        private int SchreibeDBBilder(string strIShopNr, List<AI_dorraTorBilder> listFTPBilder, string strLastExport)
        {
            DBDatei oDB = new DBDatei("ISHOPFTP");
            if (!oDB.isValid())
            {
                return -1;
            }
            if (oDB.select("ISHOPFTP") != DBDatei.SUCCESS)
            {
                return -1;
            }
            for (int i = 0; i < listFTPBilder.Count; i++)
            {
                // Images with failed uploads are skipped, so they keep their old tick and are
                // offered again later.
                if (listFTPBilder[i].bStatusOK)
                {
                    // Several images of one article share this key, so that record ends up with
                    // the values of the last image in list order.
                    if (oDB.HISSeek(listFTPBilder[i].strIArtNr + strIShopNr) == DBDatei.SUCCESS)
                    {
                        // If the lock cannot be taken, the record is left unchanged without any
                        // error.
                        if (oDB.HISLock())
                        {
                            oDB.Put("TICK", listFTPBilder[i].lTicks.ToString());
                            oDB.Put("LASTEXPORT", strLastExport);
                            oDB.unlock();
                        }
                    }
                    else
                    {
                        // A new record is filled only after the append succeeded and the lock was
                        // taken.
                        if (oDB.NeuAppend() == DBCode.__r4success)
                        {
                            if (oDB.HISLock())
                            {
                                oDB.Put("IARTNR", listFTPBilder[i].strIArtNr);
                                oDB.Put("ISHOPNR", strIShopNr);
                                oDB.Put("TICK", listFTPBilder[i].lTicks.ToString());
                                oDB.Put("LASTEXPORT", strLastExport);
                                oDB.unlock();
                            }
                        }
                    }
                }
            }
            // Closed after the loop; the early -1 returns happen before any record is written.
            oDB.close();
            return 1;
        }
		#endregion private methods
	}
}
