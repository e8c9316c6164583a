/*
 * Sends article, price and stock data, shipping confirmations and ASIN data for shops to Amazon
 * through a native DLL, and uses the TXSTATUS table to track each export. The static entry points
 * resolve a shop, stop when it has no TradeX ID, and otherwise build an instance. The constructor
 * loads the shop's seller settings from TXUSRDAT and copies them into the shared INI file before
 * the instance runs one job. Per open export, bearbeiteDS submits product data first, and price
 * and stock data only after products are done. pruefeStatus polls pending submission IDs, writes
 * new statuses back, imports ASINs, mails error summaries when product data finishes, and archives
 * exports once all parts are complete. All files live in one XChange\TradeX folder tree built by
 * helpers that create folders on demand.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.Collections;
using System.Runtime.InteropServices;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using TaldeVik;//Datenbank
using WinSCP;
using System.Net.Mail;
using MidaVik.SharpZipLib.Zip;

namespace MiroRo.DrareFen
{
    public class AI_TradeX_Net : MiroRo.AI_Modell
    {
        /// <summary>
        /// Processing state of one submission, stored as its integer value (SUBMITTED 0,
        /// IN_PROGRESS 1, DONE 2) in the ARTIKELSTA, PREISESTA and BESTANDSTA fields of TXSTATUS.
        /// It is compared with the status numbers the native status calls return.
        /// </summary>
        public enum SubmissionStatus { SUBMITTED, IN_PROGRESS, DONE }

        /// <summary>
        /// Shop number as passed to the constructor; m_strShopNr holds the same number as
        /// zero-padded text for keys and INI sections.
        /// </summary>
        private int m_iShopNr = 0;
        
        /// <summary>
        /// Native entry points use stdcall and pass strings as ANSI char pointers. Each returns
        /// true when the call itself succeeded and reports a further result code in iErgebnis,
        /// which callers check for 0 before trusting a returned submission ID. AmazonProdukte,
        /// AmazonPreise and AmazonBestaende take the shop number, a source file and the INI path,
        /// and hand back the submission ID that bearbeiteDS stores in TXSTATUS.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonProdukte([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                  [MarshalAs(UnmanagedType.LPStr)] string strQuelldatei,
                                                  [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                  [MarshalAs(UnmanagedType.LPStr)] out string strSubmisionID,
                                                  out int iErgebnis);
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonPreise([MarshalAs(UnmanagedType.LPStr)] string strShopID, 
                                                [MarshalAs(UnmanagedType.LPStr)] string strQuelldatei,
                                                [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                [MarshalAs(UnmanagedType.LPStr)] out string strSubmisionID,
                                                out int iErgebnis);
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonBestaende([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strQuelldatei,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                   [MarshalAs(UnmanagedType.LPStr)] out string strSubmisionID,
                                                   out int iErgebnis);
        /// <summary>
        /// Queries one submission ID; the status number returned in iStatus is compared with
        /// SubmissionStatus values, and the answer file path is passed for the DLL's output.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonGetStatus([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strSubmisionID,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei,
                                                   out int iStatus,
                                                   out int iErgebnis);
        /// <summary>
        /// Batch variant used by pruefeStatus: the source file lists one submission ID per line,
        /// and the caller then reads the answer file as INI, with one section per ID and a status
        /// key.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonGetStatusMultiID([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strQuelldatei,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                   [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei,
                                                   out int iErgebnis);
        /// <summary>
        /// Called once a product submission reaches DONE; on success pruefeStatus imports the ASIN
        /// file and searches the answer file's folder for GetFeedSubmissionResult XML files
        /// carrying the submission ID.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonGetResults([MarshalAs(UnmanagedType.LPStr)] string strShopID, 
                                                    [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                    [MarshalAs(UnmanagedType.LPStr)] string strSubmisionID,
                                                    [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei,
                                                    out int iErgebnis);
        /// <summary>
        /// Order import into an answer file; unlike the send calls it takes no source file.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonOrderimport([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                     [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                     [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei,
                                                     out int iErgebnis);
        /// <summary>
        /// Sends the merged shipping-confirmation XML built by sendeStatusbericht; the caller
        /// decides between normal and _FEHLER archiving by the bool alone.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonVersandbestaetigung([MarshalAs(UnmanagedType.LPStr)] string strShopID,
                                                             [MarshalAs(UnmanagedType.LPStr)] string strQuelldatei, 
                                                             [MarshalAs(UnmanagedType.LPStr)] string strIniDatei,
                                                             [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei,
                                                             out int iErgebnis);
        /// <summary>
        /// Converts a source file into an answer file; reached through the public wrapper
        /// AmazonOrderReport2ValdeZaXML.
        /// </summary>
        [DllImport("Multichannel.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        private static extern bool AmazonTestImport([MarshalAs(UnmanagedType.LPStr)] string strQuelldatei,
                                                    [MarshalAs(UnmanagedType.LPStr)] string strAntwortdatei);

        /// <summary>
        /// Shop number padded to LenShopNr digits; it prefixes the TXUSRDAT and TXSTATUS keys and
        /// names the shop's section in the INI file.
        /// </summary>
        private string m_strShopNr = "";
        /// <summary>
        /// TradeX ID of the shop; it follows the shop number in the TXUSRDAT and TXSTATUS keys and
        /// is part of the section names read from HisTradeX.txt.
        /// </summary>
        private string m_strID = "";
        /// <summary>
        /// Seller ID, MultiChannel number and token from TXUSRDAT; they stay empty when the shop
        /// row is not found, and the constructor writes them into the INI.
        /// </summary>
        private string m_strSellerID = "";
        private string m_strMultiChannelNr = "";
        private string m_strAmazonToken = "";
        /// <summary>
        /// Export mode from EXPMODARTI; the value Q lets pruefeStatus mark product data DONE from
        /// its send date alone, without a submission ID.
        /// </summary>
        private string m_strExportModusArtikel = "";
        private string m_strDebugDatei = "";
        /// <summary>
        /// Shared INI file in the GetUSER() folder. It holds the mail settings, the status-mail
        /// timestamp, and the seller data that the constructor writes. The native send and status
        /// calls receive its path.
        /// </summary>
        private string m_strIniDatei = TaldeVik.DBCode.GetUSER() + "HisTradeX.INI";
        /// <summary>
        /// ASIN import file read by importiereAmazonASIN and deleted after a complete import. These
        /// initializers call getPfad_Amazon_ASIN, so every construction creates the Amazon_ASIN
        /// folder if it is missing.
        /// </summary>
        private string m_strAmazonAsinDatei = getPfad_Amazon_ASIN() + "MCDLLASIN.txt";
        /// <summary>
        /// Rejected ASIN lines are appended to this file unchanged, and to the _INFO file with the
        /// reason added.
        /// </summary>
        private string m_strAmazonAsinImportFehler = getPfad_Amazon_ASIN() + "IMPORTFEHLER.txt";
        private string m_strAmazonAsinImportFehlerInfo = getPfad_Amazon_ASIN() + "IMPORTFEHLER_INFO.txt";
        /// <summary>
        /// Regular recipients for error and status mails, read from the shop's INI section; an
        /// empty TO value turns those mails off.
        /// </summary>
        private string m_strEMail_TO = "";
        private string m_strEMail_CC = "";
        private string m_strEMail_BCC = "";
        /// <summary>
        /// Test recipients get every feed result file as an attachment, and status mails with the
        /// MultiChannel number in the subject; an empty TO value turns them off.
        /// </summary>
        private string m_strTestEMail_TO = "";
        private string m_strTestEMail_CC = "";
        private string m_strTestEMail_BCC = "";
        /// <summary>
        /// Last AZDAT+AZZEIT value reported by sendeEMailStatusTradeX; it is kept in the INI so
        /// that the next report covers only newer TXSTATUS rows.
        /// </summary>
        private string m_strEMail_Status_Timestamp = "";

        /// <summary>
        /// Loads the shop's settings for one TradeX ID. An empty debug path falls back to the
        /// shop's daily file from getDebugDatei. When TXUSRDAT cannot be opened or has no row for
        /// the shop, the failure is only logged, the fields stay empty, and the INI is not written.
        /// </summary>
        public AI_TradeX_Net(int iShopNr, string strID, string strDebugDatei)
        {
            m_iShopNr = iShopNr;
            // Builds a format such as {0:D03} from the configured length; with length 3, shop 7
            // becomes 007, the same text getPfad_Root(int) uses as the folder name.
            m_strShopNr = string.Format("{0:D0" + MiroRo.Misc.AI_Einstellungen.LenShopNr + "}", iShopNr);
            m_strID = strID;
            if (strDebugDatei != string.Empty)
            {
                m_strDebugDatei = strDebugDatei;
            }
            else
            { m_strDebugDatei = AI_TradeX_Net.getDebugDatei(m_iShopNr); }

            if (m_strShopNr != string.Empty && m_strID != string.Empty)
            {
                using (TaldeVik.DBDatei TXUSRDAT = new DBDatei("TXUSRDAT"))
                {
                    if (TXUSRDAT.isValid() && TXUSRDAT.select("TXUSRDAT") == DBCode.__r4success)
                    {
                        // TXUSRDAT is keyed by the padded shop number directly followed by the
                        // TradeX ID.
                        bool bSeek = (TXUSRDAT.HISSeek(m_strShopNr + m_strID) == DBCode.__r4success);
                        if (bSeek)
                        {
                            m_strSellerID = TXUSRDAT.GetTrim("SELLERID");
                            m_strMultiChannelNr = TXUSRDAT.GetTrim("MULTCHANNR");
                            m_strAmazonToken = TXUSRDAT.GetTrim("AMZTOKEN");
                            m_strExportModusArtikel = TXUSRDAT.GetTrim("EXPMODARTI");

                            // Mail settings come from the shop's INI section. The defaults passed
                            // are the test fields, which are still empty at this point, so a
                            // missing key yields an empty string.
                            m_strEMail_TO = MiroRo.MiroRoNET.GetIni(m_strShopNr, "EMail_TO", m_strTestEMail_TO, m_strIniDatei);
                            m_strEMail_CC = MiroRo.MiroRoNET.GetIni(m_strShopNr, "EMail_CC", m_strTestEMail_CC, m_strIniDatei);
                            m_strEMail_BCC= MiroRo.MiroRoNET.GetIni(m_strShopNr, "EMail_BCC", m_strTestEMail_BCC, m_strIniDatei);
                            m_strTestEMail_TO = MiroRo.MiroRoNET.GetIni(m_strShopNr, "TestEMail_TO", m_strTestEMail_TO, m_strIniDatei);
                            m_strTestEMail_CC = MiroRo.MiroRoNET.GetIni(m_strShopNr, "TestEMail_CC", m_strTestEMail_CC, m_strIniDatei);
                            m_strTestEMail_BCC = MiroRo.MiroRoNET.GetIni(m_strShopNr, "TestEMail_BCC", m_strTestEMail_BCC, m_strIniDatei);
                            m_strEMail_Status_Timestamp = MiroRo.MiroRoNET.GetIni(m_strShopNr, "EMail_Status_Timestamp", m_strEMail_Status_Timestamp, m_strIniDatei);

                            // Writes the ASIN folder into section Allgemein and the TXUSRDAT
                            // values into the shop's section of the INI that the native calls
                            // receive; this repeats on every construction.
                            MiroRo.MiroRoNET.SetIni(AI_TradeX_Net.getPfad_Amazon_ASIN(), "Allgemein", "Amazon_ASINDatei", m_strIniDatei);
                            MiroRo.MiroRoNET.SetIni(m_strSellerID, m_strShopNr, "Amazon_VerkaeuferID", m_strIniDatei);
                            MiroRo.MiroRoNET.SetIni(m_strMultiChannelNr, m_strShopNr, "Amazon_MultichannelNr", m_strIniDatei);
                            MiroRo.MiroRoNET.SetIni(m_strAmazonToken, m_strShopNr, "Amazon_Token", m_strIniDatei);
                        }
                        else
                        { schreibeDebugDatei(string.Format("Einstellungen für Shop {0} konnten in TXUSRDAT nicht gefunden werden!", m_iShopNr)); }
                    }
                    else
                    { this.schreibeDebugDatei("Datei TXUSRDAT konnte nicht geöffnet werden!"); }
                    // Closed explicitly before the using block disposes the handle.
                    TXUSRDAT.close();
                }
            }            
        }

		/// <summary>
		/// The finalizer path calls Dispose(false), which only sets the disposed flag and skips
		/// closeDateien.
		/// </summary>
		~AI_TradeX_Net()
		{
			Dispose(false);
		}
		/// <summary>
		/// Standard dispose pattern on the base class flag m_bDisposed; closeDateien runs at most
		/// once, and only for an explicit Dispose.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!this.m_bDisposed)
			{
				if (disposing)
				{
					closeDateien();
				}
				m_bDisposed = true;
			}
		}

        /// <summary>
        /// Nothing to close, because each method here opens its own DBDatei locally and closes it
        /// before returning.
        /// </summary>
        public override void closeDateien()
        {
        }

        /// <summary>
        /// Raw EXPMODARTI value from TXUSRDAT; empty when the shop row was not found.
        /// </summary>
        public string ExportModusArtikel
        {
            get { return m_strExportModusArtikel; }
        }

        /// <summary>
        /// Instance logging into the debug file chosen in the constructor.
        /// </summary>
        private void schreibeDebugDatei(string strText)
        {
            schreibeDebugDatei(m_strDebugDatei, strText);
        }

        /// <summary>
        /// Runs one send step for a single export. It seeks TXSTATUS by shop number, TradeX ID and
        /// export ID and hands a found row to bearbeiteDS. Open failures and exceptions are
        /// swallowed, and the finally block closes and disposes the table.
        /// </summary>
        public int sendeExportID(string strExportID)
        {
            int iErgebnis = -1;

            TaldeVik.DBDatei TXSTATUS = null;
            try
            {
                TXSTATUS = new DBDatei("TXSTATUS");
                if (TXSTATUS.isValid() && TXSTATUS.select("TXSTATUS") == DBCode.__r4success)
                {
                    // Key: padded shop number plus TradeX ID plus export ID; a missing row does
                    // nothing.
                    bool bSeek = (TXSTATUS.HISSeek(m_strShopNr + m_strID + strExportID) == DBCode.__r4success);
                    if (bSeek)
                    {
                        bearbeiteDS(ref TXSTATUS);
                    }
                }
                else { }
            }
            catch { }
            finally
            {
                // Closing only a valid handle before Dispose covers both a failed open and an
                // exception thrown part way through.
                if (TXSTATUS != null) 
                {
                    if (TXSTATUS.isValid()) 
                    { 
                        TXSTATUS.close();
                    } 
                    TXSTATUS.Dispose();     
                }
            }

            return iErgebnis;
        }

        /// <summary>
        /// Advances one TXSTATUS row by one stage per call, and the row must already be positioned.
        /// Product data goes first. Prices and stock are sent only when product export is off or
        /// its submission is DONE, so a row that submits products now waits for a later
        /// pruefeStatus pass. A part counts as sent once both its DAT and SID fields are filled,
        /// which keeps it from being sent twice.
        /// </summary>
        private void bearbeiteDS(ref TaldeVik.DBDatei TXSTATUS)
        {
            string strExportID = TXSTATUS.GetTrim("EXPORTID");
            this.schreibeDebugDatei(string.Format("Prüfe offene Vorgänge für Export-ID {0}", strExportID));
            // Product data is due when the export flag is 1 and neither a send time nor a
            // submission ID is stored yet.
            if (TXSTATUS.GetStr("ARTIKELEXP") == "1" && TXSTATUS.GetTrim("ARTIKELDAT") == string.Empty && TXSTATUS.GetTrim("ARTIKELSID") == string.Empty)
            {               
                // Send time as yyyyMMddHHmmss, the 14-character form that the status mail later
                // cuts into date and time.
                string strTimestamp = DateTime.Now.ToString("yyyyMMddHHmmss");
                string strSubmisionID = "";
                int iErgebnis;
                // Source file: the export's own folder under ArtikelExport plus the DATEINAME
                // field.
                string strQuelldatei = getPfad_Artikelexport(m_iShopNr, TXSTATUS.GetTrim("EXPORTID")) + TXSTATUS.GetTrim("DATEINAME");

                this.schreibeDebugDatei("  Aufruf von Funktion \"AmazonProdukte\"");
                if (AI_TradeX_Net.AmazonProdukte(m_strShopNr, strQuelldatei, m_strIniDatei, out strSubmisionID, out iErgebnis))
                {
                    this.schreibeDebugDatei(string.Format("  Submission-ID: {0} / Ergebnis {1}", strSubmisionID, iErgebnis)); 
                    // If the DLL fails, returns a non-zero result or gives no ID, the fields stay
                    // empty, so the same send is tried again on the next pass.
                    if (iErgebnis == 0 && strSubmisionID != string.Empty)//nur, wenn iErgebnis=0
                    {
                        // Both fields are written together under HISLock on the current record.
                        TXSTATUS.HISLock();
                        TXSTATUS.Put("ARTIKELDAT", strTimestamp);
                        TXSTATUS.Put("ARTIKELSID", strSubmisionID);
                        TXSTATUS.unlock();
                    }
                }
                else 
                { this.schreibeDebugDatei("  Fehler bei Funktion \"AmazonProdukte\""); }
            }
            else
            {
                this.schreibeDebugDatei("  Es müssen keine Produktdaten gesendet werden oder Produktdaten wurden bereits gesendet"); 
                // Gate for prices and stock: either no product export at all, or product data sent
                // with both fields set and a status of DONE.
                if (TXSTATUS.GetStr("ARTIKELEXP") == "0" || (TXSTATUS.GetTrim("ARTIKELDAT") != string.Empty && TXSTATUS.GetTrim("ARTIKELSID") != string.Empty && TXSTATUS.GetInt("ARTIKELSTA") == (int)AI_TradeX_Net.SubmissionStatus.DONE))
                {     
                    string strTimestamp = DateTime.Now.ToString("yyyyMMddHHmmss");
                    string strSubmisionID = "";
                    int iErgebnis;
                    // Prices and stock are read from the same source file as the products.
                    string strQuelldatei = getPfad_Artikelexport(m_iShopNr, TXSTATUS.GetTrim("EXPORTID")) + TXSTATUS.GetTrim("DATEINAME");

                    if (TXSTATUS.GetStr("PREISEEXP") == "1" && TXSTATUS.GetTrim("PREISEDAT") == string.Empty && TXSTATUS.GetTrim("PREISESID") == string.Empty)
                     {
                        this.schreibeDebugDatei("  Aufruf von Funktion \"AmazonPreise\"");
                        if (AI_TradeX_Net.AmazonPreise(m_strShopNr, strQuelldatei, m_strIniDatei, out strSubmisionID, out iErgebnis))
                        {
                            this.schreibeDebugDatei(string.Format("  Submission-ID: {0}", strSubmisionID));

                            if (iErgebnis == 0 && strSubmisionID != string.Empty)
                            {
                                TXSTATUS.HISLock();
                                TXSTATUS.Put("PREISEDAT", strTimestamp);
                                TXSTATUS.Put("PREISESID", strSubmisionID);
                                TXSTATUS.unlock();
                            }
                         }
                         else 
                        { this.schreibeDebugDatei("  Fehler bei Funktion \"AmazonPreise\""); }
                    }

                    // Stock is handled independently of the price outcome, so a failed price send
                    // does not block the stock send in the same pass.
                    strTimestamp = DateTime.Now.ToString("yyyyMMddHHmmss");
                    strSubmisionID = "";
                    iErgebnis = 0;
                    if (TXSTATUS.GetStr("BESTANDEXP") == "1" && TXSTATUS.GetTrim("BESTANDDAT") == string.Empty && TXSTATUS.GetTrim("BESTANDSID") == string.Empty)
                    {
                        this.schreibeDebugDatei("  Aufruf von Funktion \"AmazonBestaende\"");
                        if (AI_TradeX_Net.AmazonBestaende(m_strShopNr, strQuelldatei, m_strIniDatei, out strSubmisionID, out iErgebnis))
                        {
                            this.schreibeDebugDatei(string.Format("  Submission-ID: {0}", strSubmisionID));

                            if (iErgebnis == 0 && strSubmisionID != string.Empty)
                            {
                                TXSTATUS.HISLock();
                                TXSTATUS.Put("BESTANDDAT", strTimestamp);
                                TXSTATUS.Put("BESTANDSID", strSubmisionID);
                                TXSTATUS.unlock();
                            }
                        }
                        else 
                        { this.schreibeDebugDatei("  Fehler bei Funktion \"AmazonBestaende\""); }
                    }
                }
                else
                { this.schreibeDebugDatei("  Preis- und Bestandsdaten können noch nicht gesendet werden, da die Produktdaten noch nicht gesendet wurden oder die Verarbeitung der Produktdaten noch nicht abgeschlossen ist"); }
            }
        }

        /// <summary>
        /// Entry point for one shop. It replaces an empty debug path with the shop's daily file and
        /// returns -1 when the shop has no TradeX ID. Otherwise it runs pruefeStatus in update
        /// mode, which both polls statuses and sends data that has become due.
        /// </summary>
        public static int sendeShop(int iShopNr, string strDebugDatei)
        {
            int iErgebnis = -1;
            int iAnzahlOffen = 0;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_TradeX_Net.getDebugDatei(iShopNr);
            }
            schreibeDebugDatei(strDebugDatei, "Aufruf von Funktion \"sendeShop\"");

            using (AI_DrareFen shop = AI_DrareFen.getObject(iShopNr))
            {
                string strID = shop.getTradeXId().Trim();
                if (strID == string.Empty)
                {
                    schreibeDebugDatei(strDebugDatei, string.Format("TradeX-Modus ist für Shop {0} nicht aktiviert!", iShopNr));
                    return iErgebnis;
                }

                AI_TradeX_Net tradeX = new AI_TradeX_Net(iShopNr, strID, strDebugDatei);

                // The open count gathered by pruefeStatus stays local; only its return value is
                // passed on.
                iErgebnis = tradeX.pruefeStatus(true, ref iAnzahlOffen);
            }

            return iErgebnis;
        }

        /// <summary>
        /// Runs sendeShop for each shop from getObjList and returns the result of the last shop, or
        /// -1 when the list is empty; each shop logs into its own daily debug file.
        /// </summary>
        public static int sendeAlleShops()
        {
            int iErgebnis = -1;            

            foreach (AI_DrareFen shop in AI_DrareFen.getObjList())
            {
                string strDebugDatei = AI_TradeX_Net.getDebugDatei(shop.getShopNr());
                schreibeDebugDatei(strDebugDatei, "Aufruf von Funktion \"sendeAlleShops\"");

                iErgebnis = AI_TradeX_Net.sendeShop(shop.getShopNr(), strDebugDatei);
            }            
            
            return iErgebnis;
        }

        /// <summary>
        /// Read-only count: pruefeStatus with bAktualisieren false gathers pending submission IDs
        /// without calling the DLL or writing TXSTATUS. Returns 0 when the shop has no TradeX ID.
        /// </summary>
        public static int AnzahlOffeneMeldungen(int iShopNr, string strDebugDatei)
        {
            int iOffen = 0;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_TradeX_Net.getDebugDatei(iShopNr);
            }
            schreibeDebugDatei(strDebugDatei, "Aufruf von Funktion \"AnzahlOffeneMeldungen\"");

            using (AI_DrareFen shop = AI_DrareFen.getObject(iShopNr))
            {
                string strID = shop.getTradeXId().Trim();
                if (strID == string.Empty)
                {
                    schreibeDebugDatei(strDebugDatei, string.Format("TradeX-Modus ist für Shop {0} nicht aktiviert!", iShopNr));
                    return 0;
                }

                AI_TradeX_Net tradeX = new AI_TradeX_Net(iShopNr, strID, strDebugDatei);

                // Counts distinct pending submission IDs, so two rows sharing one ID count once.
                tradeX.pruefeStatus(false, ref iOffen);
            }

            return iOffen;
        }

        /// <summary>
        /// Makes two passes over TXSTATUS for this shop's rows without an ERLEDIGT date. The first
        /// pass collects each pending submission ID (export flag 1, ID set, status not DONE) once.
        /// Without bAktualisieren, only the number of those IDs is returned in iAnzahlOffen. With
        /// it, statuses are fetched from the DLL. A second pass then writes changes, fetches
        /// results for finished product data, marks complete rows done, archives them, and calls
        /// bearbeiteDS on rows still open.
        /// </summary>
        private int pruefeStatus(bool bAktualisieren, ref int iAnzahlOffen)
        {
            int iErgebnis = -1;

            string strSID;
            string strExportID;
            int iStatus;
            int iErgebnis2;
            string strAntwortdatei;
            // One start time names the answer files and also serves as the ERLEDIGT date and the
            // zip suffix, so all files of one run share it.
            DateTime dtStart = DateTime.Now;
            iAnzahlOffen = 0;

            TaldeVik.DBDatei TXSTATUS = null;
            try
            {
                TXSTATUS = new DBDatei("TXSTATUS");
                if (TXSTATUS.isValid() && TXSTATUS.select("TXSTATUS") == DBCode.__r4success)
                {
                    // slSIDs maps a submission ID to its fetched status, -1 until known; slSIDs2
                    // maps it to the export ID used in logs and for the answer-file folder.
                    SortedList<string, int> slSIDs = new SortedList<string, int>();
                    SortedList<string, string> slSIDs2 = new SortedList<string, string>();
                    TXSTATUS.HISTop();
                    while (! TXSTATUS.eof())
                    {
                        // ISHOPNR is parsed with Convert.ToInt32 and compared with the numeric
                        // shop number; rows with an ERLEDIGT date count as finished and are
                        // skipped.
                        if (Convert.ToInt32(TXSTATUS.GetTrim("ISHOPNR")) == m_iShopNr && TXSTATUS.GetTrim("ERLEDIGT") == string.Empty)
                        { 
                            strSID = TXSTATUS.GetTrim("ARTIKELSID");
                            strExportID = TXSTATUS.GetTrim("EXPORTID");
                            if (TXSTATUS.GetStr("ARTIKELEXP") == "1" && strSID != string.Empty && TXSTATUS.GetInt("ARTIKELSTA") != (int)AI_TradeX_Net.SubmissionStatus.DONE) 
                            {
                                // One submission ID can appear on several rows or parts; the first
                                // occurrence wins in both lists, which keeps them in step.
                                if(!slSIDs.ContainsKey(strSID))
                                {
                                    slSIDs.Add(strSID, -1);
                                    slSIDs2.Add(strSID, strExportID);
                                }
                            }
                            // Price and stock IDs follow the same collection rule and share the
                            // same lists.
                            strSID = TXSTATUS.GetTrim("PREISESID");
                            if (TXSTATUS.GetStr("PREISEEXP") == "1" && strSID != string.Empty && TXSTATUS.GetInt("PREISESTA") != (int)AI_TradeX_Net.SubmissionStatus.DONE) 
                            {
                                if(!slSIDs.ContainsKey(strSID))
                                {
                                    slSIDs.Add(strSID, -1);
                                    slSIDs2.Add(strSID, strExportID);
                                }
                             }
                            strSID = TXSTATUS.GetTrim("BESTANDSID");
                            if (TXSTATUS.GetStr("BESTANDEXP") == "1" && strSID != string.Empty && TXSTATUS.GetInt("BESTANDSTA") != (int)AI_TradeX_Net.SubmissionStatus.DONE) 
                            {
                                if(!slSIDs.ContainsKey(strSID))
                                {
                                    slSIDs.Add(strSID, -1);
                                    slSIDs2.Add(strSID, strExportID);
                                }
                            }
                        }

                        TXSTATUS.HISSkip();
                    }
                    if (bAktualisieren)
                    {
                        bool bLocked;
                        // Exactly one pending ID uses the single-ID call, and two or more go
                        // through a file-based batch. With zero, the query is skipped and the
                        // second pass still runs.
                        if (slSIDs.Count == 1)
                        {
                            iStatus = -1;
                            strSID = slSIDs.Keys[0].ToString();
                            strExportID = slSIDs2[strSID];
                            // The answer file lands in the export's own folder, named
                            // SubmissionStatus_ plus the start time as yyyyMMdd_HHmmss plus
                            // _OUT.txt.
                            strAntwortdatei = string.Format("{0}SubmissionStatus_{1}_OUT.txt", getPfad_Artikelexport(m_iShopNr, strExportID), dtStart.ToString("yyyyMMdd_HHmmss"));
                            this.schreibeDebugDatei(string.Format("Aufruf von Funktion \"AmazonGetStatus\" für Submission-ID {0} zu Export-ID {1}", strSID, strExportID));
                            if (AI_TradeX_Net.AmazonGetStatus(m_strShopNr, m_strIniDatei, strSID, strAntwortdatei, out iStatus, out iErgebnis2))
                            {
                                // Only a successful call replaces the -1 placeholder; after a
                                // failure the second pass treats the ID as still open.
                                slSIDs[strSID] = iStatus;
                                this.schreibeDebugDatei(string.Format("Ergebnis: Status {0}", iStatus));
                            }
                            else
                            { this.schreibeDebugDatei("Fehler bei Funktion \"AmazonGetStatus\""); }
                        }
                        else if (slSIDs.Count > 1)
                        {
                            string strAntwortdatei2;
                            StreamWriter sw;

                            // The IN file lists the IDs and the OUT file receives the DLL's
                            // answer; both sit in ArtikelExport\StatusMultiID and are named by the
                            // start time.
                            strAntwortdatei = string.Format("{0}SubmissionStatusMultiID_{1}_IN.txt", getPfad_Artikelexport_StatusMultiID(m_iShopNr), dtStart.ToString("yyyyMMdd_HHmmss"));
                            strAntwortdatei2 = string.Format("{0}SubmissionStatusMultiID_{1}_OUT.txt", getPfad_Artikelexport_StatusMultiID(m_iShopNr), dtStart.ToString("yyyyMMdd_HHmmss"));
                            iErgebnis2 = 0;

                            string strLog = "";
                            // The IN file is overwritten and closed before the DLL reads it.
                            sw = new StreamWriter(strAntwortdatei, false);
                            foreach (string id in slSIDs.Keys)
                            {
                                sw.WriteLine(id);
                                strLog += string.Format("Submission-ID {0} zu Export-ID {1}\r\n", id, slSIDs2[id]);
                            }
                            sw.Close();
                            sw.Dispose();
                            // The log lists each ID with its export ID before the call.
                            this.schreibeDebugDatei(string.Format("Aufruf von Funktion \"AmazonGetStatusMultiID\" für:\r\n{0}", strLog));
                            if (AI_TradeX_Net.AmazonGetStatusMultiID(m_strShopNr, strAntwortdatei, m_strIniDatei, strAntwortdatei2, out iErgebnis2))
                            {
                                strLog = "Ergebnis: \r\n";
                                // Keys are copied with ToArray because values are assigned during
                                // the loop.
                                foreach (string id in slSIDs.Keys.ToArray())
                                {
                                    iStatus = -1;
                                    // Each ID is a section with a status key in the OUT file, and
                                    // a missing section keeps -1. For example, an ID whose section
                                    // holds status=2 becomes DONE.
                                    slSIDs[id] = MiroRo.MiroRoNET.GetIni(id, "status", iStatus, strAntwortdatei2);
                                    strLog += string.Format("Submission-ID {0} zu Export-ID {1}\r\n", id, slSIDs2[id]);
                                }
                            }
                            else
                            { this.schreibeDebugDatei("Fehler bei Funktion \"AmazonGetStatusMultiID\""); }
                        }
                        // Second pass: rewinds and revisits the same rows, now comparing stored
                        // statuses with the fetched ones.
                        TXSTATUS.HISTop();
                        while (! TXSTATUS.eof())
                        {
                            if (Convert.ToInt32(TXSTATUS.GetTrim("ISHOPNR")) == m_iShopNr && TXSTATUS.GetTrim("ERLEDIGT") == string.Empty)
                            {
                                // At most one lock per row: the first part that needs a write
                                // takes it, later parts reuse it, and it is released once after
                                // all three parts.
                                bLocked = false;

                                strSID = TXSTATUS.GetTrim("ARTIKELSID");
                                iStatus = TXSTATUS.GetInt("ARTIKELSTA");
                                strExportID = TXSTATUS.GetTrim("EXPORTID");
                                this.schreibeDebugDatei(string.Format("Prüfe Status-Änderung für Export-ID {0}", strExportID));
                                 if (TXSTATUS.GetStr("ARTIKELEXP") == "1" && strSID != string.Empty && iStatus != (int)AI_TradeX_Net.SubmissionStatus.DONE)
                                {
                                    // A part is updated only if its ID got a real status (0 or
                                    // more) that differs from the stored one. An unknown status,
                                    // or a known one equal to the stored value, counts as open.
                                    // Example: stored 1 and fetched 2 writes 2; stored 1 and
                                    // fetched 1 adds one to iAnzahlOffen.
                                    if (slSIDs.ContainsKey(strSID) && slSIDs[strSID] >= 0 && iStatus != slSIDs[strSID])
                                    {
                                        iStatus = slSIDs[strSID];
                                        if (!bLocked) { bLocked = TXSTATUS.HISLock(); }
                                        if (bLocked)
                                        {
                                            TXSTATUS.Put("ARTIKELSTA", iStatus);
                                            this.schreibeDebugDatei(string.Format("  Status für Verarbeitung der Artikeldaten wurde auf {0} gesetzt", iStatus));
                                            // Product data has just become DONE; results are
                                            // fetched only here, since DONE parts are no longer
                                            // collected in later runs.
                                            if (iStatus == (int)AI_TradeX_Net.SubmissionStatus.DONE)
                                            { 
                                                // The result answer file is named AnwortGetResults_
                                                // plus the submission ID, inside the export folder.
                                                strAntwortdatei = string.Format("{0}AnwortGetResults_{1}.txt", getPfad_Artikelexport(m_iShopNr, strExportID), strSID);
                                                iErgebnis2 = 0;
                                                this.schreibeDebugDatei(string.Format("Aufruf von Funktion \"AmazonGetResults\" für Submission-ID {0} zu Export-ID {1}", strSID, slSIDs2[strSID]));
                                                if (AI_TradeX_Net.AmazonGetResults(m_strShopNr, m_strIniDatei, strSID, strAntwortdatei, out iErgebnis2))
                                                {
                                                    // The ASIN file is imported after every successful
                                                    // result fetch, whatever the mail settings are.
                                                    importiereAmazonASIN();
                                                    if (m_strEMail_TO != string.Empty || m_strTestEMail_TO != string.Empty)
                                                    {
                                                        // Every feed result XML for this submission ID in
                                                        // the export folder is processed, with one mail per
                                                        // file and recipient group.
                                                        string[] strFiles = Directory.GetFiles(Path.GetDirectoryName(strAntwortdatei), string.Format("GetFeedSubmissionResult_*_{0}.xml", strSID));
                                                        foreach (string str in strFiles)
                                                        {
                                                            bool bHTML = true;
                                                            string strText = AI_TradeX_Net.getEMailFehlerText(str, bHTML);
                                                            // Regular recipients get an HTML error summary only
                                                            // when the file yields one. Test recipients get
                                                            // every file as an attachment, with a placeholder
                                                            // body when no errors were found.
                                                            if (m_strEMail_TO != string.Empty && strText != string.Empty)
                                                            {
                                                                sendEmail(m_strEMail_TO, m_strEMail_CC, m_strEMail_BCC, string.Format("amazon Fehlerprotokoll Export-ID: {0} Submission-ID: {1}", strExportID, strSID), strText, "", bHTML);
                                                            }
                                                            if (m_strTestEMail_TO != string.Empty)
                                                            {
                                                                if (strText == string.Empty) { strText = "siehe Anhang\r\n\r\n\r\n"; }
                                                                sendEmail(m_strTestEMail_TO, m_strTestEMail_CC, m_strTestEMail_BCC, string.Format("FeedSubmission-Result, MultiChannelNr: {0}, Submission-ID: {1}", m_strMultiChannelNr, strSID), strText, str, bHTML);
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                { this.schreibeDebugDatei("Fehler bei Funktion \"AmazonGetResults\""); }
                                            }
                                        }
                                    }
                                    else 
                                    { iAnzahlOffen++; }
                                }
                                else if (m_strExportModusArtikel == "Q" && TXSTATUS.GetStr("ARTIKELEXP") == "1" && TXSTATUS.GetTrim("ARTIKELDAT") != string.Empty && iStatus != (int)AI_TradeX_Net.SubmissionStatus.DONE)
                                {
                                    // Reached when product export is on but no submission ID is
                                    // stored. In export mode Q, a set ARTIKELDAT alone marks
                                    // product data DONE, with no status query and no result fetch.
                                    if (!bLocked) { bLocked = TXSTATUS.HISLock(); }
                                    if (bLocked) { TXSTATUS.Put("ARTIKELSTA", Convert.ToInt32(AI_TradeX_Net.SubmissionStatus.DONE)); }
                                }

                                // Prices and stock follow the same update and counting rule as
                                // products, without a result fetch.
                                strSID = TXSTATUS.GetTrim("PREISESID");
                                iStatus = TXSTATUS.GetInt("PREISESTA");
                                if (TXSTATUS.GetStr("PREISEEXP") == "1" && strSID != string.Empty && iStatus != (int)AI_TradeX_Net.SubmissionStatus.DONE)
                                {
                                    if (slSIDs.ContainsKey(strSID) && slSIDs[strSID] >= 0 && iStatus != slSIDs[strSID])
                                    {
                                        if (!bLocked) { bLocked = TXSTATUS.HISLock(); }
                                        if (bLocked) 
                                        { 
                                            TXSTATUS.Put("PREISESTA", slSIDs[strSID]);
                                            this.schreibeDebugDatei(string.Format("  Status für Verarbeitung der Preisdaten wurde auf {0} gesetzt", slSIDs[strSID]));
                                        }
                                    }
                                    else 
                                    { iAnzahlOffen++; }
                                }

                                strSID = TXSTATUS.GetTrim("BESTANDSID");
                                iStatus = TXSTATUS.GetInt("BESTANDSTA");
                                if (TXSTATUS.GetStr("BESTANDEXP") == "1" && strSID != string.Empty && iStatus != (int)AI_TradeX_Net.SubmissionStatus.DONE)
                                {
                                    if (slSIDs.ContainsKey(strSID) && slSIDs[strSID] >= 0 && iStatus != slSIDs[strSID])
                                    {
                                        if (!bLocked) { bLocked = TXSTATUS.HISLock(); }
                                        if (bLocked) 
                                        { 
                                            TXSTATUS.Put("BESTANDSTA", slSIDs[strSID]);
                                            this.schreibeDebugDatei(string.Format("  Status für Verarbeitung der Bestandsdaten wurde auf {0} gesetzt", slSIDs[strSID]));
                                        }
                                    }
                                    else 
                                    { iAnzahlOffen++; }
                                }

                                // ERLEDIGT is written only under a lock taken for a status change
                                // in this pass.
                                if (bLocked)
                                {
                                    // A part counts as complete when it is not exported (flag 0)
                                    // or its status is DONE, and all three parts must hold.
                                    if ((TXSTATUS.GetStr("ARTIKELEXP") == "0" || TXSTATUS.GetInt("ARTIKELSTA") == (int)AI_TradeX_Net.SubmissionStatus.DONE) &&
                                        (TXSTATUS.GetStr("PREISEEXP") == "0" || TXSTATUS.GetInt("PREISESTA") == (int)AI_TradeX_Net.SubmissionStatus.DONE) &&
                                        (TXSTATUS.GetStr("BESTANDEXP") == "0" || TXSTATUS.GetInt("BESTANDSTA") == (int)AI_TradeX_Net.SubmissionStatus.DONE))
                                    {
                                        // The run's start time is stored as yyyyMMddHHmmss for the
                                        // done date.
                                        TXSTATUS.Put("ERLEDIGT", dtStart.ToString("yyyyMMddHHmmss"));
                                        this.schreibeDebugDatei(string.Format("  Export-ID {0} ist komplett abgearbeitet, Erledigt-Datum wurde gesetzt", strExportID));
                                    }
                                    TXSTATUS.unlock();
                                }
                                // Rows still open go to bearbeiteDS, which sends whatever stage is
                                // now due, for example prices and stock right after products
                                // reached DONE in this pass.
                                if (TXSTATUS.GetTrim("ERLEDIGT") == string.Empty)
                                {
                                    bearbeiteDS(ref TXSTATUS);
                                }
                                else
                                {
                                    try
                                    {
                                        this.schreibeDebugDatei(string.Format("  Ordner wird gezippt"));
                                        FastZip fastZip = new FastZip();
                                        // Zips the files below ArtikelExport recursively, with the
                                        // export ID as directory filter, into Verarbeitet under
                                        // the export ID plus the start time.
                                        fastZip.CreateZip(string.Format("{0}{1}_{2}.zip",getPfad_Artikelexport_Verarbeitet(m_iShopNr), strExportID,dtStart.ToString("yyyyMMddHHmmss")), AI_TradeX_Net.getPfad_Artikelexport(m_iShopNr), true, ".*", strExportID);
                                        try
                                        {
                                            this.schreibeDebugDatei(string.Format("  Ordner wird gelöscht"));
                                            // The export folder is deleted only after zipping
                                            // succeeded; a failed zip leaves it in place, and a
                                            // failed delete is only logged.
                                            Directory.Delete(AI_TradeX_Net.getPfad_Artikelexport(m_iShopNr,strExportID),true);
                                        }
                                        catch (Exception ex)
                                        {
                                            this.schreibeDebugDatei(string.Format("Fehler bei Löschen des Ordners: {0}", ex.ToString()));
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        this.schreibeDebugDatei(string.Format("Fehler bei Zippen des Ordners: {0}", ex.ToString()));
                                    }
                                }
                            }

                            TXSTATUS.HISSkip();
                        }
                    }
                    else 
                    { iAnzahlOffen = slSIDs2.Count(); }
                }
                // Exceptions from either pass reach the empty catch below, so iAnzahlOffen may
                // hold a partial count.
                TXSTATUS.close();
            }
            catch { }
            finally
            {
                if (TXSTATUS != null) 
                {
                    if (TXSTATUS.isValid()) 
                    { 
                        TXSTATUS.close();
                    } 
                    TXSTATUS.Dispose();     
                }
            }

            return iErgebnis;
        }

        /// <summary>
        /// Copies ASINs from the import file into ASINCODE, keyed by internal article number plus a
        /// two-digit size position. Blank lines and the header line starting with SKU;ASIN; are
        /// skipped. Each bad line goes to the import error files instead of stopping the run. The
        /// file is deleted only when both tables opened and the loop finished without an exception,
        /// so a failed run is retried on the next result fetch.
        /// </summary>
        private void importiereAmazonASIN()
        {
            this.schreibeDebugDatei("Aufruf von Funktion \"importiereAmazonASIN\"");

            //Prüfe, ob ASIN-Datei vorhanden, falls ja, dann in die internen Tabellen schreiben
            if (!File.Exists(m_strAmazonAsinDatei))
            {
                this.schreibeDebugDatei(string.Format("  Keine ASIN-Datei {0} vorhanden", m_strAmazonAsinDatei));
                return;
            }

            string[] strAsinSkuPreisMptdLogMaxlogmin;
            using (StreamReader sr = new StreamReader(m_strAmazonAsinDatei, Encoding.UTF8))
            {
                Regex rx = new Regex("\r\n");
                strAsinSkuPreisMptdLogMaxlogmin = rx.Split(sr.ReadToEnd());
                sr.Close();
            }
            // Two or fewer pieces mean no data lines, for example a header plus the empty piece
            // after its final CRLF.
            if (strAsinSkuPreisMptdLogMaxlogmin.Length <= 2)
            {
                this.schreibeDebugDatei(string.Format("  Keine neue Daten in ASIN-Datei {0} vorhanden", m_strAmazonAsinDatei));
                return;
            }

            using (DBDatei ARTIKEL = new DBDatei("ARTIKEL"))
            using (DBDatei ASINCODE = new DBDatei("ASINCODE"))
            {
                try
                {
                    // ARTIKEL is selected on ARTNR for the article lookup, and ASINCODE on
                    // ASINIART for the article-plus-size key.
                    if (ARTIKEL.isValid() && ARTIKEL.select("ARTNR") == DBCode.__r4success && ASINCODE.isValid() && ASINCODE.select("ASINIART") == DBCode.__r4success)
                    {
                        foreach (string str in strAsinSkuPreisMptdLogMaxlogmin)
                        {
	                        if (str.Trim() != string.Empty && !str.StartsWith("SKU;ASIN;"))
	                        {
                                // Expected line: SKU;ASIN;... with at least three fields, of which
                                // only the first two are used.
                                string[] strValues = str.Split(';');
                                if (strValues.Length < 3)
                                {
                                    schreibeAmazonAsinImportFehler(str, "Zeile enthält weniger als 3 Elemente");
                                    continue;
                                }

                                // The SKU is split on #, where part 1 is the article number and
                                // part 3 the size position; for example a#1234#b#5 gives article
                                // 1234 and size 05.
                                string[] strSKU = strValues[0].Split('#');
                                if (strSKU.Length < 4)
                                {
                                    schreibeAmazonAsinImportFehler(str, "SKU enthält weniger als 4 Elemente");
                                    continue;
                                }

                                // The article number goes through fabtrim and Trim before the
                                // ARTNR seek, and a miss rejects the line.
                                string strIardnr = DBCode.fabtrim(strSKU[1]).Trim();
                                string strIARTNRSeek;
                                if (ARTIKEL.HISSeek(strIardnr) == DBCode.__r4success)
                                {
                                    strIARTNRSeek = ARTIKEL.GetStr("IARTNR");
                                }
                                else
                                {
                                    schreibeAmazonAsinImportFehler(str, "IdentNr konnte nicht ermittelt werden");
                                    continue;
                                }
                                // PadLeft turns single-digit sizes into two digits, so 5 becomes
                                // 05; longer values stay unchanged.
                                string strGroesse = strSKU[3].PadLeft(2, '0');

                                string strAsin = strValues[1];

                                if (strAsin.Trim() == string.Empty)
                                {
                                    schreibeAmazonAsinImportFehler(str, "ASIN ist leer");
                                    continue;
                                }

                                bool bHISCODESchreiben = false;
                                // The seek key is IARTNR directly followed by the padded size.
                                if (ASINCODE.HISSeek(strIARTNRSeek + strGroesse) != DBCode.__r4success)
                                {
                                    this.schreibeDebugDatei(string.Format("  setze ASIN {0} für IArtNr {1} / GröPos {2}", strAsin, strIARTNRSeek, strGroesse));

                                    // A new record is appended, locked and given its key fields
                                    // before the shared CODE write below.
                                    ASINCODE.NeuAppend();
                                    ASINCODE.HISLock();
                                    ASINCODE.Put("IARTNR", strIARTNRSeek);
                                    ASINCODE.Put("GROESSE", strGroesse);
                                    bHISCODESchreiben = true;
                                }
                                else if (ASINCODE.GetTrim("CODE") != strAsin)
                                {
                                    this.schreibeDebugDatei(string.Format("  setzte ASIN {0} für IArtNr {1} / GröPos {2} (ASIN ALT: {3})", strAsin, strIARTNRSeek, strGroesse, ASINCODE.GetTrim("CODE")));
                                    // An existing record with a different ASIN is locked and
                                    // overwritten. An equal ASIN is only logged, so rereading the
                                    // same file causes no writes.
                                    ASINCODE.HISLock();
                                    bHISCODESchreiben = true;
                                }
                                else
                                {
                                    this.schreibeDebugDatei(string.Format("  ASIN {0} für IArtNr {1} / GröPos {2} bereits vorhanden", strAsin, strIARTNRSeek, strGroesse));
                                }
                                if (bHISCODESchreiben)
                                {
                                    ASINCODE.Put("CODE",strAsin);
                                    ASINCODE.unlock();
                                }
                            }
                       }
                       //ASIN-Datei löschen
                       File.Delete(m_strAmazonAsinDatei);
                    }
                    else { }
                }
                catch (Exception ex)
                {
                    schreibeDebugDatei("Fehler bei Funktion \"importiereAmazonASIN\": " + ex.ToString());
                }
                finally
                {
                    // Each table is closed only if it opened; the using blocks then dispose both.
                    if (ARTIKEL.isValid())
                    {
                        ARTIKEL.close();
                    }
                    if (ASINCODE.isValid())
                    {
                        ASINCODE.close();
                    }
                }
            }            
        }

        /// <summary>
        /// Appends the rejected line unchanged to IMPORTFEHLER.txt, and to IMPORTFEHLER_INFO.txt
        /// with the reason added as one more ;-field.
        /// </summary>
        private void schreibeAmazonAsinImportFehler(string strZeile, string strFehler)
        {
            using (StreamWriter sw = new StreamWriter(m_strAmazonAsinImportFehler, true, Encoding.UTF8))
            {
                sw.WriteLine(strZeile);
                sw.Close();
            }
            using (StreamWriter sw = new StreamWriter(m_strAmazonAsinImportFehlerInfo, true, Encoding.UTF8))
            {
                // A line that already ends in ; gets no second separator, so a;b; plus ASIN ist
                // leer gives a;b;ASIN ist leer.
                if (strZeile.EndsWith(";"))
                {
                    sw.WriteLine(strZeile + strFehler);
                }
                else
                {
                    sw.WriteLine(strZeile + ";" + strFehler);
                }
                sw.Close();
            }
        }

        /// <summary>
        /// Builds the list of custom property IDs to export. HisTradeX.txt in the GetSCHUH() folder
        /// names the XML tags for this TradeX ID, and each tag's IniKey points to a comma list in
        /// the shop's section of the shared INI. IDs are trimmed and kept once, in first-seen
        /// order. Tags whose ID is a key with an empty value in slistSpezialCustPropIDs receive the
        /// first value of their list, as split and untrimmed. Filled entries and a null list are
        /// left alone.
        /// </summary>
        public List<string> getCustPropIDs4Export(ref SortedList<string, string> slistSpezialCustPropIDs)
        {
            List<string> lstCustPropIDs = new List<string>();
            string strTagDatei = TaldeVik.DBCode.GetSCHUH() + "HisTradeX.txt";

            // The tag count defaults to 0, which yields an empty list.
            int iAnzahlXMLTags = MiroRo.MiroRoNET.GetIni(string.Format("TradeX{0}", m_strID), "AnzahlXMLTags", 0, strTagDatei);
            string strTagID;
            string strIniKey;
            string strWerte;
            for (int i = 1; i <= iAnzahlXMLTags; i++)
            {
                // Tag sections are numbered with three digits, so tag 1 reads TradeX plus the ID
                // plus _XMLTag001.
                strTagID = MiroRo.MiroRoNET.GetIni(string.Format("TradeX{0}_XMLTag{1:D03}", m_strID, i), "ID", "", strTagDatei);
                strIniKey = MiroRo.MiroRoNET.GetIni(string.Format("TradeX{0}_XMLTag{1:D03}", m_strID, i), "IniKey", "", strTagDatei);
                if (strIniKey != string.Empty)
                {
                    strWerte = MiroRo.MiroRoNET.GetIni(m_strShopNr, strIniKey, "", m_strIniDatei);
                    if (strWerte != string.Empty)
                    {
                        // Example: 12, 15 adds 12 and 15, and if the tag is a pending key it
                        // stores 12 for it.
                        foreach (string strWert in strWerte.Split(','))
                        {
                            if (!lstCustPropIDs.Contains(strWert.Trim()))
                            {
                                lstCustPropIDs.Add(strWert.Trim());
                            }
                            if (slistSpezialCustPropIDs != null && slistSpezialCustPropIDs.ContainsKey(strTagID) && slistSpezialCustPropIDs[strTagID] == string.Empty)
                            {
                                slistSpezialCustPropIDs[strTagID] = strWert;
                            }
                        }
                    }
                }
            }

            return lstCustPropIDs;
        }

        /// <summary>
        /// Returns Debug\HisTradeX\HisTradeX_ in the GetSCHUH() folder, followed by the shop as
        /// three digits and today's date as yyyyMMdd, and creates both folders if missing. Shop 7
        /// gives a file starting HisTradeX_007_. A new file starts each day, and the width is fixed
        /// at three, unlike the LenShopNr padding used elsewhere.
        /// </summary>
        public static string getDebugDatei(int iShopNr)
        {
            string strDebugDatei;

            strDebugDatei = TaldeVik.DBCode.GetSCHUH() + @"Debug";
            if (!Directory.Exists(strDebugDatei))
            {
                Directory.CreateDirectory(strDebugDatei);
            }

            strDebugDatei += Path.DirectorySeparatorChar + "HisTradeX";
            if (!Directory.Exists(strDebugDatei))
            {
                Directory.CreateDirectory(strDebugDatei);
            }
            strDebugDatei += Path.DirectorySeparatorChar;

            strDebugDatei = string.Format("{0}HisTradeX_{1:D03}_{2}.txt", strDebugDatei, iShopNr, DateTime.Now.ToString("yyyyMMdd"));

            return strDebugDatei;
        }
        /// <summary>
        /// Static logger used by the static entry points before an instance exists, and by the
        /// instance wrapper.
        /// </summary>
        private static void schreibeDebugDatei(string strDebugDatei, string strText)
        {
            DBCode.Write_Prot(strText, strDebugDatei, true);
        }

        /// <summary>
        /// Every path helper creates its folder if it is missing and returns the path with a
        /// trailing directory separator.
        /// </summary>
        private static string getPfad_Root()
        {
            // Base of every TradeX path, XChange\TradeX in the GetDBF() folder, shared by all
            // shops.
            string strPfad = TaldeVik.DBCode.GetDBF() + @"XChange";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }

            strPfad += Path.DirectorySeparatorChar + "TradeX";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Per-shop folder, named with the same LenShopNr padding as m_strShopNr.
        /// </summary>
        private static string getPfad_Root(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Root();
            strPfad += string.Format("{0:D0" + MiroRo.Misc.AI_Einstellungen.LenShopNr + "}", iShopNr);
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }

        /// <summary>
        /// Holds one subfolder per export ID, plus Verarbeitet and StatusMultiID.
        /// </summary>
        private static string getPfad_Artikelexport(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Root(iShopNr);

            strPfad += "ArtikelExport";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }

            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Folder of one export: bearbeiteDS reads its source file here, and pruefeStatus writes
        /// answer files here and deletes the folder after archiving it.
        /// </summary>
        public static string getPfad_Artikelexport(int iShopNr,string strExportID)
        {
            string strPfad = AI_TradeX_Net.getPfad_Artikelexport(iShopNr);

            strPfad += strExportID;
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }

            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Target of the per-export zip archives.
        /// </summary>
        public static string getPfad_Artikelexport_Verarbeitet(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Artikelexport(iShopNr);

            strPfad += "Verarbeitet";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }

            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Lies directly under TradeX rather than per shop, so all shops share one ASIN import file
        /// and one pair of error files.
        /// </summary>
        public static string getPfad_Amazon_ASIN()
        {
            string strPfad = AI_TradeX_Net.getPfad_Root();
            strPfad += "Amazon_ASIN";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Holds the IN and OUT files of batch status queries.
        /// </summary>
        public static string getPfad_Artikelexport_StatusMultiID(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Artikelexport(iShopNr);
            strPfad += "StatusMultiID";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Incoming STATUS*.xml files wait here, and each upload gets a timestamp subfolder.
        /// </summary>
        public static string getPfad_Statusbericht(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Root(iShopNr);
            strPfad += "Statusbericht";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }
        /// <summary>
        /// Target of the upload zips, including the _FEHLER archives of failed sends.
        /// </summary>
        public static string getPfad_Statusbericht_Verarbeitet(int iShopNr)
        {
            string strPfad = AI_TradeX_Net.getPfad_Statusbericht(iShopNr);
            strPfad += "Verarbeitet";
            if (!Directory.Exists(strPfad))
            {
                Directory.CreateDirectory(strPfad);
            }
            strPfad += Path.DirectorySeparatorChar;
            return strPfad;
        }

        /// <summary>
        /// Public wrapper that passes the source and target paths to the native AmazonTestImport
        /// and returns its bool.
        /// </summary>
        public static bool AmazonOrderReport2ValdeZaXML(string strQuelldatei, string strZieldatei)
        {
            return AmazonTestImport(strQuelldatei, strZieldatei);
        }

        /// <summary>
        /// Turns a feed result XML into a readable error summary, as HTML or plain text. Only ERROR
        /// results whose SKU does not end in #P are used, and the article number is the text
        /// between the first and second #. Each article's header appears once; later results for it
        /// are skipped unless their code is 8542. An exception ends parsing and returns the text
        /// built so far, and a file that cannot be deserialized gives an empty string.
        /// </summary>
        public static string getEMailFehlerText(string strSubmissionResultXML, bool bHTML = true)
        {
            string strText = "";
            string strSKU = "";
            string strGroesse = "";
            int iPos;
            int iPos2;
            string strValue;
            string strValue2;
            string strLookFor;
            List<string> lstErrorItems = new List<string>();

            try
            {
                XmlSerializer xs = new XmlSerializer(typeof(MiroRo.DrareFen.AI_AmazonEnvelope));
                using (XmlTextReader xr = new XmlTextReader(strSubmissionResultXML))
                {
                    // DTD processing is prohibited for the result file.
                    xr.DtdProcessing = DtdProcessing.Prohibit;
                    if (xs.CanDeserialize(xr))
                    {
                        MiroRo.DrareFen.AI_AmazonEnvelope ae = (MiroRo.DrareFen.AI_AmazonEnvelope)xs.Deserialize(xr);
                        if (ae == null || ae.Message == null) { return ""; }
                        foreach (MiroRo.DrareFen.AI_AmazonEnvelope_Message aem in ae.Message)
                        {
                            if (aem.ProcessingReport != null && aem.ProcessingReport.Result != null)
                            {
                                foreach (MiroRo.DrareFen.AI_AmazonEnvelope_Result aer in aem.ProcessingReport.Result)
                                {
                                    // Reset for each result so values from the previous result
                                    // cannot carry over.
                                    strSKU = "";
                                    strGroesse = "";
                                    // ResultCode is compared upper-cased, so Error and ERROR both
                                    // match.
                                    if (aer.ResultCode.ToUpper() != null && aer.ResultCode.ToUpper() == "ERROR" && aer.AdditionalInfo != null && aer.AdditionalInfo.SKU != null && !aer.AdditionalInfo.SKU.EndsWith("#P"))
                                    {
                                        iPos = aer.AdditionalInfo.SKU.IndexOf('#');
                                        if (iPos > -1)
                                        {
                                            // The second # is searched after the first; SKU
                                            // X#4711#Y#38 yields article 4711, while a SKU with
                                            // only one # yields none and the result is dropped.
                                            iPos2 = aer.AdditionalInfo.SKU.IndexOf('#', iPos + 1,aer.AdditionalInfo.SKU.Length - iPos -1);
                                            if (iPos2 > -1)
                                            {
                                                strSKU = aer.AdditionalInfo.SKU.Substring(iPos + 1, iPos2 - iPos - 1);
                                            }
                                        }
                                        if (strSKU == string.Empty) { continue; }

                                        if (lstErrorItems.Contains(strSKU) && aer.ResultMessageCode != "8542") { continue; }

                                        // Without a description the result adds no text, and the
                                        // article is not recorded.
                                        if (aer.ResultDescription != null)
                                        {
                                            if (!lstErrorItems.Contains(strSKU))
                                            {
                                                strText += getEMailFehlerText_ArtikelNrFehlerCode(bHTML, strSKU, aer.ResultMessageCode, aer.ResultDescription);
                                            }
                                            switch (aer.ResultMessageCode)
                                            {
                                               case "8541":
                                                    //Brandname unterschiedlich
                                                    strValue = aer.ResultDescription;
                                                    // Takes the text after this marker up to the first
                                                    // ). and keeps the closing parenthesis; that
                                                    // attribute list is quoted in the correction line.
                                                    strLookFor = "Angaben im Amazon-Katalog:";
                                                    iPos = strValue.IndexOf(strLookFor);
                                                    strValue2 = strValue.Substring(iPos + strLookFor.Length);
                                                    iPos = strValue2.IndexOf(").");
                                                    strValue2 = strValue2.Substring(0, iPos + 1);
                                                    strText += string.Format("{0} Außer für brand keine manuelle Korrektur der abweichenden Attribute ({1}) nötig.", getEMailFehlerText_Korrektur(bHTML),strValue2);
                                                    // When brand is among the differing attributes, a
                                                    // note about the brand list and supplier mapping is
                                                    // added, otherwise the automatic-assignment note.
                                                    if (strValue2.Contains("brand")) 
                                                    { 
                                                        strText += " Für Korrektur brand Liste der Brands sowie Mapping Lieferant zu Brand prüfen und ggf. ergänzen. Falls die aktuell bei amazon hinterlegte brand falsch ist sollte dies an amazon gemeldet werden."; 
                                                    }
                                                    else
                                                    {
                                                        strText += string.Format("Keine manuelle Korrektur der abweichenden Attribute ({0}) nötig, ASIN wird automatisch zugeordnet", strValue2);
                                                    }
                                                    strText += getEMailFehlerText_Zeilenumbruch(bHTML);
                                                    break;
                                               case "8542":
                                                    //passende ASIN suchen
                                                    if (!lstErrorItems.Contains(strSKU))
                                                    {
                                                        strText += string.Format("{0} Passende ASIN ermitteln und manuell in HIS::WIN hinterlegen. Mögliche Werte:{1}", getEMailFehlerText_Korrektur(bHTML), getEMailFehlerText_Zeilenumbruch(bHTML));
                                                    }
                                                    strValue = aer.ResultDescription;
                                                    // Each occurrence of this marker starts one
                                                    // suggested ASIN, which is the text up to the next
                                                    // space. An optional clause after im Widerspruch
                                                    // dazu: up to ). is appended as the deviation.
                                                    strLookFor = "denen der ASIN überein. ";
                                                    iPos = strValue.IndexOf(strLookFor);
                                                        
                                                    // The size is the text after the last #, for example
                                                    // 38 from X#4711#Y#38.
                                                    iPos2 = aer.AdditionalInfo.SKU.LastIndexOf('#');
                                                    if (iPos2 > -1)
                                                    {
                                                        strGroesse = aer.AdditionalInfo.SKU.Substring(iPos2 + 1);
                                                    }
                                                    // This flag makes getEMailFehlerText_Groesse print
                                                    // the size label only before the first ASIN of this
                                                    // result.
                                                    bool strASEINEASIN = true;
                                                    while (iPos > -1)
                                                    {
                                                        strText += getEMailFehlerText_Groesse(bHTML, strGroesse, ref strASEINEASIN);
                                                        strValue2 = strValue.Substring(iPos + strLookFor.Length);
                                                        iPos2 = strValue2.IndexOf(" ");
                                                        strValue2 = strValue2.Substring(0, iPos2);
                                                        strText += getEMailFehlerText_ASIN(bHTML, strValue2);
                                                        // Cuts off the consumed text so the next IndexOf
                                                        // finds the following suggestion; the loop ends when
                                                        // the marker no longer occurs.
                                                        strValue = strValue.Substring(iPos + strLookFor.Length + iPos2);
                                                        strLookFor = "im Widerspruch dazu: ";
                                                        iPos = strValue.IndexOf(strLookFor);
                                                        if (iPos > -1)
                                                        {
                                                            strValue2 = strValue.Substring(iPos + strLookFor.Length);
                                                            iPos2 = strValue2.IndexOf(").");
                                                            strValue2 = strValue2.Substring(0, iPos2 + 1);
                                                            strText += string.Format(" Abweichung: {0}{1}", strValue2, getEMailFehlerText_Zeilenumbruch(bHTML));
                                                            strValue = strValue.Substring(iPos + strLookFor.Length + iPos2);
                                                        }
                                                        else
                                                        {
                                                            strText += getEMailFehlerText_Zeilenumbruch(bHTML);
                                                        }
                                                        strLookFor = "denen der ASIN überein. ";
                                                        iPos = strValue.IndexOf(strLookFor);
                                                    }
                                                    break;
                                                case "8560":
                                                    //fehlende Attribute in Artikeln, daher fehlt Pflichtangabe brand
                                                    strValue = aer.ResultDescription;
                                                    // The missing-attribute list runs from the marker up
                                                    // to the first period.
                                                    strLookFor = "Fehlende Attribute ";
                                                    iPos = strValue.IndexOf(strLookFor);
                                                    strValue2 = strValue.Substring(iPos + strLookFor.Length);
                                                    iPos = strValue2.IndexOf(".");
                                                    strValue2 = strValue2.Substring(0, iPos);
                                                    strText += string.Format("{0} Fehlende Attribute ({1}) ergänzen.", getEMailFehlerText_Korrektur(bHTML), strValue2);
                                                    if (strValue2.Contains("brand"))
                                                    {
                                                        strText += " Für Korrektur brand Liste der Brands sowie Mapping Lieferant zu Brand prüfen und ggf. ergänzen.";
                                                    }
                                                    else { }
                                                    strText += getEMailFehlerText_Zeilenumbruch(bHTML);
                                                    break;
                                                default:
                                                    break;
                                            }
                                            // Recorded after the switch, so the first result of an
                                            // article prints the header and later 8542 results
                                            // only add ASINs.
                                            if (!lstErrorItems.Contains(strSKU)) { lstErrorItems.Add(strSKU); }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch { }

            return strText;
        }

        /// <summary>
        /// Line break for the chosen format: an HTML line break element for HTML, CRLF for text.
        /// </summary>
        private static string getEMailFehlerText_Zeilenumbruch(bool bHTML)
        {
            if (bHTML)
            { return "<br />"; }
            return "\r\n";
        }
        /// <summary>
        /// Article header block with the article number, then message code and description, framed
        /// by line breaks and shown in bold for HTML.
        /// </summary>
        private static string getEMailFehlerText_ArtikelNrFehlerCode(bool bHTML, string strArtikelNr, string strResultMessageCode, string strResultDescription)
        {
            if (bHTML)
            {
               return string.Format("{0}<b>ArtikelNr {1}:</b>{0}Fehler {2}: {3}{0}", getEMailFehlerText_Zeilenumbruch(true), strArtikelNr, strResultMessageCode, strResultDescription);
            }
            return string.Format("{0}ArtikelNr {1}:{0}Fehler {2}: {3}{0}", getEMailFehlerText_Zeilenumbruch(false), strArtikelNr, strResultMessageCode, strResultDescription);
        }
        private static string getEMailFehlerText_Korrektur(bool bHTML)
        {
            if (bHTML)
            { return "<b>Korrektur:</b>"; }
            return "Korrektur:";
        }
        /// <summary>
        /// Prefix before each suggested ASIN. The first call prints the size label and clears the
        /// flag. Later calls print a dash in HTML, or in text as many spaces as the label is long,
        /// so ASINs line up. Size 38 gives a 21-character label and therefore 21 spaces.
        /// </summary>
        private static string getEMailFehlerText_Groesse(bool bHTML, string strGroesse, ref bool bErsteASIN)
        {
            if (bErsteASIN)
            {
                bErsteASIN = false;
                if (bHTML)
                {
                    return string.Format("<b>Größe {0}:</b>{1} - ", strGroesse, getEMailFehlerText_Zeilenumbruch(true));
                }
                return string.Format("           Größe {0}: ", strGroesse);
            }
            else 
            {
                if (bHTML)
                {
                    return " - ";
                }
                return new String(' ', string.Format("           Größe {0}: ", strGroesse).Length);
            }                                                        
        }
        /// <summary>
        /// HTML wraps the ASIN in a link to its Amazon offer listing for new items; text returns
        /// the ASIN alone.
        /// </summary>
        private static string getEMailFehlerText_ASIN(bool bHTML, string strASIN)
        {
            if (bHTML)
            { 
                return string.Format("<a href=\"https://www.amazon.de/gp/offer-listing/{0}/?condition=new\">{0}</a>", strASIN);
            }
            return strASIN;
        }

        /// <summary>
        /// Sends one mail through HISMail.SendEmail with the sender account, host and port 587 set
        /// in this method. To, CC and BCC are each passed as a single list entry, and CC, BCC and
        /// the attachment are passed as null when empty. Returns true only when the send succeeds.
        /// Failures and exceptions, including a null argument reaching .Length, return false and
        /// are logged only when a protocol file path is given.
        /// </summary>
        public static bool sendEmail(string strToMail, string strCCMail, string strBCCMail, string strSubject, string strBody, string strAttachment, bool bHTML, string strProtokolldatei = "")
        {
            try
            {
                //eigenen Mailaccount als Absender verwenden
                List<string> lToAdressesFull = new List<string>();
                lToAdressesFull.Add(strToMail);
                string strFromMail = "sender@mail.example";
                string strMail = "<SMTP_USER>";
                string strPW = "<SMTP_PASSWORD>";
                string strHost = "smtp.mail.example";
                int iPort = 587;
                List<string> lAttachement = null;
                // An empty attachment string means no attachment list.
                if (strAttachment.Length > 0)
                {
                    lAttachement = new List<string>();
                    lAttachement.Add(strAttachment);
                }

                bool bSendReadReceipt = false;
                List<string> lCCAdressesFull = null;
                if (strCCMail.Length > 0)
                {
                    lCCAdressesFull = new List<string>();
                    lCCAdressesFull.Add(strCCMail);
                }
                List<string> lBCCAdressesFull = null;
                if (strBCCMail.Length > 0)
                {
                    lBCCAdressesFull = new List<string>();
                    lBCCAdressesFull.Add(strBCCMail);
                }
                if (MiroRo.HISMail.SendEmail(lToAdressesFull, strFromMail, strSubject, strBody, strMail, strPW, strHost, iPort, lAttachement, bSendReadReceipt, lCCAdressesFull, lBCCAdressesFull, bHTML))
                {
                    return true;
                }
                else
                {
                    // The log text prefers HISMail.ERROR and falls back to HISMail.lastex.
                    if (strProtokolldatei != string.Empty)
                    {
                        DBCode.Write_Prot(@"Es ist ein Fehler beim Versenden der E-Mail aufgeteten:" + "\r\n" +  "\r\n" + 
                            ((MiroRo.HISMail.ERROR != null && MiroRo.HISMail.ERROR != string.Empty)?MiroRo.HISMail.ERROR + "\r\n" + "\r\n":((MiroRo.HISMail.lastex!= null)?MiroRo.HISMail.lastex.ToString():"")), strProtokolldatei);
                    }
                    return false;
                }
            }
            catch (Exception ex)
            {
                if (strProtokolldatei != string.Empty)
                {
                    DBCode.Write_Prot(string.Format(@"Es ist ein Fehler beim Versenden der E-Mail aufgeteten: {0}", ex.ToString()), strProtokolldatei);
                }
                return false;
            }
        }

        /// <summary>
        /// Shipping-confirmation entry point for one shop: returns -1 when the shop has no TradeX
        /// ID, otherwise the instance result.
        /// </summary>
        public static int sendeStatusbericht(int iShopNr, string strDebugDatei = "")
        {
            int iErgebnis = -1;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_TradeX_Net.getDebugDatei(iShopNr);
            }
            schreibeDebugDatei(strDebugDatei, "Aufruf von Funktion \"sendeStatusbericht\"");

            using (AI_DrareFen shop = AI_DrareFen.getObject(iShopNr))
            {
                string strID = shop.getTradeXId().Trim();
                if (strID == string.Empty)
                {
                    schreibeDebugDatei(strDebugDatei, string.Format("TradeX-Modus ist für Shop {0} nicht aktiviert!", iShopNr));
                    return iErgebnis;
                }

                AI_TradeX_Net tradeX = new AI_TradeX_Net(iShopNr, strID, strDebugDatei);
                iErgebnis = tradeX.sendeStatusbericht();
            }

            return iErgebnis;
        }
        /// <summary>
        /// Bundles all waiting status files into one confirmation file and sends it. A timestamp
        /// subfolder serves as the upload folder. Header and footer come from the first usable
        /// file, and the order blocks of all usable files are concatenated. Used files move into
        /// the upload folder, while files lacking either marker stay behind for the next run.
        /// Afterwards the folder is archived; a failed send also returns the status files for a
        /// retry. The result is 0 in every branch.
        /// </summary>
        private int sendeStatusbericht()
        {
            int iErgebnis = 0;
            int iErgebnis2 = 0;

            string strExportOrdner = AI_TradeX_Net.getPfad_Statusbericht(m_iShopNr);
            // Only files matching STATUS*.xml directly in the folder are taken, so earlier upload
            // subfolders are not searched.
            string[] strFiles = Directory.GetFiles(strExportOrdner,"STATUS*.xml");

            if (strFiles.Length > 0)
            {
                string strTimestamp = DateTime.Now.ToString("yyyyMMdd_HHmmss");
                // The upload folder is named by the current time as yyyyMMdd_HHmmss, and the IN
                // and OUT files inside carry the same stamp.
                string strPfadUpload = string.Format("{0}{1}{2}", strExportOrdner, strTimestamp, Path.DirectorySeparatorChar);
                Directory.CreateDirectory(strPfadUpload);
                // The merged Versandbestaetigung IN file is what the DLL sends, and its answer
                // goes to the OUT text file.
                string strQuelldatei = string.Format("{0}Versandbestaetigung_{1}_IN.xml", strPfadUpload, strTimestamp);
                string strAntwortdatei = string.Format("{0}Versandbestaetigung_{1}_OUT.txt", strPfadUpload, strTimestamp);

                // Cut points: the line holding the first Bestellung start element, and the line
                // holding the last Versandexport end element.
                string strAnfang = "<Bestellung ", strEnde = "</Versandexport>";
                using (StreamWriter sw = new StreamWriter(strQuelldatei, false, Encoding.UTF8))
                {
                    int iAnfangPos, iEndePos;
                    bool bGeandert = false;
                    string strText = "";
                    string strEnde2 = "";
                    foreach (string fn in strFiles)
                    {
                        strText = "";
                        using (StreamReader sr = new StreamReader(fn, Encoding.UTF8))
                        {
                            strText = sr.ReadToEnd();
                            sr.Close();
                        }
                        iAnfangPos = strText.IndexOf(strAnfang);
                        iEndePos = strText.LastIndexOf(strEnde);
                        if (iAnfangPos > -1 && iEndePos > -1)
                        {
                            // Both positions move back to the start of their line, found as the
                            // last CRLF before them plus 2, so whole lines are copied.
                            iAnfangPos = (strText.Substring(0, iAnfangPos).LastIndexOf("\r\n") + 2);
                            iEndePos = (strText.Substring(0, iEndePos).LastIndexOf("\r\n") + 2);
                            // The first usable file also supplies everything before its first
                            // order line and everything from its closing line on; later files
                            // contribute only their order lines.
                            if (!bGeandert)
                            {
                                sw.Write(strText.Substring(0, iAnfangPos));
                                bGeandert = true;
                                strEnde2 = strText.Substring(iEndePos);
                            }                                
                            sw.Write(strText.Substring(iAnfangPos, iEndePos - iAnfangPos));
                            sw.Flush();
                            //Statusfdatei archivieren
                            File.Move(fn, string.Format("{0}{1}", strPfadUpload, Path.GetFileName(fn)));
                        }
                    }

                    // The footer is written once after all order blocks, closing the merged
                    // document.
                    sw.Write(strEnde2);
                    sw.Close();
                }

                iErgebnis2 = 0;
                // Only the bool decides how the folder is archived; iErgebnis2 is not evaluated.
                if (AmazonVersandbestaetigung(m_strShopNr, strQuelldatei, m_strIniDatei, strAntwortdatei, out iErgebnis2))
                {
                    zipUploadOrdner(strPfadUpload,false, strExportOrdner);
                }
                else
                {
                    schreibeDebugDatei("Fehler beim Senden an amazon");
                    zipUploadOrdner(strPfadUpload,true, strExportOrdner);
                }
            }
            else
            {
                schreibeDebugDatei("Keine ungesendeten Statusberichte vorhanden");
            }

            return iErgebnis;
        }
        /// <summary>
        /// Archives an upload folder into Statusbericht\Verarbeitet as its folder name plus .zip,
        /// or plus _FEHLER.zip when the send failed, then deletes it. On failure the status files
        /// are first copied back to the Statusbericht folder so the next run includes them. Zip and
        /// delete errors are logged separately. An error outside them, such as File.Copy finding a
        /// file of the same name, skips the delete and keeps the folder.
        /// </summary>
        private void zipUploadOrdner(string strPfadUpload, bool bFehler,string strPfad)
        { 
            try
            {
                // The path ends with a separator, so GetDirectoryName returns the folder itself
                // and GetFileName its timestamp name.
                string strUploadOrdnerName = Path.GetFileName(Path.GetDirectoryName(strPfadUpload));
                schreibeDebugDatei(string.Format("  Ordner wird gezippt"));
                string strZipDateiname = string.Format("{0}{1}.zip", getPfad_Statusbericht_Verarbeitet(m_iShopNr), strUploadOrdnerName);
                if(bFehler)
                {
                    strZipDateiname = Path.Combine(Path.GetDirectoryName(strZipDateiname), Path.GetFileNameWithoutExtension(strZipDateiname) + "_FEHLER.zip");
                }
                try
                {
                    FastZip fastZip = new FastZip();
                    // Zips recursively from the Statusbericht folder, with the upload folder's
                    // name as directory filter.
                    fastZip.CreateZip(strZipDateiname, getPfad_Statusbericht(m_iShopNr), true, ".*", strUploadOrdnerName);
                }
                catch (Exception ex)
                {
                    schreibeDebugDatei(string.Format("Fehler bei Zippen des Ordners: {0}", ex.ToString()));
                }
                if (bFehler)
                {
                    //kopiere alle STATUS*.xml in übergeordnetes Upload, damit die beim nächsten Mal automatisch in den neuen Upload kommen
                    string[] strFiles = Directory.GetFiles(strPfadUpload, "STATUS*.xml");
                    foreach (string fn in strFiles)
                    {
                        // Copies back into the Statusbericht folder passed by the caller, without
                        // overwriting.
                        File.Copy(fn, string.Format("{0}{1}", strPfad, Path.GetFileName(fn)));
                    }
                }
                try
                {
                    schreibeDebugDatei(string.Format("  Ordner wird gelöscht"));
                    Directory.Delete(strPfadUpload, true);
                }
                catch (Exception ex)
                {
                    schreibeDebugDatei(string.Format("Fehler bei Löschen des Ordners: {0}", ex.ToString()));
                }
            }
            catch (Exception ex)
            {
                schreibeDebugDatei(string.Format("Fehler bei Zippen des Ordners: {0}", ex.ToString()));
            }
        }

        /// <summary>
        /// Status-mail entry point for one shop: returns -1 when the shop has no TradeX ID,
        /// otherwise the instance result.
        /// </summary>
        public static int sendeEMailStatusTradeX(int iShopNr, string strDebugDatei)
        {
            int iErgebnis = -1;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_TradeX_Net.getDebugDatei(iShopNr);
            }
            schreibeDebugDatei(strDebugDatei, "Aufruf von Funktion \"sendeEMailStatusTradeX\"");

            using (AI_DrareFen shop = AI_DrareFen.getObject(iShopNr))
            {
                string strID = shop.getTradeXId().Trim();
                if (strID == string.Empty)
                {
                    schreibeDebugDatei(strDebugDatei, string.Format("TradeX-Modus ist für Shop {0} nicht aktiviert!", iShopNr));
                    return iErgebnis;
                }

                AI_TradeX_Net tradeX = new AI_TradeX_Net(iShopNr, strID, strDebugDatei);

                iErgebnis = tradeX.sendeEMailStatusTradeX();
            }

            return iErgebnis;
        }

        /// <summary>
        /// Mails a summary of the shop's TXSTATUS rows added since the last report, then stores the
        /// newest reported timestamp in the INI. A row counts as new when AZDAT+AZZEIT compares
        /// greater than the stored value as a string, so both must use the same fixed-width digit
        /// form. With no new rows, nothing is sent and the timestamp stays. Once rows exist, the
        /// timestamp is saved whether or not the mails went out.
        /// </summary>
        public int sendeEMailStatusTradeX()
        {
            int iErgebnis = -1;
            bool bHTML = false;
            // The stored value is the starting point, and an empty value makes every row of the
            // shop count as new.
            string strTimestamp = m_strEMail_Status_Timestamp;

            //Alle seit dem letzten Senden neu in TXSTATUS hinzugekommene Datensätze
            SortedList<string, string> slDatensaetze = new SortedList<string, string>();
            TaldeVik.DBDatei TXSTATUS = null;
            try
            {
                TXSTATUS = new DBDatei("TXSTATUS");
                // select() without a tag scans in the table's default order; the sorted list
                // supplies the chronological order.
                if (TXSTATUS.isValid() && TXSTATUS.select() == DBCode.__r4success)
                {
                    TXSTATUS.HISTop();
                    while(! TXSTATUS.eof())
                    {
                        // ISHOPNR is compared untrimmed with the padded shop number.
                        if (TXSTATUS.GetStr("ISHOPNR") == m_strShopNr) 
                        {
                            if (string.Compare(TXSTATUS.GetStr("AZDAT") + TXSTATUS.GetStr("AZZEIT"), strTimestamp) > 0)
                            {
                                // The key AZDAT+AZZEIT_EXPORTID sorts the body chronologically. A
                                // duplicate key makes Add throw, and the empty catch then ends the
                                // scan with the rows collected so far.
                                slDatensaetze.Add(TXSTATUS.GetStr("AZDAT") + TXSTATUS.GetStr("AZZEIT") + "_" + TXSTATUS.GetStr("EXPORTID"), sendeEMailStatusTradeX_getStatusText(ref TXSTATUS));
                            }
                        }
                        TXSTATUS.HISSkip();
                    }
                }
            }
            catch { }
            finally
            {
                if (TXSTATUS != null) 
                {
                    if (TXSTATUS.isValid()) 
                    { 
                        TXSTATUS.close();
                    } 
                    TXSTATUS.Dispose();     
                }
            }

            string strBody = "";
            if (slDatensaetze.Count > 0)
            {
                foreach (KeyValuePair<string, string> kvp in slDatensaetze)
                {
                    // Keys are sorted, so after the loop strTimestamp holds the AZDAT+AZZEIT of
                    // the newest row.
                    strTimestamp = kvp.Key.Substring(0, kvp.Key.IndexOf("_"));
                    strBody += kvp.Value + "\r\n";
                }
                // The stored timestamp is read in yyyyMMddHHmmss form and padded with zeros to 14
                // characters, so an empty or short value does not make Substring throw.
                string strSeit = m_strEMail_Status_Timestamp.PadRight(14, '0');
                string strEMailSubject = string.Format("Status-Übersicht Amazon-Übertragungen seit {0}.{1}.{2} um {3}:{4}:{5}", strSeit.Substring(6, 2), strSeit.Substring(4, 2), strSeit.Substring(0, 4), strSeit.Substring(8, 2), strSeit.Substring(10, 2), strSeit.Substring(12, 2));
                if (m_strEMail_TO != string.Empty)
                {
                    sendEmail(m_strEMail_TO, m_strEMail_CC, m_strEMail_BCC, strEMailSubject, strBody, "", bHTML);
                }
                // Test recipients get the same body with the MultiChannel number prefixed to the
                // subject.
                strEMailSubject = string.Format("MultiChannelNr {0}: {1}", m_strMultiChannelNr, strEMailSubject);
                if (m_strTestEMail_TO != string.Empty)
                {
                    sendEmail(m_strTestEMail_TO, m_strTestEMail_CC, m_strTestEMail_BCC, strEMailSubject, strBody, "", bHTML);
                }

                // The new value replaces the one read in the constructor and is written to the
                // shop's INI section.
                m_strEMail_Status_Timestamp = strTimestamp;
                MiroRo.MiroRoNET.SetIni(m_strEMail_Status_Timestamp, m_strShopNr, "EMail_Status_Timestamp", m_strIniDatei);
            }
            return iErgebnis;
        }

        /// <summary>
        /// Builds one text block per row. EXPORTID is read as yyyyMMddHHmmss and shown as date and
        /// time, so it needs at least 14 characters. An empty UPDATEDAT marks a full export
        /// (GESAMT), otherwise an update. Finished rows get a single done line. Open rows get one
        /// line each for products, prices and stock, showing not needed, not yet sent, or send
        /// time, submission ID and status. A status outside the three enum values adds nothing
        /// after the label.
        /// </summary>
        private string sendeEMailStatusTradeX_getStatusText(ref TaldeVik.DBDatei TXSTATUS)
        {
            string strStatusTEXT = "";

            string strDATmitZeit = TXSTATUS.GetStr("EXPORTID");
            string strUPD;
            if (TXSTATUS.GetTrim("UPDATEDAT") == string.Empty)
            {strUPD = "GESAMT";}
            else{strUPD = "UPDATE";}
            strStatusTEXT += string.Format("Shop {0} {1}-Export vom {2}.{3}.{4} um {5}:{6}:{7} Uhr \r\n", TXSTATUS.GetStr("ISHOPNR"), strUPD, strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2));
            if (TXSTATUS.GetTrim("ERLEDIGT") == "")
            {
                strStatusTEXT += "STATUS: OFFEN\r\n";
                strStatusTEXT += "Übertragung Artikel-Stammdaten: ";
                if (TXSTATUS.GetStr("ARTIKELEXP") == "1")
                {
                    if(TXSTATUS.GetTrim("ARTIKELSID") == string.Empty)
                    {
                        strStatusTEXT += "NOCH NICHT GESENDET\r\n";
                    }
                    else
                    {
                        // The DAT field is read as yyyyMMddHHmmss, the form bearbeiteDS writes
                        // when it sends.
                        strDATmitZeit = TXSTATUS.GetStr("ARTIKELDAT");
                        switch (TXSTATUS.GetInt("ARTIKELSTA"))
                        {
                            case (int)AI_TradeX_Net.SubmissionStatus.SUBMITTED:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, NOCH NICHT IN BEARBEITUNG\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2),TXSTATUS.GetTrim("ARTIKELSID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.IN_PROGRESS:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, in Bearbeitung\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2), TXSTATUS.GetTrim("ARTIKELSID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.DONE:
                                strStatusTEXT += "gesendet und verarbeitet\r\n";
                                break;
                            default:
                                break;
                        }
                    }
                }
                else{strStatusTEXT += "kein Übertragung nötig\r\n";}
                strStatusTEXT += "Übertragung Preise: ";
                if (TXSTATUS.GetStr("PREISEEXP") == "1")
                {
                    if(TXSTATUS.GetTrim("PREISESID") == string.Empty)
                    {
                        strStatusTEXT += "NOCH NICHT GESENDET\r\n";
                    }
                    else
                    {
                        strDATmitZeit = TXSTATUS.GetStr("PREISEDAT");
                        switch (TXSTATUS.GetInt("PREISESTA"))
                        {
                            case (int)AI_TradeX_Net.SubmissionStatus.SUBMITTED:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, NOCH NICHT IN BEARBEITUNG\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2), TXSTATUS.GetTrim("PREISESID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.IN_PROGRESS:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, in Bearbeitung\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2), TXSTATUS.GetTrim("PREISESID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.DONE:
                                strStatusTEXT += "gesendet und verarbeitet\r\n";
                                break;
                            default:
                                break;
                        }
                    }
                }
                else {strStatusTEXT += "kein Übertragung nötig\r\n";}
                strStatusTEXT += "Übertragung Bestand: ";
                if (TXSTATUS.GetStr("BESTANDEXP") == "1")
                {
                    if(TXSTATUS.GetTrim("BESTANDSID") == string.Empty)
                    {
                        strStatusTEXT += "NOCH NICHT GESENDET\r\n";
                    }
                    else
                    {
                        strDATmitZeit = TXSTATUS.GetStr("BESTANDDAT");
                        switch (TXSTATUS.GetInt("BESTANDSTA"))
                        {
                            case (int)AI_TradeX_Net.SubmissionStatus.SUBMITTED:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, NOCH NICHT IN BEARBEITUNG\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2), TXSTATUS.GetTrim("BESTANDSID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.IN_PROGRESS:
                                strStatusTEXT += string.Format("gesendet am {0}.{1}.{2} um {3}:{4}:{5} mit Submission-ID {6}, in Bearbeitung\r\n", strDATmitZeit.Substring(6, 2), strDATmitZeit.Substring(4, 2), strDATmitZeit.Substring(0, 4), strDATmitZeit.Substring(8, 2), strDATmitZeit.Substring(10, 2), strDATmitZeit.Substring(12, 2), TXSTATUS.GetTrim("BESTANDSID"));
                                break;
                            case (int)AI_TradeX_Net.SubmissionStatus.DONE:
                                strStatusTEXT += "gesendet und verarbeitet\r\n";
                                break;
                            default:
                                break;
                        }
                    }
                }
                else{strStatusTEXT += "kein Übertragung nötig\r\n";}
            }
            else 
            { strStatusTEXT += "STATUS: ERLEDIGT (es wurden alle Daten gesendet und verarbeitet)\r\n"; }

            return strStatusTEXT;
        }
    }
}
