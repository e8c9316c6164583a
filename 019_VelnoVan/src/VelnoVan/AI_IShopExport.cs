/*
 * Runs the article export for one shop, and also offers a separate picture-import entry point.
 * ExportIShop reads the shop settings and turns away shops that are inactive or bound through
 * other interfaces. It then collects article data through one of three gatherers, checks the
 * article count against the licence and deviation limits, and writes XML, JSON, CSV or ZIP output.
 * The result goes to each selected FTP server, or to SchreibeXMLDatei when bAustauschNetz is set,
 * followed by picture transfer, an optional URL trigger, ISHOPART status flags and an INI
 * timestamp. Fields set at the start of a run, such as m_Einstellungen, m_Export, m_listFTPBilder
 * and the start timestamps, are shared by all these steps.
 */
using System;
using System.Collections.Generic;
using System.IO.Compression;
using System.Windows.Forms;
using System.IO;
using TaldeVik;

using System.Xml.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace VelnoVan
{
    public partial class AI_IShopExport : MiroRo.AI_Modell
    {
        #region Variablen

        // Export modes (iUpdateModus)
        private const int AI_UPDATEMODUS_ARTIKELEXPORT = 0;            // Komplett-Export
        /// <summary>
        /// Export modes for the iUpdateModus parameter. ExportIShop compares iUpdateModus with the
        /// literals 0 to 3, which match these values, and passes (iUpdateModus &gt; 0) wherever
        /// only complete versus update matters.
        /// </summary>
        private const int AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE = 1;     // Update-Export
        private const int AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE = 2;    // Update nur Bestand
        private const int AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND = 3;   // Komplett-Export nur Bestand
        // ExportEKPreis (0: kein EK)
        private const int AI_EXPORTEK_BRUTTO = 1;
        /// <summary>
        /// Values 1 to 3 select gross, net or both purchase prices. A setting of 0 exports no
        /// purchase price, so these are flag-like choices, not bit masks.
        /// </summary>
        private const int AI_EXPORTEK_NETTO = 2;
        private const int AI_EXPORTEK_BRUTTO_NETTO = 3;
        // ExportLagerort (0: kein Lagerort), as the dorraTor export numbers them
        private const int AI_EXPORTLAGERORT_HAUSNR = 1;
        private const int AI_EXPORTLAGERORT_AUSDEFFILG = 2;
        // BlockFilialbestand_ModusFilialen and ExportVerkauf_ModusFilialen (default 0)
        private const int AI_MODUS_BLOCKFILIALBESTAND_FILIALEN_NORMALBUCHUNG = 0;
        /// <summary>
        /// Booking modes for branch stock and sales values. For each setting, 0 (normal booking) is
        /// the default and 1 selects dispo booking.
        /// </summary>
        private const int AI_MODUS_BLOCKFILIALBESTAND_FILIALEN_DISPOBUCHUNG = 1;
        private const int AI_MODUS_VKWERTE_FILIALEN_NORMALBUCHUNG = 0;
        private const int AI_MODUS_VKWERTE_FILIALEN_DISPOBUCHUNG = 1;

        private bool m_bBrune = DBMem.GetMemBool("SYSTEM.MEM", "P_BRUNE");

        /// <summary>
        /// Describes how far the export had got when an exception struck, and is logged by
        /// ExportIShop's catch block. Before its first assignment in a run, it keeps whatever value
        /// it held before.
        /// </summary>
        private string strFehlerStatus;

        /// <summary>
        /// Article data gathered for the XML, JSON or Sabu CSV paths. It is rebuilt at the start of
        /// every ExportIShop call and handed by ref to the gatherers.
        /// </summary>
        private AI_IShopDataExport m_Export;

        private AI_IShopCSVDataExport m_CSVExport;

        /// <summary>
        /// m_listBilderliste collects picture names during data gathering. GetFTPBilder turns that
        /// list into m_listFTPBilder, the pictures actually to be uploaded and recorded by
        /// SchreibeDBBilder.
        /// </summary>
        private List<string> m_listBilderliste;
        private List<AI_IShopBilder> m_listFTPBilder;

        private AI_IShopEinstellungen m_Einstellungen;
        private AI_IShopEinstellungenCSV m_EinstellungenCSV;

        private List<string> m_listCustPropExportIDs;

        /// <summary>
        /// The start time is captured once per run in three string forms. File names, picture
        /// records, the INI update timestamp and the TradeX export ID all use these same values, so
        /// they agree with each other.
        /// </summary>
        private DateTime m_dtTimeStampStart;
        private string m_strTimeStampStart_yyyyMMddHHmmss;
        private string m_strTimeStampStart_yyyyMMddHHmm;
        private string m_strTimeStampStart_yyyyMMdd;

        /// <summary>
        /// These defaults are overwritten in the constructor by the values from AI_Einstellungen,
        /// so they only matter until construction finishes.
        /// </summary>
        private int m_iMaxGroesse = 19;
        private int m_iLenLiefNr = 4;
        private int m_iLenWarenGrpNr = 3;
        private int m_iLenISWarenGrpNr = 3;

        /// <summary>
        /// When false, the class is running interactively. Refusals and errors are then also shown
        /// in a MessageBox, in addition to being logged.
        /// </summary>
        private bool m_bAutoModus = true;

        /// <summary>
        /// Lookup tables keyed by string, some nested two levels deep, for the general CSV export.
        /// They are not initialised at declaration.
        /// </summary>
        private SortedList<String, SortedList<String, String[]>> m_slistCSVAllgemein_ShopGroessen;
        private SortedList<String, SortedList<String, String>> m_slistCSVAllgemein_IShopWarengruppen;
        private SortedList<String, SortedList<String, String>> m_slistCSVAllgemein_IShopFarben;
        private SortedList<String, SortedList<String, String>> m_slistCSVAllgemein_IShopMaterialien;
        private SortedList<String, String> m_slistCSVAllgemein_Hersteller;
        private SortedList<String, SortedList<String, String>> m_slistCSVAllgemein_IShopKategorien;
        private SortedList<String, AI_IShopArtikelCustProperty> m_slistCSVAllgemein_ArtikelCustProps;
        private List<string> m_listDorraTorCustPropIDs;
        /// <summary>
        /// Static, so a single value is shared by all instances of the class.
        /// </summary>
        private static bool m_bDebug_AI_Waiter;
        /// <summary>
        /// Keyed by int in a SortedList, so enumeration returns the export columns in ascending key
        /// order.
        /// </summary>
        private SortedList<int, AI_CSVAllgemein_ExportSpalte> m_slistCSVAllgemein_ExportSpalten = new SortedList<int, AI_CSVAllgemein_ExportSpalte>();

        /// <summary>
        /// Replacement tokens for line breaks and separators inside CSV values. The column
        /// separator is ';' and the element separator is '|'; the element-separator replacement is
        /// the empty string.
        /// </summary>
        private string m_strCSVAllgemein_CRLFErsatz = "<CRLF>";
        private string m_strCSVAllgemein_CRErsatz = "<CR>";
        private string m_strCSVAllgemein_LFErsatz = "<LF>";
        private string m_strCSVAllgemein_Zeilentrenner = "\r\n";
        private char m_strCSVAllgemein_Spaltentrenner = ';';
        private string m_strCSVAllgemein_SpaltentrennerErsatz = "<SEMIKOLON>";
        private char m_strCSVAllgemein_Elementtrenner = '|';
        private string m_strCSVAllgemein_ElementtrennerErsatz = "";

        private string m_strStandardSprache = "00";

        /// <summary>
        /// Initialised from static settings when the object is constructed. In ExportIShop,
        /// m_bDorraTor decides whether a rejected complete export still writes a "_Fehler51" file.
        /// </summary>
        private bool m_bDorraTor = MiroRo.Misc.AI_Einstellungen.dorraTor;
        private bool m_bLantenia = MiroRo.Misc.AI_Einstellungen.Lantenia;
        #endregion
        #region Konstruktor
        /// <summary>
        /// bAutoModus decides whether messages are shown in dialogs. The remaining lengths come
        /// from the global settings, and the AI_Einstellungen instance used for the shop group
        /// length is disposed right after its single call.
        /// </summary>
        public AI_IShopExport(bool bAutoModus)
            : base()
        {
            m_bAutoModus = bAutoModus;

            m_iMaxGroesse = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
            m_iLenLiefNr = MiroRo.Misc.AI_Einstellungen.LenLiefNr;
            m_iLenWarenGrpNr = MiroRo.Misc.AI_Einstellungen.LenWarenGrpNr;
            using (MiroRo.Misc.AI_Einstellungen einstl = new MiroRo.Misc.AI_Einstellungen())
            {
                m_iLenISWarenGrpNr = einstl.getISWargrpLen();
            }
        }

        /// <summary>
        /// Standard dispose pattern. The m_bDisposed guard makes repeated calls harmless, and
        /// closeDateien runs only on explicit disposal, never from a finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!this.m_bDisposed)
            {
                if (disposing)
                {
                    this.closeDateien();
                }
                m_bDisposed = true;
            }
        }

        #endregion
        #region closeDateien
        public override void closeDateien()
        {
        }
        #endregion

        #region FotoboxImport
        /// <summary>
        /// Returns -1 when the settings cannot be read or an exception occurs. It returns
        /// ShoedexImport's status when bFTPShoedexAktiv is set, and 1 when the import is not
        /// enabled.
        /// </summary>
        public int FotoboxImport(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            int iStatus = 1;
            // Only an exact empty string triggers the derived debug file name built from the shop
            // number; a null value is passed on unchanged.
            if (strDebugDatei == String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
            try
            {
                m_Einstellungen = new AI_IShopEinstellungen();

                DBCode.Write_Prot(String.Format("Fotobox-Import Start für iShop {0}.", strIShopNr), strDebugDatei, true);

                // LeseEinstellungen fills m_Einstellungen, which must exist first. The freshly
                // created instance on the line above ensures that no settings from an earlier run
                // are reused.
                if (LeseEinstellungen(strIShopNr, strDebugDatei, strIniDatei) < 1)
                {
                    DBCode.Write_Prot(String.Format("Fotobox-Import->Fehler Einstellungen konnten nicht gelesen werden!"), strDebugDatei, true);
                    DBCode.Write_Prot(String.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
                    return -1;
                }
                if (m_Einstellungen.bFTPShoedexAktiv)
                {
                    iStatus = ShoedexImport(strIShopNr, strDebugDatei, strIniDatei);
                }
                else
                {
                    DBCode.Write_Prot(String.Format("Für den iShop {0} ist kein Fotobox-Import aktiviert!", strIShopNr), strDebugDatei, true);
                }

                DBCode.Write_Prot(String.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
            }
            catch (Exception ex)
            {
                // The exception is written to the protocol only when the process was started with
                // command-line arguments. Otherwise it is swallowed, and the caller sees only the
                // -1.
                if (Environment.GetCommandLineArgs().Length > 1)
                {
                    DBCode.Write_Prot(ex.ToString());
                    DBCode.Write_Prot(String.Format("Fotobox-Import Ende für iShop {0}.", strIShopNr), strDebugDatei, true);
                }
                iStatus = -1;
            }
            return iStatus;
        }
        #endregion

        #region ExportIShop
        /// <summary>
        /// Returns 1 on success and also on the refusals before data gathering, 0 when the licence
        /// limit is exceeded, and -1 on failure. iArtikelZaehler and iFStatus are reset and report
        /// the article count and the last stage reached (40 to 51). listIndexFTP, when not null,
        /// names the FTP server indexes to use. bUpdateLimit controls whether a limited update run
        /// skips the timestamp update.
        /// </summary>
        public int ExportIShop(string strIShopNr, ref int iArtikelZaehler, ref int iFStatus, int iUpdateModus, string strDebugDatei, string strIniDatei, List<int> listIndexFTP, bool bUpdateLimit)
        {
            int iStatus = 1;
            int iS;
            // Every early return below skips the ISHOPART flags and the INI timestamp update at
            // the end of the method, because those run only after the try block completes.
            iArtikelZaehler = 0;
            int iPureArtikelZaehlerGesamt = 0;
            iFStatus = 0;
            bool bIShopArtLoeschen;

            // The licensed maximum article count, used only by the bCSVExportRenmebex path.
            int iMaxISArtikel = MiroRo.Misc.AI_Einstellungen.ISMaxArtikel;

            //erstellen der allgemeinen Klassen
            m_Export = new AI_IShopDataExport();
            // Fresh containers for every call, so data from an earlier run on the same instance
            // cannot leak into this one.
            m_CSVExport = new AI_IShopCSVDataExport();

            //initialisieren der allgemeinen Klassen
            m_listFTPBilder = new List<AI_IShopBilder>();
            // Both picture lists start empty. The FTP loop relies on this: if the first picture
            // server's XML upload fails, m_listFTPBilder stays empty and later servers skip the
            // picture upload.
            m_listBilderliste = new List<string>();

            //erzeugen der Einstellungs-Klasse
            m_Einstellungen = new AI_IShopEinstellungen();

            // DateTime.Now is read once, and all three strings are built from that same value. The
            // D02 padding gives fixed-width fields, so a minute of 7 becomes "07" and file name
            // patterns keep a constant length.
            m_dtTimeStampStart = DateTime.Now;
            m_strTimeStampStart_yyyyMMddHHmmss = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day, m_dtTimeStampStart.Hour, m_dtTimeStampStart.Minute, m_dtTimeStampStart.Second);
            m_strTimeStampStart_yyyyMMddHHmm = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day, m_dtTimeStampStart.Hour, m_dtTimeStampStart.Minute);
            m_strTimeStampStart_yyyyMMdd = String.Format("{0:D04}{1:D02}{2:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day);

            // Same debug and INI file resolution as in FotoboxImport: only an empty string is
            // replaced by the per-shop default.
            if (strDebugDatei == String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
            try
            {
                // Shops flagged by istECC20IShopNr are turned away with status 1, so callers do
                // not treat this as an error.
                if (VelnoVan.TorveRo.AI_SPoCCExport_GlobaleFunktionen.istECC20IShopNr(strIShopNr))
                {
                    string strNachricht = String.Format("Der Export für Shop \"{0}\" kann nicht gestartet werden, da der Shop per ECC 2.0 WebService angebunden ist!\r\nDer Export muss über die Funktion \"Export\" im Bereich \"ECC 2.0 (ehemals SPoCC)\" durchgeführt werden!", strIShopNr);
                    TaldeVik.DBCode.Write_Prot(strNachricht, strDebugDatei, true);
                    if (!m_bAutoModus)
                        MessageBox.Show(strNachricht);
                    return 1;
                }

                // Stays false except on the bCSVExportRenmebex path, so the licence check further
                // down applies only there.
                bIShopArtLoeschen = false;
                if (LeseEinstellungen(strIShopNr, strDebugDatei, strIniDatei) < 1)
                    return -1;

                // Only modes 3 and 4 parse the comma-separated ID list. For any other value,
                // m_listCustPropExportIDs keeps whatever it held before.
                if (m_Einstellungen.iCustPropExport == 3 || m_Einstellungen.iCustPropExport == 4)
                {
                    m_listCustPropExportIDs = new List<string>(m_Einstellungen.strCustPropExportIDs.Split(','));
                }

                if (m_Einstellungen.bFTPShoedexAktiv)
                {
                    // The result of ShoedexImport is ignored here, so a failed picture import does
                    // not stop the article export.
                    ShoedexImport(strIShopNr, strDebugDatei, strIniDatei);
                }

                // dh ab hier normaler export-ablauf
                if (!m_Einstellungen.bAktivExport)
                {
                    // An inactive export returns 1, counted like success, but skips all the
                    // post-processing.
                    string strNachricht = String.Format("Der Export für Shop \"{0}\" ist nicht aktiv!", strIShopNr);
                    TaldeVik.DBCode.Write_Prot(strNachricht, strDebugDatei, true);
                    if (!m_bAutoModus)
                        MessageBox.Show(strNachricht);
                    return 1;
                }

                // Checked before the mode downgrades below. Any open messages reported by
                // AnzahlOffeneMeldungen block the run. Convert.ToInt32 throws on a non-numeric
                // shop number, which the catch block turns into -1.
                if (m_Einstellungen.bTradeX_IstAmazon)
                {
                    if (MiroRo.DrareFen.AI_TradeX_Net.AnzahlOffeneMeldungen(Convert.ToInt32(strIShopNr), MiroRo.DrareFen.AI_TradeX_Net.getDebugDatei(Convert.ToInt32(strIShopNr))) > 0)
                    {
                        string strNachricht = String.Format("Der Export für Shop \"{0}\" kann nicht gestartet werden, da es noch offene Meldungen gibt die von amazon noch nicht verabeitet wurden!", strIShopNr);
                        TaldeVik.DBCode.Write_Prot(strNachricht, strDebugDatei, true);
                        if (!m_bAutoModus)
                            MessageBox.Show(strNachricht);
                        return 1;
                    }

                    // Stock-only modes are not supported on this path. Mode 2 falls back to a
                    // normal update (1) and mode 3 to a normal complete export (0), and the
                    // changed iUpdateModus also drives the FTP server selection and the status
                    // flags later on.
                    if (iUpdateModus == 2)
                    {
                        DBCode.Write_Prot("Export-Modus \"Update-Export (nur Bestand)\" wird für TradeX / Amazon nicht unterstützt. Es wird ein normaler Update-Export ausgeführt!", strDebugDatei, true);
                        iUpdateModus = 1;
                    }
                    if (iUpdateModus == 3)
                    {
                        DBCode.Write_Prot("Export-Modus \"Komplett-Export (nur Bestand)\" wird für TradeX / Amazon nicht unterstützt. Es wird ein normaler Komplett-Export ausgeführt!", strDebugDatei, true);
                        iUpdateModus = 0;
                    }
                }

                // A shop with bUpdateShopwareModus set is refused with status 1. This check comes
                // after the TradeX checks, so open TradeX messages are reported first.
                if (m_Einstellungen.bUpdateShopwareModus)
                {
                    string strNachricht = String.Format("Der Export für Shop \"{0}\" kann nicht gestartet werden, da der Shop per Shopware-Api angebunden ist!\r\nDer Export muss mit dem Modul \"HIS::ShopwareInterface\" durchgeführt werden!", strIShopNr);
                    TaldeVik.DBCode.Write_Prot(strNachricht, strDebugDatei, true);
                    if (!m_bAutoModus)
                        MessageBox.Show(strNachricht);
                    return 1;
                }

                // The CSV gatherer fills m_CSVExport instead of m_Export, and it does not take
                // iUpdateModus or iFStatus.
                if (m_Einstellungen.bCSVExportRenmebex)
                {
                    iS = GetCSVExportData(strIShopNr, ref m_CSVExport, ref m_listBilderliste, ref iArtikelZaehler, strDebugDatei);
                    // Only the Renmebex path is checked against the licensed maximum article count
                    // further down.
                    bIShopArtLoeschen = true;
                }
                else
                {
                    // The object is looked up by the numeric shop number and disposed once
                    // gathering has finished on either branch.
                    MiroRo.DrareFen.AI_DrareFen myDrareFen = MiroRo.DrareFen.AI_DrareFen.getObject(Convert.ToInt32(strIShopNr));
                    // schuhe.de
                    if (myDrareFen.getSchuheDE())
                    {
                        // Same downgrade of the stock-only modes as on the TradeX path, done
                        // before the gatherer, which takes only a complete or update flag.
                        if (iUpdateModus == 2)
                        {
                            DBCode.Write_Prot("Export-Modus \"Update-Export (nur Bestand)\" wird für schuhe.de nicht unterstützt. Es wird ein normaler Update-Export ausgeführt!", strDebugDatei, true);
                            iUpdateModus = 1;
                        }
                        if (iUpdateModus == 3)
                        {
                            DBCode.Write_Prot("Export-Modus \"Komplett-Export (nur Bestand)\" wird für schuhe.de nicht unterstützt. Es wird ein normaler Komplett-Export ausgeführt!", strDebugDatei, true);
                            iUpdateModus = 0;
                        }
                        // The flag passed is (iUpdateModus > 0), so this gatherer only tells
                        // complete from update. bAlleAuchOhneEAN is passed from the settings.
                        iS = GetExportDataSchuheDE(strIShopNr, ref m_Export, ref m_listBilderliste, ref iArtikelZaehler, ref iFStatus, (iUpdateModus > 0), m_Einstellungen.bAlleAuchOhneEAN, strDebugDatei);
                    }
                    // alle anderen
                    else
                    {


                        // The Sabu CSV writer also lacks the stock-only modes, so they are
                        // downgraded here before GetExportData receives the mode.
                        if (iUpdateModus == 2 && m_Einstellungen.bSabuCSV)
                        {
                            DBCode.Write_Prot("Export-Modus \"Update-Export (nur Bestand)\" wird für Sabu CSV-Export nicht unterstützt. Es wird ein normaler Update-Export ausgeführt!", strDebugDatei, true);
                            iUpdateModus = 1;
                        }
                        if (iUpdateModus == 3 && m_Einstellungen.bSabuCSV)
                        {
                            DBCode.Write_Prot("Export-Modus \"Komplett-Export (nur Bestand)\" wird für Sabu CSV-Export nicht unterstützt. Es wird ein normaler Komplett-Export ausgeführt!", strDebugDatei, true);
                            iUpdateModus = 0;
                        }
                        // Only this gatherer fills iPureArtikelZaehlerGesamt, which later goes to
                        // SetzeFlagsISHOPART. On the other paths it stays 0.
                        iS = GetExportData(strIShopNr, ref m_Export, ref m_listBilderliste, ref iArtikelZaehler, ref iPureArtikelZaehlerGesamt, ref iFStatus, iUpdateModus, strDebugDatei, bUpdateLimit);
                        DBCode.Write_Prot(String.Format("Ermittle Artikeldaten für Export - Ende / {0} Artikel", iArtikelZaehler), strDebugDatei, true);
                    }
                    ((MiroRo.MDL_WrapperBase)myDrareFen).Dispose();
                }

                // Only a gatherer result of exactly 1 continues the export. Any other value leads
                // to iStatus = -1 without writing anything.
                if (iS == 1)
                {
                    // Example: with a licence of 500 and 520 articles gathered, the log reports 20
                    // articles over the limit and the method returns 0.
                    if (bIShopArtLoeschen && iArtikelZaehler > iMaxISArtikel)
                    {
                        DBCode.Write_Prot(String.Format("Die maximale Anzahl ( Lizenz: {0} ) wurde um {1} Artikel überschritten!", iMaxISArtikel, (iArtikelZaehler - iMaxISArtikel)), strDebugDatei, true);
                        return 0;
                    }

                    // Garantien einbauen
                    if (iUpdateModus == 0 && m_Einstellungen.iKomplettExport_MaxAbweichungProzent > 0)
                    {
                        // Letzten Wert von DrareFen ableiten !! Soll nur im Komplett-Modus verwendet werden !!
                        int iLastValue = (int)Math.Floor((double)((m_Einstellungen.iKomplettExport_LetzteAnzahlArtikel * (100 - m_Einstellungen.iKomplettExport_MaxAbweichungProzent)) / 100));
                        // Example: with 1000 articles last time and 10 percent allowed deviation,
                        // the threshold is 1000 * 90 / 100 = 900. At 899 articles the run stops,
                        // while 900 or more passes and becomes the new reference count. The
                        // product is divided in integer arithmetic before Math.Floor sees it.
                        if (iArtikelZaehler < iLastValue)
                        {
                            // Status 51 marks an export rejected by the article count check. With
                            // dorraTor a file with the suffix "_Fehler51" is still written,
                            // but the method returns -1 either way.
                            iFStatus = 51;
                            if (m_bDorraTor)
                                iStatus = SchreibeXMLExport(strIShopNr, m_Export, (iUpdateModus > 0), strDebugDatei, strIniDatei, "_Fehler51");
                            return -1;
                        }
                        else
                        {
                            // The new count is written back to the INI right away, before any file
                            // is written or uploaded, so it stays stored even if the later steps
                            // fail.
                            m_Einstellungen.iKomplettExport_LetzteAnzahlArtikel = iArtikelZaehler;
                            SchreibeIni_KomplettExport_LetzteAnzahlArtikel(strIShopNr, m_Einstellungen, strIniDatei);
                        }
                    }
                    // From here on, iFStatus records the stage reached: 40 means data gathered, 41
                    // means files written, 42 to 46 track each FTP server, and 47 to 50 track the
                    // bAustauschNetz path. The catch block reports this value.
                    iFStatus = 40;
                    strFehlerStatus = "Der Fehler trat nach dem erfolgreich Zusammengestellen der Daten auf!";
                    // With zero articles nothing is written or transferred, but iStatus stays 1.
                    // The ISHOPART flags and the INI timestamp are then still updated.
                    if (iArtikelZaehler >= 1)
                    {
                        // Output format precedence: the Renmebex CSV first, then the Sabu CSV,
                        // otherwise XML or JSON through SchreibeXMLExport.
                        if (m_Einstellungen.bCSVExportRenmebex)
                        {   // Artikel_Daten.csv
                            iStatus = SchreibeCSVExport(strIShopNr, m_CSVExport, strDebugDatei, strIniDatei);
                        }
                        else
                        {
                            if (m_Einstellungen.bSabuCSV)
                            {
                                iStatus = SchreibeSabuCSV(strIShopNr, ref m_Export, (iUpdateModus > 0), strDebugDatei, strIniDatei);
                            } else {
                                iStatus = SchreibeXMLExport(strIShopNr, m_Export, (iUpdateModus > 0), strDebugDatei, strIniDatei);
                                // When iCSVExportAllgemein is positive, a general CSV is written
                                // in addition to the XML. Its result replaces iStatus, so the
                                // status then reflects the CSV write.
                                if (m_Einstellungen.iCSVExportAllgemein > 0)
                                { // zusätzlichen CSV-Export ausführen
                                    iStatus = SchreibeCSVExportAllgemein(strIShopNr, m_Export, iUpdateModus, strDebugDatei);
                                }
                            }
                        }
                        // Files are now written in the working directory. One of two delivery
                        // paths follows, chosen by bAustauschNetz; neither runs if the write
                        // failed.
                        iFStatus = 41;
                        strFehlerStatus = "Der Fehler trat nach dem erfolgreichen erstellen der XML / CSV Datei im Schuh-Verzeichnis auf!";
                        // Transfer to FTP servers. The servers are handled in two passes over the
                        // same selection rule: the first finds the picture servers, and the second
                        // uploads.
                        if (iStatus > 0 && !m_Einstellungen.bAustauschNetz)
                        {
                            // With iFTPAnzahl at zero, both loops do nothing and iStatus keeps the
                            // value from the file write.
                            int iFTPAnzahl = m_Einstellungen.iFTPAnzahl;
                            // Erster FTP-Eintrag, da dieser vor einem anderen Eintrag greift der mit Bild-Übertragung gepflegt ist
                            int iFTPBilderIndexFirst = -1;
                            // Letzter FTP-Eintrag, da dier der "Master" für die Status-Prüfung der Bild-Übertragung ist
                            int iFTPBilderIndexLast = -1;
                            // Holds the stage reached per server index, mirroring iFStatus.
                            // Servers that are not selected keep 0.
                            int[] iFTPFStatus = new int[iFTPAnzahl];
                            // First pass: find the first and the last selected server with picture
                            // transfer enabled. Example: if servers 0, 1 and 2 are selected and
                            // pictures are enabled on 1 and 2, the first index is 1 and the last
                            // is 2.
                            for (int k = 0; k < iFTPAnzahl; k++)
                            {
                                if (listIndexFTP == null || listIndexFTP.Contains(k))
                                {
                                    // A non-null listIndexFTP overrides the per-mode switches, so
                                    // every listed index is used whatever its bFTP...Export flags
                                    // say. With a null list, a server is used only if its flag for
                                    // the current mode is set, for example bFTPUpdateExport when
                                    // iUpdateModus is 1. Listed indexes at or above iFTPAnzahl are
                                    // never reached.
                                    if (listIndexFTP != null || ((iUpdateModus != 0 || m_Einstellungen.voEinstellungenFTP[k].bFTPKomplettExport) &&
                                      (iUpdateModus != 1 || m_Einstellungen.voEinstellungenFTP[k].bFTPUpdateExport) &&
                                      (iUpdateModus != 2 || m_Einstellungen.voEinstellungenFTP[k].bFTPUpdateBestandExport) &&
                                      (iUpdateModus != 3 || m_Einstellungen.voEinstellungenFTP[k].bFTPKomplettBestandExport)))
                                    {
                                        iFTPFStatus[k] = iFStatus;
                                        if (m_Einstellungen.voEinstellungenFTP[k].bFTPBilduebertragung)
                                        {
                                            if (iFTPBilderIndexFirst == -1)
                                            {
                                                iFTPBilderIndexFirst = k;
                                            }
                                            iFTPBilderIndexLast = k;
                                        }
                                    }
                                }
                            }
                            // Second pass: the actual transfer. The condition must stay identical
                            // to the first pass, or the picture master indexes would not match the
                            // servers that are processed.
                            for (int k = 0; k < iFTPAnzahl; k++)
                            {
                                if (listIndexFTP == null || listIndexFTP.Contains(k))
                                {
                                    if (listIndexFTP != null || ((iUpdateModus != 0 || m_Einstellungen.voEinstellungenFTP[k].bFTPKomplettExport) &&
                                      (iUpdateModus != 1 || m_Einstellungen.voEinstellungenFTP[k].bFTPUpdateExport) &&
                                      (iUpdateModus != 2 || m_Einstellungen.voEinstellungenFTP[k].bFTPUpdateBestandExport) &&
                                      (iUpdateModus != 3 || m_Einstellungen.voEinstellungenFTP[k].bFTPKomplettBestandExport)))
                                    {
                                        // Per the log messages, StartFTP creates the
                                        // "upload.aktiv" lock file on the server. A failure skips
                                        // this server and sets iStatus to -1, but the loop moves
                                        // on to the next server.
                                        iFStatus = 42;
                                        iFTPFStatus[k] = iFStatus;
                                        if (StartFTP(strIShopNr, k, strIniDatei) > 0)
                                        {
                                            iFStatus = 43;
                                            iFTPFStatus[k] = iFStatus;
                                            // Sabu uploads take every CSV in the working directory
                                            // whose name has this run's minute stamp, "delta" or
                                            // "full", and any 13 characters in the middle,
                                            // matching the files SchreibeSabuCSV produced in this
                                            // run.
                                            if (m_Einstellungen.bSabuCSV)
                                            {
                                                string myYyyMmDdHhMm = m_strTimeStampStart_yyyyMMddHHmm;
                                                string myExportModus;
                                                if (iUpdateModus > 0) { myExportModus = "delta"; } else { myExportModus = "full"; }

                                                String[] filePaths = Directory.GetFiles(
                                                    Directory.GetCurrentDirectory(), myExportModus + "_?????????????_" + myYyyMmDdHhMm + ".csv");
                                                if (filePaths.Length > 0)
                                                {
                                                    SchreibeSabuFTP(k, filePaths, (iUpdateModus > 0));
                                                }

                                            }
                                            else if (m_Einstellungen.strTradeX_ID != String.Empty)
                                            {
                                                // TradeX data, pictures and DB records are handled
                                                // only on server index 0. Other selected servers get
                                                // only the lock file, its removal, and no transfer.
                                                if (k == 0)
                                                {
                                                    bool bStatus = false;
                                                    string strDatum = "";
                                                    // In mode "Q" the XML is uploaded first and strDatum
                                                    // gets a fresh timestamp. In any other mode no
                                                    // upload takes place, and copyTradeX receives an
                                                    // empty date.
                                                    if (m_Einstellungen.strTradeX_ExportModusArtikel == "Q")
                                                    {
                                                        bStatus = (SchreibeFTP_XML(strIShopNr, k, (iUpdateModus > 0)) > 0);
                                                        strDatum = DateTime.Now.ToString("yyyyMMddHHmmss");
                                                    }
                                                    else
                                                    { bStatus = true; }

                                                    if (bStatus)
                                                    {
                                                        // copyTradeX receives the three update flags from
                                                        // m_Export, so it can tell which data sections
                                                        // changed in this run.
                                                        bStatus =
                                                        copyTradeX(strIShopNr, (iUpdateModus > 0), m_Export.Update_Produktdaten,
                                                            m_Export.Update_Preise, m_Export.Update_Bestand, strDatum);
                                                    }
                                                    // A failed XML upload or copy marks the whole run as
                                                    // failed but still lets EndeFTP remove the lock file
                                                    // below.
                                                    if (!bStatus)
                                                    {
                                                        iStatus = -1;
                                                    }
                                                    if (bStatus)
                                                    {
                                                        // Unlike the normal path, pictures are collected and
                                                        // recorded here for index 0 on its own, without the
                                                        // first and last master logic.
                                                        GetFTPBilder(strIShopNr, k, m_listBilderliste, ref m_listFTPBilder, iUpdateModus);
                                                        iFStatus = 44;
                                                        iFTPFStatus[k] = iFStatus;
                                                        if (m_listFTPBilder.Count > 0)
                                                        {
                                                            iFStatus = 45;
                                                            iFTPFStatus[k] = iFStatus;
                                                            if (SchreibeFTPBilder(k, ref m_listFTPBilder) > 0)
                                                            {
                                                                SchreibeDBBilder(strIShopNr, m_listFTPBilder,
                                                                    m_strTimeStampStart_yyyyMMddHHmmss);
                                                            }
                                                        }
                                                    }

                                                }
                                            }
                                            else if (SchreibeFTP_XML(strIShopNr, k, (iUpdateModus > 0)) > 0)
                                            {
                                                // Bilder nur MASTER bestimmen
                                                if (k == iFTPBilderIndexFirst)
                                                {
                                                    // The picture list is built only once, on the first
                                                    // picture server. Later picture servers upload the
                                                    // same m_listFTPBilder without calling GetFTPBilder
                                                    // again.
                                                    GetFTPBilder(strIShopNr, k, m_listBilderliste, ref m_listFTPBilder, iUpdateModus);
                                                }
                                                iFStatus = 44;
                                                iFTPFStatus[k] = iFStatus;
                                                // An upload needs both picture transfer on this
                                                // server and a non-empty list. The two else branches
                                                // only log which of these was missing.
                                                if (m_Einstellungen.voEinstellungenFTP[k].bFTPBilduebertragung && m_listFTPBilder.Count > 0)
                                                {
                                                    iFStatus = 45;
                                                    iFTPFStatus[k] = iFStatus;
                                                    DBCode.Write_Prot(String.Format("Bildupload FTP-Server {0} - Start / {1} Bilder", k + 1, m_listFTPBilder.Count), strDebugDatei, true);
                                                    if (SchreibeFTPBilder(k, ref m_listFTPBilder) > 0)
                                                    {
                                                        // Erst wieder, als der letzte (MASTER) fertig gelaufen ist
                                                        if (k == iFTPBilderIndexLast)
                                                        {
                                                            // SchreibeDBBilder records the pictures only after
                                                            // the last picture server has uploaded them, and
                                                            // only if that last upload succeeded. An earlier
                                                            // server's success alone records nothing.
                                                            SchreibeDBBilder(strIShopNr, m_listFTPBilder, m_strTimeStampStart_yyyyMMddHHmmss);
                                                        }
                                                    }
                                                    DBCode.Write_Prot(String.Format("Bildupload FTP-Server {0} - Ende", k + 1), strDebugDatei, true);
                                                }
                                                else if (!m_Einstellungen.voEinstellungenFTP[k].bFTPBilduebertragung)
                                                {
                                                    DBCode.Write_Prot(String.Format("Kein Bildupload (Bildübertragung für FTP-Server {0} nicht aktiviert)", k + 1), strDebugDatei, true);
                                                }
                                                else if (m_listFTPBilder.Count == 0)
                                                {
                                                    DBCode.Write_Prot(String.Format("Kein Bildupload (Keine neuen/geänderten Bilder vorhanden)"), strDebugDatei, true);
                                                }
                                            }
                                            else
                                            {
                                                // A failed XML upload marks the run as failed.
                                                // Pictures for this server are skipped, but the
                                                // remaining servers are still processed.
                                                iStatus = -1;
                                            }
                                            // EndeFTP runs after every successful StartFTP,
                                            // whatever the upload result, so the lock file is
                                            // always removed. A failed removal is only logged and
                                            // does not change iStatus.
                                            if (EndeFTP(strIShopNr, k) < 1)
                                            {
                                                DBCode.Write_Prot(String.Format("Die Sperrdatei \"upload.aktiv\" konnte für Shop {0} auf dem FTP-Server {1} nicht gelöscht werden!", strIShopNr, k + 1), strDebugDatei, true);
                                            }
                                            iFStatus = 46;
                                            iFTPFStatus[k] = iFStatus;
                                            // The URL trigger fires only once, on index 0, and
                                            // only if nothing has failed up to that point. A
                                            // trigger failure is only logged and does not change
                                            // iStatus.
                                            if (iStatus > 0 && m_Einstellungen.bURLTrigger && k == 0)
                                            {
                                                if (URLTrigger(strIShopNr, strDebugDatei, strIniDatei) < 1)
                                                {
                                                    DBCode.Write_Prot(String.Format("Der URL-Trigger verursachte einen Fehler!"), strDebugDatei, true);
                                                }
                                                else
                                                {
                                                    DBCode.Write_Prot(String.Format("Der URL-Trigger wurde erfolgreich ausgeführt."), strDebugDatei, true);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // Per the log text, this usually points to wrong
                                            // access data, because StartFTP could not create the
                                            // lock file.
                                            DBCode.Write_Prot(String.Format("Die Sperrdatei \"upload.aktiv\" konnte für Shop {0} auf dem FTP-Server {1} nicht angelegt werden! Stimmen die Zugangsdaten?", strIShopNr, k + 1), strDebugDatei, true);
                                            iStatus = -1;
                                        }
                                    }
                                }
                            }
                        }
                        else if (iStatus > 0 && m_Einstellungen.bAustauschNetz)
                        {
                            // Instead of FTP, each output file is passed by name to
                            // SchreibeXMLDatei, and a positive result counts as success. The names
                            // mirror the ones written above.
                            iFStatus = 47;
                            if (m_Einstellungen.bCSVExportRenmebex)
                            {
                                iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, ".csv"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                            }
                            else
                            {
                                // Update runs add the full start timestamp to the file name, for
                                // example "HisExport_<shop>_<yyyyMMddHHmmss>.xml". Complete runs
                                // use the fixed name "HisExport_<shop>.xml". Format precedence is
                                // ZIP, then Sabu CSV, then JSON, then XML.
                                if (iUpdateModus > 0)
                                {
                                    string myDatumUhrzeit = m_strTimeStampStart_yyyyMMddHHmmss;
                                    if (m_Einstellungen.bZipXML)
                                    {
                                        // Export_Datum_Uhrzeit.zip
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, "_" + myDatumUhrzeit + ".zip"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                    else if (m_Einstellungen.bSabuCSV)
                                    {
                                        string myYyyMmDdHhMm = m_strTimeStampStart_yyyyMMddHHmm;

                                        String[] filePaths = Directory.GetFiles(
                                            Directory.GetCurrentDirectory(), "delta_?????????????_" + myYyyMmDdHhMm + ".csv");
                                        // A failed copy of any CSV file makes the result -1.
                                        // With no matching file iStatus stays unchanged.
                                        foreach (String strFilePath in filePaths)
                                        {
                                            iStatus = (SchreibeXMLDatei(Path.GetFileName(strFilePath), strIShopNr, strDebugDatei) > 0 && iStatus > 0) ? 1 : -1;
                                        }

                                    }
                                    else if (m_Einstellungen.ExportFormatIsJson())
                                    {
                                        // Export_Datum_Uhrzeit.json
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, "_" + myDatumUhrzeit + ".json"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                    else
                                    {
                                        // Export_Datum_Uhrzeit.xml
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, "_" + myDatumUhrzeit + ".xml"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                }
                                else
                                {
                                    if (m_Einstellungen.bZipXML)
                                    {
                                        // Export.zip
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, ".zip"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                    else if (m_Einstellungen.bSabuCSV)
                                    {
                                        string myYyyMmDdHhMm = m_strTimeStampStart_yyyyMMddHHmm;

                                        String[] filePaths = Directory.GetFiles(
                                            Directory.GetCurrentDirectory(), "full_?????????????_" + myYyyMmDdHhMm + ".csv");
                                        // Same rule as for the delta files: a failed copy of any
                                        // file makes iStatus -1, and when no file matches, iStatus
                                        // keeps its previous value.
                                        foreach (String strFilePath in filePaths)
                                        {
                                            iStatus = (SchreibeXMLDatei(Path.GetFileName(strFilePath), strIShopNr, strDebugDatei) > 0 && iStatus > 0) ? 1 : -1;
                                        }
                                    }
                                    else if (m_Einstellungen.ExportFormatIsJson())
                                    {
                                        // Export.json
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, ".json"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                    else
                                    {
                                        // Export.xml
                                        iStatus = (SchreibeXMLDatei(String.Concat("HisExport_", strIShopNr, ".xml"), strIShopNr, strDebugDatei) > 0) ? 1 : -1;
                                    }
                                }
                            }
                            // immer ins UNIX_Verzeichnis ohne Debug-Ausgabe
                            if (iStatus > 0)
                            {
                                // Index -1 selects pictures for the bAustauschNetz path instead of
                                // a particular FTP server. The pictures are recorded only when
                                // SchreibeBilder reports success.
                                GetFTPBilder(strIShopNr, -1, m_listBilderliste, ref m_listFTPBilder, iUpdateModus);
                                iFStatus = 48;
                                if (m_listFTPBilder.Count > 0)
                                {
                                    if (SchreibeBilder(ref m_listFTPBilder, strIShopNr, strDebugDatei) > 0)
                                    {
                                        SchreibeDBBilder(strIShopNr, m_listFTPBilder, m_strTimeStampStart_yyyyMMddHHmmss);
                                    }
                                }
                            }
                            iFStatus = 49;
                            // On this path the trigger runs at most once, since there is no server
                            // loop. As on the FTP path, a trigger failure is only logged.
                            if (iStatus > 0 && m_Einstellungen.bURLTrigger)
                            {
                                if (URLTrigger(strIShopNr, strDebugDatei, strIniDatei) < 1)
                                {
                                    DBCode.Write_Prot(String.Format("Der URL-Trigger verursachte einen Fehler!"), strDebugDatei, true);
                                }
                                else
                                {
                                    DBCode.Write_Prot(String.Format("Der URL-Trigger wurde erfolgreich ausgeführt."), strDebugDatei, true);
                                }
                            }
                            // Stage 50 marks the bAustauschNetz path as finished, and the catch
                            // block would report it.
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
                // Both branches write the same three protocol lines. The extra MessageBox appears
                // only when the process was started without command-line arguments.
                if (Environment.GetCommandLineArgs().Length > 1)
                {
                    DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                    DBCode.Write_Prot(strFehlerStatus, strDebugDatei, true);
                    DBCode.Write_Prot(String.Format("Es ist ein Fehler({1}) beim Export der Daten aufgetreten!", strFehlerStatus, iFStatus), strDebugDatei, true);
                }
                else
                {
                    DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                    DBCode.Write_Prot(strFehlerStatus, strDebugDatei, true);
                    DBCode.Write_Prot(String.Format("Es ist ein Fehler({1}) beim Export der Daten aufgetreten!", strFehlerStatus, iFStatus), strDebugDatei, true);
                    MessageBox.Show(String.Format("Es ist ein Fehler({1}) beim Export der Daten aufgetreten!\n{0}", strFehlerStatus, iFStatus));
                }
                iStatus = -1;
            }


            // Post-processing runs only after overall success. It covers the ISHOPART flags, the
            // INI timestamp and the TradeX export ID, in that order.
            if (iStatus > 0)
            {
                bool bOK;
                // The settings can turn off the flag update per mode, where 0 means off. Mode 3
                // never sets flags. In every skipped case bOK is true, so the timestamp may still
                // be written.
                if (iUpdateModus == 0 && m_Einstellungen.iISHOPART_StatusKomplett == 0)
                {
                    DBCode.Write_Prot("KEIN Setzen der Status-Felder ISHOPART, da für Komplett-Export deaktviert", strDebugDatei, true);
                    bOK = true;
                }
                else if (iUpdateModus == 1 && m_Einstellungen.iISHOPART_StatusUpdate == 0)
                {
                    DBCode.Write_Prot("KEIN Setzen der Status-Felder ISHOPART, da für Update-Export deaktviert", strDebugDatei, true);
                    bOK = true;
                }
                else if (iUpdateModus == 2 && m_Einstellungen.iISHOPART_StatusUpdateBestand == 0)
                {
                    DBCode.Write_Prot("KEIN Setzen der Status-Felder ISHOPART, da für Update-Export nur Bestand deaktviert", strDebugDatei, true);
                    bOK = true;
                }
                else if (iUpdateModus == 3)
                {
                    DBCode.Write_Prot("KEIN Setzen der Status-Felder ISHOPART, da Komplett-Export nur Bestand", strDebugDatei, true);
                    bOK = true;
                }
                else
                {
                    DBCode.Write_Prot("Setze Status-Felder ISHOPART - Start", strDebugDatei, true);
                    // Receives the article count from GetExportData. On the other gatherer paths
                    // it gets 0.
                    bOK = SetzeFlagsISHOPART(strIShopNr, iPureArtikelZaehlerGesamt, iUpdateModus);
                    DBCode.Write_Prot("Setze Status-Felder ISHOPART - Ende", strDebugDatei, true);
                }

                // The timestamp is written only after the flag update succeeds. If
                // SetzeFlagsISHOPART fails, the next update run starts from the old timestamp.
                if (bOK)
                {
                    // A limited update run keeps the old timestamp, so articles left out by the
                    // limit are picked up again next time. Without bUpdateLimit, or with a limit
                    // of 0, the timestamp advances.
                    if (iUpdateModus == 1 & bUpdateLimit && m_Einstellungen.iUpdateExport_MaxAnzahlArtikel > 0)
                    {
                        DBCode.Write_Prot("KEINE Aktualisierung des TimeStamps in INI, da Update-Export mit beschränkter Artikelanzahl", strDebugDatei, true);
                    }
                    else if (iUpdateModus == 2 & bUpdateLimit && m_Einstellungen.iUpdateBestandExport_MaxAnzahlArtikel > 0)
                    {
                        DBCode.Write_Prot("KEINE Aktualisierung des TimeStamps in INI, da UpdateBestand-Export mit beschränkter Artikelanzahl", strDebugDatei, true);
                    }
                    else
                    {
                        // Stores the start time, not the end time, so changes made while the
                        // export was running fall into the next update run.
                        schreibeINI_UpdateTimeStamp(strIShopNr, m_dtTimeStampStart, strDebugDatei, strIniDatei, iUpdateModus);
                    }

                }

                // With a TradeX ID set and a mode other than "Q", the export ID is sent only after
                // the whole run has succeeded. In mode "Q" the upload already happened inside the
                // FTP loop.
                if ((m_Einstellungen.strTradeX_ID != string.Empty)
                    & m_Einstellungen.strTradeX_ExportModusArtikel != "Q")
                {
                    string strTradeXDebugDatei = MiroRo.DrareFen.AI_TradeX_Net.getDebugDatei(Convert.ToInt32(strIShopNr));
                    DBCode.Write_Prot(string.Format("TradeX-Verarbeitung iShop: {0} / Export-ID: {1}", strIShopNr, m_strTimeStampStart_yyyyMMddHHmmss), strDebugDatei, false);
                    DBCode.Write_Prot(string.Format("Details im Protokoll: {0}", strTradeXDebugDatei));
                    MiroRo.DrareFen.AI_TradeX_Net myTradeNet = new MiroRo.DrareFen.AI_TradeX_Net(Convert.ToInt32(strIShopNr), m_Einstellungen.strTradeX_ID, strTradeXDebugDatei);
                    // The export ID is the yyyyMMddHHmmss start stamp, the same value used in the
                    // picture DB records and the update file names.
                    myTradeNet.sendeExportID(m_strTimeStampStart_yyyyMMddHHmmss);
                }
            }
            // iStatus is 1 on success and -1 if any step failed or an exception occurred.
            return iStatus;
        }
        #endregion
    }
}
