/*
 * Sets up a back-office form that reviews imported sales, goods receipts, goods transfers,
 * documents and logs, each on its own tab. The constructors only record the branch and which tabs
 * are wanted, and the Load handler does the real setup. Load reads installation settings, chooses
 * and reads an INI file, collects the user's branches and clients, and builds a default filter. It
 * then removes tabs that are not wanted or have no data, pushes the filter into the controls and
 * loads the tabs that remain. The m_bSalamander flag steers button visibility, tab availability
 * and which data is loaded at start.
 */
using System;
using System.IO;
using System.Windows.Forms;

using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;

using TaldeVik;
using MiroRo.Artikel;
using MiroRo.BackOffice;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HisUsr;
using HISForm;

namespace HisGui.BackOffice
{
    public partial class frmHISBackOfficeTool : HISForm.AI_Form
    {
        /// <summary>
        /// Set in Load from the settings object. It decides which buttons and tabs appear and which
        /// tabs are loaded at start, and it also seeds m_bSQLBlock.
        /// </summary>
        private bool m_bSalamander;

        private int m_iLenArtikelNr;

        private bool m_bLagerortErweitert;

        private bool m_bFedas;

        private int m_iMaxStellenWarengruppen;
        private int m_iLenKundenNr;

        /// <summary>
        /// Takes the value of m_bSalamander in Load.
        /// </summary>
        private bool m_bSQLBlock;

        private int m_iProtokolle_LetzterSuchPos;

        /// <summary>
        /// The tab flags default to true, so the parameterless constructor asks for every tab. Load
        /// then replaces each flag with whether that tab actually stays, so after Load a flag means
        /// the tab is present.
        /// </summary>
        private bool m_bTabVerkauf = true;
        private bool m_bTabWareneingang = true;
        private bool m_bTabWarenverschiebung = true;
        private bool m_bTabDokumente = true;
        private bool m_bTabProtokolle = true;
        private bool m_bTabProtokolleKassen = true;

        private string m_strProtokolle_LetzterSuchText = string.Empty;
        private string m_strFiliale = string.Empty;
        private string m_strMandant = string.Empty;

        /// <summary>
        /// Default name only; Load always overwrites it according to the static Salamander setting.
        /// </summary>
        private string m_strIniDatei = "HISBackOfficeTool.INI";
        /// <summary>
        /// Set only in branch mode; otherwise it stays empty.
        /// </summary>
        private string m_strProtokollDatei = string.Empty;

        private HISBackOfficeToolSettings m_HISBackOfficeToolSettings;

        private string[] m_vstrUserFilialen;
        /// <summary>
        /// After Load this holds the additional clients plus the user's main client, sorted.
        /// </summary>
        private string[] m_vstrUserMandanten;

        /// <summary>
        /// Comes from the NAME environment variable and is null when that variable is not defined.
        /// </summary>
        private string m_strArbeitsplatzNr;

        private FileStream m_fsSQLBlock;
        /// <summary>
        /// Built in Load and passed to both setzeFilter and ladeDaten.
        /// </summary>
        private AI_BackOfficeFilter m_BackOfficeFilter;

        private AI_Artikel m_Artikel;

