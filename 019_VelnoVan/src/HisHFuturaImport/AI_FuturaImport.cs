/*
 * Imports article, price and stock data for one company from the eCommerce SOAP service into
 * AI_dorraTorDataExport structures, and separately sends sales and returns read from a CSV file
 * back to that service. ToAI_dorraTorDataExport first pages through stock changes since a time
 * window taken from the ini file to collect article IDs. It skips IDs that still have a record in
 * the mapping-error table OR_MAPFE. It then fetches each article, maps supplier, product group,
 * material, season and colour through the OR_* tables, and builds one article entry per colour
 * with size prices, price groups and branch stocks. The OR_* tables are opened into instance
 * fields during that call and stay open until closeDateien or Dispose runs.
 * schreibeImportTimeStamp stores the timestamp that the next import reads back, and every web
 * service helper tries its call up to three times.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

using System.Xml;
using System.Xml.Serialization;

using TaldeVik;
using MiroRo;
using MiroRo.Misc;
using MiroRo.Basisdaten;
using VelnoVan;

using WelbeRen;
using VelnoVan.FuturaECS;
using System.ServiceModel;
using Microsoft.VisualBasic.FileIO;
using HISForm.Tools;

namespace HisHFuturaImport
{
    /// <summary>
    /// Holds the open OR_* tables and the mapping caches between the steps of one import run; the
    /// static methods further down use none of this instance state.
    /// </summary>
    public class AI_FuturaImport : AI_Modell
    {

        private SortedList<string, string> m_slistOR_LIEF;       // Schlüssel ist Lieferanten-Nr., Wert ist HIS-Lieferanten-Nr.
        private SortedList<string, string> m_slistOR_LIEF_GLN;   // Schlüssel ist Lieferanten-Nr., Wert ist HIS-Lieferanten-GLN
        /// <summary>
        /// The m_list* lists are handed by ref to the matching GlobaleFunktionen mapping call
        /// together with their sorted list and table, and all of them are recreated at the start of
        /// step 2 of every import.
        /// </summary>
        private List<string> m_listOR_LIEF;
        private SortedList<string, string> m_slistOR_FARB;       // Schlüssel ist Farb-Nr., Wert ist HIS-Farb-Nr.
        private List<string> m_listOR_FARB;
        private SortedList<string, string> m_slistOR_MAT;       // Schlüssel ist Material-Nr., Wert ist HIS-Material-Nr.
        private List<string> m_listOR_MAT;
        private SortedList<string, string> m_slistOR_SAIS;       // Schlüssel ist Saison, Wert ist HIS-Saison-Nr.
        private List<string> m_listOR_SAIS;
        private SortedList<string, string> m_slistOR_WGRP;       // Schlüssel ist WG-Nr. / WG-Name, Wert ist HIS-WG-Nr.
        private List<string> m_listOR_WGRP;
        /// <summary>
        /// Each DBDatei is opened in ToAI_dorraTorDataExport and selected on an index of the same
        /// name; closeDateien closes it if valid, disposes it and sets the field back to null.
        /// </summary>
        private DBDatei m_OR_FARB;
        private DBDatei m_OR_MAT;
        private DBDatei m_OR_LIEF;
		private DBDatei m_OR_SAIS;
		private DBDatei m_OR_WGRP;
        /// <summary>
        /// OR_MAPFE keeps one mapping-error record per company number plus article ID. It is opened
        /// before the stock scan because step 1 already seeks, reads and deletes records in it.
        /// </summary>
        private DBDatei m_OR_MAPFE;

        /// <summary>
        /// Block size for paging GetStocks in step 1, also set on the single GetArticles request
        /// per article ID.
        /// </summary>
        private int C_BlockSize = 200;

        private bool m_bTestModus = false;
        private bool m_bDebug = false;
        private int m_iWebServiceResponseXML = 0;                 // Schreibe Inhalt Web-Service-Response als XML-Datei, 0 = Nein, > 0 = Ja
        /// <summary>
        /// Created only when m_iWebServiceResponseXML is greater than 0; it makes sure the XML
        /// snapshot of an article ID is written once per run even when the article has several
        /// colours.
        /// </summary>
        private List<string> m_listWebServiceResponseXML = null;  // Ausgegebene ArtikelNr
  
        private bool m_bNurMapping = false;  // True, wenn keine Artikeldatei geschrieben werden soll (z.B. zum Test der Mapping-Tabellen)
        private bool m_bVollimport = false;
        /// <summary>
        /// XML snapshots go below this folder, which is the import directory given to the
        /// constructor plus "\sich"; ExportWebServiceArtikeldatenXML adds one subfolder per article
        /// number.
        /// </summary>
        private String m_strImportVerzeichnisPricatSich = "";

        private int m_iMaxAnzahlTestArtikel = 0;  // = 0, wenn alle Artikel importiert werden sollen, > 0 nur die ersten n Artikel importiert werden sollen

        private List<int> m_listGroessengangPruefung = new List<int>();  // Index ist aufsteigende Gruppennummer, Eintrag ist Loop-Counter
        /// <summary>
        /// Filled from the ini entry DORRATOR_GROESSENGANGSORTPRUEF. Keys are tried in ascending
        /// order, and the first array that contains every size of a colour decides that colour's
        /// size order.
        /// </summary>
        private SortedList<int, String[]> m_slistGroessengangSortPruefung = new SortedList<int, string[]>(); // Schlüssel ist Gruppenindex, Wert ist sortiertes String-Array mit Größen-Texten

        /// <summary>
        /// Upper limit of stale OR_MAPFE records deleted in one run; the value 100 is only the
        /// default passed to GetIni, which reads separate keys for full and update imports.
        /// </summary>
        private int m_iAnzahlMappingFehlerBereinigung = 100;

        /// <summary>
        /// Number of days subtracted from the start point of the stock window; read from
        /// DORRATOR_VOLLIMPORTANZAHLTAGE, with 1 as the default.
        /// </summary>
        private int FFuturaConfig_VollexpAnzTage = 1; // Anzahl Tage, die täglich zurück auch auf Artikel geprüft werden sollen

        /// <summary>
        /// VAT rate written into every article entry; as a double 19.00 its ToString result is
        /// "19".
        /// </summary>
        private double m_dMwStSatz = 19.00;

        private int m_iMaxGroesse = AI_Einstellungen.MaxGroesse;

        /// <summary>
        /// Branch numbers are compared as three-digit strings, so 5 becomes "005"; the same format
        /// is used for the price branches from the ini, for price branch IDs and for stock branch
        /// IDs.
        /// </summary>
        private string m_strFormatStringHaendlerFilialNr = "{0:D03}";


        /// <summary>
        /// Stores the flags and the snapshot folder only; no table and no service connection is
        /// opened until ToAI_dorraTorDataExport runs.
        /// </summary>
        public AI_FuturaImport(bool bNurMapping, bool bVollimport, string strImportVerzeichnisPricat)
        {
            m_bNurMapping = bNurMapping;
            m_bVollimport = bVollimport;
            m_strImportVerzeichnisPricatSich = strImportVerzeichnisPricat + "\\sich";
        }

        /// <summary>
        /// Runs only once thanks to m_bDisposed; the OR_* tables are closed only when called with
        /// disposing true, because they are managed objects.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();

                    /* Ressourcen freigeben, die von anderen Objekten (Managed Objects) referenziert werden. Dieser Aufruf */
                    /* muss an dieser Stelle stehen bzw. muss das Programm seine Freigabe dieser Ressourcen melden.       */
                }
                /* geschützten Speicher in Unmanaged Code freigeben. */
                m_bDisposed = true;
            }
        }

        /// <summary>
        /// Applies the same steps to all six tables: close if still valid, dispose, set to null. A
        /// second call finds the fields null and does nothing, so it also copes with a run that
        /// returned early after opening only some tables.
        /// </summary>
        public override void closeDateien()
        {
            if (m_OR_FARB != null)
            {
                if (m_OR_FARB.isValid())
                {
                    m_OR_FARB.close();
                }
                m_OR_FARB.Dispose();
                m_OR_FARB = null;
            }

            if (m_OR_MAT != null)
            {
                if (m_OR_MAT.isValid())
                {
                    m_OR_MAT.close();
                }
                m_OR_MAT.Dispose();
                m_OR_MAT = null;
            }

            if (m_OR_LIEF != null)
            {
                if (m_OR_LIEF.isValid())
                {
                    m_OR_LIEF.close();
                }
                m_OR_LIEF.Dispose();
                m_OR_LIEF = null;
            }

            if (m_OR_SAIS != null)
            {
                if (m_OR_SAIS.isValid())
                {
                    m_OR_SAIS.close();
                }
                m_OR_SAIS.Dispose();
                m_OR_SAIS = null;
            }

            if (m_OR_WGRP != null)
            {
                if (m_OR_WGRP.isValid())
                {
                    m_OR_WGRP.close();
                }
                m_OR_WGRP.Dispose();
                m_OR_WGRP = null;
            }

            if (m_OR_MAPFE != null)
            {
                if (m_OR_MAPFE.isValid())
                {
                    m_OR_MAPFE.close();
                }
                m_OR_MAPFE.Dispose();
                m_OR_MAPFE = null;
            }

        }

        /// <summary>
        /// Setzt den Testmodus
        /// </summary>
        public void setTestModus(bool bTestModus)
        {
            m_bTestModus = bTestModus;
        }

        /// <summary>
        /// Holt alle relevanten Artikeldaten der Artikel mit Bestandsänderungen über den Futura-eCommerce-Webservice
        /// </summary>
        /// <param name="strDateiname"></param>
        /// <param name="strUebergabeFirma"></param>
        /// <param name="strORProtokoll"></param>
        /// <param name="orData"></param>
        /// <param name="wait"></param>
        public int ToAI_dorraTorDataExport(string strDateiname, string strUebergabeFirma, string strORProtokoll, out WelbeRen.AI_dorraTorDataExport orData, ref HISForm.Tools.AI_WaitForm wait)
        {
            // orData stays null unless at least one article entry is built. The return value is -2
            // when a table cannot be opened, -1 when no article ID remains after the stock scan
            // and 0 otherwise, even when orData is null.
            orData = null;

            // The article-ID log sits next to the protocol file with "_ArtikelID" before the
            // extension, for example Import.txt becomes Import_ArtikelID.txt; it is written only
            // in debug mode.
            string strArtikelIDProtokoll = Path.GetDirectoryName(strORProtokoll) + "\\" + Path.GetFileNameWithoutExtension(strORProtokoll) + "_ArtikelID" + Path.GetExtension(strORProtokoll); // Protokoll der gelesenen Artikel-IDs

            // The company number is normalised to three digits, for example "7" becomes "007"; a
            // non-numeric value throws here, outside any try, to the caller. All ini keys below
            // are built from strUebergabeFirmaINI, which is derived from this value.
            strUebergabeFirma = String.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));
            string strUebergabeFirmaINI = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            string strImportIni = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);

            // Debug mode is on only when the ini value is exactly "1"; it adds the article-ID log,
            // per-colour size lines, per-stock lines and call timings to the protocol.
            m_bDebug = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_DEBUG_{0}", strUebergabeFirmaINI), "", strImportIni) == "1";
            // Debug-Modus für Ausgabe der Artikel in die Protokolldatei

            m_iWebServiceResponseXML = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_WEBSERVICEARTIKELDATENXML_{0}", strUebergabeFirmaINI), 1, strImportIni);
            // Ausgabe der Artikel-Dateien als XML für Analyse-Zwecke, z.B. um Änderungen durchzuführen und die XML-Datei dann per EHAssistent wieder einzuspielen

            if (0 < m_iWebServiceResponseXML)
            {
                m_listWebServiceResponseXML = new List<string>();
            }

            // Full and update imports read different ini keys for the purge limit, both falling
            // back to the field's current value.
            if (m_bVollimport)
            {
                m_iAnzahlMappingFehlerBereinigung = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_ANZAHLMAPPINGFEHLERBEREINIGUNG_VOLLIMPORT_{0}", strUebergabeFirmaINI), m_iAnzahlMappingFehlerBereinigung, strImportIni);
            }
            else
            {
                m_iAnzahlMappingFehlerBereinigung = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_ANZAHLMAPPINGFEHLERBEREINIGUNG_UPDATE_{0}", strUebergabeFirmaINI), m_iAnzahlMappingFehlerBereinigung, strImportIni);
            }
            // Definiert nach wievielen ausgewerteten Artikeln "veraltete" Mapping-Fehlersätze aus der Tabelle OR_MAPFE gelöscht werden
            // sollen. Das dient dazu, daß Tabelle überschaubar und die Fehler-CVS-Dateien nicht zu groß werden.
            //---------------------------

            // Liste der gewünschten Preis-Filialen durchsuchen, Filial-Nr. auf 3 Stellen auffüllen
            List<string> lstFilialen = new List<string>();
            // The price branches come as a comma list and their order sets the priority. For
            // example "3,1,3" gives ["003","001"], because the second 3 is dropped as a duplicate;
            // a non-numeric entry throws before the try blocks.
            String[] strWertePreisfilialen = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_FILIALENPREISE_{0}", strUebergabeFirmaINI), "", strImportIni).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries); ;
            foreach (string strPreisfiliale in strWertePreisfilialen)
            {
                if (!lstFilialen.Contains(String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strPreisfiliale))))
                {
                    lstFilialen.Add(String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strPreisfiliale)));
                }
            }

            // The day count is read before the window is computed because both the default window
            // and the full-import window use it.
            FFuturaConfig_VollexpAnzTage = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_VOLLIMPORTANZAHLTAGE_{0}", strUebergabeFirmaINI), FFuturaConfig_VollexpAnzTage, strImportIni);

            // ab welchem Zeitpunkt sollen die Artikel und Stocks abgerufen werden
            // ----------

            DateTime dtNow = DateTime.Now;
            // Default start of the stock window: now minus the configured days. It stays in force
            // if anything in the try below throws.
            DateTime dtVollimport = dtNow.AddDays(FFuturaConfig_VollexpAnzTage * -1);
            DateTime dtChangedSinceDate = dtVollimport;



            try
            {
                // The last import time is stored by schreibeImportTimeStamp as yyyyMMddHHmmss, so
                // a valid value has exactly 14 characters.
                string strDateLastImport = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_LASTIMPORT_{0}", strUebergabeFirmaINI), "", strImportIni);

                DateTime dtLastTimestamp = DateTime.MinValue;

                // Any other length, or a value whose parts do not form a valid date, leaves
                // dtLastTimestamp at DateTime.MinValue.
                if (strDateLastImport.Length == 14)
                {
                    try
                    {
                        dtLastTimestamp = new DateTime(Convert.ToInt32(strDateLastImport.Substring(0, 4)),   // nJahr 
                                                       Convert.ToInt32(strDateLastImport.Substring(4, 2)),   // nMonat 
                                                       Convert.ToInt32(strDateLastImport.Substring(6, 2)),   // nTag 
                                                       Convert.ToInt32(strDateLastImport.Substring(8, 2)),   // nStunde 
                                                       Convert.ToInt32(strDateLastImport.Substring(10, 2)),  // nMinute 
                                                       Convert.ToInt32(strDateLastImport.Substring(12, 2))    // nSek. 
                                                       );
                    }
                    catch (Exception)
                    {
                    }
                }

                if (m_bVollimport)
                {
                    // A full import starts at midnight of the last import day minus the configured
                    // days. For example, with 1 day and a last import at 14:30, the window starts
                    // at 00:00 of the day before that import.
                    if (dtLastTimestamp != DateTime.MinValue)
                    {
                        // Artikel-Abgleich soll beim letzten Mal gestartet werden, also benutzen wir das Datum von dort
                        dtVollimport = new DateTime(dtLastTimestamp.Year, dtLastTimestamp.Month, dtLastTimestamp.Day, 0, 0, 0);
                        dtVollimport = dtVollimport.AddDays(FFuturaConfig_VollexpAnzTage * -1);
                    }
                    else
                    {
                        // Without a stored timestamp, a full import counts the days back from
                        // today's midnight instead.
                        dtVollimport = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);
                        dtVollimport = dtVollimport.AddDays(FFuturaConfig_VollexpAnzTage * -1);
                    }

                    dtChangedSinceDate = dtVollimport;
                }
                else
                {
                    // Update imports reuse the last timestamp minus one hour. If none was stored,
                    // MinValue.AddHours(-1) throws, and the empty catch keeps the default window
                    // of now minus the configured days.
                    dtChangedSinceDate = dtLastTimestamp.AddHours(-1.0); // 1 Stunde überlappend abfragen
                }


            }
            catch (Exception)
            {
            }

            // Zugriff auf Futura-eCommerce-Webservice (ECS)
            // ---------------
            string strWebserviceUrl = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_WEBSERVICEURL_{0}", strUebergabeFirmaINI), "", strImportIni);

            // The binding is created without security and then switched to Transport, so the
            // endpoint URL has to use https. Responses above the 614400-byte limits fail, and
            // FuturaECS_GetArticles detects that error text.
            BasicHttpBinding eCommerceServiceSoapBinding = new BasicHttpBinding(BasicHttpSecurityMode.None);
            eCommerceServiceSoapBinding.MaxBufferSize = 614400;
            eCommerceServiceSoapBinding.MaxReceivedMessageSize = 614400;
            eCommerceServiceSoapBinding.Security.Mode = BasicHttpSecurityMode.Transport;

            // An empty or malformed URL from the ini throws here, outside any try, straight to the
            // caller.
            EndpointAddress eCommerceServiceSoapEndpointAddress = new EndpointAddress(new Uri(strWebserviceUrl));

            ECommerceServiceSoapClient FuturaECS = new ECommerceServiceSoapClient(eCommerceServiceSoapBinding, eCommerceServiceSoapEndpointAddress);

            // nResult starts at -1 so the paging loop runs at least once; it ends when a block
            // returns no stocks or a request fails.
            int iBlockInd = 0;
            int nResult = -1;
            DateTime dtChangedSince = dtChangedSinceDate;

            // IDs still to be fetched in step 2; the list is filled in the order in which the
            // stock blocks report them.
            List<string> lstChangedArticleIDs = new List<string>();

            // IDs skipped because of a kept OR_MAPFE record, so later stock entries of the same
            // article are not checked again.
            List<string> lstIgnoredArticleIDs = new List<string>();


            // Tabelle der Mapping-Fehler
            m_OR_MAPFE = new DBDatei("OR_MAPFE");
            // A failure here returns before the progress text is changed; the table object stays
            // in m_OR_MAPFE and is released by closeDateien.
            if (!m_OR_MAPFE.isValid() || m_OR_MAPFE.select("OR_MAPFE") != DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAPFE"), strORProtokoll, true);

                return -2;     // Lesefehler
            }
            // Counts the OR_MAPFE records deleted in this run, compared against
            // m_iAnzahlMappingFehlerBereinigung.
            int iAnzahlMappingFehlerBereinigung = 0;

            // Zeitstempel 7 Tage zurück
            string strDateLast = DateTime.Now.AddDays(-7).ToString("yyyyMMddHHmmss");
            
            // Meldungs-Dictionary
            SortedList<string, string> dictMeldung = new SortedList<string, string>();

            int iStepWait = 1;  // wird noch belegt, muss hier nur initialisiert sein für Compiler; normalerweise erfolgt die Zuweisung im ersten Schritt

            int iWaitValue = 0;

            // The original progress text is kept so that "Schritt 1/2" and "Schritt 2/2" can be
            // appended and the finally block can restore it.
            string strWaitMeldText = wait.m_LbText.Text;

            // One request object is reused for every block; only BlockIndex changes between the
            // calls.
            StockRequest stockReq = new StockRequest();
            IterationConstraints iterationReq = new IterationConstraints();

            try
            {

                // The list was just created, so this branch always runs.
                if (lstChangedArticleIDs.Count == 0)
                {
                    iStepWait = 1; iWaitValue = 0;

                    wait.MeldText = strWaitMeldText + "Schritt 1/2";

                    stockReq.IterationConstraints = iterationReq;

                    int iMaxIteration = 0;

                    while (nResult != 0)
                    {
                        // Block size, block index and start date are set again before every call
                        // because the same request object is sent each time.
                        stockReq.IterationConstraints.BlockSize = C_BlockSize;
                        stockReq.IterationConstraints.BlockIndex = iBlockInd;
                        stockReq.ChangedSinceDate = dtChangedSince;
                        DBCode.Write_Prot(String.Format("Ermittle Futura-ArtikelIDs mit Bestandsänderungen seit {0}", dtChangedSince), strORProtokoll, true);

                        // Alle geänderten "Stocks"/Bestände holen
                        StockResponse stockRes = FuturaECS_GetStocks(ref FuturaECS, ref stockReq, iBlockInd, iMaxIteration, strORProtokoll);

                        // After three failed attempts the loop ends, and the IDs collected from
                        // earlier blocks are still processed in step 2.
                        if (stockRes == null)  // Abbruch bei Fehler!
                        {
                            nResult = 0;   // Schleife beenden
                            continue;
                        }

                        if (iBlockInd == 0)
                        {
                            // The step count is the number of full blocks plus one for the final
                            // empty block that ends the loop. For example, MaxCount 450 gives
                            // ceil(450/200)=3 plus 1 = 4, matching blocks of 200, 200, 50 and 0.
                            iMaxIteration = Convert.ToInt32(Math.Ceiling((decimal)stockRes.IterationStatus.MaxCount / (decimal)C_BlockSize)) + 1;
                            DBCode.Write_Prot(String.Format("Anzahl Bestandsänderungen: {0}", stockRes.IterationStatus.MaxCount), strORProtokoll, true);

                            int iAnzahlStocksGesamt = stockRes.IterationStatus.MaxCount;

                            // The progress bar is sized once from the total of the first block;
                            // Math.Max keeps the range at least 1 when MaxCount is 0.
                            iStepWait = VelnoVan.GlobaleFunktionen.getWaitStep(iAnzahlStocksGesamt);
                            wait.setRange(0, Math.Max(iAnzahlStocksGesamt, 1), iStepWait);
                            wait.Value = wait.Minimum;
                        }

                        StockInfo[] stockArray = stockRes.Stocks;

                        // A block with zero stocks sets nResult to 0 and so ends the while loop
                        // after iBlockInd is incremented.
                        nResult = stockArray.Length;

                        for (int i = 0; i < nResult; i++)
                        {              
                            VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, iStepWait, ref iWaitValue);

                            StockInfo stock = stockArray[i];

                            // Wurde der geänderte Artikel schon im aktuellen Durchlauf erfasst oder wegen Mapping-Fehlern ignoriert?

                            if (!lstChangedArticleIDs.Contains(stock.ArticleId) && !lstIgnoredArticleIDs.Contains(stock.ArticleId))
                            {

                                // steht der Artikel in der MAPFE - wurde er nicht korrekt gemappt
                                if (m_OR_MAPFE.HISHartSeek(strUebergabeFirma + stock.ArticleId) == DBCode.__r4success)
                                {
                                    // Bis zu einer bestimmten Anzahl werden Mapping-Fehlersätze, die älter als 7 Tage sind, gelöscht
                                    // und der Artikel erneut verarbeitet, damit die Mapping-Fehler-Tabelle nicht ausufert.

                                    if (iAnzahlMappingFehlerBereinigung < m_iAnzahlMappingFehlerBereinigung && (String.Compare(m_OR_MAPFE.GetTrim("DATUM_ZEIT"), strDateLast) <= 0))
                                    {

                                        // Stale records (DATUM_ZEIT at or before the point seven
                                        // days back, compared as yyyyMMddHHmmss strings) are
                                        // deleted up to the run limit, and the article is queued
                                        // again. If the lock fails, the article lands in neither
                                        // list and its next stock entry is checked again.
                                        if (m_OR_MAPFE.HISLock())
                                        {
                                            m_OR_MAPFE.LoeschSatz();
                                            m_OR_MAPFE.unlock();

                                            iAnzahlMappingFehlerBereinigung++;
                                            
                                            lstChangedArticleIDs.Add(stock.ArticleId);
                                        }
                                    }
                                    else
                                    {
                                        // Here the OR_MAPFE record is kept. Its fields hold "#"
                                        // for a value that had no mapping and "-" for a value that
                                        // was missing, as written by schreibeOR_MAPFE; only "#"
                                        // fields go into the collected message.
                                        dictMeldung.Clear();

                                        // Lieferanten-Nr. vorhanden?
                                        if (m_OR_MAPFE.GetTrim("LIEFERANT") == "#")
                                        {
                                            dictMeldung.Add("Lieferant", "");
                                        }

                                        // Warengruppen-Nr. vorhanden?
                                        if (m_OR_MAPFE.GetTrim("WG") == "#")
                                        {
                                            dictMeldung.Add("WG", "");
                                        }

                                        // Material-Nr. vorhanden?
                                        if (m_OR_MAPFE.GetTrim("MATERIAL") == "#")
                                        {
                                            dictMeldung.Add("Material", "");
                                        }

                                        // Saison vorhanden?
                                        if (m_OR_MAPFE.GetTrim("SAISON") == "#")
                                        {
                                            dictMeldung.Add("Saison", "");
                                        }
                                        else if (m_OR_MAPFE.GetTrim("SAISON") == "-")
                                        {
                                            // "-" in SAISON only logs the skip and adds nothing to
                                            // dictMeldung, so the combined mapping message is not
                                            // written for it.
                                            DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da keine Saison übergeben wurde (Stand {1})", stock.ArticleId, m_OR_MAPFE.GetTrim("DATUM_ZEIT")), strORProtokoll, true);
                                        }

                                        // Farb-Nr. vorhanden?
                                        if (m_OR_MAPFE.GetTrim("FARBE") == "#")
                                        {
                                            dictMeldung.Add("Farbe", "");
                                        }
                                        else if (m_OR_MAPFE.GetTrim("FARBE") == "-")
                                        {
                                            DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da keine Farbe übergeben wurde (Stand {1})", stock.ArticleId, m_OR_MAPFE.GetTrim("DATUM_ZEIT")), strORProtokoll, true);
                                        }

                                        // The keys collected in dictMeldung are turned into one
                                        // protocol line together with the stored record time.
                                        if (dictMeldung.Count > 0)
                                        {
                                            DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(stock.ArticleId, ref dictMeldung, m_OR_MAPFE.GetStr("DATUM_ZEIT")), strORProtokoll, true);
                                        }

                                        // Every article with a kept record is ignored for the rest
                                        // of the run, whether or not a message was written.
                                        lstIgnoredArticleIDs.Add(stock.ArticleId);
                                    }
                                }
                                else
                                {

                                    // Articles without an OR_MAPFE record are always queued for
                                    // step 2.
                                    lstChangedArticleIDs.Add(stock.ArticleId);
                                }
                            }
                        }

                        // The block index advances even after a block whose entries were all
                        // duplicates or ignored.
                        iBlockInd++;
                    }
                }

                // This is also reached when every changed article was ignored because of mapping
                // errors.
                if (lstChangedArticleIDs.Count == 0)
                {
                    return -1;  // Abbruch, wenn seit letztem Abruf keine Datensätze zu bearbeiten sind
                }

                DBCode.Write_Prot(String.Format("Anzahl Artikel-IDs mit Bestandsänderungen: {0}", lstChangedArticleIDs.Count), strORProtokoll, true);

                //---------------------------
                // Pruef-Liste für Größensortierung einlesen
                string strGroeßensortierung = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_GROESSENGANGSORTPRUEF_{0}", strUebergabeFirmaINI), "", strImportIni);
                // The company-specific size sort key takes precedence; the generic key is read
                // only when it is empty.
                if (strGroeßensortierung == string.Empty)
                {
                    strGroeßensortierung = MiroRoNET.GetIni("DORRATOR", "DORRATOR_GROESSENGANGSORTPRUEF", "", strImportIni);    // Funktioniert auch ohne Firma im Ini-Eintrag
                }

                // The size-sort arrays are rebuilt into m_slistGroessengangSortPruefung before any
                // article is processed, because each colour is checked against them.
                GlobaleFunktionen.getListenGroessengangPruefung(strGroeßensortierung, m_iMaxGroesse, ref m_slistGroessengangSortPruefung);

                // Datenstrukturen für Import in HiS füllen -------------
                List<AI_dorraTorArtikel> hArt = new List<AI_dorraTorArtikel>();   // wird Element HData.Artikeldaten.Artikel zugewiesen
                List<AI_dorraTorArtikelLoeschen> hArtDel = new List<AI_dorraTorArtikelLoeschen>();   // wird Element HData.GeloeschteArtikel.Artikel zugewiesen
                bool bUpdate = true;           // ,wird Element HData.Update zugewiesen   

                // -----------------

                // Mapping-Tabellen aufbauen
                m_slistOR_LIEF = new SortedList<string, string>();            // Schlüssel ist Lieferanten-Nr., Wert ist HIS-Lieferanten-Nr.
                // Each mapping cache is rebuilt per run and seeded with an empty key, with "0" as
                // the value for material and an empty value for the others.
                m_slistOR_LIEF.Add("", "");
                m_slistOR_LIEF_GLN = new SortedList<string, string>();        // Schlüssel ist Lieferanten-Nr., Wert ist HIS-Lieferanten-GLN
                m_slistOR_LIEF_GLN.Add("", "");
                m_listOR_LIEF = new List<string>();
                m_slistOR_FARB = new SortedList<string, string>();            // Schlüssel ist Farb-Nr., Wert ist HIS-Farb-Nr.
                m_slistOR_FARB.Add("", "");
                m_listOR_FARB = new List<string>();
                m_slistOR_MAT = new SortedList<string, string>();             // Schlüssel ist Material, Wert ist HIS-Material-Nr.
                m_slistOR_MAT.Add("", "0");
                m_listOR_MAT = new List<string>();
                m_slistOR_SAIS = new SortedList<string, string>();            // Schlüssel ist Saison-Nr., Wert ist HIS-Saison-Nr.
                m_slistOR_SAIS.Add("", "");         // Standard-Saison bei fehlerhafter Datenübergabe, muss in den HIS-Stammdaten existieren und definiert sein
                m_listOR_SAIS = new List<string>();
                m_slistOR_WGRP = new SortedList<string, string>();            // Schlüssel ist Warengruppen-Nr. / Warengruppen-Name, Wert ist HIS-Warengruppe-Nr.
                m_slistOR_WGRP.Add("", "");         // Standard-WG bei fehlerhafter Datenübergabe, muss in den HIS-Stammdaten existieren und definiert sein
                m_listOR_WGRP = new List<string>();

                // Any table that cannot be opened ends the run with -2; the tables opened before
                // it stay in their fields until closeDateien runs.
                m_OR_FARB = new DBDatei("OR_FARB");
                if (!m_OR_FARB.isValid() || m_OR_FARB.select("OR_FARB") != DBCode.__r4success)
                {
                    TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_FARB"), strORProtokoll, true);

                    return -2;     // Lesefehler
                }

                m_OR_MAT = new DBDatei("OR_MAT");
                if (!m_OR_MAT.isValid() || m_OR_MAT.select("OR_MAT") != DBCode.__r4success)
                {
                    TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_MAT"), strORProtokoll, true);

                    return -2;     // Lesefehler
                }

                m_OR_LIEF = new DBDatei("OR_LIEF");
                if (!m_OR_LIEF.isValid() || m_OR_LIEF.select("OR_LIEF") != DBCode.__r4success)
                {
                    TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_LIEF"), strORProtokoll, true);

                    return -2;     // Lesefehler
                }

                m_OR_SAIS = new DBDatei("OR_SAIS");
                if (!m_OR_SAIS.isValid() || m_OR_SAIS.select("OR_SAIS") != DBCode.__r4success)
                {
                    TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_SAIS"), strORProtokoll, true);

                    return -2;     // Lesefehler
                }

                m_OR_WGRP = new DBDatei("OR_WGRP");
                if (!m_OR_WGRP.isValid() || m_OR_WGRP.select("OR_WGRP") != DBCode.__r4success)
                {
                    TaldeVik.DBCode.Write_Prot(String.Format("Datenbank oder Index {0} konnte nicht geöffnet werden!", "OR_WGRP"), strORProtokoll, true);

                    return -2;     // Lesefehler
                }

                // Liste mit Größenzuordnung für Prüfung speichern
                SortedList<string, int> slistGrIndex = new SortedList<string, int>();   // Schlüssel ist GTIN, Wert ist Größen-Index
                SortedList<string, string> slistGTINGroesse = new SortedList<string, string>();   // Hier ist die GTIN der Schlüssel, die Größe ist der Wert
                SortedList<string, string> slistGTINFarbe = null;
                if (m_bDebug)
                {
                    slistGTINFarbe = new SortedList<string, string>();   // Hier ist die GTIN der Schlüssel, die Farbe ist der Wert
                }


                // Hier kommt der Bestand rein, 1. der Schlüssel ist die Filiale, 2. enthält eine Liste mit den Bestandsdaten zur Filiale
                SortedList<string, List<AI_dorraTorArtikelBestand>> slistBestand = new SortedList<string, List<AI_dorraTorArtikelBestand>>();

                // Preis- und Preisgruppen-Daten
                SortedList<int, AI_dorraTorArtikelVKPreis> slistPreis = new SortedList<int, AI_dorraTorArtikelVKPreis>();
                SortedList<int, string> slistEKPreisBrutto = new SortedList<int, string>();
                SortedList<int, AI_dorraTorArtikelPreisgruppe> slistPreisgruppe = new SortedList<int, AI_dorraTorArtikelPreisgruppe>();
                // iGrMin and iGrMax are reset for each colour; iGrMax ends as the number of sizes
                // and becomes the provisional end of the last price group.
                UInt32 iGrMin = 0;
                UInt32 iGrMax = 0;

                int iGr;

                SortedList<int, string> slistFutarbnr_HISfarbnr = new SortedList<int, string>();    // Schlüssel ist Farb-Index, Wert ist Farbname des Lieferanten
                SortedList<int, string> slistFutarbnr_HISfarbnr_nInd = new SortedList<int, string>();   // Schlüssel ist Farb-Index, Wert ist HIS-Farb-Nr.

                double dAbrufMiliseconds_Stock = 0;    // aufsummierte Millisekunden für FindStockByArticleOid
                int nAbrufAnzahl_Stock = 0;             // Anzahl FindStockByArticleOid

                double dAbrufMiliseconds_Article = 0; // aufsummierte Millisekunden für GetArticles
                int nAbrufAnzahl_Article = 0;         // Anzahl GetArticles

                // ----------

                // arbeite die Daten jeden Artikel einzeln ab, damit der Block nicht so groß wird

                iWaitValue = 0;

                wait.MeldText = strWaitMeldText + "Schritt 2/2";

                // Step 2 sizes the progress bar by the number of queued IDs, again with a minimum
                // range of 1.
                int iMax = lstChangedArticleIDs.Count;

                iStepWait = VelnoVan.GlobaleFunktionen.getWaitStep(iMax);
                wait.setRange(0, Math.Max(iMax, 1), iStepWait);
                wait.Value = wait.Minimum;

                int iART = 0;

                foreach (string strArticleId in lstChangedArticleIDs)
                {
                    VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, iStepWait, ref iWaitValue);

                    iART++;

                    // The protocol shows the position and total, for example "Bearbeite Artikel
                    // 3/120", to trace which ID a later error belongs to.
                    DBCode.Write_Prot(String.Format("Bearbeite Artikel {0}/{1} ArtikelNr {2}", iART, lstChangedArticleIDs.Count, strArticleId), strORProtokoll, true);

                    // A single GetArticles request per ID keeps each response small; null means
                    // all three attempts failed or the size limit was hit.
                    ArticleResponse articleRes = FuturaECS_GetArticles(ref FuturaECS, strArticleId, strORProtokoll, ref dAbrufMiliseconds_Article, ref nAbrufAnzahl_Article);

                    if (articleRes == null)
                    {
                        DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da die Artikel-Daten nicht abgerufen werden konnten!", strArticleId), strORProtokoll, true);
                        continue;
                    }



                    // One response may hold several articles, and each goes through the same
                    // mapping and export steps.
                    foreach (Article article in articleRes.Articles)
                    {
                      // An exception in one article is logged with the queued ID and processing
                      // moves on to the next article.
                      try
                      {
                        // Debug mode writes "ID;BasePrice" to the article-ID log for every
                        // article, including those skipped for a zero price.
                        if (m_bDebug)
                        {
                            DBCode.Write_Prot(String.Format("{0};{1}", article.ID, article.BasePrice.ToString()), strArtikelIDProtokoll, true);
                        }

                        // Daten des Artikel exportieren, falls ein Preis da ist!
                        if (article.BasePrice != 0)
                        {
                            // ------------------------------
                            // Mapping der Stammdaten-Eigenschaften: Lieferant, Warengruppe, Material, Saison                            

                            dictMeldung.Clear();

                            // First mapping pass with the last argument false; a result of "#" is
                            // recorded as a mapping error. The second pass further down uses true
                            // and checks for an empty result instead.
                            string strLief = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, article.Manufacturer.ID, article.Manufacturer.Description, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, false);
                            // GLN des Lieferanten steht in m_slistOR_LIEF_GLN

                            if (strLief == "#")
                            {
                                dictMeldung.Add("Lieferant", article.Manufacturer.ID + " " + article.Manufacturer.Description);
                            }

                            // A product group description that starts with its ID has that prefix
                            // stripped and trimmed, for example ID "120" with "120 Blusen" is
                            // mapped with "Blusen".
                            string strWg = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, article.ProductGroup.ID, article.ProductGroup.Description.StartsWith(article.ProductGroup.ID) ? article.ProductGroup.Description.Substring(article.ProductGroup.ID.Length).Trim() : article.ProductGroup.Description, ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, false);

                            if (strWg == "#")
                            {
                                dictMeldung.Add("WG", article.ProductGroup.ID + " " + (article.ProductGroup.Description.StartsWith(article.ProductGroup.ID) ? article.ProductGroup.Description.Substring(article.ProductGroup.ID.Length).Trim() : article.ProductGroup.Description));
                            }

                            // Material is mapped with empty ID and name for every article, so all
                            // articles get the same material result.
                            string strMat = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", "", ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, false);

                            if (strMat == "#")
                            {
                                dictMeldung.Add("Material", "");
                            }

                            // The season is mapped by its description only; the ID argument is
                            // empty.
                            string strSais = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, "", article.Season, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, false);

                            if (strSais == "#")
                            {
                                dictMeldung.Add("Saison", article.Season);
                            }

                            // Farbe wird unten mit jeder Farbe einzeln gemappt

                            string strFarb = "";

                            // ------------------------------
                            // Mapping-Fehler aussortieren, bevor Preis- und Bestandsdaten abgerufen werden

                            if (dictMeldung.Count > 0)
                            {

                                DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(article.ID, ref dictMeldung, ""), strORProtokoll, true);

                                // strFarb is still empty at this point, so the colour field of the
                                // new OR_MAPFE record is always written empty here.
                                // schreibeOR_MAPFE adds a record only if none exists for this
                                // article.
                                schreibeOR_MAPFE(strUebergabeFirma, article.ID, strLief == "#" ? "#" : "", strWg == "#" ? "#" : "", strMat == "#" ? "#" : "", strSais == "#" ? "#" : "", strFarb == "#" ? "#" : "");

                                continue;   // nächsten Artikel prüfen
                            }


                            // ------------------------------
                            // Farben des Artikels ermitteln

                            slistFutarbnr_HISfarbnr.Clear();

                            // Each colour is checked in order: it must have size prices, its name
                            // must not repeat an earlier accepted colour, it must pass the first
                            // colour mapping, and its name must not be empty. Accepted colours are
                            // stored by their index in ColorEanPrices.
                            for (int i = 0; i < article.ColorEanPrices.Length; i++)
                            {
                                ColorEanPrices colorPrice = article.ColorEanPrices[i];

                                // The supplier colour name, not the mapped number, is used for the
                                // duplicate check, the mapping and the article number.
                                string farb = getFarbeLieferant_Name(colorPrice);

                                // A colour without size prices cannot produce price entries and is
                                // skipped before mapping.
                                if (colorPrice.EanPrices == null || colorPrice.EanPrices.Length == 0)
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Farbe {1} {2} wird übersprungen, da kein Preis übergeben wurde !", article.ID, "", farb), strORProtokoll, true);
                                    continue;   // nächste Farbe prüfen
                                }

                                // Two colour indices with the same supplier name would give the
                                // same article number, so only the first index is kept.
                                if (slistFutarbnr_HISfarbnr.ContainsValue(farb))
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Farb-Index {1} / Farbe {2} {3} wird übersprungen, da die Farbe bereits auf einem anderen Index vorhanden ist !", article.ID, i, "", farb), strORProtokoll, true);
                                    continue;   // nächste Farbe prüfen
                                }

                                // ------------------------------
                                // Farb-Mapping

                                strFarb = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", farb, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, false);

                                if (strFarb == "#")
                                {
                                    dictMeldung.Add("Farbe", farb);
                                }

                                // dictMeldung is empty on entry because the article-level check
                                // above already continued on any message, so only the colour key
                                // can be present here.
                                if (dictMeldung.Count > 0)
                                {
                                    DBCode.Write_Prot(GlobaleFunktionen.getTextStammdatenKeinMapping(article.ID + " / Farbe " + farb, ref dictMeldung, ""), strORProtokoll, true);
                                    // The colour key is removed so the next colour starts with an
                                    // empty message list.
                                    if (dictMeldung.ContainsKey("Farbe"))
                                    {
                                        dictMeldung.Remove("Farbe");
                                    }
                                    continue;   // nächste Farbe prüfen
                                }

                                // An empty colour name is rejected only after the mapping check,
                                // so the mapping still sees it first.
                                if (farb == String.Empty)
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Farb-Index {1} wird übersprungen, da keine Farbe übergeben wurde !", article.ID, i), strORProtokoll, true);
                                    continue;   // nächste Farbe prüfen
                                }

                                slistFutarbnr_HISfarbnr.Add(i, farb);
                            }

                            // Without any usable colour, a mapping-error record is written with
                            // "-" for colour, which makes step 1 of later runs ignore the article
                            // until the record is purged.
                            if (slistFutarbnr_HISfarbnr.Count == 0)
                            {
                                schreibeOR_MAPFE(strUebergabeFirma, article.ID, strLief == "#" ? "#" : "", strWg == "#" ? "#" : "", strMat == "#" ? "#" : "", strSais == "#" ? "#" : "", "-");

                                continue;   // nächsten Artikel prüfen
                            }

                            // ------------------------------
                            // Lieferant-Mapping

                            bool bExportArtikel = true;

                            // The second supplier mapping pass; an empty result or an empty GLN in
                            // m_slistOR_LIEF_GLN blocks the export of this article.
                            strLief = GlobaleFunktionen.getMappingLieferant(strUebergabeFirma, article.Manufacturer.ID, article.Manufacturer.Description, ref m_OR_LIEF, ref m_slistOR_LIEF, ref m_slistOR_LIEF_GLN, ref m_listOR_LIEF, true);

                            // The log text differs only by whether the supplier description is
                            // empty.
                            if (strLief == String.Empty)
                            {
                                if (article.Manufacturer.Description.Trim() != String.Empty)
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte!", article.ID, article.Manufacturer.ID, article.Manufacturer.Description), strORProtokoll, true);
                                }
                                else
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0}wird übersprungen, da kein passender HIS-Lieferant ermittelt werden konnte (kein Lieferant)!", article.ID), strORProtokoll, true);
                                }
                                bExportArtikel = false;
                            }
                            else if (m_slistOR_LIEF_GLN[article.Manufacturer.ID] == string.Empty)
                            {
                                // The mapped supplier number shown comes from m_slistOR_LIEF under
                                // the source supplier ID.
                                DBCode.Write_Prot(String.Format("ArtikelNr {0} / Lieferant {1} {2} wird übersprungen, da keine GLN für HIS-Lieferant {3} eingetragen ist !", article.ID, article.Manufacturer.ID, article.Manufacturer.Description, m_slistOR_LIEF[article.Manufacturer.ID]), strORProtokoll, true);
                                bExportArtikel = false;
                            }

                            // ------------------------------
                            // WG-Mapping

                            strWg = GlobaleFunktionen.getMappingWarengruppe(strUebergabeFirma, article.ProductGroup.ID, article.ProductGroup.Description.StartsWith(article.ProductGroup.ID) ? article.ProductGroup.Description.Substring(article.ProductGroup.ID.Length).Trim() : article.ProductGroup.Description, ref m_OR_WGRP, ref m_slistOR_WGRP, ref m_listOR_WGRP, true);

                            // The emptiness check uses the same ID-stripped description that was
                            // passed to the mapping.
                            if (strWg == String.Empty)
                            {
                                if ((article.ProductGroup.Description.StartsWith(article.ProductGroup.ID) ? article.ProductGroup.Description.Substring(article.ProductGroup.ID.Length).Trim() : article.ProductGroup.Description).Trim() != String.Empty)
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / WG {1} {2} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!", article.ID, article.ProductGroup.ID, article.ProductGroup.Description), strORProtokoll, true);
                                }
                                else
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-WG ermittelt werden konnte!", article.ID), strORProtokoll, true);
                                }

                                bExportArtikel = false;
                            }

                            // Material and season are mapped in the second pass only when supplier
                            // and product group passed.
                            if (bExportArtikel)
                            {
                                // ------------------------------
                                // Material-Mapping

                                strMat = GlobaleFunktionen.getMappingMaterial(strUebergabeFirma, "", "", ref m_OR_MAT, ref m_slistOR_MAT, ref m_listOR_MAT, true);

                                // A failed material mapping blocks the export but still lets the
                                // block below run when the season mapped.
                                if (strMat == String.Empty)
                                {
                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Material {1} {2} wird übersprungen, da kein passendes HIS-Material ermittelt werden konnte!", article.ID, "", ""), strORProtokoll, true);
                                    bExportArtikel = false;
                                }

                                // ------------------------------
                                // Saison-Mapping

                                strSais = GlobaleFunktionen.getMappingSaison(strUebergabeFirma, "", article.Season, ref m_OR_SAIS, ref m_slistOR_SAIS, ref m_listOR_SAIS, true);

                                // Only an empty season text writes a mapping-error record with "-"
                                // for season; a season that is present but unmapped is only
                                // logged.
                                if (strSais == String.Empty)
                                {
                                    if (article.Season == String.Empty)
                                    {
                                        DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da keine Saison übergeben wurde !", article.ID), strORProtokoll, true);
                                        schreibeOR_MAPFE(strUebergabeFirma, article.ID, strLief == "#" ? "#" : "", strWg == "#" ? "#" : "", strMat == "#" ? "#" : "", "-", strFarb == "#" ? "#" : "");
                                    }
                                    else
                                    {
                                        DBCode.Write_Prot(String.Format("ArtikelNr {0} / Saison {1} {2} wird übersprungen, da keine passende HIS-Saison ermittelt werden konnte!", article.ID, "", article.Season), strORProtokoll, true);
                                    }

                                    bExportArtikel = false;
                                }

                                // ------------------------------
                                // Export der Artikel mit Bestand
                                if (bExportArtikel || strSais != String.Empty)
                                {

                                    //-----------
                                    // Alle GTIN aus dem Artikel mit ihrer Größe speichern
                                    slistGTINGroesse.Clear();
                                    // GTIN to size text over all colours, where the first
                                    // occurrence of a GTIN wins; the stock entries are labelled
                                    // from this list and it is collected before the size sort
                                    // below.
                                    for (int i = 0; i < article.ColorEanPrices.Length; i++)
                                    {
                                        for (int j = 0; article.ColorEanPrices[i].EanPrices != null && j < article.ColorEanPrices[i].EanPrices.Length; j++)
                                        {
                                            if (!slistGTINGroesse.ContainsKey(article.ColorEanPrices[i].EanPrices[j].EAN))
                                            {
                                                slistGTINGroesse.Add(article.ColorEanPrices[i].EanPrices[j].EAN, article.ColorEanPrices[i].EanPrices[j].Size);
                                            }
                                        }
                                    }

                                    // Debug mode also keeps GTIN to colour name and logs the sizes
                                    // of each colour; slistGTINFarbe is null otherwise, so it is
                                    // touched only in debug mode.
                                    if (m_bDebug)
                                    {
                                        slistGTINFarbe.Clear();
                                        for (int i = 0; i < article.ColorEanPrices.Length; i++)
                                        {
                                            string farb = getFarbeLieferant_Name(article.ColorEanPrices[i]);
                                            string sGroessen = "";
                                            for (int j = 0; article.ColorEanPrices[i].EanPrices != null && j < article.ColorEanPrices[i].EanPrices.Length; j++)
                                            {
                                                sGroessen += article.ColorEanPrices[i].EanPrices[j].Size + "  ";
                                                if (!slistGTINFarbe.ContainsKey(article.ColorEanPrices[i].EanPrices[j].EAN))
                                                {
                                                    slistGTINFarbe.Add(article.ColorEanPrices[i].EanPrices[j].EAN, farb);
                                                }
                                            }
                                            DBCode.Write_Prot(String.Format("Farbe {0}: Größen: {1}", farb, sGroessen), strORProtokoll, true);
                                        }
                                    }

                                    // ------------------------------
                                    // Farb-Mapping auf HIS-Farb-Nr.

                                    slistFutarbnr_HISfarbnr_nInd.Clear();
                                    // Second colour mapping pass: indices that fail are dropped
                                    // from slistFutarbnr_HISfarbnr, and the rest map index to the
                                    // mapped colour number.
                                    for (int i = 0; i < article.ColorEanPrices.Length; i++)
                                    {
                                        if (slistFutarbnr_HISfarbnr.ContainsKey(i))
                                        {
                                            string farb = slistFutarbnr_HISfarbnr[i];

                                            strFarb = GlobaleFunktionen.getMappingFarbe(strUebergabeFirma, "", farb, ref m_OR_FARB, ref m_slistOR_FARB, ref m_listOR_FARB, true);

                                            if (strFarb == String.Empty)
                                            {
                                                if (farb.Trim() != String.Empty)
                                                {
                                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} / Farbe {1} {2} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!", article.ID, "", farb), strORProtokoll, true);
                                                }
                                                else
                                                {
                                                    DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da keine passende HIS-Farbe ermittelt werden konnte!", article.ID), strORProtokoll, true);
                                                }

                                                slistFutarbnr_HISfarbnr.Remove(i);
                                            }
                                            else
                                            {
                                                slistFutarbnr_HISfarbnr_nInd.Add(i, strFarb);
                                            }
                                        }
                                    }

                                    // Stock is fetched once per article and shared by all its
                                    // colours, and only when the export passed, at least one
                                    // colour mapped and the mapping-only flag is off. With
                                    // m_bNurMapping set, no article entry is ever built.
                                    if (bExportArtikel && slistFutarbnr_HISfarbnr_nInd.Count != 0 && !m_bNurMapping)
                                    {
                                        // Bestand zum Artikel abrufen
                                        FindStockResponse stock = FuturaECS_FindStockByArticleOid(ref FuturaECS, article.Oid, strORProtokoll, ref dAbrufMiliseconds_Stock, ref nAbrufAnzahl_Stock, ref slistGTINGroesse, ref slistGTINFarbe);

                                        // This continue moves on to the next article of the
                                        // response, so none of its colours is exported.
                                        if (stock == null)
                                        {
                                            DBCode.Write_Prot(String.Format("ArtikelNr {0} wird übersprungen, da der Bestand nicht abgerufen werden konnten!", strArticleId), strORProtokoll, true);
                                            continue;
                                        }


                                        // Export aller Farbdaten zu einem Artikel, d.h. z.B. Blusen, die in mehreren Farben vorkommen
                                        // Einen Export pro Farbe, d.h. z.B. alle Bestände einer Bluse in weiß, alle Bestände in blau und so weiter ...
                                        foreach (KeyValuePair<int, string> kv in slistFutarbnr_HISfarbnr_nInd)   // Schlüssel ist Index von ColorEanPrices, Wert ist HIS-Farb-Nr.
                                        {

                                            // The key is the index into ColorEanPrices, so colour
                                            // data, mapped number and supplier name all refer to
                                            // the same colour.
                                            ColorEanPrices colorPrice = article.ColorEanPrices[kv.Key];
                                            string strFarbNr = kv.Value;
                                            string farb = slistFutarbnr_HISfarbnr[kv.Key];

                                            // Daten für Matrix-Import ermitteln

                                            slistGrIndex.Clear();   // Schlüssel ist GTIN

                                            // The lists are cleared per colour because each colour
                                            // becomes its own article entry with its own sizes,
                                            // prices and stocks.
                                            slistBestand.Clear();   // Schlüssel ist die Filiale - muss pro Farbe zurückgesetzt werden

                                            slistPreis.Clear();
                                            slistEKPreisBrutto.Clear();
                                            slistPreisgruppe.Clear();

                                            iGrMin = 0;
                                            iGrMax = 0;

                                            // The article number joins the source ID and the
                                            // supplier colour name with an underscore, for example
                                            // "4711" and "blau" give "4711_blau"; the source ID
                                            // stays in FabrikArtikelNr.
                                            AI_dorraTorArtikel oArti = new AI_dorraTorArtikel();
                                            oArti.iAktiv = 1;                  // 399  Aktiv: (1= Ja ; 0= Nein)
                                            oArti.BildNr = "";                 // Nicht benutzt

                                            oArti.ArtikelNr = article.ID + "_" + farb;   // 31  Artikel-Nr. + Farbe
                                            oArti.FabrikArtikelNr = article.ID;    //32   FA-Nr:   Fabrik Artikel-Nummer
                                            oArti.Fabrikbezeichnung = article.Description;    //33

                                            oArti.HerstellerNr = strLief;              //34 Herstellungs-Nr:  Hersteller-Nummer

                                            // The GLN lookup uses the source supplier ID as key,
                                            // the same key checked for an empty GLN above.
                                            oArti.HerstellerGLN = m_slistOR_LIEF_GLN[article.Manufacturer.ID];

                                            oArti.EASWarengruppenNr = strWg;           //35 EAS Warengruppen Nr
                                            oArti.EASFarbeNr = strFarbNr;                // 36 Farbe-Nr:  EAS Farb-Nr
                                            oArti.HisFarbTextErweitert = colorPrice.ManufacturerDescription;   //37

                                            oArti.EASMaterial = strMat;          //38  Materialzusammens.% :  EAS Material-Nr
                                            oArti.HisMaterialTextErweitert = "";   //39

                                            oArti.STDSaison = strSais;   //311 Saison-Stammdaten-Nr: OR-Saison-Nr

                                            // The rate is written with the current culture's
                                            // ToString, so 19.00 becomes "19".
                                            oArti.Mehrwertsteuersatz = m_dMwStSatz.ToString();   //312  Mehrwertsteuersatz Hier könnte die Mehrwertsteuerkonto-Nr. aus Datei 98 übergeben werden. Diese muss im HIS in den Dateien 98,971 und 42 vorhanden sein.

                                            //--------------------------------
                                            // Sortierung der Größen für den Grössengang
                                            //--------------------------------

                                            // Es wird jede Größensortierung probiert, bis eine gefunden wird, die alle Größen der Farbe enthält.
                                            // Sollte kein Sortiermodell passen, bleibt die gelieferte Reihenfolge erhalten.

                                            foreach (int nInd in m_slistGroessengangSortPruefung.Keys)
                                            {
                                                // Null or empty sort arrays are passed over; the
                                                // loop keeps the delivered order when no array
                                                // contains every size of this colour.
                                                if (m_slistGroessengangSortPruefung[nInd] != null && m_slistGroessengangSortPruefung[nInd].Length > 0)
                                                {
                                                    string[] sGrArr = m_slistGroessengangSortPruefung[nInd];

                                                    // Prüfe ob alle Größen aus dem Artikel im Sortierprüfarray enthalten sind
                                                    bool bEqualList = true;

                                                    // EanPrices is known to be non-empty here because
                                                    // colours without size prices were rejected in the
                                                    // colour loop.
                                                    int iCount = colorPrice.EanPrices.Length;
                                                    string[] sGGprice = new string[iCount];
                                                    for (int i = 0; i < iCount; i++)
                                                    {
                                                        sGGprice[i] = colorPrice.EanPrices[i].Size;
                                                        if (!sGrArr.Contains(sGGprice[i]))
                                                        {
                                                            bEqualList = false;
                                                            break;
                                                        }
                                                    }

                                                    // Liegt Größengruppenliste vor ...
                                                    if (bEqualList)
                                                    {

                                                        // iOrder gives the target position of each delivered
                                                        // size, taken from its rank in the sort array. For
                                                        // example, delivered ["L","S","M"] with sort array
                                                        // ["S","M","L","XL"] gives iOrder [2,0,1]; sizes
                                                        // missing from the delivery take no rank.
                                                        int[] iOrder = new int[iCount];

                                                        int iInd = 0;
                                                        foreach (string sGr in sGrArr)
                                                        {
                                                            if (Array.IndexOf(sGGprice, sGr) > -1)
                                                            {
                                                                iOrder[Array.IndexOf(sGGprice, sGr)] = iInd;
                                                                iInd++;
                                                            }
                                                        }

                                                        // Sortiere ...
                                                        EanBranchPrices[] eanbranch = new EanBranchPrices[iCount];
                                                        // The entries are copied first because the next loop
                                                        // overwrites EanPrices in place.
                                                        for (int i = 0; i < iCount; i++)
                                                        {
                                                            eanbranch[i] = colorPrice.EanPrices[i];
                                                        }

                                                        // Tracing the example: position 2 gets L, 0 gets S
                                                        // and 1 gets M, so the sizes end as S, M, L. The
                                                        // article object itself is changed, so the XML
                                                        // snapshot shows the sorted order too.
                                                        for (int i = 0; i < iCount; i++)
                                                        {
                                                            colorPrice.EanPrices[iOrder[i]] = eanbranch[i];
                                                        }
                                                        // The first matching sort array wins; later arrays
                                                        // are not tried.
                                                        break;
                                                    }
                                                }
                                            }

                                            //-------------------------------

                                            // Hier wird jede Größe der Farbe bearbeitet
                                            for (int i = 0; i < colorPrice.EanPrices.Length; i++)
                                            {
                                                // Size indices are 1-based positions after sorting,
                                                // so the first size is 1 and the last equals the
                                                // number of sizes.
                                                int iGrNr = i + 1;
                                                if (iGrMin == 0 || iGrNr < iGrMin)
                                                {
                                                    iGrMin = (UInt32)iGrNr;
                                                }
                                                if (iGrMax == 0 || iGrNr > iGrMax)
                                                {
                                                    iGrMax = (UInt32)iGrNr;
                                                }

                                                // Each colour starts with an empty price list, so
                                                // every position creates a new price entry here.
                                                if (!slistPreis.ContainsKey(iGrNr))
                                                {
                                                    slistPreis.Add(iGrNr, new AI_dorraTorArtikelVKPreis());
                                                    slistPreis[iGrNr].GrIndex = iGrNr.ToString();

                                                    // Zuordnung der Größen an die Indizes
                                                    slistPreis[iGrNr].Groesse = colorPrice.EanPrices[i].Size;

                                                    slistPreis[iGrNr].EAN = colorPrice.EanPrices[i].EAN;

                                                    slistPreis[iGrNr].Waehrung = "EUR";
                                                    // Preise verschiedener Filialen durchlaufen
                                                    // Die Priorität ergibt sich aus der Reihenfolge der Filialen im Ini-Eintrag
                                                    slistPreis[iGrNr].VK1 = "";
                                                    // VK1 is taken from the configured branch with the
                                                    // lowest position in lstFilialen. For example, with
                                                    // ["005","002"] and prices for branches 002 and 005,
                                                    // branch 005 wins.
                                                    if (lstFilialen.Count > 0 && colorPrice.EanPrices[i].BranchPrices != null)
                                                    {
                                                        int iMinInd = -1;
                                                        String strBranchID;

                                                        foreach (BranchPrice branchPr in colorPrice.EanPrices[i].BranchPrices)
                                                        {
                                                            // Branch IDs from the price data are formatted the
                                                            // same way as the configured list so they can be
                                                            // compared as strings.
                                                            strBranchID = String.Format(m_strFormatStringHaendlerFilialNr, branchPr.BranchId);
                                                            if (lstFilialen.IndexOf(strBranchID) > -1)
                                                            {
                                                                if (iMinInd == -1 || lstFilialen.IndexOf(strBranchID) < iMinInd)
                                                                {
                                                                    iMinInd = lstFilialen.IndexOf(strBranchID);
                                                                    slistPreis[iGrNr].VK1 = branchPr.Price.ToString();
                                                                }
                                                            }
                                                        }
                                                    }

                                                    // Falls back to the first branch price, if there
                                                    // is one.
                                                    if (slistPreis[iGrNr].VK1 == String.Empty && colorPrice.EanPrices[i].BranchPrices != null && colorPrice.EanPrices[i].BranchPrices.Length > 0)
                                                    {
                                                        // falls bevorzugte Filiale keinen Preis besitzt, nehmen wir den ersten Preis
                                                        slistPreis[iGrNr].VK1 = colorPrice.EanPrices[i].BranchPrices[0].Price.ToString();
                                                    }

                                                    // VK2 and VK3 are fixed strings with a decimal
                                                    // comma; VKPreis repeats VK1.
                                                    slistPreis[iGrNr].VK2 = "0,00";
                                                    slistPreis[iGrNr].VK3 = "0,00";
                                                    slistPreis[iGrNr].VKPreis = slistPreis[iGrNr].VK1;
                                                }


                                                // EK Standard-Wert
                                                if (!slistEKPreisBrutto.ContainsKey(iGrNr))
                                                {
                                                    // The purchase price default "0,00" is the only
                                                    // value placed in this list, and it becomes EKBrutto
                                                    // of the price groups.
                                                    slistEKPreisBrutto.Add(iGrNr, "0,00");
                                                }

                                                // GTIN to 0-based size position, used to keep only
                                                // this colour's stock entries and to give them the
                                                // same size index as the prices.
                                                if (!slistGrIndex.ContainsKey(colorPrice.EanPrices[i].EAN))   // Schlüssel ist GTIN
                                                {
                                                    slistGrIndex.Add(colorPrice.EanPrices[i].EAN, i);
                                                }
                                            }

                                            // Bestands-Liste füllen: Schlüssel ist die Filiale, Wert ist eine Liste mit den Bestandsdaten zur Filiale
                                            if (stock != null)
                                            {
                                                // The stock response covers the whole article, so
                                                // entries whose GTIN belongs to another colour are
                                                // dropped by the slistGrIndex check.
                                                for (int i = 0; i < stock.Stocks.Length; i++)
                                                {
                                                    if (slistGrIndex.ContainsKey(stock.Stocks[i].EAN))
                                                    {
                                                        // Stocks are grouped by branch formatted to three
                                                        // digits; a new list is started the first time a
                                                        // branch appears.
                                                        string strFil = String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(stock.Stocks[i].BranchId));
                                                        if (!slistBestand.ContainsKey(strFil))
                                                        {
                                                            slistBestand.Add(strFil, new List<AI_dorraTorArtikelBestand>());
                                                        }

                                                        AI_dorraTorArtikelBestand oBestand = new AI_dorraTorArtikelBestand();
                                                        // The stored position plus 1 matches the price size
                                                        // index, written unpadded, for example "3".
                                                        oBestand.GrIndex = (slistGrIndex[stock.Stocks[i].EAN] + 1).ToString();
                                                        oBestand.GrTxt = slistGTINGroesse[stock.Stocks[i].EAN];
                                                        oBestand.EAN = stock.Stocks[i].EAN;
                                                        // Stock and reserved stock are added and negative
                                                        // sums are clamped to 0 before conversion.
                                                        oBestand.Menge = Convert.ToUInt16(Math.Max(stock.Stocks[i].Stock + stock.Stocks[i].ReservedStock, 0));

                                                        slistBestand[strFil].Add(oBestand);
                                                    }
                                                }
                                            }

                                            // Bestände in die Artikel-Struktur übernehmen

                                            oArti.BestaendeFilialen = new AI_dorraTorArtikelBestaendeFilialen();
                                            // One branch entry per key of slistBestand, in its
                                            // sorted key order; a colour without matching stock
                                            // gets an empty array.
                                            oArti.BestaendeFilialen.BestandFiliale = new AI_dorraTorArtikelBestandFiliale[slistBestand.Count];
                                            int count = 0;
                                            foreach (KeyValuePair<string, List<AI_dorraTorArtikelBestand>> item in slistBestand)
                                            {
                                                oArti.BestaendeFilialen.BestandFiliale[count] = new AI_dorraTorArtikelBestandFiliale();
                                                oArti.BestaendeFilialen.BestandFiliale[count].Filiale = item.Key;
                                                oArti.BestaendeFilialen.BestandFiliale[count].Bestand = item.Value.ToArray();

                                                count++;
                                            }

                                            oArti.VKPreise = new AI_dorraTorArtikelVKPreise();
                                            oArti.VKPreise.VKPreis = slistPreis.Values.ToArray();

                                            // Consecutive sizes with the same VKPreis, VK1 and VK2
                                            // share a price group. For example, sizes 1 to 3 at
                                            // 49.99 and 4 to 5 at 59.99 give group 01 for sizes
                                            // 01-03 and group 02 for sizes 04-05.
                                            int nCount = 0;
                                            foreach (KeyValuePair<int, AI_dorraTorArtikelVKPreis> kv2 in slistPreis)
                                            {
                                                // slistPreisgruppe[nCount] is the group opened last;
                                                // nCount == 0 opens the first group before that
                                                // lookup is made.
                                                if (nCount == 0 || kv2.Value.VKPreis != slistPreisgruppe[nCount].VKPreis
                                                                || kv2.Value.VK1 != slistPreisgruppe[nCount].VK1
                                                                || kv2.Value.VK2 != slistPreisgruppe[nCount].VK2
                                                                )
                                                {
                                                    iGr = kv2.Key;

                                                    if (nCount > 0)
                                                    {
                                                        // When a new group starts, the previous group ends
                                                        // one size before it; tracing the example, size 4
                                                        // sets group 01's end to "03".
                                                        slistPreisgruppe[nCount].BisGrIndex = String.Format("{0:D02}", (iGr - 1));
                                                    }
                                                    nCount++;

                                                    slistPreisgruppe.Add(nCount, new AI_dorraTorArtikelPreisgruppe());

                                                    slistPreisgruppe[nCount].GruppenNr = String.Format("{0:D02}", nCount);
                                                    slistPreisgruppe[nCount].VonGrIndex = String.Format("{0:D02}", (iGr));

                                                    // Each new group first reaches up to the last size,
                                                    // and the end is shortened only if another group
                                                    // follows.
                                                    slistPreisgruppe[nCount].BisGrIndex = String.Format("{0:D02}", iGrMax);

                                                    slistPreisgruppe[nCount].VonGroesse = "";
                                                    slistPreisgruppe[nCount].BisGroesse = "";

                                                    slistPreisgruppe[nCount].Waehrung = "EUR";
                                                    slistPreisgruppe[nCount].EKBrutto = slistEKPreisBrutto[kv2.Key];

                                                    slistPreisgruppe[nCount].VKPreis = kv2.Value.VK1;
                                                    slistPreisgruppe[nCount].VK1 = kv2.Value.VK1;
                                                    slistPreisgruppe[nCount].VK2 = kv2.Value.VK2;
                                                    slistPreisgruppe[nCount].VK3 = kv2.Value.VK3;
                                                }
                                            }
                                            oArti.Preisgruppen = new AI_dorraTorArtikelPreisgruppen();
                                            oArti.Preisgruppen.Preisgruppe = slistPreisgruppe.Values.ToArray();



                                            // Each colour adds its own entry, so an article with
                                            // three accepted colours yields three entries.
                                            hArt.Add(oArti);

                                            // The snapshot is written after the first exported
                                            // colour, with the stock response that all colours
                                            // share.
                                            if (m_iWebServiceResponseXML > 0 && !m_listWebServiceResponseXML.Contains(article.ID))
                                            {
                                                ExportWebServiceArtikeldatenXML(ref articleRes, ref stock, article.ID, strUebergabeFirma, strORProtokoll);
                                                m_listWebServiceResponseXML.Add(article.ID);
                                            }
                                        }

                                        // This leaves the colour loop and 1179 leaves the article
                                        // loop once the test limit is reached; while
                                        // m_iMaxAnzahlTestArtikel is 0 neither break applies.
                                        if (m_iMaxAnzahlTestArtikel > 0 && hArt.Count >= m_iMaxAnzahlTestArtikel)
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                      }
                      catch (Exception exArt)
                      {
                          // The logged ID is the queued ID from step 1, not article.ID, which
                          // matters when a response holds several articles.
                          DBCode.Write_Prot(String.Format("ArtikelNr {0}: Fehler bei Verarbeitung: {1}", strArticleId, exArt.ToString()), strORProtokoll, true);
                      }
                    }

                    if (m_iMaxAnzahlTestArtikel > 0 && hArt.Count >= m_iMaxAnzahlTestArtikel)
                    {
                        break;// Schleife wg. Testmodus verlassen
                    }
                }

                //----------------------------
                // Artikel-Informationen schreiben----------------
                if (hArt.Count > 0)
                {
                    // The export structure is built only when at least one article entry exists;
                    // otherwise orData stays null while the method still returns 0.
                    orData = new AI_dorraTorDataExport();

                    orData.Artikeldaten = new AI_dorraTorArtikeldaten();
                    orData.Artikeldaten.Artikel = hArt.ToArray();

                    orData.GeloeschteArtikel = new AI_dorraTorGeloeschteArtikel();
                    orData.GeloeschteArtikel.Artikel = hArtDel.ToArray();
                    
                    orData.dorraTor = "0100";
                    orData.Datum = "";                  // Muss da sein !
                    orData.Zeit = "";                   // Muss da sein !
                    orData.Update = bUpdate == true ? "1" : "0";    // 1 = "Update", 0 = "Neuanlage"

                    // Global-Tag

                    orData.ShopDaten = new AI_dorraTorDaten();
                    // The company number stays inside the data so it remains available until the
                    // file has been read in completely.
                    orData.ShopDaten.OR_Firma = strUebergabeFirma;        // Quell-Firmeneinstellung, gespeichert auch in der Datenstruktur, damit diese verfügbar bleibt bis zum vollständigen Einlesen der Datei
                }
            }
            catch (Exception ex)
            {
                // An exception outside one article's processing ends processing, but the method
                // still returns 0 and orData stays null. Articles collected before it are lost.
                DBCode.Write_Prot(String.Format("ArtikelNr {0}: Fehler bei Verarbeitung: {1}", "", ex.ToString()), strORProtokoll, true);
            }
            finally
            {
                // Runs on every exit from the try, including the -1 and -2 returns, so the
                // progress text never keeps a step suffix.
                wait.MeldText = strWaitMeldText;
            }

            return 0;
        }



        // Ermittelt den Farbnamen des Lieferanten
       private string getFarbeLieferant_Name(ColorEanPrices oColorEanPrices)
        {
            string ty_lieferant = "";

            // The manufacturer description is preferred, then the manufacturer ID; an empty value
            // or "*" counts as missing in both. The chosen text goes to
            // FarbeLieferant_Nummer_Name, and only the name part it yields is returned.
            if (oColorEanPrices.ManufacturerDescription != "" && oColorEanPrices.ManufacturerDescription != "*")
            {
                ty_lieferant = oColorEanPrices.ManufacturerDescription;
            }
            else if (oColorEanPrices.ManufacturerId != "" && oColorEanPrices.ManufacturerId != "*")
            {
                ty_lieferant = oColorEanPrices.ManufacturerId;
            }

            string id = "", name = "";
            GlobaleFunktionen.FarbeLieferant_Nummer_Name(ty_lieferant, ref id, ref name, 0);

            return name;
        }


        /// <summary>
        /// Holt die Artikeldaten über den Futura-eCommerce-Webservice
        /// </summary>
        /// <param name="FECommerceServiceSoap"></param>
        /// <param name="strArticleId"></param>
        /// <param name="strORProtokoll"></param>
        /// <param name="dAbrufMiliseconds_Article"></param>
        /// <param name="iAbrufAnzahl_Article"></param>
        /// <returns></returns>
        private ArticleResponse FuturaECS_GetArticles(ref ECommerceServiceSoapClient FECommerceServiceSoap, String strArticleId, String strORProtokoll, ref double dAbrufMiliseconds_Article, ref int iAbrufAnzahl_Article)
        {

            // Asks for one article ID with branch info included; the result is null after three
            // rejected or failed attempts.
            ArticleResponse articleRes = null;
            ArticleRequest articleReq = new ArticleRequest();
            IterationConstraints iterationReq = new IterationConstraints();


            articleReq.IterationConstraints = iterationReq;   
            articleReq.IterationConstraints.BlockSize = C_BlockSize;
            articleReq.IterationConstraints.BlockIndex = 0;
            // Branch info is needed because VK1 is taken from BranchPrices of each size.
            articleReq.ResponseDetails = ArticleResponseDetails.INCLUDE_BRANCH_INFO;
            articleReq.ArticleId = strArticleId;
            articleReq.RequestPriority = ArticleRequestPriority.PRIORITY_ID_FILTER;

            DateTime dStart = DateTime.Now;
            // The loop stops at the first accepted response. A continue after a rejection still
            // increments nLoop, so at most three calls are made.
            for (int nLoop = 1; nLoop <= 3 && articleRes == null; nLoop++)
            {
                try
                {
                    articleRes = FECommerceServiceSoap.GetArticles(articleReq);

                    // A response whose status is not OK counts as a failure; it is logged with
                    // TaskInfo and discarded so the loop tries again.
                    if (articleRes.TaskStatus.ProcessingStatus != ProcessingStatus.OK)
                    {
                        DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: GetArticles abgelehnt: {1}", nLoop, articleRes.TaskStatus.TaskInfo), strORProtokoll, true);
                        articleRes = null;
                        continue;
                    }
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: GetArticles: {1}", nLoop, e.ToString()), strORProtokoll, true);

                    // A message-size error is matched on its German or English text; setting nLoop
                    // to 3 lets the increment end the loop, because a larger response would not
                    // fit on a second try.
                    if (e.ToString().ToLower().Contains("das maximale nachrichtengrößenkontingent für eingehende nachrichten") || e.ToString().ToLower().Contains("the maximum message size quota for incoming messages"))
                    {
                        // Die Antwort ist zu groß für die eingestellte Nachrichtengröße, weitere Versuche sind zwecklos
                        nLoop = 3;      // Schleife beenden
                    }
                }


            }

            // The timing includes all attempts, and the running average is written only in debug
            // mode; otherwise the totals are not updated.
            if (m_bDebug)
            {
                dAbrufMiliseconds_Article += (DateTime.Now - dStart).TotalMilliseconds;
                iAbrufAnzahl_Article++;
                DBCode.Write_Prot(String.Format("Abruf GetArticles {0} ms / {1} = {2} ms = {3} s !", dAbrufMiliseconds_Article, iAbrufAnzahl_Article, dAbrufMiliseconds_Article / iAbrufAnzahl_Article, dAbrufMiliseconds_Article / iAbrufAnzahl_Article / 1000), strORProtokoll, true);
            }

            return articleRes;
        }

        /// <summary>
        /// Holt die veränderten Bestandsdaten über den Futura-eCommerce-Webservice
        /// </summary>
        /// <param name="FECommerceServiceSoap"></param>
        /// <param name="hGetStocksReq"></param>
        /// <param name="hBlockInd"></param>
        /// <param name="iMaxIteration"></param>
        /// <param name="strORProtokoll"></param>
        /// <returns></returns>
        private StockResponse FuturaECS_GetStocks(ref ECommerceServiceSoapClient FECommerceServiceSoap, ref StockRequest hGetStocksReq, int hBlockInd, int iMaxIteration, String strORProtokoll)
        {
            // Sends the caller's request unchanged; the caller sets block index and start date
            // before every call.
            StockResponse stockRes = null;

            for (int nLoop = 1; nLoop <= 3 && stockRes == null; nLoop++)
            {
                // The step line is logged on every attempt, so a retried block appears several
                // times in the protocol.
                DBCode.Write_Prot(String.Format("  Schritt {0} / {1}", hBlockInd + 1, iMaxIteration), strORProtokoll, true);
                try
                {
                    stockRes = FECommerceServiceSoap.GetStocks(hGetStocksReq);
                    // A rejected response is logged and discarded; after three attempts null is
                    // returned and the caller ends paging.
                    if (stockRes.TaskStatus.ProcessingStatus != ProcessingStatus.OK)
                    {
                        DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: Stocks-Request abgelehnt: {1}", nLoop, stockRes.TaskStatus.TaskInfo), strORProtokoll, true);
                        stockRes = null;
                        continue;
                    }
                }
                catch (Exception e)
                {
                    // Exceptions are only logged, so the next attempt follows immediately.
                    DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: {1}", nLoop, e.ToString()), strORProtokoll, true);
                }
            }

            return stockRes;
        }

        /// <summary>
        /// Holt Bestandsdaten zum aktuellen Artikel über den Futura-eCommerce-Webservice
        /// </summary>
        /// <param name="FECommerceServiceSoap"></param>
        /// <param name="strOid"></param>
        /// <param name="strORProtokoll"></param>
        /// <param name="dAbrufMiliseconds_Stock"></param>
        /// <param name="iAbrufAnzahl_Stock"></param>
        /// <param name="slistEANGroesse"></param>
        /// <param name="slistEANFarbe"></param>
        /// <returns></returns>
        private FindStockResponse FuturaECS_FindStockByArticleOid(ref ECommerceServiceSoapClient FECommerceServiceSoap, String strOid, String strORProtokoll, ref double dAbrufMiliseconds_Stock, ref int iAbrufAnzahl_Stock, ref SortedList<string, string> slistEANGroesse, ref SortedList<string, string> slistEANFarbe)
        {

            // Fetches the stock of all GTINs and branches of one article by its Oid, with the same
            // three-attempt rule as the other helpers.
            FindStockResponse stock = null;
            FindStockByArticleOidRequest stockReq = new FindStockByArticleOidRequest();

            stockReq.ArticleOid = strOid;

            DateTime dStart = DateTime.Now;
            for (int nLoop = 1; nLoop <= 3 && stock == null; nLoop++)
            {
                try
                {
                    stock = FECommerceServiceSoap.FindStockByArticleOid(stockReq);

                    if (stock.TaskStatus.ProcessingStatus != ProcessingStatus.OK)
                    {
                        DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: FindStockByArticleOid abgelehnt: {1}", nLoop, stock.TaskStatus.TaskInfo), strORProtokoll, true);
                        stock = null;
                        continue;
                    }

                    // In debug mode each stock line is labelled with colour and size from the
                    // caller's GTIN lists, or "UNBEKANNT" when the GTIN is not in them;
                    // slistEANFarbe is only read in debug mode, where it is never null.
                    if (m_bDebug)
                    {
                        for (int i = 0; i < stock.Stocks.Length; i++)
                        {
                            DBCode.Write_Prot(String.Format("GTIN {0} Farbe {1} Filiale {2} Größe {3} Bestand {4}", stock.Stocks[i].EAN, slistEANFarbe.ContainsKey(stock.Stocks[i].EAN) ? slistEANFarbe[stock.Stocks[i].EAN] : "UNBEKANNT",
                                stock.Stocks[i].BranchId,
                                slistEANGroesse.ContainsKey(stock.Stocks[i].EAN) ? slistEANGroesse[stock.Stocks[i].EAN] : "UNBEKANNT",
                                stock.Stocks[i].Stock), strORProtokoll, true);
                        }
                    }
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: FindStockByArticleOid: {1}", nLoop, e.ToString()), strORProtokoll, true);
                }
            }

            // The timing covers all attempts of this call and accumulates across the articles of
            // the run.
            if (m_bDebug)
            {
                dAbrufMiliseconds_Stock += (DateTime.Now - dStart).TotalMilliseconds;
                iAbrufAnzahl_Stock++;
                DBCode.Write_Prot(String.Format("Abruf Stock {0} / {1} = {2} ms = {3} s !", dAbrufMiliseconds_Stock, iAbrufAnzahl_Stock, dAbrufMiliseconds_Stock / iAbrufAnzahl_Stock, dAbrufMiliseconds_Stock / iAbrufAnzahl_Stock / 1000), strORProtokoll, true);
            }

            return stock;
        }

        /// <summary>
        /// Writes the import start in the yyyyMMddHHmmss form that ToAI_dorraTorDataExport parses
        /// on its next run; update runs read it back minus one hour, and full runs use its day
        /// minus the configured days.
        /// </summary>
        public static void schreibeImportTimeStamp(string strUebergabeFirma, DateTime dtImportStart, bool bVollimport)
        {
            // The company number is formatted the same way as in the import so that both build the
            // same ini key.
            strUebergabeFirma = String.Format("{0:D03}", Convert.ToInt32(strUebergabeFirma));
            string strUebergabeFirmaINI = AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);
            string strImportIni = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport("", "");

            // The value is saved under the same LASTIMPORT key that the import reads, for full and
            // update runs alike.
            MiroRoNET.SetIni(dtImportStart.ToString("yyyyMMddHHmmss"), "DORRATOR", String.Format("DORRATOR_LASTIMPORT_{0}", strUebergabeFirmaINI), strImportIni);

            // A full import additionally stores LASTVOLLIMPORT, which the import method shown here
            // does not read.
            if (bVollimport)
            {
                MiroRoNET.SetIni(dtImportStart.ToString("yyyyMMddHHmmss"), "DORRATOR", String.Format("DORRATOR_LASTVOLLIMPORT_{0}", strUebergabeFirmaINI), strImportIni);
            }
        }

        /// <summary>
        /// Writes a mapping-error record only when none exists for company plus article ID. An
        /// existing record keeps its first DATUM_ZEIT, so the seven-day purge counts from the first
        /// failure.
        /// </summary>
        private void schreibeOR_MAPFE(string strUebergabeFirma, String strID, string strFehler_Lieferant, string strFehler_WG, string strFehler_Material, string strFehler_Saison, string strFehler_Farbe)
        {
            if (m_OR_MAPFE.HISHartSeek(strUebergabeFirma + strID) != DBCode.__r4success)
            {
                // The new record is appended first and then locked to fill its fields; if the lock
                // fails, the appended record keeps whatever NeuAppend set.
                if (m_OR_MAPFE.NeuAppend() == DBCode.__r4success)
                {
                    if (m_OR_MAPFE.HISLock())
                    {
                        m_OR_MAPFE.Put("FIRMA", strUebergabeFirma);
                        m_OR_MAPFE.Put("H_ARTID", strID);
                        m_OR_MAPFE.Put("DATUM_ZEIT", DateTime.Now.ToString("yyyyMMddHHmmss"));
                        m_OR_MAPFE.Put("LIEFERANT", strFehler_Lieferant);
                        m_OR_MAPFE.Put("WG", strFehler_WG);
                        m_OR_MAPFE.Put("MATERIAL", strFehler_Material);
                        m_OR_MAPFE.Put("SAISON", strFehler_Saison);
                        m_OR_MAPFE.Put("FARBE", strFehler_Farbe);

                        m_OR_MAPFE.unlock();
                    }
                }
            }
        }


        /// <summary>
        /// Exportiert die über den Webservice abgerufenen Informationen zu den Artikeln als XML-Datei,
        /// damit im Fehlerfall im EHAssistent die Daten bearbeitet und wieder eingelesen werden können
        /// </summary>
        /// <param name="hArticleResponse"></param>
        /// <param name="hStockResponse"></param>
        /// <param name="strArtikelNr"></param>
        /// <param name="strUebergabeFirma"></param>
        /// <param name="strORProtokoll"></param>
        private void ExportWebServiceArtikeldatenXML(ref ArticleResponse hArticleResponse, ref FindStockResponse hStockResponse, String strArtikelNr, string strUebergabeFirma, String strORProtokoll)
        {
            // Each article number gets its own subfolder, run through GetSafeFilename; directory
            // creation is outside the try, so a failure there reaches the caller's per-article
            // catch.
            string strZielordner_Artikel = m_strImportVerzeichnisPricatSich + "\\" + GlobaleFunktionen.GetSafeFilename(strArtikelNr);

            if (!Directory.Exists(strZielordner_Artikel))
            {
                Directory.CreateDirectory(strZielordner_Artikel);
            }

            // File names start with the current time and the folder name, for example
            // 20xxMMdd_HHmmss_4711_Artikel.xml, so repeated runs never overwrite earlier
            // snapshots.
            string str_dnumtime_str = DateTime.Now.ToString("yyyyMMdd_HHmmss") + "_" + Path.GetFileName(strZielordner_Artikel);

            // Artikeldaten sichern
            try
            {
                // The article response is serialised as indented XML with tabs; a failure is
                // logged and does not stop the stock snapshot below.
                System.Xml.Serialization.XmlSerializer writer = new System.Xml.Serialization.XmlSerializer(typeof(ArticleResponse));

                using (XmlTextWriter write = new XmlTextWriter(strZielordner_Artikel + "\\" + str_dnumtime_str + "_Artikel.xml", null))
                {
                    write.Indentation = 1;
                    write.IndentChar = '\t';
                    write.Formatting = Formatting.Indented;

                    writer.Serialize(write, hArticleResponse);

                    write.Close();
                }
            }
            catch (Exception e)
            {
                DBCode.Write_Prot(String.Format("ArtikelNr {0}: Fehler bei Serialisierung der Artikeldaten: {1}", strArtikelNr, e.ToString()), strORProtokoll, true);
            }


            // Bestandsdaten sichern, wenn vorhanden
            if (hStockResponse != null)
            {
                // The stock snapshot is written only when a stock response exists and is handled
                // with its own try, like the article part.
                try
                {
                    System.Xml.Serialization.XmlSerializer writerStock = new System.Xml.Serialization.XmlSerializer(typeof(FindStockResponse));

                    using (XmlTextWriter write = new XmlTextWriter(strZielordner_Artikel + "\\" + str_dnumtime_str + "_Bestand.xml", null))
                    {
                        write.Indentation = 1;
                        write.IndentChar = '\t';
                        write.Formatting = Formatting.Indented;

                        writerStock.Serialize(write, hStockResponse);

                        write.Close();
                    }
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(String.Format("ArtikelNr {0}: Fehler bei Serialisierung der Bestandsdaten: {1}", strArtikelNr, e.ToString()), strORProtokoll, true);
                }
            }
        }

        /// <summary>
        /// Bearbeitet die exportierten CSV-Dateien mit Umsätzen und sendet diese an den Futura-eCommerce-Webservice
        /// </summary>
        /// <param name="strUebergabeFirma"></param>
        /// <returns></returns>
        public static bool sendeUmsaetzeWebservice(string strUebergabeFirma)
        {
            // Returns false when configuration or folders are missing, when any line failed, or
            // when an exception occurs; true also covers the case where the CSV file does not
            // exist.
            bool bRetValue = true;

            int iAnzImpVk = 0;
            int iAnzImpVkInsg = 0;
            int iAnzImpRn = 0;
            int iAnzImpRnInsg = 0;
            // Stays empty, so a reporting branch shorter than the branch number length is sent on
            // as an empty string.
            string strKennungFilNr = "";

            // MasterProt
            DateTime dt_neu = DateTime.Now;
            // The protocol path is relative to the working directory and carries the start time
            // and company number.
            string strORProtokoll = String.Format("Debug\\DorraTor\\OR_Export_FuturaUmsatz_{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}_Firma_{6}.TXT",
                                                   dt_neu.Year, dt_neu.Month, dt_neu.Day,
                                                   dt_neu.Hour, dt_neu.Minute, dt_neu.Second, strUebergabeFirma);

            string strIniDateiname = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport("", strORProtokoll);
            string strUebergabeFirmaINI = WelbeRen.AI_dorraTorExport.getUbergabeFirma_INI(strUebergabeFirma);

            // Zielordner für Umsätze und Archiv
            string strZielverzeichnis_Umsaetze = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_{0}", strUebergabeFirmaINI), "", strIniDateiname);

            // Target directory, customer number and file name are all read from ini keys that
            // carry the company suffix.
            if (strZielverzeichnis_Umsaetze == "")
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Es wurde kein Zielverzeichnis für die Umsätze für Firma {0} gefunden!", strUebergabeFirma), strORProtokoll, true);
                return false;
            }

            if (!Directory.Exists(strZielverzeichnis_Umsaetze))
            {
                TaldeVik.DBCode.Write_Prot(String.Format("Zielverzeichnis {0} für die Umsätze für Firma {1} nicht vorhanden!", strZielverzeichnis_Umsaetze, strUebergabeFirma), strORProtokoll, true);
                return false;
            }

            // A trailing backslash is added so that the "Verarbeitet" and "Fehler" paths below can
            // simply be appended.
            if (!strZielverzeichnis_Umsaetze.EndsWith("\\"))
            {
                strZielverzeichnis_Umsaetze += "\\";
            }

            // Both archive folders are created up front; failing to create one ends the method
            // with false before any line is sent.
            if (!Directory.Exists(strZielverzeichnis_Umsaetze + "Verarbeitet\\"))
            {
                try
                {
                    Directory.CreateDirectory(strZielverzeichnis_Umsaetze + "Verarbeitet\\");
                }
                catch (Exception e)
                {
                    TaldeVik.DBCode.Write_Prot(e.ToString(), strORProtokoll, true);
                    return false;
                }
            }

            if (!Directory.Exists(strZielverzeichnis_Umsaetze + "Fehler\\"))
            {
                try
                {
                    Directory.CreateDirectory(strZielverzeichnis_Umsaetze + "Fehler\\");
                }
                catch (Exception e)
                {
                    TaldeVik.DBCode.Write_Prot(e.ToString(), strORProtokoll, true);
                    return false;
                }
            }

            // Debitor-Nr. für Futura-Umsätze
            string fixedSalesCustomerId = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_KUNDENNRUMSATZ_{0}", strUebergabeFirmaINI), "", strIniDateiname);

            // Every sales receipt is sent with this customer number, so the method refuses to run
            // without it.
            if (fixedSalesCustomerId == "")
            {
                TaldeVik.DBCode.Write_Prot(String.Format("KundenNr für Umsatz-Meldung per Web-Service für Firma {0} nicht eingetragen! Umsätze können nicht gesendet werden!", strUebergabeFirma), strORProtokoll, true);
                return false;
            }

            string strDateiname_Umsaetze = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_DATEINAME_UMSAETZE_FIRMA_{0}", strUebergabeFirmaINI), "", strIniDateiname);

            // Zeit des Exports für Datei-Archiv
            DateTime dtZeitExport = DateTime.Now;
            // The export time prefixes the archived file name so that repeated runs do not
            // collide.
            string strExportZeit = String.Format("{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}", dtZeitExport.Year, dtZeitExport.Month, dtZeitExport.Day, dtZeitExport.Hour, dtZeitExport.Minute, dtZeitExport.Second);

            try
            {
                // Without the CSV file nothing is sent or moved; the summary lines below then
                // report 0 of 0.
                if (File.Exists(strZielverzeichnis_Umsaetze + strDateiname_Umsaetze))          // Umsatz-Datei muss vorhanden sein, sonst kann ihre Verarbeitung nicht gelingen.
                {
                    // Zugriff auf Futura-eCommerce-Webservice (ECS)
                    string strWebserviceUrl = MiroRoNET.GetIni("DORRATOR", String.Format("DORRATOR_WEBSERVICEURL_{0}", strUebergabeFirmaINI), "", strIniDateiname);

                    // Same binding setup as the import: transport security with the 614400-byte
                    // limits.
                    BasicHttpBinding eCommerceServiceSoapBinding = new BasicHttpBinding(BasicHttpSecurityMode.None);
                    eCommerceServiceSoapBinding.MaxBufferSize = 614400;
                    eCommerceServiceSoapBinding.MaxReceivedMessageSize = 614400;
                    eCommerceServiceSoapBinding.Security.Mode = BasicHttpSecurityMode.Transport;

                    EndpointAddress eCommerceServiceSoapEndpointAddress = new EndpointAddress(new Uri(strWebserviceUrl));

                    ECommerceServiceSoapClient FuturaECS = new ECommerceServiceSoapClient(eCommerceServiceSoapBinding, eCommerceServiceSoapEndpointAddress);

                    TaldeVik.DBCode.Write_Prot(String.Format("Verarbeite Datei {0}.", strZielverzeichnis_Umsaetze + strDateiname_Umsaetze), strORProtokoll, true);

                    bool bFehler = false;

                    // The file is read with the system default encoding, comma-separated, with
                    // quoted fields allowed.
                    using (TextFieldParser parser = new TextFieldParser(strZielverzeichnis_Umsaetze + strDateiname_Umsaetze, Encoding.Default))
                    {
                        parser.HasFieldsEnclosedInQuotes = true;
                        parser.SetDelimiters(",");

                        int iLevel = 0;

                        // iLevel counts lines from 1 for the error messages, including lines that
                        // fail to parse.
                        while (!parser.EndOfData)
                        {
                            string[] readFields = null;
                            iLevel++;

                            try
                            {
                                readFields = parser.ReadFields();
                            }
                            catch (MalformedLineException e)
                            {
                                // A malformed line is logged and skipped without setting bFehler.
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Falsches CSV-Format: {1}", iLevel, e.Message), strORProtokoll, true);
                                continue;
                            }

                            // Lines with fewer than 12 fields are skipped without a log entry but
                            // mark the file as failed.
                            if (readFields.Length < 12)
                            {
                                bFehler = true;
                                continue;
                            }

                            // Artikel-ID aka GTIN
                            string strEAN = readFields[5].Trim();


                            // ID
                            int nBonID = 0;
                            try
                            {
                                // Field 11 is the receipt number; a non-numeric value marks the
                                // file as failed and skips the line.
                                nBonID = Convert.ToInt32(readFields[11].Trim());
                            }
                            catch (Exception)
                            {
                                bFehler = true;
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: ID/BelegNr kann nicht aus \"{1}\" ermittelt werden", iLevel, readFields[11].Trim()), strORProtokoll, true);
                                continue;
                            }

                        
                            // Filiale, die die Transaktion gemeldet hat
                            string strFil = readFields[3].Trim();

                            // Field 3 is the reporting branch, field 4 the stock branch, which
                            // must parse as an integer because it becomes the cash ID.
                            if (strFil.Length < AI_Filiale.getLenNummer())
                            {
                                strFil = strKennungFilNr;
                            }

                            // Filiale des Bestands
                            string strFilialNrBestand = readFields[4].Trim();

                            int nFilialNrBestand;
                            if (!Int32.TryParse(strFilialNrBestand, out nFilialNrBestand))
                            {
                                bFehler = true;
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Filiale des Bestands kann nicht aus \"{1}\" ermittelt werden", iLevel, strFilialNrBestand), strORProtokoll, true);
                                continue;
                            }

                            double dPreis = 0;
                            // Preis
                            try
                            {
                                // The price is parsed with invariant culture, so the CSV must use
                                // a dot as decimal separator, for example "29.95".
                                dPreis = Convert.ToDouble(readFields[7].Trim(), System.Globalization.NumberFormatInfo.InvariantInfo);
                            }
                            catch (Exception)
                            {
                                bFehler = true;
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Preis kann nicht aus \"{1}\" ermittelt werden", iLevel, readFields[7].Trim()), strORProtokoll, true);
                                continue;
                            }

                            DateTime dt;
                            try
                            {
                                // Field 8 holds the date as yyyyMMdd and field 9 the time as HHmm;
                                // seconds are set to 0, and a short or non-numeric value throws
                                // into the catch.
                                dt = new DateTime(Convert.ToInt32(readFields[8].Substring(0, 4)), Convert.ToInt32(readFields[8].Substring(4, 2)), Convert.ToInt32(readFields[8].Substring(6, 2)), Convert.ToInt32(readFields[9].Substring(0, 2)), Convert.ToInt32(readFields[9].Substring(2, 2)), 0);
                            }
                            catch (Exception)
                            {
                                bFehler = true;
                                DBCode.Write_Prot(String.Format("Fehler in Zeile {0}: Datum/Uhrzeit kann nicht aus \"{1}\" und \"{2}\" ermittelt werden", iLevel, readFields[8].Trim(), readFields[9].Trim()), strORProtokoll, true);
                                continue;
                            }

                            // Ruecknahme?
                            bool bRuecknahme = (readFields[2].Trim() == "R");
                            string strWaehrung = "EUR";

                            // Field 2 equal to "R" marks a return; each counter counts attempted
                            // lines, while the Insg counters count lines the service accepted.
                            if (bRuecknahme)
                            {
                                iAnzImpRn++;
                            }
                            else
                            {
                                iAnzImpVk++;
                            }

                            // hier Sendeauftrag machen
                            if (FuturaECS_SendSalesReceipt(ref FuturaECS, strFil, strFilialNrBestand, nBonID, dt, strEAN, bRuecknahme, fixedSalesCustomerId, dPreis, strWaehrung, strORProtokoll) != null)
                            {
                                if (bRuecknahme)
                                {
                                    iAnzImpRnInsg++;
                                }
                                else
                                {
                                    iAnzImpVkInsg++;
                                }
                            }
                            else
                            {
                                // A send that still fails after three attempts marks the file as
                                // failed, but the remaining lines are still sent.
                                bFehler = true;
                            }
                        }
                    }

                    // The file is archived after all lines have been handled, with the export time
                    // in front of its name.
                    string strZielverzeichnis = string.Empty;

                    // The whole file is archived once it has been read, including lines that
                    // failed. Parse errors and failed sends send it to "Fehler"; lines already
                    // sent are not resent on a later run.
                    if (!bFehler)     // ohne Fehler nach "Verarbeitet", sonst nach "Fehler" verschieben
                    {
                        strZielverzeichnis = String.Format("{0}{1}\\{2}_{3}",
                                                            strZielverzeichnis_Umsaetze,
                                                            "Verarbeitet",
                                                            strExportZeit,
                                                            strDateiname_Umsaetze);
                    }
                    else
                    {
                        bRetValue = false;

                        strZielverzeichnis = String.Format("{0}{1}\\{2}_{3}",
                                                            strZielverzeichnis_Umsaetze,
                                                            "Fehler",
                                                            strExportZeit,
                                                            strDateiname_Umsaetze);
                    }

                    try
                    {
                        // An IOException, such as an existing target file, deletes the target and
                        // moves again; other exceptions are ignored and the file stays in place.
                        File.Move(Path.Combine(strZielverzeichnis_Umsaetze, strDateiname_Umsaetze), strZielverzeichnis);
                    }
                    catch (Exception f)
                    {
                        if (f is System.IO.IOException)
                        {
                            File.Delete(strZielverzeichnis);
                            File.Move(Path.Combine(strZielverzeichnis_Umsaetze, strDateiname_Umsaetze), strZielverzeichnis);
                        }
                    }
                }

                // Both summaries are written even when no file was found.
                DBCode.Write_Prot(string.Format("Es wurden {0} von {1} Verkäufe importiert.", iAnzImpVkInsg, iAnzImpVk), strORProtokoll, true);
                DBCode.Write_Prot(string.Format("Es wurden {0} von {1} Rücknahmen importiert.", iAnzImpRnInsg, iAnzImpRn), strORProtokoll, true);
            }
            catch (Exception e)
            {
                // Any exception not caught per line, such as one from opening the file or from the
                // Uri, ends processing with false.
                TaldeVik.DBCode.Write_Prot(String.Format("Fehler beim Verarbeiten der Verkäufe/Rücknahmen für Firma {0}: {1}", strUebergabeFirma, e.ToString()), strORProtokoll, true);
                bRetValue = false;
            }

            // False here means at least one problem; the protocol file holds the details.
            return bRetValue;
        }

        /// <summary>
        /// Builds one receipt with a single position per CSV line and returns the service response,
        /// or null after three rejected or failed attempts.
        /// </summary>
        private static SalesReceiptResponse FuturaECS_SendSalesReceipt(ref ECommerceServiceSoapClient FECommerceServiceSoap, string strFilialNrUmsatz, string strFilialNrBestand, int iBelegNr, DateTime dtDatumZeit, string strGTIN, bool bRuecknahme, string strKundenNr, double dPreis, string strWaehrung, string strORProtokoll)
        {
            SalesReceiptResponse salesReceiptRes = null;

            SendSalesReceiptRequest salesReqSend = new SendSalesReceiptRequest();
            // The stock branch is sent as the cash ID without leading zeros, for example "005"
            // becomes "5". A non-numeric value throws.
            salesReqSend.CashId = Convert.ToInt32(strFilialNrBestand).ToString();
            // The receipt number from the CSV is sent as it stands, so each line is its own
            // receipt.
            salesReqSend.ReceiptNumber = iBelegNr;

            salesReqSend.SalesReceiptTimestamp = dtDatumZeit;

            // CustomerId is set only for a non-empty value; the caller always passes one.
            if (strKundenNr != string.Empty)
            {
                salesReqSend.CustomerId = strKundenNr;
            }

            SalesReceiptPosition salesReceiptPosition = new SalesReceiptPosition();
            // There is only one position per receipt, so its number is always 1.
            salesReceiptPosition.Position = 1;

            // The GTIN is sent both as product group ID and as EAN.
            salesReceiptPosition.ProductGroupId = strGTIN;
            salesReceiptPosition.EAN = strGTIN;
            salesReceiptPosition.LineType = LineType.ITEM_SALE;
            salesReceiptPosition.SellerId = "1";
            salesReceiptPosition.SalesMode = SalesMode.NORMAL;
            salesReceiptPosition.CurrencyISO = strWaehrung;
            salesReceiptPosition.PriceAlteration = 0;

            // A return is sent as a sale with negated quantity and value; for example, a return at
            // 29.95 gives quantity -1 and value -29.95.
            decimal d = 1;

            if (bRuecknahme)
            {
                d = -1;
            }

            salesReceiptPosition.Value = d * (decimal)dPreis;
            salesReceiptPosition.Quantity = d;

            salesReqSend.SalesReceiptPositions = new SalesReceiptPosition[1];

            salesReqSend.SalesReceiptPositions[0] = salesReceiptPosition;

            // The request is built once and resent unchanged on each attempt, up to three in
            // total.
            for (int nLoop = 1; nLoop <= 3 && salesReceiptRes == null; nLoop++)
            {
                try
                {
                    if (bRuecknahme)
                    {
                        DBCode.Write_Prot(String.Format("  Sende Rücknahme-ID: {0} / Versuch {1}", salesReqSend.ReceiptNumber, nLoop), strORProtokoll, true);
                    }
                    else
                    {
                        DBCode.Write_Prot(String.Format("  Sende Verkauf-ID: {0} / Versuch {1}", salesReqSend.ReceiptNumber, nLoop), strORProtokoll, true);
                    }

                    salesReceiptRes = FECommerceServiceSoap.SendSalesReceipt(salesReqSend);

                    // A rejected response is discarded and retried; an accepted one ends the loop
                    // after its task messages are logged as notes.
                    if (salesReceiptRes.TaskStatus.ProcessingStatus != ProcessingStatus.OK)
                    {
                        DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: SendSalesReceipt abgelehnt: {1}", nLoop, salesReceiptRes.TaskStatus.TaskInfo), strORProtokoll, true);
                        salesReceiptRes = null;
                        continue;
                    }
                    else
                    {

                        for (int i = 0; i < salesReceiptRes.TaskStatus.TaskMessages.Length; i++)
                        {
                            DBCode.Write_Prot(String.Format("  Hinweis: {0} - {1}", salesReceiptRes.TaskStatus.TaskMessages[i].ErrorCode, salesReceiptRes.TaskStatus.TaskMessages[i].Description), strORProtokoll, true);
                        }
                    }
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(String.Format("  Fehler bei Versuch {0}: SendSalesReceipt: {1}", nLoop, e.ToString()), strORProtokoll, true);
                }
            }

            return salesReceiptRes;
        }
    }
}
