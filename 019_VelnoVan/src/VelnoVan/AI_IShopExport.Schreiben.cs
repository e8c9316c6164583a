/*
 * Moves finished export artifacts to where they are consumed. It copies the export file into a
 * per-shop TradeX folder and logs a TXSTATUS row, copies images and XML/CSV files onto a network
 * path, and uploads data files and images by FTP using either the indexed FTP settings or the
 * separate CSV settings. An FTP run is bracketed by an "upload.aktiv" marker:
 * StartFTP/StartFTP_CSV test the connection, save a changed fingerprint and upload the marker, and
 * EndeFTP/EndeFTP_CSV delete it again. SchreibeFTPBilder flags failed image uploads in the shared
 * list, and SchreibeDBBilder then records only the images still flagged OK.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
using System.Text;
using MiroRo;
using HISForm.Tools;
using TaldeVik;
using MiroRo.DrareFen;


namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// Appends one deleted-article entry to the caller's list, storing the size indices as
        /// decimal strings, so iGrVon 3 and iGrBis 12 become "3" and "12".
        /// </summary>
        private void merkeGeloeschtenArtikel(ref List<AI_IShopDelArtikel> listGeloeschteArtikel, string strArtikelNr, string strGroessengangNr, uint iGrVon, uint iGrBis)
        {
            AI_IShopDelArtikel artikel = new AI_IShopDelArtikel();
            artikel.ArtikelNr = strArtikelNr;
            artikel.GroessengangNr = strGroessengangNr;
            artikel.VonGrIndex = iGrVon.ToString();
            artikel.BisGrIndex = iGrBis.ToString();
            listGeloeschteArtikel.Add(artikel);
        }

        /// <summary>
        /// Copies the export file from the DBCode.GetSCHUH() folder into the shop's TradeX export
        /// folder and appends a TXSTATUS row with the counts. Returns true once the copy succeeded
        /// and TXSTATUS opened; fOk is set even when NeuAppend fails, so true does not prove a row
        /// was written. Any exception yields false.
        /// </summary>
        private bool copyTradeX(string strIShopNr, bool bUpdate, int iAnzahl_Stammdaten, int iAnzahl_Preise, int iAnzahl_Bestand, string strDatumQualibet)
        {
            bool fOk = false;
            string strQuelle;
            string strDatei, strDatei2, strExportID;

            // The start timestamp is the export ID and is also part of the update file name, so
            // the name here matches the one SchreibeFTP_XML builds for the same run.
            strExportID = m_strTimeStampStart_yyyyMMddHHmmss;

            // Convert.ToInt32 runs outside the try, so a non-numeric shop number throws
            // FormatException to the caller instead of returning false.
            strDatei2 = AI_TradeX_Net.getPfad_Artikelexport(Convert.ToInt32(strIShopNr), strExportID);

            // Update exports carry the export ID, e.g. shop "3" gives
            // "HisExport_3_<ExportID>.zip"; zip wins over JSON, and XML is the fallback.
            if (bUpdate)
            {
                if (m_Einstellungen.bZipXML)
                    strQuelle = strDatei = "HisExport_" + strIShopNr + "_" + strExportID + ".zip";
                else if (m_Einstellungen.ExportFormatIsJson())
                    strQuelle = strDatei = "HisExport_" + strIShopNr + "_" + strExportID + ".json";
                else
                    strQuelle = strDatei = "HisExport_" + strIShopNr + "_" + strExportID + ".xml";
            }
            else
            {
                // Full exports use the plain name without timestamp, e.g. "HisExport_3.xml", with
                // the same zip, JSON, XML priority.
                if (m_Einstellungen.bZipXML)
                    strQuelle = strDatei = "HisExport_" + strIShopNr + ".zip";
                else if (m_Einstellungen.ExportFormatIsJson())
                    strQuelle = strDatei = "HisExport_" + strIShopNr + ".json";
                else
                    strQuelle = strDatei = "HisExport_" + strIShopNr + ".xml";
            }

            // The empty catch turns every failure (missing source, existing target, database
            // error) into a false result with no log entry.
            try
            {
                // File.Copy without the overwrite flag throws if the target already exists, and
                // the folder and name are joined by plain concatenation, so the folder string must
                // end with a separator.
                System.IO.File.Copy(DBCode.GetSCHUH() + strQuelle, strDatei2 + strDatei);

                using (DBDatei dbdStatus = new DBDatei("TXSTATUS"))
                {
                    if (dbdStatus.isValid())
                    {
                        // Fields are written only if the new record was appended; otherwise the
                        // table is just closed.
                        if (dbdStatus.NeuAppend() == DBCode.__r4success)
                        {
                            // The record is locked before the Put calls that fill it.
                            dbdStatus.HISLock();

                            dbdStatus.Put("ISHOPNR", strIShopNr);
                            dbdStatus.Put("TRADEXID", m_Einstellungen.strTradeX_ID);                            
                            dbdStatus.Put("EXPORTID", strExportID);
                            dbdStatus.Put("DATEINAME", strDatei);
                            // UPDATEDAT is filled only for update exports and left empty for full
                            // exports.
                            dbdStatus.Put("UPDATEDAT", bUpdate ? m_Einstellungen.strUpdateTimeStamp : "");

                            // Each part gets a flag derived from its count: 5 articles give "1"
                            // and 5, while 0 prices give "0" and 0.
                            dbdStatus.Put("ARTIKELEXP", iAnzahl_Stammdaten > 0 ? "1" : "0");
                            dbdStatus.Put("ARTIKELANZ", iAnzahl_Stammdaten);
                            dbdStatus.Put("ARTIKELDAT", strDatumQualibet);

                            dbdStatus.Put("PREISEEXP", iAnzahl_Preise > 0 ? "1" : "0");
                            dbdStatus.Put("PREISEANZ", iAnzahl_Preise);

                            dbdStatus.Put("BESTANDEXP", iAnzahl_Bestand > 0 ? "1" : "0");
                            dbdStatus.Put("BESTANDANZ", iAnzahl_Bestand);
                        }
                        // Closing happens inside the isValid branch, so an invalid table leaves
                        // fOk false.
                        dbdStatus.close();
                        fOk = true;
                    }
                }
            }
            catch
            {
            }
            return fOk;
        }

        /// <summary>
        /// Copies the selected images to m_Einstellungen.strNetzPfad under renamed category names,
        /// showing a progress form. Returns 1, or 0 after logging the first exception; any
        /// exception ends the loop, so the remaining images are not copied.
        /// </summary>
        private int SchreibeBilder(ref List<AI_IShopBilder> listFTPBilder, string strIShopNr, string strDebugDatei)
        {
            int iRetVal = 1;

            // An empty debug file name falls back to the shop's default debug file.
            if (strDebugDatei == string.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            AI_WaitForm waitForm = null;
            try
            {
                string strPfad = m_Einstellungen.strNetzPfad;

                // The progress maximum is the full list count, but stepIt runs only for copied
                // images, so skipped images leave the bar short of its end.
                waitForm = new AI_WaitForm(null, "Bilder werden kopiert", listFTPBilder.Count, true, false);
                waitForm.TitelText = string.Format("{0} / {1}", "iShop-Export", "");
                // "???" fills the shop-number slot of the info text.
                string strInfoText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                // A UNC data path (starting with two backslashes) is appended to the info text as
                // a second line.
                if (DBCode.GetSCHUH().StartsWith("\\\\"))
                    strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
                waitForm.InfoText = strInfoText;
                waitForm.Show();

                string strQuelle, strKat;
                // File names are read by position: index 6 is 'O', '_' or something else, index 7
                // holds the category digit, and index 8 is '_', '.' or 'O'. IndexOf with a start
                // index needs at least 7 characters, and index 8 checks need 9, or it throws and
                // the catch ends the copy.
                for (int i = 0; i < listFTPBilder.Count; i++)                     
                {
                    strQuelle = listFTPBilder[i].strDatei;
                    bool bKat1Geloescht = false;

                    // A name with 'O' at index 6 is skipped.
                    if (strQuelle.IndexOf('O', 6, 1) == 6)              // Offlineimage kopieren?
                        continue;

                    // A name with '_' at index 6 and 'O' at index 8, e.g. "ABCDEF_1O...", is
                    // skipped.
                    if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('O', 8, 1) == 8) 
                        continue;                                       // nur Offlineimage


                    // The category is "0" unless index 6 is '_', in which case it is the character
                    // at index 7: "ABCDEF.jpg" gives "0", "ABCDEF_3.jpg" gives "3".
                    strKat = "0";
                    if (strQuelle.Substring(6, 1) == "_")
                        strKat = strQuelle.Substring(7, 1);
                    // Only categories listed in the settings are copied.
                    if (!m_Einstellungen.listBildKategorien.Contains(strKat))
                        continue;


                    // Without category 0 selected, only names shaped "XXXXXX_n_..." or "XXXXXX_n."
                    // are handled, and in the Schroeder or compatibility mode the categories are
                    // renumbered one lower. Any other shape is skipped by the final continue.
                    if (!m_Einstellungen.listBildKategorien.Contains("0"))
                    {
                        if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('_', 8, 1) == 8)
                        {
                            if (m_Einstellungen.bCSVExportSchroeder || m_Einstellungen.bKompBildKatModus)
                            {
                                // Category 1 in the "_1_" shape drops "1_", so "ABCDEF_1_2.jpg"
                                // becomes "ABCDEF_2.jpg"; the flag stops the two-digit padding
                                // from touching that shifted name.
                                if (strQuelle.IndexOf('1', 7, 1) == 7)
                                {
                                    strQuelle = strQuelle.Remove(7, 2);
                                    bKat1Geloescht = true;
                                }
                                else
                                {
                                    // Categories 2 to 9 move down by one, so "ABCDEF_3_1.jpg"
                                    // becomes "ABCDEF_2_1.jpg"; a non-digit at index 7 throws
                                    // FormatException, which aborts the whole copy.
                                    int iKategorie = Convert.ToInt32(strQuelle.Substring(7, 1));
                                    if (iKategorie >= 2 && iKategorie <= 9)
                                    {
                                        iKategorie--;
                                        strQuelle = strQuelle.Remove(7, 1);
                                        strQuelle = strQuelle.Insert(7, iKategorie.ToString());
                                    }
                                }
                            }
                        }
                        else if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('.', 8, 1) == 8)
                        {
                            if (m_Einstellungen.bCSVExportSchroeder || m_Einstellungen.bKompBildKatModus)
                            {
                                if (strQuelle.IndexOf('1', 7, 1) == 7)
                                {
                                    // Category 1 in the "_1." shape loses "_1", so "ABCDEF_1.jpg"
                                    // becomes "ABCDEF.jpg"; the flag stays false, but the padding
                                    // below then finds no '_' at index 6.
                                    strQuelle = strQuelle.Remove(6, 2);
                                }
                                else
                                {
                                    int iKategorie = Convert.ToInt32(strQuelle.Substring(7, 1));
                                    if (iKategorie >= 2 && iKategorie <= 9)
                                    {
                                        iKategorie--;
                                        strQuelle = strQuelle.Remove(7, 1);
                                        strQuelle = strQuelle.Insert(7, iKategorie.ToString());
                                    }
                                }
                            }
                        }
                        else
                            continue;
                    }

                    // Two-digit mode inserts "0" before the category digit, so "ABCDEF_2.jpg"
                    // becomes "ABCDEF_02.jpg" and "ABCDEF_2_1.jpg" becomes "ABCDEF_02_1.jpg";
                    // names whose category 1 was removed are left as they are.
                    if (m_Einstellungen.bBildKat2Stellig && !bKat1Geloescht)
                    {
                        if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('.', 8, 1) == 8)
                        {
                            strQuelle = strQuelle.Insert(7, "0");
                        }
                        else if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('_', 8, 1) == 8)
                        {
                            strQuelle = strQuelle.Insert(7, "0");
                        }
                    }
                      
                    // The source is the unchanged full path from the list, and the target is the
                    // network path plus the renamed file name, overwriting any existing file.
                    File.Copy(listFTPBilder[i].strDateiMitPfad, strPfad + strQuelle, true);
                    waitForm.stepIt();
                } // for-schleife
            }
            catch (Exception e )
            {
                // The full exception text goes to the debug file, and the result becomes 0.
                DBCode.Write_Prot(e.ToString(), strDebugDatei, true);
                iRetVal = 0;
            }
            finally
            {
                // Errors while closing the form are swallowed so they cannot replace the result or
                // hide the original exception.
                if (waitForm != null)
                {
                    try
                    {
                        waitForm.Close();
                        waitForm.Dispose();
                    }
                    catch
                    {
                    }
                }
            }
            return iRetVal;
        }

        /// <summary>
        /// Copies strDatei to the same relative name under m_Einstellungen.strNetzPfad, overwriting
        /// any existing file. Because strDatei is both the source path and the target suffix, it
        /// must be a bare name or a relative path. Returns 1, or 0 after logging the exception.
        /// </summary>
        private int SchreibeXMLDatei(string strDatei, string strIShopNr, string strDebugDatei)
        {
            int iRetVal = 1;

            if (strDebugDatei == string.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            try
            {
                string strPfad = m_Einstellungen.strNetzPfad;
                File.Copy(strDatei, strPfad + strDatei, true);
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(e.ToString(), strDebugDatei, true);
                iRetVal = 0;
            }
            return iRetVal;
        }

        /// <summary>
        /// Same copy as SchreibeXMLDatei, but the target folder comes from the CSV settings
        /// (m_EinstellungenCSV.strNetzPfad).
        /// </summary>
        private int SchreibeCSVDatei(string strDatei, string strIShopNr, string strDebugDatei)
        {
            int iRetVal = 1;

            if (strDebugDatei == string.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            try
            {
                string strPfad = m_EinstellungenCSV.strNetzPfad;
                File.Copy(strDatei, strPfad + strDatei, true);
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(e.ToString(), strDebugDatei, true);
                iRetVal = 0;
            }
            return iRetVal;
        }

        /// <summary>
        /// Uploads the run's export data file from the DBCode.GetSCHUH() folder to FTP target
        /// iIndexFTP and returns 1 or 0 from AI_FTP.Connect. There is no catch, so an exception
        /// reaches the caller after the waiter has been ended.
        /// </summary>
        private int SchreibeFTP_XML(string strIShopNr, int iIndexFTP, bool bUpdate)
        {
            string strDatei, strComDateiName, strFTPPfad;
            int iRetVal = -1;
            AI_Waiter waiter = new AI_Waiter();

            // The title names the FTP target only from the second one on: index 0 adds nothing,
            // index 1 adds " FTP 2".
            waiter.TitelText = string.Format("{0} / {1}", "iShop-Export", DBCode.DBGetText(114, 1, 6) + ( iIndexFTP > 0 ? " FTP " + ( iIndexFTP + 1 ).ToString() : "" ));

            string strInfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith("\\\\"))
                strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
            waiter.InfoText = strInfoText;
            try
            {

                // The Schroeder CSV export always uses "HisExport_<shop>.csv", even for updates.
                // Otherwise the order is zip, Sabu CSV, JSON, then XML, and update names carry the
                // same export ID as in copyTradeX.
                if (m_Einstellungen.bCSVExportSchroeder)
                    strDatei = strComDateiName = "HisExport_" + strIShopNr + ".csv";
                else if (bUpdate)
                {
                    string strExportID = m_strTimeStampStart_yyyyMMddHHmmss;
                    if (m_Einstellungen.bZipXML)
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + "_" + strExportID + ".zip";
                    else if (m_Einstellungen.bSabuCSV)
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + "_" + strExportID + ".csv";
                    else if (m_Einstellungen.ExportFormatIsJson())
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + "_" + strExportID + ".json";
                    else
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + "_" + strExportID + ".xml";
                }
                else
                {
                    if (m_Einstellungen.bZipXML)
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + ".zip";
                    else if (m_Einstellungen.bSabuCSV)
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + ".csv";
                    else if (m_Einstellungen.ExportFormatIsJson())
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + ".json";
                    else
                        strDatei = strComDateiName = "HisExport_" + strIShopNr + ".xml";
                }

                // The remote folder is the base folder plus the data subfolder, e.g. "export" and
                // "daten" give "export/daten"; a blank base leaves only the data subfolder.
                if (m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis.Trim().Length > 0)
                    strFTPPfad = (m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis + "/" + m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPDatenVerzeichnis);
                else
                    strFTPPfad = m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPDatenVerzeichnis;

                waiter.BeginWait();

                AI_FTP.AI_FTPArt ftpart = (AI_FTP.AI_FTPArt)m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPArt;
                // Error messages are shown only when not running in automatic mode.
                AI_FTP.setShowErrorMsg(!m_bAutoModus);
                // The rename and upload-check options are set on AI_FTP for this upload and set
                // back to false afterwards, so later AI_FTP calls do not inherit them.
                AI_FTP.setRenameFile(m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPRenameFile);
                AI_FTP.setCheckUpload(m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPCheckUpload);

                // The local file is the DBCode.GetSCHUH() folder plus the file name, and the
                // remote name equals the local name.
                iRetVal = AI_FTP.Connect(
                            DBCode.GetSCHUH() + strDatei, strComDateiName
                            , m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer
                            , m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort, strFTPPfad, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv, true, false
                            , AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint ) ? 1 : 0;

                AI_FTP.setRenameFile( false );
                AI_FTP.setCheckUpload( false );
            }
            finally
            {
                // Ending the waiter sits in finally and its own errors are swallowed, so the busy
                // indicator is released whether Connect returned or threw.
                try
                {
                    waiter.EndWait();
                    if ( m_bDebug_AI_Waiter )
                        DBCode.Write_Prot( string.Format( "EndWait AI_Waiter in \"{0}\"", "SchreibeFTP_XML" ) );
                }
                catch
                {
                }
            }

            return iRetVal;
        }

        /// <summary>
        /// Uploads strQuelle from the DBCode.GetSCHUH() folder under the same name with the CSV FTP
        /// settings, and returns 1 or 0 from Connect. Exceptions propagate after the waiter has
        /// been ended.
        /// </summary>
        private int SchreibeFTP_CSV(string strQuelle, string strIShopNr)
        {
            string strDatei, strComDateiName, strFTPPfad;
            int iRetVal = -1;
            AI_Waiter waiter = new AI_Waiter();

            waiter.TitelText = string.Format("{0} / {1}", "iShop-Export CSV", DBCode.DBGetText(114, 1, 6) );

            string strInfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith("\\\\"))
                strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
            waiter.InfoText = strInfoText;
            try
            {
                // The remote file name is taken unchanged from the local name passed in.
                strDatei = strComDateiName = strQuelle;

                // The remote folder is built like the data path in SchreibeFTP_XML, but from the
                // CSV settings' base and data folders.
                if (m_EinstellungenCSV.strFTPVerzeichnis.Trim().Length > 0)
                    strFTPPfad = (m_EinstellungenCSV.strFTPVerzeichnis + "/" + m_EinstellungenCSV.strFTPDatenVerzeichnis);
                else
                    strFTPPfad = m_EinstellungenCSV.strFTPDatenVerzeichnis;

                waiter.BeginWait();

                AI_FTP.AI_FTPArt ftpart = (AI_FTP.AI_FTPArt)m_EinstellungenCSV.iFTPArt;
                AI_FTP.setShowErrorMsg(!m_bAutoModus);
                AI_FTP.setRenameFile(m_EinstellungenCSV.bFTPRenameFile);
                AI_FTP.setCheckUpload(m_EinstellungenCSV.bFTPCheckUpload);

                iRetVal = AI_FTP.Connect(
                    DBCode.GetSCHUH() + strQuelle, strComDateiName,
                    m_EinstellungenCSV.strFTPServer, m_EinstellungenCSV.strFTPBenutzer,
                    m_EinstellungenCSV.strFTPPasswort, strFTPPfad, m_EinstellungenCSV.iPort, m_EinstellungenCSV.bPassiv, true, false
                    , AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_EinstellungenCSV.iFTPTimeout, m_EinstellungenCSV.strFTPFingerprint ) ? 1 : 0;
                // The rename and check options are cleared again after the upload, as in
                // SchreibeFTP_XML.
                AI_FTP.setRenameFile(false);
                AI_FTP.setCheckUpload(false);
            }
            finally
            {
                try
                {
                    waiter.EndWait();
                    if ( m_bDebug_AI_Waiter )
                        DBCode.Write_Prot( string.Format( "EndWait AI_Waiter in \"{0}\"", "SchreibeFTP_CSV" ) );
                }
                catch
                {
                }
            }
            return iRetVal;
        }

        /// <summary>
        /// Opens an FTP run for target iIndexFTP. It writes a local marker
        /// "upload.aktiv&lt;shop&gt;" holding the current time, tests the connection, saves a
        /// changed host fingerprint to the ini file, then uploads the marker as "upload.aktiv" into
        /// the base folder. Returns 1 only if the test and the upload succeed; EndeFTP removes the
        /// remote marker.
        /// </summary>
        private int StartFTP(string strIShopNr, int iIndexFTP, string strIniDatei)
        {
            string strQuelle, strDatei;

            strQuelle = "upload.aktiv" + strIShopNr;
            strDatei = "upload.aktiv";
            // The marker is created relative to the current directory but uploaded from the
            // DBCode.GetSCHUH() folder, so both must refer to the same folder.
            if (File.Exists(strQuelle))
                File.Delete(strQuelle);

            using (FileStream fs = File.Create(strQuelle, 1024))
            {
                // The file holds the culture-formatted current date and time; GetBytes writes no
                // byte-order mark, because that comes only from GetPreamble.
                Byte[] info = new UTF8Encoding(true).GetBytes(DateTime.Now.ToString());
                fs.Write(info, 0, info.Length);
            }

            AI_FTP.AI_FTPArt ftpart = (AI_FTP.AI_FTPArt)m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPArt;
            bool fShouldUpdateFingerprintInIniFile = false;
            AI_FTP.setShowErrorMsg(!m_bAutoModus);
            // Security downgrade is always disabled for the data FTP targets; StartFTP_CSV sets it
            // by export mode.
            AI_FTP.setGiveUpSecurity(false);

            // TestConnection can replace the fingerprint in the settings by ref and raise the flag
            // when the new value should be saved.
            bool bTestErfolgreich = AI_FTP.TestConnection(
                m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer,
                m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv,
                AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), ref m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint, ref fShouldUpdateFingerprintInIniFile,
                m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout );

            if (bTestErfolgreich)
            {
                // The fingerprint is written to the ini file only after a successful test, so a
                // failed test leaves the stored value as it was.
                if (fShouldUpdateFingerprintInIniFile)
                    schreibeINI_FTPFingerprint(strIShopNr, iIndexFTP, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint, strIniDatei);

                // The marker goes into the base folder strFTPVerzeichnis, not the data subfolder
                // used by SchreibeFTP_XML.
                if (AI_FTP.Connect(
                                         DBCode.GetSCHUH() + strQuelle, strDatei
                                         , m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer
                                         , m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv, true, false
                                         , AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint ) == false )
                {
                    return 0;
                }
                else
                    return 1;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Opens a CSV FTP run like StartFTP, using m_EinstellungenCSV. The local marker is always
        /// written and the connection always tested. When bSendUploadAktivFile is false, a
        /// successful test alone returns 1 and no marker is uploaded.
        /// </summary>
        private int StartFTP_CSV(string strIShopNr, string strIniDatei, bool bSendUploadAktivFile)
        {
            string strQuelle, strDatei;
            AI_FTP.AI_FTPArt ftpart;

            strQuelle = "upload.aktiv" + strIShopNr;
            strDatei = "upload.aktiv";
            if (File.Exists(strQuelle))
                File.Delete(strQuelle);

            using( FileStream fs = File.Create( strQuelle, 1024 ) )
            {
                Byte[] info = new UTF8Encoding(true).GetBytes(DateTime.Now.ToString());
                fs.Write(info, 0, info.Length);
            }

            ftpart = (AI_FTP.AI_FTPArt)m_EinstellungenCSV.iFTPArt;
            bool fShouldUpdateFingerprintInIniFile = false;
            AI_FTP.setShowErrorMsg(!m_bAutoModus);
            // CSV export mode 3 allows giving up security and turns off the FTP directory format
            // check; every other mode does the reverse.
            AI_FTP.setGiveUpSecurity(m_Einstellungen.iCSVExportAllgemein == 3);
            AI_FTP.setCheckFormatFTPDIRECTORY(m_Einstellungen.iCSVExportAllgemein != 3);

            bool bTestErfolgreich = AI_FTP.TestConnection(
                m_EinstellungenCSV.strFTPServer, m_EinstellungenCSV.strFTPBenutzer,
                m_EinstellungenCSV.strFTPPasswort, m_EinstellungenCSV.iPort, m_EinstellungenCSV.bPassiv,
                AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), ref m_EinstellungenCSV.strFTPFingerprint, ref fShouldUpdateFingerprintInIniFile,
                m_EinstellungenCSV.iFTPTimeout );

            if (bTestErfolgreich)
            {
                if (fShouldUpdateFingerprintInIniFile)
                    schreibeINI_FTPFingerprintCSV(strIShopNr, m_EinstellungenCSV.strFTPFingerprint, strIniDatei);

                // If bSendUploadAktivFile is false, the && skips Connect and control falls to the
                // else branch, returning 1.
                if (bSendUploadAktivFile 
                    && AI_FTP.Connect(
                                    DBCode.GetSCHUH() + strQuelle, strDatei
                                    , m_EinstellungenCSV.strFTPServer, m_EinstellungenCSV.strFTPBenutzer
                                    , m_EinstellungenCSV.strFTPPasswort, m_EinstellungenCSV.strFTPVerzeichnis, m_EinstellungenCSV.iPort, m_EinstellungenCSV.bPassiv, true, false
                                    , AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_EinstellungenCSV.iFTPTimeout, m_EinstellungenCSV.strFTPFingerprint) == false)
                {
                    return 0;
                }
                else
                    return 1;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Deletes the remote "upload.aktiv" from the base folder of target iIndexFTP, closing the
        /// run StartFTP opened. Returns 1 if AI_FTP.LoescheDatei reports success, else 0. The local
        /// marker file is not touched.
        /// </summary>
        private int EndeFTP(string strIShopNr, int iIndexFTP)
        {
            string strQuelle = "upload.aktiv";

            AI_FTP.AI_FTPArt ftpart = (AI_FTP.AI_FTPArt)m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPArt;
            AI_FTP.setShowErrorMsg(!m_bAutoModus);

            bool bLoescheDatei = AI_FTP.LoescheDatei(
                strQuelle, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer,
                m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort,
                m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv, AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint );

            if (!bLoescheDatei)
                return 0;
            else
                return 1;
        }

        /// <summary>
        /// Closes a CSV FTP run. It must get the same bSendUploadAktivFile value as StartFTP_CSV:
        /// with false nothing was uploaded, so nothing is deleted and 1 is returned.
        /// </summary>
        private int EndeFTP_CSV(string strIShopNr, bool bSendUploadAktivFile)
        {
            string strQuelle;
            AI_FTP.AI_FTPArt ftpart;

            if (bSendUploadAktivFile)
            {
                strQuelle = "upload.aktiv";

                ftpart = (AI_FTP.AI_FTPArt)m_EinstellungenCSV.iFTPArt;
                AI_FTP.setShowErrorMsg(!m_bAutoModus);

                bool bLoescheDatei = AI_FTP.LoescheDatei(
                    strQuelle, m_EinstellungenCSV.strFTPServer, m_EinstellungenCSV.strFTPBenutzer,
                    m_EinstellungenCSV.strFTPPasswort, m_EinstellungenCSV.strFTPVerzeichnis, m_EinstellungenCSV.iPort,
                    m_EinstellungenCSV.bPassiv, AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_EinstellungenCSV.iFTPTimeout, m_EinstellungenCSV.strFTPFingerprint );

                if (!bLoescheDatei)
                    return 0;
                else
                    return 1;
            }
            else
            {
                return 1;
            }
        }

        /// <summary>
        /// Uploads the selected images to FTP target iIndexFTP in one batch. It applies the same
        /// category filtering and renaming as SchreibeBilder and clears bStatusOK on list entries
        /// whose upload failed. Returns 0 when the batch call fails as a whole, otherwise 1.
        /// </summary>
        private int SchreibeFTPBilder(int iIndexFTP, ref List<AI_IShopBilder> listFTPBilder)
        {
            bool fBilderOk = false;
            AI_Waiter waiter = new AI_Waiter();

            waiter.TitelText = string.Format("{0} / {1}", "iShop-Export", DBCode.DBGetText(114, 1, 7) + ( iIndexFTP > 0 ? " FTP " + ( iIndexFTP + 1 ).ToString() : "" ));

            string strInfoText = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith("\\\\"))
                strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
            waiter.InfoText = strInfoText;
            try
            {
                // Both arrays are sized to the list and filled at the same index i, so entry a of
                // the arrays always belongs to list entry a when failures are matched later.
                string[] strImageDateiMitPfad = new string[listFTPBilder.Count];
                string[] strImageDatei = new string[listFTPBilder.Count];
                string[] strImageDateiUploaded;
                string strQuelle;
                string strFTPPfad;
                string strKat;

                // The remote image folder is the base folder plus the image subfolder, or the
                // image subfolder alone when the base is blank.
                if (m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis.Trim().Length > 0)
                    strFTPPfad = (m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis + "/" + m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBilderVerzeichnis);
                else
                    strFTPPfad = m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBilderVerzeichnis;
                for (int i = 0; i < listFTPBilder.Count; i++)
                {
                    // The full local path is stored before any filter can skip the entry, so every
                    // array slot has a source path.
                    strImageDateiMitPfad[i] = listFTPBilder[i].strDateiMitPfad;
                    strQuelle = listFTPBilder[i].strDatei;
                    bool bKat1Geloescht = false;

                    // Skipped offline-image names leave their target name null.
                    if (strQuelle.IndexOf('O', 6, 1) == 6)              // Offlineimage kopieren?
                    {
                        continue;
                    }

                    if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('O', 8, 1) == 8)
                    {                                                   // nur Offlineimage
                        continue;
                    }

                    strKat = "0";
                    if (strQuelle.Substring(6, 1) == "_")
                        strKat = strQuelle.Substring(7, 1);

                    // Entries of unselected categories get the target name "xxx.xxx" instead of
                    // staying null.
                    if (!m_Einstellungen.listBildKategorien.Contains(strKat))
                    {
                        strImageDatei[i] = "xxx.xxx";
                        continue;
                    }

                    strQuelle = listFTPBilder[i].strDatei;

                    // Renumbering with category 0 unselected follows SchreibeBilder:
                    // "ABCDEF_1_2.jpg" becomes "ABCDEF_2.jpg", "ABCDEF_1.jpg" becomes
                    // "ABCDEF.jpg", "ABCDEF_3.jpg" becomes "ABCDEF_2.jpg", and any other shape is
                    // skipped with a null target.
                    if (!m_Einstellungen.listBildKategorien.Contains("0"))
                    {
                        if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('_', 8, 1) == 8)
                        {
                            if (m_Einstellungen.bCSVExportSchroeder || m_Einstellungen.bKompBildKatModus)
                            {
                                if (strQuelle.IndexOf('1', 7, 1) == 7)
                                {
                                    strQuelle = strQuelle.Remove(7, 2);
                                    bKat1Geloescht = true;
                                }
                                else
                                {
                                    int iKategorie = Convert.ToInt32(strQuelle.Substring(7, 1));
                                    if (iKategorie >= 2 && iKategorie <= 9)
                                    {
                                        iKategorie--;
                                        strQuelle = strQuelle.Remove(7, 1);
                                        strQuelle = strQuelle.Insert(7, iKategorie.ToString());
                                    }
                                }
                            }
                        }
                        else if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('.', 8, 1) == 8)
                        {
                            if (m_Einstellungen.bCSVExportSchroeder || m_Einstellungen.bKompBildKatModus)
                            {
                                if (strQuelle.IndexOf('1', 7, 1) == 7)
                                {
                                    strQuelle = strQuelle.Remove(6, 2);
                                }
                                else
                                {
                                    int iKategorie = Convert.ToInt32(strQuelle.Substring(7, 1));
                                    if (iKategorie >= 2 && iKategorie <= 9)
                                    {
                                        iKategorie--;
                                        strQuelle = strQuelle.Remove(7, 1);
                                        strQuelle = strQuelle.Insert(7, iKategorie.ToString());
                                    }
                                }
                            }
                        }
                        else
                            continue;
                    }

                    // The padding uses two separate ifs; after the first inserts "0", index 8
                    // holds the digit, so "ABCDEF_2.jpg" becomes "ABCDEF_02.jpg" only once.
                    if (m_Einstellungen.bBildKat2Stellig && !bKat1Geloescht)
                    {
                        if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('.', 8, 1) == 8)
                        {
                            strQuelle = strQuelle.Insert(7, "0");
                        }
                        if (strQuelle.IndexOf('_', 6, 1) == 6 && strQuelle.IndexOf('_', 8, 1) == 8)
                        {
                            strQuelle = strQuelle.Insert(7, "0");
                        }

                    }
                    // The final name is stored only for entries that passed every filter.
                    strImageDatei[i] = strQuelle;
                }

                waiter.BeginWait();

                AI_FTP.AI_FTPArt ftpart = (AI_FTP.AI_FTPArt)m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPArt;
                AI_FTP.setShowErrorMsg(!m_bAutoModus);

                fBilderOk = AI_FTP.SendFilesOnFTPServer(
                    ref strImageDateiMitPfad, ref strImageDatei, out strImageDateiUploaded
                    , m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer,
                    m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort, strFTPPfad, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv,
                    false, AI_FTP.getProtokoll(ftpart), AI_FTP.getFtpSecure(ftpart), m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint );
                // A true result means the connection worked. List elements whose file is named in
                // strImageDateiUploaded are marked as failed.
                if (fBilderOk) // einzelne Dateien auf den FTP-Server konnten nicht kopiert werden
                {
                    // A list entry is marked failed if its target name or its full local path
                    // appears among the returned names; the null check skips entries that got no
                    // target name.
                    if (strImageDateiUploaded.Length != 0)
                    {
                        for (int a = 0; a < listFTPBilder.Count; a++)
                            if ((strImageDatei[a] != null && Array.IndexOf(strImageDateiUploaded, strImageDatei[a]) >= 0) || Array.IndexOf(strImageDateiUploaded, strImageDateiMitPfad[a]) >= 0)
                                listFTPBilder[a].bStatusOK = false;
                    }
                }
            }
            finally
            {
                try
                {
                    waiter.EndWait();
                    if ( m_bDebug_AI_Waiter )
                        DBCode.Write_Prot( string.Format( "EndWait AI_Waiter in \"{0}\"", "SchreibeFTPBilder" ) );
                }
                catch
                {
                }
            }

            // Only a failed batch call returns 0; per-file failures still return 1 and are
            // reported through bStatusOK.
            if (!fBilderOk) // die ganze FTP-Verbindung funkioniert nicht mehr
                return 0;
            else
                return 1;
        }

        /// <summary>
        /// Records the export of each image still flagged OK in ISHOPFTP, keyed by article number
        /// plus shop number, storing its tick value and strLastExport. Existing rows are updated
        /// and missing ones appended. Returns -1 if the table cannot be opened or selected,
        /// otherwise 1; rows that cannot be locked are skipped without notice.
        /// </summary>
        private int SchreibeDBBilder(string strIShopNr, List<AI_IShopBilder> listFTPBilder, string strLastExport)
        {
            using (DBDatei dbdISHOPFTP = new DBDatei("ISHOPFTP"))
            {
                if (!dbdISHOPFTP.isValid() || dbdISHOPFTP.select("ISHOPFTP") != DBDatei.SUCCESS)
                {
                    // The table is closed only if it was opened, before returning -1.
                    if (dbdISHOPFTP.isValid())
                        dbdISHOPFTP.close();
                    return -1;
                }
                for (int a = 0; a < listFTPBilder.Count; a++)
                {
                    // Entries whose upload failed keep their old ISHOPFTP state, so they are not
                    // recorded as exported.
                    if (listFTPBilder[a].bStatusOK)
                    {
                        // The key is the plain concatenation, e.g. article "A100" and shop "3"
                        // give "A1003".
                        if (dbdISHOPFTP.HISSeek(listFTPBilder[a].strIArtNr + strIShopNr) == DBDatei.SUCCESS)
                        {
                            if (dbdISHOPFTP.HISLock())
                            {
                                // The ticks are stored as their decimal string.
                                dbdISHOPFTP.Put("TICK", listFTPBilder[a].lTicks.ToString());
                                dbdISHOPFTP.Put("LASTEXPORT", strLastExport);
                                dbdISHOPFTP.unlock();
                            }
                        }
                        else
                        {
                            // New rows get IARTNR and ISHOPNR as well, so a later HISSeek with the
                            // same concatenated key can find them.
                            if (dbdISHOPFTP.NeuAppend() == DBCode.__r4success)
                            {
                                if (dbdISHOPFTP.HISLock())
                                {
                                    dbdISHOPFTP.Put("IARTNR", listFTPBilder[a].strIArtNr);
                                    dbdISHOPFTP.Put("ISHOPNR", strIShopNr);
                                    dbdISHOPFTP.Put("TICK", listFTPBilder[a].lTicks.ToString());
                                    dbdISHOPFTP.Put("LASTEXPORT", strLastExport);
                                    dbdISHOPFTP.unlock();
                                }
                            }
                        }
                    }
                }
                // The isValid check here guards the close call after the loop.
                if (dbdISHOPFTP.isValid())
                    dbdISHOPFTP.close();
            }
            return 1;
        }
    }
}