        private System.ComponentModel.IContainer components;
        private TabControl TabControl1;
        private TabPage tabVerkauf;
        private TabPage tabWareneingang;
        private TabPage tabWarenverschiebung;
        private TabPage tabProtokolle;
        private UltraGrid ugWE;
        private UltraGrid ugWV;
        private UltraGrid ugProtokolle;
        private UltraDataSource m_udsWE;
        private UltraDataSource m_udsWV;
        private TextBox txtProtokoll;
        private UltraDataSource m_udsProtokolle;
        private AI_CheckBox chkStatusGebucht;
        private AI_CheckBox chkStatusUngebucht;
        private UltraDataSource m_udsVK;
        private UltraGrid ugVK;
        private AI_Label aI_Label1;
        private DateTimePicker dtpImportDatumZeit_Bis;
        private DateTimePicker dtpImportDatum_Bis;
        private DateTimePicker dtpImportDatumZeit_Von;
        private DateTimePicker dtpImportDatum_Von;
        private DateTimePicker dtpBuchungDatumZeit_Bis;
        private DateTimePicker dtpBuchungDatum_Bis;
        private DateTimePicker dtpBuchungDatumZeit_Von;
        private DateTimePicker dtpBuchungDatum_Von;
        private DateTimePicker dtpVorgangDatumZeit_Bis;
        private DateTimePicker dtpVorgangDatum_Bis;
        private DateTimePicker dtpVorgangDatumZeit_Von;
        private DateTimePicker dtpVorgangDatum_Von;
        private AI_CheckBox chkImportDatum;
        private AI_CheckBox chkBuchungDatum;
        private AI_CheckBox chkVorgangDatum;
        private AI_Label lblBuchungDatum_Bis;
        private AI_Label lblImportDatum_Bis;
        private AI_Label lblVorgangDatum_Bis;
        private AI_Label lblBuchungDatum_Von;
        private AI_Label lblImportDatum_Von;
        private AI_Label lblVorgangDatum_Von;
        private AI_Button btnFilterAendern;
        private TextBox txtFilialauswahl;
        private Button btnFilialauswahl;
        private AI_CheckBox chkFilialauswahl;
        private AI_Button btnEnde;
        private AI_Button btnBucheVK_Alle;
        private AI_Button btnBucheWE_Alle;
        private AI_Button btnBucheWV_Alle;
        private AI_Button btnDruckeProtokolle_Auswahl;
        private AI_Button btnBearbeiteVK;
        private AI_Button btnLoescheVK_Auswahl;
        private AI_Button btnBucheVK_Auswahl;
        private AI_Button btnBearbeiteWE;
        private AI_Button btnLoescheWE_Auswahl;
        private AI_Button btnBucheWE_Auswahl;
        private AI_Button btnBearbeiteWV;
        private AI_Button btnLoescheWV_Auswahl;
        private AI_Button btnBucheWV_Auswahl;
        private AI_Button btnDruckeLieferscheine;
        private AI_Button btnMDEImportBuchung;
        private TabPage tabDokumente;
        private UltraDataSource m_udsDokumente;
        private UltraGrid ugDokumente;
        private WebBrowser wbDokument;
        private AI_Button btnMDEImport;
        private AI_Button btnDruckeDokumente_Auswahl;
        private AI_Button btnErledigeDokumente_Auswahl;
        private AI_Button btnErledigeProtokolle_Auswahl;
        private AI_Button btnOeffneDokument_Auswahl;
        private AI_Button btnDruckeLieferscheineAuswahl;
        private AI_Button btnArtikelVK;
        private AI_Button btnArtikelWE;
        private AI_Button btnArtikelWV;
        private TabPage tabProtokolleKassen;
        private AI_Button btnErledigeProtokolleKassen_Auswahl;
        private AI_Button btnDruckeProtokolleKassen_Auswahl;
        private TextBox txtProtokollKassen;
        private UltraGrid ugProtokolleKassen;
        private UltraDataSource m_udsProtokolleKassen;
        private AI_Button btnProtokollWeitersuchen;
        private AI_Button btnProtokollSucheText;
        private AI_Button btnProtokollGeheZuEnde;
        private AI_Button btnProtokollGeheZuAnfang;
        private AI_Button btnProtokollGeheZuDatum;
        private AI_MainMenu aI_MainMenu1;
        private MenuItem mnuDatei;
        private MenuItem mnuDatei_Beenden;
        private MenuItem menuItem1;
        private AI_Button btnDruckeVKListe;
        private AI_Button btnDruckeVKAnsicht;
        #region Konstruktoren
        /*****************************************************
         * Konstruktoren
         *****************************************************/
        public frmHISBackOfficeTool()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// No separate parameter exists for the cash-register log tab, so it follows
        /// bTabProtokolle.
        /// </summary>
        public frmHISBackOfficeTool(
            bool bTabVerkauf,
            bool bTabWareneingang,
            bool bTabWarenverschiebung,
            bool bTabDokumente,
            bool bTabProtokolle)
            : this()
        {
            m_bTabVerkauf = bTabVerkauf;
            m_bTabWareneingang = bTabWareneingang;
            m_bTabWarenverschiebung = bTabWarenverschiebung;
            m_bTabDokumente = bTabDokumente;
            m_bTabProtokolle = bTabProtokolle;
            this.m_bTabProtokolleKassen = bTabProtokolle;
        }

        /// <summary>
        /// The branch is used later in Load for the settings object and, in branch mode, as the
        /// only branch in the filter.
        /// </summary>
        public frmHISBackOfficeTool(string strFiliale)
            : this()
        {
            this.m_strFiliale = strFiliale;
        }

        public frmHISBackOfficeTool(
            string strFiliale,
            bool bTabVerkauf,
            bool bTabWareneingang,
            bool bTabWarenverschiebung,
            bool bTabDokumente,
            bool bTabProtokolle)
            : this(strFiliale)
        {
            m_bTabVerkauf = bTabVerkauf;
            m_bTabWareneingang = bTabWareneingang;
            m_bTabWarenverschiebung = bTabWarenverschiebung;
            m_bTabDokumente = bTabDokumente;
            m_bTabProtokolle = bTabProtokolle;
            this.m_bTabProtokolleKassen = bTabProtokolle;
        }
        #endregion
        #region Destruktoren
        /*****************************************************
         * Destruktoren
         *****************************************************/
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                // m_Artikel is disposed only on explicit disposal, together with the designer
                // components.
                if (m_Artikel != null)
                {
                    m_Artikel.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion
        #region Meldungen
        /*****************************************************
         * Meldungen
         *****************************************************/
        private void frmHISBackOfficeTool_Load(object sender, EventArgs e)
        {
            // Only the environment variable is read here; no other lookup of a workstation number
            // takes place.
            m_strArbeitsplatzNr = Environment.GetEnvironmentVariable("NAME");

            // The settings object is disposed once the four instance values have been read.
            using (AI_Einstellungen clsAI_Einstellungen = new AI_Einstellungen())
            {
                m_bSalamander = clsAI_Einstellungen.getSalamander();

                m_iLenArtikelNr = clsAI_Einstellungen.getArtikelLen();

                m_bLagerortErweitert = clsAI_Einstellungen.getLagerortErweitert();

                m_bFedas = clsAI_Einstellungen.getFedas();
            }
            // These two values are static, so they are read after the using block has ended.
            m_iMaxStellenWarengruppen = AI_Einstellungen.MaxStellenWarengruppen;
            m_iLenKundenNr = AI_Einstellungen.LenKundenNr;

            m_bSQLBlock = m_bSalamander;
            
            // The file choice uses the static Salamander property, not the instance value stored
            // in m_bSalamander.
            if (MiroRo.Misc.AI_Einstellungen.Salamander)
            {
                m_strIniDatei = "HISBackOfficeTool.INI";
            }
            else
            {
                m_strIniDatei = "HISXChangeMaster.INI";
            }

            // The INI path is the user directory from DBCode plus the chosen file name. The branch
            // is empty when a constructor without a branch was used.
            m_HISBackOfficeToolSettings = new HISBackOfficeToolSettings(DBCode.GetUSER() + m_strIniDatei, m_strFiliale);
            // The INI must be read before Filialmodus is queried further down.
            m_HISBackOfficeToolSettings.leseINI();

            translateNonAIControls();

            m_vstrUserFilialen = HisUsr.USR_HisMandant.Exemplar().getFilialen();
            m_vstrUserMandanten = HisUsr.USR_HisMandant.Exemplar().getZusatzMandanten();
            // The array grows by one slot and the main client goes into it, then the whole array
            // is sorted. For example, extra clients {"B","D"} with main client "A" become
            // {"B","D","A"} and then {"A","B","D"}.
            Array.Resize(ref m_vstrUserMandanten, m_vstrUserMandanten.Length + 1);
            m_vstrUserMandanten[m_vstrUserMandanten.Length - 1] = HisUsr.USR_HisMandant.Exemplar().getMandant();
            Array.Sort(m_vstrUserMandanten);

            m_BackOfficeFilter = new AI_BackOfficeFilter();
            // The default date window is set only outside Salamander mode. In Salamander mode the
            // filter keeps the defaults of AI_BackOfficeFilter.
            if (!m_bSalamander)
            {
                // The window goes back one day, or two days on a Monday. On a Tuesday, the
                // transaction range runs from Monday 00:00:00 to Tuesday 23:59:59. On a Monday it
                // starts on Saturday. The booking and import ranges start at 18:00 of that earlier
                // day.
                Int32 iOffsetTage = -1;
                if (DateTime.Now.DayOfWeek == DayOfWeek.Monday)
                {
                    iOffsetTage = -2;
                }

                m_BackOfficeFilter.m_dtVorgangDatumZeitVon = (new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 00, 00, 00)).AddDays(iOffsetTage);
                m_BackOfficeFilter.m_dtVorgangDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);

                m_BackOfficeFilter.m_dtBuchungDatumZeitVon = (new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 18, 00, 00)).AddDays(iOffsetTage);
                m_BackOfficeFilter.m_dtBuchungDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);

                m_BackOfficeFilter.m_dtImportDatumZeitVon = (new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 18, 00, 00)).AddDays(iOffsetTage);
                m_BackOfficeFilter.m_dtImportDatumZeitBis = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);
            }
            // In branch mode the filter is limited to the constructor's branch. The client is
            // taken from that branch only if the branch is valid; otherwise m_strMandant stays
            // empty.
            if (m_HISBackOfficeToolSettings.Filialmodus())
            {
                m_BackOfficeFilter.m_bFilialauswahl = true;
                m_BackOfficeFilter.m_listFilialen.Add(this.m_strFiliale);

                using (AI_Filiale clsAI_Filiale = AI_Filiale.getObject(this.m_strFiliale))
                {
                    if (clsAI_Filiale.istGueltig())
                    {
                        this.m_strMandant = clsAI_Filiale.getMandant();
                    }
                }

                // The Debug folder is created first and then its HISBackOfficeTool subfolder, so
                // the log file path below points into an existing directory.
                if (!Directory.Exists(DBCode.GetSCHUH() + @"\Debug"))
                {
                    Directory.CreateDirectory(DBCode.GetSCHUH() + @"\Debug");
                }
                if (!Directory.Exists(DBCode.GetSCHUH() + @"\Debug\HISBackOfficeTool"))
                {
                    Directory.CreateDirectory(DBCode.GetSCHUH() + @"\Debug\HISBackOfficeTool");
                }

                // One CSV log file per day, named with today's date in yyyyMMdd form.
                this.m_strProtokollDatei = DBCode.GetSCHUH() + @"\Debug\HISBackOfficeTool\HISBackOfficeTool_" + DateTime.Now.ToString("yyyyMMdd") + ".csv";
            }
            else
            {
                // Outside branch mode the delete-selection button for sales is shown. In branch
                // mode its visibility is left as the designer set it.
                this.btnLoescheVK_Auswahl.Visible = true;
            }
            
            // Delivery-note and MDE-import buttons appear only in Salamander mode, and the two
            // sales print buttons only outside it.
            btnDruckeLieferscheine.Visible = m_bSalamander;
            btnDruckeLieferscheineAuswahl.Visible = m_bSalamander;
            btnMDEImport.Visible = m_bSalamander;

            btnDruckeVKAnsicht.Visible = !m_bSalamander;
            btnDruckeVKListe.Visible = !m_bSalamander;

            // The sales tab stays only if it was requested and the VERKFEHL table is valid and
            // holds at least one record, so an empty table hides the tab.
            if (m_bTabVerkauf)
            {
                using (DBDatei cls_DBDatei = new DBDatei("VERKFEHL"))
                {
                    m_bTabVerkauf = cls_DBDatei.isValid() && (cls_DBDatei.recCount() > 0);
                }
            }
            if (!m_bTabVerkauf)
            {
                TabControl1.TabPages.Remove(TabControl1.TabPages["tabVerkauf"]);
            }
            // In Salamander mode a requested goods-receipt tab is kept without checking a table.
            // Otherwise WEIMPKAS must be valid and not empty.
            if (m_bTabWareneingang)
            {
                if (m_bSalamander)
                {
                    m_bTabWareneingang = true;
                }
                else
                {
                    using (DBDatei cls_DBDatei = new DBDatei("WEIMPKAS"))
                    {
                        m_bTabWareneingang = cls_DBDatei.isValid() && (cls_DBDatei.recCount() > 0);
                    }
                }
            }
            if (!m_bTabWareneingang)
            {
                this.TabControl1.TabPages.Remove(this.TabControl1.TabPages["tabWareneingang"]);
            }
            // Same rule as for goods receipt, using the WVIMPKAS table.
            if (m_bTabWarenverschiebung)
            {
                if (m_bSalamander)
                {
                    m_bTabWarenverschiebung = true;
                }
                else
                {
                    using (DBDatei cls_DBDatei = new DBDatei("WVIMPKAS"))
                    {
                        m_bTabWarenverschiebung = cls_DBDatei.isValid() && (cls_DBDatei.recCount() > 0);
                    }
                }
            }
            if (!m_bTabWarenverschiebung)
            {
                TabControl1.TabPages.Remove(TabControl1.TabPages["tabWarenverschiebung"]);
            }
            // Documents are available only in Salamander mode, whatever the caller asked for.
            if (m_bTabDokumente)
            {
                m_bTabDokumente = m_bSalamander;
            }
            if (!m_bTabDokumente)
            {
                TabControl1.TabPages.Remove(TabControl1.TabPages["tabDokumente"]);
            }
            // The log tab is kept whenever it was requested. Print and complete buttons appear in
            // Salamander mode, and text search and continue-search buttons appear outside it.
            if (!m_bTabProtokolle)
            {
                TabControl1.TabPages.Remove(TabControl1.TabPages["tabProtokolle"]);
            }
            else
            {
                btnDruckeProtokolle_Auswahl.Visible = m_bSalamander;
                btnErledigeProtokolle_Auswahl.Visible = m_bSalamander;

                btnProtokollSucheText.Visible = !m_bSalamander;
                btnProtokollWeitersuchen.Visible = !m_bSalamander;
            }
            // The cash-register log tab exists only outside Salamander mode.
            if (m_bTabProtokolleKassen)
            {
                m_bTabProtokolleKassen = !m_bSalamander;
            }
            if (!m_bTabProtokolleKassen)
            {
                TabControl1.TabPages.Remove(TabControl1.TabPages["tabProtokolleKassen"]);
            }

            // The filter is pushed into the date and branch controls before any data is loaded.
            setzeFilter(m_BackOfficeFilter);

            // Salamander mode first runs the same handler as the filter-change button. It then
            // loads only documents and logs, so sales, goods receipt and goods transfer grids
            // start without data even though their tabs are present.
            if (m_bSalamander)
            {
                btnFilterAendern_Click(btnFilterAendern, new EventArgs());

                ladeDaten(
                    m_BackOfficeFilter,
                    false,
                    false,
                    false,
                    m_bTabDokumente,
                    m_bTabProtokolle);
            }
            else
            {
                // Outside Salamander mode each tab whose flag survived the checks above is loaded
                // with the default date window.
                ladeDaten(
                    m_BackOfficeFilter,
                    m_bTabVerkauf,
                    m_bTabWareneingang,
                    m_bTabWarenverschiebung,
                    m_bTabDokumente,
                    m_bTabProtokolle);
            }
        }
        #endregion
    }
}
