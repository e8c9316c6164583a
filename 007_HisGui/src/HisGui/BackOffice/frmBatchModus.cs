/*
 * Runs a list of back-office command lines one after another in a dialog and shows each step's
 * start, end and status in labels and, when there is more than one entry, in a grid. The list
 * comes from the caller's array or from a text file. Load checks the user, the file and the list,
 * then starts a one-second timer. Each tick that finds no step running builds a
 * BackgroundWorkerHelper for the next line and runs it on the BackgroundWorker or, for one
 * command, inline. RunCompleted records the outcome and clears the running flag that gates the
 * next tick, and after the last entry a countdown on the OK button closes the dialog.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Diagnostics;

using System.IO;

using TaldeVik;
using MiroRo.BackOffice;
using MiroRo.Disposition;
using MiroRo.Wareneingang;
using HisUsr;

namespace HisGui.BackOffice
{
    public partial class frmBatchModus : HISForm.AI_Form
    {
        /// <summary>
        /// Passed only to the HISBackOfficeToolSettings constructor in Load. The branch-taking
        /// array constructor sets it; every other constructor leaves it empty.
        /// </summary>
        private string m_strFiliale = "";
        private bool m_bAutoModus;
        /// <summary>
        /// User id to switch to in auto mode. 0 means Load takes AutoModus_Benutzer from the INI
        /// settings instead.
        /// </summary>
        private int m_iAutoModusBenutzer;
        /// <summary>
        /// Path of the entry file. When it is null or empty in auto mode, Load takes
        /// AutoModus_Datei from the settings. Outside auto mode an empty value means no file is
        /// read, and the list must come from an array constructor.
        /// </summary>
        private string m_strAutoModusDatei;
        /// <summary>
        /// Id of the user who was active before the auto-mode switch. It stays 0 when no valid user
        /// was active or no switch was needed, and every restore path tests it for &gt; 0 before
        /// calling Init with it.
        /// </summary>
        private int m_iBenutzerAlt;
        /// <summary>
        /// Index of the entry being handled. It is -1 before the first tick, so the first increment
        /// selects entry 0. It keeps growing by one on every idle tick after the end, which is why
        /// the end handling uses both == and &gt;=.
        /// </summary>
        private int m_iVorgangNr = -1;
        private bool m_bMeldungenUnterdruecken;
        /// <summary>
        /// Whether protocol lines are written. Load forces it to true as soon as an entry file name
        /// is known, so file-driven runs log even when the constructor did not ask for it.
        /// </summary>
        private bool m_bProtokoll;
        /// <summary>
        /// Captured once in Load and passed with every protocol entry, so all lines of one run
        /// carry the same run timestamp.
        /// </summary>
        private DateTime m_dtProtokollDatumZeit;
        private string[] m_vstrVorgangliste;
        /// <summary>
        /// Shared between the UI thread and the worker thread. It is set when a step starts (inside
        /// DoWork, or just before the inline run) and cleared at the very end of RunCompleted.
        /// Timer ticks do nothing while it is true.
        /// </summary>
        private bool m_bVorgangLaeuft;
        /// <summary>
        /// Set by the cancel-rest and cancel-all buttons. The next tick that advances then skips
        /// the remaining entries instead of starting one.
        /// </summary>
        private bool m_bCancelRest;
        /// <summary>
        /// Seconds shown on the OK button before the dialog closes itself after the last entry; -1
        /// means the countdown is over or was halted by OK. The default 10 shows 10 down to 0 over
        /// eleven ticks and closes on the eleventh.
        /// </summary>
        private int m_iWarteSekundenEnde = 10;
        private AI_BackOfficeSettings m_BackOfficeSettings;
        private HISBackOfficeToolSettings m_HISBackOfficeToolSettings;
        /// <summary>
        /// Replaced in Load by the flag-dependent file name. Both settings objects read this name
        /// with DBCode.GetUSER() put in front of it.
        /// </summary>
        private string m_strIniDatei = "HISBackOfficeTool.INI";
        /// <summary>
        /// True only when the list has more than one entry and the grid rows were created. Every
        /// grid row access is guarded by it, because in the single-entry case udsVorgangsliste has
        /// no rows to index.
        /// </summary>
        private bool m_bUpdateGrid;
        /// <summary>
        /// Helper of the step in progress. It is replaced for every started entry and read by
        /// RunWorkerCompleted to get the return text.
        /// </summary>
        private BackgroundWorkerHelper m_Helper;

        /// <summary>
        /// Base constructor for the auto-mode overloads. Only this one and the array constructor
        /// call InitializeComponent, so every other overload must chain to one of the two.
        /// </summary>
        private frmBatchModus(bool bAutoModus)
        {
            InitializeComponent();

            m_bAutoModus = bAutoModus;
        }

        /// <summary>
        /// Adds the protocol flag. Load may still force m_bProtokoll on later when a file name is
        /// known.
        /// </summary>
        private frmBatchModus(bool bAutoModus, bool bProtokoll) : this (bAutoModus)
        {
            m_bProtokoll = bProtokoll;
        }

        public frmBatchModus(bool bAutoModus, string strAutoModusDatei) : this(bAutoModus)
        {
            m_strAutoModusDatei = strAutoModusDatei;
        }

        /// <summary>
        /// An explicit user id overrides the AutoModus_Benutzer setting; passing 0 behaves as if
        /// none was given.
        /// </summary>
        public frmBatchModus(bool bAutoModus, string strAutoModusDatei, int iAutoModusBenutzer) : this(bAutoModus, strAutoModusDatei)
        {
            m_iAutoModusBenutzer = iAutoModusBenutzer;
        }

        public frmBatchModus(bool bAutoModus, bool bProtokoll, string strAutoModusDatei) : this(bAutoModus, bProtokoll)
        {
            m_strAutoModusDatei = strAutoModusDatei;
        }

        public frmBatchModus(bool bAutoModus, bool bProtokoll, string strAutoModusDatei, int iAutoModusBenutzer) : this(bAutoModus, bProtokoll, strAutoModusDatei)
        {
            m_iAutoModusBenutzer = iAutoModusBenutzer;
        }
 
        /// <summary>
        /// Runs a list supplied by the caller instead of a file. m_bAutoModus stays false, so no
        /// user switch and no file-name default apply. The array is used as given, without the #
        /// filtering applied to file lines. If it is null or empty, Load closes the dialog.
        /// </summary>
        public frmBatchModus(bool bMeldungenAnzeigen, string[] vstrAufrufliste)
        {
            InitializeComponent();

            m_bMeldungenUnterdruecken = !bMeldungenAnzeigen;
            m_vstrVorgangliste = vstrAufrufliste;
        }

        /// <summary>
        /// Same as the array constructor, plus a branch number that Load hands to
        /// HISBackOfficeToolSettings.
        /// </summary>
        public frmBatchModus(bool bMeldungenAnzeigen, string strFiliale, string[] vstrAufrufliste)
            : this(bMeldungenAnzeigen, vstrAufrufliste)
        {
            m_strFiliale = strFiliale;
        }

        /// <summary>
        /// Checks and prepares the run, then either starts the timer or closes at once.
        /// bUeberpruefungOK collects failures: a failed user switch, a missing file or an empty
        /// list each set it false, and later stages are skipped. Before Close, the previously
        /// active user is restored.
        /// </summary>
        private void frmBatchModus_Load(object sender, EventArgs e)
        {
            m_dtProtokollDatumZeit = DateTime.Now;

            // Clears the placeholder texts from the designer, so the labels stay empty until the
            // first tick fills them.
            lblVorgang.Text = String.Empty;
            lblVorgangStatus.Text = String.Empty;
            lblStartDatumZeit.Text = String.Empty;
            lblEndeDatumZeit.Text = String.Empty;
            lblWorkerStatus.Text = String.Empty;

            // Picks the INI file by the AI_Einstellungen.Salamander flag. The helper's booking
            // cases repeat the same choice when no INI= parameter is given.
            if (MiroRo.Misc.AI_Einstellungen.Salamander)
            {
                m_strIniDatei = "HISBackOfficeTool.INI";
            }
            else
            {
                m_strIniDatei = "HISXChangeMaster.INI";
            }

            // Konfigurationsdatei lesen
            m_HISBackOfficeToolSettings = new HISBackOfficeToolSettings(TaldeVik.DBCode.GetUSER() + m_strIniDatei, m_strFiliale);
            // Both settings objects read the same file. The tool settings supply the auto-mode
            // defaults, paths, delete-day defaults and the MischEK mark used by the helper. The
            // back-office settings are used only for /AUTOERLWV.
            m_HISBackOfficeToolSettings.leseINI();

            // Konfigurationsdatei lesen
            m_BackOfficeSettings = new AI_BackOfficeSettings(TaldeVik.DBCode.GetUSER() + m_strIniDatei);
            m_BackOfficeSettings.leseINI();

            // Texte 
            translateNonAIControls();

            // Protokolldatei
            if (m_bProtokoll)
            {
                // At this point m_bProtokoll still reflects only the constructor argument, because
                // the forcing to true happens further down. So this start line, and the user error
                // line below, are written only when the caller asked for a protocol.
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 16));
            }

            Boolean bUeberpruefungOK = true;

            if (m_bAutoModus)
            {
                // Benutzer setzen
                if (m_iAutoModusBenutzer == 0)
                {
                    // A zero id from the constructor is replaced by the configured auto-mode user.
                    m_iAutoModusBenutzer = m_HISBackOfficeToolSettings.AutoModus_Benutzer;
                }
                // Switches only when no valid user is active or the active one differs. With user
                // 5 configured and user 5 already active, nothing changes and m_iBenutzerAlt stays
                // 0, so no restore happens at the end.
                if (!USR_HisMandant.Exemplar().isValid() || ((USR_User)USR_HisMandant.Exemplar()).GetId() != m_iAutoModusBenutzer)
                {
                    if (USR_HisMandant.Exemplar().isValid())
                    {
                        // Remembered before Init so the closing paths can switch back to this
                        // user.
                        m_iBenutzerAlt = ((USR_User)USR_HisMandant.Exemplar()).GetId();
                    }
                    // A failed Init stops the run. The remembered user, if any, is restored in the
                    // failure branch at the end of Load.
                    if (!USR_HisMandant.Exemplar().Init(m_iAutoModusBenutzer))
                    {
                        // Fehlermeldung
                        if (m_bProtokoll)
                        {
                            Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 5, 19, m_iAutoModusBenutzer));
                        }

                        bUeberpruefungOK = false;
                    }
                }

                // Datei einlesen
                if (m_strAutoModusDatei == null || m_strAutoModusDatei == String.Empty)
                {
                    m_strAutoModusDatei = m_HISBackOfficeToolSettings.AutoModus_Datei;
                }
            }
            // Reached only when the user check passed. Any non-empty file name, from the
            // constructor or the settings, turns the protocol on for the rest of the run and makes
            // the file the source of the entry list.
            if (bUeberpruefungOK && m_strAutoModusDatei != null && m_strAutoModusDatei != String.Empty)
            {
                m_bProtokoll = true;

                if (File.Exists(m_strAutoModusDatei))
                {
                    using (StreamReader sr = new StreamReader(m_strAutoModusDatei))
                    {
                        // Splits on CRLF, LF or CR and drops empty lines, so blank lines never
                        // become entries. A line that holds only spaces is kept.
                        m_vstrVorgangliste = sr.ReadToEnd().Split(new string[] { "\r\n", "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries);
                    }

                    // Compacts the array in place: lines not starting with # are copied forward to
                    // the write index iVorgangszaehler, and the array is then cut to that length.
                    // ["#a", "/BUCHEVK", "#b", "/EXTERN ..."] ends as ["/BUCHEVK", "/EXTERN ..."].
                    // Only a # in the very first column marks a comment, so " #x" stays an entry.
                    int iVorgangszaehler = 0;
                    for (int iVorgang=0; iVorgang<m_vstrVorgangliste.Count(); iVorgang++)
	                {
                        if (!m_vstrVorgangliste[iVorgang].StartsWith("#"))
                        {
                            m_vstrVorgangliste[iVorgangszaehler] = m_vstrVorgangliste[iVorgang];
                            iVorgangszaehler++;
                        }
	                }
                    Array.Resize(ref m_vstrVorgangliste, iVorgangszaehler);
                }
                else
                {
                    // m_bProtokoll was set to true just above, so the missing-file message below
                    // is always logged.
                    bUeberpruefungOK = false;

                    // Fehlermeldung
                    if (m_bProtokoll)
                    {
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 17, m_strAutoModusDatei));
                    }
                }
            }



            if (bUeberpruefungOK)
            {
                // Überprüfungen, Vorgänge abarbeiten ...
                if (m_vstrVorgangliste != null && m_vstrVorgangliste.Count() > 0)
                {
                    // With one entry the grid is hidden and the dialog is shrunk to the group box
                    // and buttons. No rows are created, so m_bUpdateGrid must stay false to keep
                    // the row lookups by index from running.
                    if (m_vstrVorgangliste.Count() == 1)
                    {
                        m_bUpdateGrid = false;
                        ugVorgangslliste.Visible = false;
                        this.Height = 218;
                    }
                    else
                    {
                        m_bUpdateGrid = true;

                        // One row per entry, in list order, so the grid row index equals
                        // m_iVorgangNr for the later status updates. Only the Vorgang column is
                        // filled now; start, end and status follow during the run.
                        udsVorgangsliste.Rows.Clear();
                        for (int i = 0; i < m_vstrVorgangliste.Count(); i++)
                        {
                            udsVorgangsliste.Rows.Add()["Vorgang"] = m_vstrVorgangliste[i];
                        }
                    }
                }
                else
                {
                    // A null or empty list fails the run. It is logged only if a protocol was
                    // requested or forced by a file name.
                    bUeberpruefungOK = false;

                    // Fehlermeldung
                    if (m_bProtokoll)
                    {
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 18));
                    }

                    bUeberpruefungOK = false;
                }
            }

            // Refresh paints the dialog before the first tick, which comes one timer interval
            // (1000 ms from the designer) later.
            if (bUeberpruefungOK)
            {
                // Funktionen ausführen ...
                Refresh();
                timer1.Start();
            }
            else
            {
                // Closing from within Load ends the dialog without running anything. The user
                // switch made above is undone first.
                if (m_iBenutzerAlt > 0)
                {
                    USR_HisMandant.Exemplar().Init(m_iBenutzerAlt);
                }
                Close();
            }
   
        }

        /// <summary>
        /// Sets the group box caption and the four grid column headers from the text table. These
        /// controls are plain WinForms and Infragistics types, not HISForm ones. The column keys
        /// must match the names defined for udsVorgangsliste and the grid band.
        /// </summary>
        private void translateNonAIControls()
        {
            grpVorgangAktuell.Text = DBCode.DBGetText(117, 10, 1);
            ugVorgangslliste.DisplayLayout.Bands[0].Columns["Vorgang"].Header.Caption = DBCode.DBGetText(117, 10, 7);
            ugVorgangslliste.DisplayLayout.Bands[0].Columns["StartDatumZeit"].Header.Caption = DBCode.DBGetText(117, 10, 2);
            ugVorgangslliste.DisplayLayout.Bands[0].Columns["EndeDatumZeit"].Header.Caption = DBCode.DBGetText(117, 10, 3);
            ugVorgangslliste.DisplayLayout.Bands[0].Columns["Status"].Header.Caption = DBCode.DBGetText(117, 10, 6);
        }

        /// <summary>
        /// Drives the run. Each tick that finds no step running advances m_iVorgangNr and does one
        /// of three things: starts that entry, skips all remaining entries after a cancel-rest
        /// request, or, past the end, counts down towards closing.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            if (!m_bVorgangLaeuft)
            {
                // Stopped while this tick's work runs and started again at the bottom. For the
                // inline command, this keeps the whole synchronous run inside one tick.
                timer1.Stop();

                // Advances on every idle tick, including those after the end. With three entries,
                // the ticks take it to 0, 1 and 2, then to 3 and 4 and so on during the countdown.
                m_iVorgangNr++;
                if (m_iVorgangNr < m_vstrVorgangliste.Count())
                {
                    if (!m_bCancelRest)
                    {
                        // Überprüfungen und Buttons setzen ...
                        lblVorgang.Text = "";
                        lblVorgangStatus.Text = "";
                        progressBar1.Value = 0;
                        // Start time for the label. The same status text id (117, 10, 11) marks
                        // the entry as running in both the worker label and the grid's Status
                        // cell.
                        lblStartDatumZeit.Text = DBCode.DBGetText(117, 10, 4, DateTime.Now.ToString("dd.MM.yyyy  HH:mm:ss"));
                        lblWorkerStatus.Text = DBCode.DBGetText(117, 10, 11);

                        if (m_bUpdateGrid)
                        {
                            // The row lookup by index relies on the grid rows matching the list
                            // order set up in Load.
                            Infragistics.Win.UltraWinDataSource.UltraDataRow uDataRow = udsVorgangsliste.Rows[m_iVorgangNr];
                            uDataRow["StartDatumZeit"] = DateTime.Now;
                            uDataRow["Status"] = DBCode.DBGetText(117, 10, 11);
                        }

                        // The helper's first argument is forwarded as bAutoModus to every
                        // operation. Outside auto mode it carries the suppress-messages flag
                        // instead, so an array caller passing bMeldungenAnzeigen false hands the
                        // operations the same true value as auto mode.
                        if (m_bAutoModus)
                        {
                            m_Helper = new BackgroundWorkerHelper(m_bAutoModus, m_vstrVorgangliste[m_iVorgangNr], m_HISBackOfficeToolSettings, m_BackOfficeSettings);
                        }
                        else
                        {
                            m_Helper = new BackgroundWorkerHelper(m_bMeldungenUnterdruecken, m_vstrVorgangliste[m_iVorgangNr], m_HISBackOfficeToolSettings, m_BackOfficeSettings);
                        }

                        // The worker's flags are set per entry before RunWorkerAsync.
                        // BackgroundWorker throws InvalidOperationException from ReportProgress or
                        // CancelAsync when the matching flag is false, so the helper's command
                        // lists decide which commands may report or be cancelled.
                        backgroundWorker1.WorkerReportsProgress = m_Helper.WorkerReportsProgress();
                        backgroundWorker1.WorkerSupportsCancellation = m_Helper.WorkerSupportsCancellation();

                        // The cancel button is shown only for cancellable commands. This keeps
                        // CancelAsync from being called on a worker that does not support it.
                        btnCancelVorgang.Visible = m_Helper.WorkerSupportsCancellation();
                        btnCancelVorgang.Enabled = m_Helper.WorkerSupportsCancellation();

                        // Cancel-rest is offered whenever entries follow this one, whether or not
                        // the step itself can be cancelled. With four entries it is hidden only
                        // for index 3.
                        btnCancelRest.Visible = (m_iVorgangNr + 1 != m_vstrVorgangliste.Count());
                        btnCancelRest.Enabled = (m_iVorgangNr + 1 != m_vstrVorgangliste.Count());

                        // Cancel-all needs both a cancellable current step and at least one later
                        // entry.
                        btnCancelAlles.Visible = (m_Helper.WorkerSupportsCancellation() && (m_iVorgangNr + 1 != m_vstrVorgangliste.Count()));
                        btnCancelAlles.Enabled = (m_Helper.WorkerSupportsCancellation() && (m_iVorgangNr + 1 != m_vstrVorgangliste.Count()));

                        // Meldung
                        lblVorgang.Text = m_Helper.holeVorgangText();
                        lblVorgangStatus.Text = "";
                        progressBar1.Value = 0;
                        // Forces a repaint now, because the inline path below blocks the UI thread
                        // until the step ends.
                        this.Refresh();

                        // Protokolldatei
                        if (m_bProtokoll)
                        {
                            // Start line of this entry's protocol block. RunCompleted closes the
                            // block with an end line and a blank line.
                            Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 19, m_vstrVorgangliste[m_iVorgangNr]));
                        }

                        // Vorgang ausführen ...
                        if (m_Helper.WorkerSupportsBackgroundWorker())
                        {
                            // The helper is passed as the argument so DoWork gets it from
                            // e.Argument. The running flag is set only once DoWork starts on the
                            // worker thread. RunWorkerCompleted later calls RunCompleted on the UI
                            // thread.
                            backgroundWorker1.RunWorkerAsync(m_Helper);
                        }
                        else
                        {
                            // kein BackgroundWorker ...
                            m_bVorgangLaeuft = true;

                            // Inline path, used only for /PREISAENDPDF. The step runs on the UI
                            // thread, and an exception becomes an error status carrying its
                            // message. Cancelling is not possible, so bCancel stays false.
                            bool bError = false;
                            string strErrorText = string.Empty;
                            bool bCancel = false;
                            string strReturnText = string.Empty;

                            try
                            {
                                m_Helper.run();

                                // Read only after a successful run. An exception skips it and
                                // leaves the return text empty.
                                strReturnText = m_Helper.holeReturnText();
                            }
                            catch (Exception eError)
                            {
                                bError = true;
                                strErrorText = eError.Message;
                            }

                            // Called directly, so RunCompleted clears the running flag before this
                            // tick reaches its own end checks.
                            RunCompleted(bError, strErrorText, bCancel, strReturnText);
                        }
                    }
                    else
                    {
                        // Rest abbrechen ...
                        for (Int32 iVorgang = m_iVorgangNr + 1; iVorgang < m_vstrVorgangliste.Count(); iVorgang++)
                        {
                            // Logs each skipped entry. The loop starts one past the index this
                            // tick just advanced to. With four entries and the cancel pressed
                            // during entry 1, this tick holds 2, so only entry 3 is logged here.
                            if (m_bProtokoll)
                            {
                                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 20, m_vstrVorgangliste[iVorgang]));
                            }
                        }
                        // Jumping to the list length makes the end check below true in this same
                        // tick, so the countdown starts without waiting for another tick.
                        m_iVorgangNr = m_vstrVorgangliste.Count();
                    }
                }

                // End phase, active while the countdown is not used up. The == test switches the
                // buttons only on the first end tick, because m_iVorgangNr is one larger on every
                // later tick.
                if (m_iVorgangNr >= m_vstrVorgangliste.Count() && m_iWarteSekundenEnde >= 0)
                {
                    if (m_iVorgangNr == m_vstrVorgangliste.Count())
                    {
                        btnCancelVorgang.Visible = false;
                        btnCancelRest.Visible = false;
                        btnCancelAlles.Visible = false;
                        btnOK.Visible = true;
                    }

                    // Shows the remaining seconds on the OK button, then decrements. A value of 2
                    // shows 2, 1 and 0 on three ticks, and the third decrement to -1 closes the
                    // dialog.
                    btnOK.Text = String.Format("{0}", m_iWarteSekundenEnde);
                    m_iWarteSekundenEnde--;
                    if (m_iWarteSekundenEnde < 0)
                    {
                        // The auto-mode user is undone before closing, but only if a different
                        // user had been active.
                        if (m_iBenutzerAlt > 0)
                        {
                            USR_HisMandant.Exemplar().Init(m_iBenutzerAlt);
                        }
                        Close();
                    }
                }

                // Restarted after every idle tick, so the next tick can advance or continue the
                // countdown. The OK button stops it for good.
                timer1.Start();
            }
        }

        /// <summary>
        /// Runs on the worker thread. It sets the shared running flag itself, then hands the worker
        /// and the event args to the helper, whose operations report progress and check
        /// cancellation through them. An exception thrown here reaches RunWorkerCompleted as
        /// e.Error.
        /// </summary>
        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            m_bVorgangLaeuft = true;

            BackgroundWorker backgroundWorker = sender as BackgroundWorker;
            BackgroundWorkerHelper workerHelper = e.Argument as BackgroundWorkerHelper;

            workerHelper.run(backgroundWorker, e);
        }

        /// <summary>
        /// Runs on the UI thread for each ReportProgress call. The percentage must lie within the
        /// bar's range (0 to 100 by default), or setting Value throws. UserState must be a string
        /// or null; null clears the status label.
        /// </summary>
        private void backgroundWorker1_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            progressBar1.Value = e.ProgressPercentage;
            lblVorgangStatus.Text = (string)e.UserState;
        }

        /// <summary>
        /// Turns the worker result into RunCompleted's flags: an error wins over cancellation, and
        /// e.Cancelled is true only when the step set e.Cancel. The return text comes from the
        /// current helper and is non-empty only for the SAP exports and the SQL block commands.
        /// </summary>
        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            bool bError = false;
            string strErrorText = string.Empty;
            bool bCancel = false;
            string strReturnText = string.Empty;

            if (e.Error != null)
            {
                bError = true;
                strErrorText = e.Error.Message;
            }
            else if (e.Cancelled)
            {
                bCancel = true;
            }

            if (m_Helper != null && m_Helper.holeReturnText() != string.Empty)
            {
                strReturnText = m_Helper.holeReturnText();
            }

            RunCompleted(bError, strErrorText, bCancel, strReturnText);
        }

        /// <summary>
        /// End handling shared by both paths. It records the end time and picks one status text:
        /// error first, then cancel, then success. It appends any return text after " / ", writes
        /// matching protocol lines plus an end line and a blank separator, and finally clears
        /// m_bVorgangLaeuft.
        /// </summary>
        private void RunCompleted(bool bError, string strErrorText, bool bCancel, string strReturnText)
        {

            // Stays null in the single-entry case. Every use below is behind m_bUpdateGrid.
            Infragistics.Win.UltraWinDataSource.UltraDataRow uDataRow = null;

            lblEndeDatumZeit.Text = DBCode.DBGetText(117, 10, 5, DateTime.Now.ToString("dd.MM.yyyy  HH:mm:ss"));

            if (m_bUpdateGrid)
            {
                // Same index as at the start tick, because m_iVorgangNr is not advanced while a
                // step runs.
                uDataRow = udsVorgangsliste.Rows[m_iVorgangNr];
                uDataRow["EndeDatumZeit"] = DateTime.Now;
            }

            if (bError)
            {
                // The error status embeds the exception message, and the same text goes to the
                // label, the grid cell and the protocol.
                lblWorkerStatus.Text = DBCode.DBGetText(117, 10, 12, strErrorText);

                if (m_bUpdateGrid)
                {
                    uDataRow["Status"] = DBCode.DBGetText(117, 10, 12, strErrorText);
                }
                // Protokolldatei
                if (m_bProtokoll)
                {
                    Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 12, strErrorText));
                }
            }
            else
            {
                if (bCancel)
                {
                    // Replaces the cancel-requested note that the cancel buttons appended to the
                    // label and the grid cell.
                    lblWorkerStatus.Text = DBCode.DBGetText(117, 10, 14);

                    if (m_bUpdateGrid)
                    {
                        uDataRow["Status"] = DBCode.DBGetText(117, 10, 14);
                    }
                    // Protokolldatei
                    if (m_bProtokoll)
                    {
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 14));
                    }
                }
                else
                {
                    lblWorkerStatus.Text = DBCode.DBGetText(117, 10, 13);

                    if (m_bUpdateGrid)
                    {
                        uDataRow["Status"] = DBCode.DBGetText(117, 10, 13);
                    }
                    // Protokolldatei
                    if (m_bProtokoll)
                    {
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 13));
                    }
                }
            }

            // Return text is appended to whichever status was chosen. A /SQLBLOCKON that returns
            // -1 raises no exception, so it ends as the success text followed by " / " and the
            // mapped message.
            if (strReturnText != string.Empty)
            {
                lblWorkerStatus.Text += " / " + strReturnText;
                if (m_bUpdateGrid)
                {
                    // The grid cell is read back and extended rather than rebuilt, so it keeps the
                    // status text set just above.
                    uDataRow["Status"] = uDataRow["Status"] + " / " + strReturnText;
                }
                // Protokolldatei
                if (m_bProtokoll)
                {
                    // Indented by 21 spaces to line up under the message part of the other lines:
                    // the "dd.MM.yyyy HH:mm:ss" prefix is 19 characters and ": " adds 2.
                    Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", new string(' ',21) + strReturnText);
                }
            }

            // Protokolldatei
            if (m_bProtokoll)
            {
                // Each completed entry ends its protocol block with an end line naming the command
                // line, followed by an empty line as a separator.
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 21, m_vstrVorgangliste[m_iVorgangNr]));
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", "");
            }


            // Cleared last, after all UI and protocol updates, so the next tick advances only once
            // this entry is fully recorded.
            m_bVorgangLaeuft = false;

        }

        /// <summary>
        /// Requests cancellation of the current worker step. CancelAsync only sets
        /// CancellationPending. The step ends when the operation notices it, and the result then
        /// arrives through RunWorkerCompleted, with e.Cancelled set if the operation set e.Cancel.
        /// </summary>
        private void btnCancelVorgang_Click(object sender, EventArgs e)
        {
            // Both buttons that would request cancellation again are disabled, so the request and
            // its note are made once.
            btnCancelVorgang.Enabled = false;
            btnCancelAlles.Enabled = false;
            // Marks the request on the label and the grid row now. RunCompleted later overwrites
            // both with the final status.
            lblWorkerStatus.Text += " / " + DBCode.DBGetText(117, 10, 15);
            if (m_bUpdateGrid)
            {
                Infragistics.Win.UltraWinDataSource.UltraDataRow uDataRow = udsVorgangsliste.Rows[m_iVorgangNr];
                uDataRow["Status"] = uDataRow["Status"] + " / " + DBCode.DBGetText(117, 10, 15);
            }


            // Protokolldatei
            if (m_bProtokoll)
            {
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 22));
            }

            // The button is visible only for cancellable commands, which CancelAsync requires.
            backgroundWorker1.CancelAsync();

        }

        /// <summary>
        /// Leaves the current step running and only flags the rest. Later grid rows get the
        /// cancelled text at once, and the next advancing tick takes the cancel branch instead of
        /// starting an entry. This works for any command, cancellable or not.
        /// </summary>
        private void btnCancelRest_Click(object sender, EventArgs e)
        {
            m_bCancelRest = true;
            btnCancelRest.Enabled = false;
            btnCancelAlles.Enabled = false;
            if (m_bUpdateGrid)
            {
                // Starts one past the current index, so the running entry keeps its own status.
                for (Int32 iVorgang = m_iVorgangNr + 1; iVorgang < m_vstrVorgangliste.Count(); iVorgang++)
                {
                    udsVorgangsliste.Rows[iVorgang]["Status"] = DBCode.DBGetText(117, 10, 14);
                }
            }

            // Protokolldatei
            if (m_bProtokoll)
            {
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 23));
            }

        }

        /// <summary>
        /// Does both: flags the rest, marks the current row as cancel-requested and the later rows
        /// as cancelled, and requests cancellation of the running step. It is shown only when the
        /// step supports cancellation, which CancelAsync requires.
        /// </summary>
        private void btnCancelAlles_Click(object sender, EventArgs e)
        {
            m_bCancelRest = true;
            btnCancelVorgang.Enabled = false;
            btnCancelRest.Enabled = false;
            btnCancelAlles.Enabled = false;
            lblWorkerStatus.Text += " / " + DBCode.DBGetText(117, 10, 15);
            if (m_bUpdateGrid)
            {
                Infragistics.Win.UltraWinDataSource.UltraDataRow uDataRow = udsVorgangsliste.Rows[m_iVorgangNr];
                uDataRow["Status"] = uDataRow["Status"] + " / " + DBCode.DBGetText(117, 10, 15);

                for (Int32 iVorgang = m_iVorgangNr + 1; iVorgang < m_vstrVorgangliste.Count(); iVorgang++)
                {
                    udsVorgangsliste.Rows[iVorgang]["Status"] = DBCode.DBGetText(117, 10, 14);
                }
            }

            // Protokolldatei
            if (m_bProtokoll)
            {
                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.AutoBatchLauf, m_dtProtokollDatumZeit, "00", "", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ": " + DBCode.DBGetText(117, 10, 24));
            }

            backgroundWorker1.CancelAsync();

        }
        
        /// <summary>
        /// Works in two stages. During the countdown, the first click stops the timer, replaces the
        /// seconds with the button text and sets the counter to -1, so the dialog stays open. A
        /// second click restores the earlier user, if one was switched away from, and closes.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            timer1.Stop();
            if (m_iWarteSekundenEnde >= 0)
            {
                btnOK.Text = DBCode.DBGetText(32, 1, 100035);
                m_iWarteSekundenEnde = -1;
            }
            else
            {
                if (m_iBenutzerAlt > 0)
                {
                    USR_HisMandant.Exemplar().Init(m_iBenutzerAlt);
                }

                Close();
            }
        }

        /// <summary>
        /// Lets the caller change the countdown length. Negative values are ignored; 0 shows 0 on
        /// the first end tick and closes on that same tick.
        /// </summary>
        public void setzeWarteSekundenEnde(int iWarteSekundenEnde)
        {
            if (iWarteSekundenEnde >= 0)
            {
                m_iWarteSekundenEnde = iWarteSekundenEnde;
            }
        }

        /// <summary>
        /// Wraps one entry line. It splits the line into tokens, tells the form how the command may
        /// run (worker or inline, progress, cancellation), supplies the label text, runs the
        /// command and turns its numeric result into text. Token 0 is the command, matched
        /// case-insensitively after ToUpper; later tokens are KEY=value parameters.
        /// </summary>
        private class BackgroundWorkerHelper
        {
            private bool m_bAutoModus;
            private string m_strParameter = "";
            private string[] m_vstrParameter;
            private HISBackOfficeToolSettings m_HISBackOfficeToolSettings;
            private AI_BackOfficeSettings m_BackOfficeSettings;
            /// <summary>
            /// Result code of the commands that return one. run writes it on the worker thread, and
            /// holeReturnText reads it on the UI thread after completion. It stays 0 unless one of
            /// those commands ran.
            /// </summary>
            private int m_iReturn;
            /// <summary>
            /// Static, because each entry gets a new helper. The stream opened by /SQLBLOCKON in
            /// one entry is still held when a later entry runs /SQLBLOCKOFF, and both pass it by
            /// ref to the Misc calls.
            /// </summary>
            private static FileStream m_fsSQLBlock;

            public BackgroundWorkerHelper(bool bAutoModus, string strParameter, HISBackOfficeToolSettings HISBackOfficeToolSettings, AI_BackOfficeSettings BackOfficeSettings)
            {
                m_bAutoModus = bAutoModus;
                m_strParameter = strParameter;
                // Split into tokens once here. Every member reads m_vstrParameter[0], so the line
                // must yield at least one token, or indexing element 0 throws.
                m_vstrParameter = SplitArguments(strParameter);
                m_HISBackOfficeToolSettings = HISBackOfficeToolSettings;
                m_BackOfficeSettings = BackOfficeSettings;
            }

            /// <summary>
            /// Worker-thread body. It dispatches on the command token and passes worker and e to
            /// the operation, which reports progress and handles cancellation itself. A command not
            /// listed here matches no case, does nothing and completes with the success status.
            /// iTage starts at -1 so each case can tell whether a TAGE= value was found.
            /// </summary>
            public void run(BackgroundWorker worker, DoWorkEventArgs e)
            {
                int iTage = -1;
                int iTageWert;
                string strDatum;

                switch (m_vstrParameter[0].ToUpper())
                {
                    case "/AUTOERLWV":
                        {
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    // Takes the first TAGE= token whose value parses. A token like
                                    // TAGE=abc fails TryParse, which sets iTage to 0 and moves on,
                                    // so a later valid TAGE= still wins.
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTage))
                                    {
                                        break;
                                    }
                                }
                            }
                            // A missing or negative value becomes 0; TAGE=-5 parses and is then
                            // raised to 0.
                            if (iTage < 0)
                            {
                                iTage = 0;
                            }

                            Misc.erledigeWVSalamander(m_bAutoModus, iTage, m_BackOfficeSettings, worker, e);
                            break;
                        }
                    case "/BUCHEVK":
                    case "/BUCHEVKFEHLER":
                        {
                            // Both sale-booking commands share this parsing. Only /BUCHEVKFEHLER
                            // honours the flag parameters and calls the long overload; /BUCHEVK
                            // uses IDS= and INI= alone.
                            string strIniDatei = string.Empty;
                            List<string> vstrAusgabeIDD = null;

                            // Fehlerhafte Verkäufe buchen
                            bool bVerkaeufe = m_vstrParameter[0].ToUpper() == "/BUCHEVKFEHLER";
                            // Defaults for the FEHLER variant. Raising the booking count defaults
                            // to off for it; the plain variant never passes these values.
                            bool bBuchungFehlerhafteVerkaeufeBuchen = false;
                            bool bBuchungFehlerhafteReklamationenBuchen = true;
                            bool bBuchungFehlerhafteRueckgabenBuchen = false;
                            bool bBuchungMonatsabschlussBeachten = true;
                            bool bBuchungBuchungsgrenzeBeachten = true;
                            bool bBuchungBuchungsanzahlHochsetzen = !bVerkaeufe;

                            // Parameter einlesen
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (Int32 i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    // IDS= gives a comma-separated id list. The length test skips
                                    // a bare IDS= with no value, and a later IDS= token replaces
                                    // an earlier one. Without any IDS= token the list stays null.
                                    if (m_vstrParameter[i].ToUpper().StartsWith("IDS=") && m_vstrParameter[i].Length > 4)
                                    {
                                        vstrAusgabeIDD = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1).Split(',').ToList();
                                    }

                                    if (m_vstrParameter[i].ToUpper().StartsWith("INI=") && m_vstrParameter[i].Length > 4)
                                    {
                                        strIniDatei = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }

                                    if (bVerkaeufe)
                                    {
                                        // Each flag is true only when its value is exactly "1";
                                        // "0", "true" or "yes" all give false. Each length check
                                        // equals the prefix length (FEHLERHAFTEVERKAEUFEBUCHEN=
                                        // has 27 characters), so an empty value leaves the default
                                        // untouched.
                                        if (m_vstrParameter[i].ToUpper().StartsWith("FEHLERHAFTEVERKAEUFEBUCHEN=") && m_vstrParameter[i].Length > 27)
                                        {
                                            bBuchungFehlerhafteVerkaeufeBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("FEHLERHAFTERUECKNAHMENBUCHEN=") && m_vstrParameter[i].Length > 29)
                                        {
                                            bBuchungFehlerhafteRueckgabenBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("FEHLERHAFTEREKLAMATIONENBUCHEN=") && m_vstrParameter[i].Length > 31)
                                        {
                                            bBuchungFehlerhafteReklamationenBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("MONATSABSCHLUSSBEACHTEN=") && m_vstrParameter[i].Length > 24)
                                        {
                                            bBuchungMonatsabschlussBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSGRENZEBEACHTEN=") && m_vstrParameter[i].Length > 23)
                                        {
                                            bBuchungBuchungsgrenzeBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSANZAHLHOCHSETZEN=") && m_vstrParameter[i].Length > 25)
                                        {
                                            bBuchungBuchungsanzahlHochsetzen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }
                                    }
                                }
                            }

                            // Without INI=, the file name follows the same flag rule as in Load,
                            // with DBCode.GetUSER() in front.
                            if (strIniDatei == string.Empty)
                            {
                                if (MiroRo.Misc.AI_Einstellungen.Salamander)
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISBackOfficeTool.INI";
                                }
                                else
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISXChangeMaster.INI";
                                }
                            }

                            if (bVerkaeufe)
                            {
                                Misc.bucheVERKFEHL(m_bAutoModus, vstrAusgabeIDD, strIniDatei, bBuchungFehlerhafteVerkaeufeBuchen, bBuchungFehlerhafteRueckgabenBuchen, bBuchungFehlerhafteReklamationenBuchen, bBuchungMonatsabschlussBeachten, bBuchungBuchungsgrenzeBeachten, bBuchungBuchungsanzahlHochsetzen, worker, e);
                            }
                            else
                            {
                                Misc.bucheVERKFEHL(m_bAutoModus, vstrAusgabeIDD, strIniDatei, worker, e);
                            }

                            break;
                        }
                    case "/BUCHEWE":
                    case "/BUCHEWEFEHLER":
                        {
                            // Same scheme as the sale bookings: the flag parameters count only for
                            // /BUCHEWEFEHLER, which calls the long overload.
                            string strIniDatei = string.Empty;
      
                            bool bWareneingaenge = m_vstrParameter[0].ToUpper() == "/BUCHEWEFEHLER";
                            bool bBuchungTageUeberschreitungEkLtBeachten = false;
                            bool bBuchungMonatsabschlussBeachten = true;
                            bool bBuchungBuchungsgrenzeBeachten = true;
                            bool bBuchungTageBeachten = true;
                            bool bBuchungBuchungsanzahlHochsetzen = !bWareneingaenge;
                            List<string> vstrAusgabeIDD = null;

                            // Parameter einlesen
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (Int32 i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("IDS=") && m_vstrParameter[i].Length > 4)
                                    {
                                        vstrAusgabeIDD = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1).Split(',').ToList();
                                    }

                                    if (m_vstrParameter[i].ToUpper().StartsWith("INI=") && m_vstrParameter[i].Length > 4)
                                    {
                                        strIniDatei = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }

                                    if (bWareneingaenge)
                                    {
                                        if (m_vstrParameter[i].ToUpper().StartsWith("TAGEUEBERSCHREITUNGLTBEACHTEN=") && m_vstrParameter[i].Length > 30)
                                        {
                                            bBuchungTageUeberschreitungEkLtBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("MONATSABSCHLUSSBEACHTEN=") && m_vstrParameter[i].Length > 24)
                                        {
                                            bBuchungMonatsabschlussBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSGRENZEBEACHTEN=") && m_vstrParameter[i].Length > 23)
                                        {
                                            bBuchungBuchungsgrenzeBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("TAGEBEACHTEN=") && m_vstrParameter[i].Length > 13)
                                        {
                                            bBuchungTageBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSANZAHLHOCHSETZEN=") && m_vstrParameter[i].Length > 25)
                                        {
                                            bBuchungBuchungsanzahlHochsetzen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }
                                    }
                                }
                            }

                            if (strIniDatei == string.Empty)
                            {
                                if (MiroRo.Misc.AI_Einstellungen.Salamander)
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISBackOfficeTool.INI";
                                }
                                else
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISXChangeMaster.INI";
                                }
                            }

                            if (bWareneingaenge)
                            {
                                Misc.bucheWEIMPKAS(m_bAutoModus, vstrAusgabeIDD, strIniDatei, bBuchungTageUeberschreitungEkLtBeachten, bBuchungMonatsabschlussBeachten, bBuchungBuchungsgrenzeBeachten, bBuchungTageBeachten, bBuchungBuchungsanzahlHochsetzen, worker, e);
                            }
                            else
                            {
                                Misc.bucheWEIMPKAS(m_bAutoModus, vstrAusgabeIDD, strIniDatei, worker, e);
                            }

                            break;
                        }
                    case "/BUCHEWV":
                    case "/BUCHEWVFEHLER":
                        {
                            // Same scheme for the goods transfers. ART= is read for both variants
                            // and steers the two day flags below.
                            string strIniDatei = string.Empty;
                            bool bWarenverschiebungen = m_vstrParameter[0].ToUpper() == "/BUCHEWVFEHLER";
                            bool bBuchungUmlagerungOhneBestandBuchen = false;
                            bool bBuchungBestAnnahmeAnforderungOhneBestandBuchen = false;
                            bool bBuchungBestAnnahmeUmlagerungOhneBestandBuchen = true;
                            bool bBuchungMonatsabschlussBeachten = true;
                            bool bBuchungBuchungsgrenzeBeachten = true;
                            bool bBuchungTageBeachten = true;
                            bool bBuchungBuchungsanzahlHochsetzen = !bWarenverschiebungen;
                            string strAB_ART = "";
                            Boolean TageHeuteEK = true;
                            Boolean TageNaechsterEK = true;
                            List<string> vstrAusgabeIDD = null;

                            // Parameter einlesen
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (Int32 i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("IDS=") && m_vstrParameter[i].Length > 4)
                                    {
                                        vstrAusgabeIDD = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1).Split(',').ToList();
                                    }

                                    if (m_vstrParameter[i].ToUpper().StartsWith("ART=") && m_vstrParameter[i].Length > 4)
                                    {
                                        strAB_ART = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }

                                    if (m_vstrParameter[i].ToUpper().StartsWith("INI=") && m_vstrParameter[i].Length > 4)
                                    {
                                        strIniDatei = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }

                                    if (bWarenverschiebungen)
                                    {
                                        if (m_vstrParameter[i].ToUpper().StartsWith("UMLAGERUNGOHNEBESTANDBUCHEN=") && m_vstrParameter[i].Length > 28)
                                        {
                                            bBuchungUmlagerungOhneBestandBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BESTAETIGUNGANNAHMEANFORDERUNGOHNEBESTANDBUCHEN=") && m_vstrParameter[i].Length > 48)
                                        {
                                            bBuchungBestAnnahmeAnforderungOhneBestandBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BESTAETIGUNGANNAHMEUMLAGERUNGOHNEBESTANDBUCHEN=") && m_vstrParameter[i].Length > 47)
                                        {
                                            bBuchungBestAnnahmeUmlagerungOhneBestandBuchen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("MONATSABSCHLUSSBEACHTEN=") && m_vstrParameter[i].Length > 24)
                                        {
                                            bBuchungMonatsabschlussBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSGRENZEBEACHTEN=") && m_vstrParameter[i].Length > 23)
                                        {
                                            bBuchungBuchungsgrenzeBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("TAGEBEACHTEN=") && m_vstrParameter[i].Length > 13)
                                        {
                                            bBuchungTageBeachten = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }

                                        if (m_vstrParameter[i].ToUpper().StartsWith("BUCHUNGSANZAHLHOCHSETZEN=") && m_vstrParameter[i].Length > 25)
                                        {
                                            bBuchungBuchungsanzahlHochsetzen = (m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1) == "1");
                                        }
                                    }
                                }
                            }

                            // ART=AU turns off TageNaechsterEK, ART=EI turns off TageHeuteEK, and
                            // anything else leaves both on. The comparison is case-sensitive, so
                            // ART=au leaves both on.
                            if (String.Compare(strAB_ART, "AU") == 0)
                            {
                                TageNaechsterEK = false;
                            }
                            else if (String.Compare(strAB_ART, "EI") == 0)
                            {
                                TageHeuteEK = false;
                            }

                            if (strIniDatei == string.Empty)
                            {
                                if (MiroRo.Misc.AI_Einstellungen.Salamander)
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISBackOfficeTool.INI";
                                }
                                else
                                {
                                    strIniDatei = TaldeVik.DBCode.GetUSER() + "HISXChangeMaster.INI";
                                }
                            }

                            if (bWarenverschiebungen)
                            {
                                Misc.bucheWVIMPKAS(m_bAutoModus, vstrAusgabeIDD, strIniDatei, TageHeuteEK, TageNaechsterEK, bBuchungUmlagerungOhneBestandBuchen, bBuchungBestAnnahmeAnforderungOhneBestandBuchen, bBuchungBestAnnahmeUmlagerungOhneBestandBuchen, bBuchungMonatsabschlussBeachten, bBuchungBuchungsgrenzeBeachten, bBuchungTageBeachten, bBuchungBuchungsanzahlHochsetzen, worker, e);
                            }
                            else
                            {
                                Misc.bucheWVIMPKAS(m_bAutoModus, vstrAusgabeIDD, strIniDatei, TageHeuteEK, TageNaechsterEK, worker, e);
                            }
                            break;
                        }
                    case "/EXPORTFIXNACHLASS":
                        {
                            // Does nothing unless the AI_Einstellungen.Salamander flag is set;
                            // without it the step completes with the success status.
                            if (MiroRo.Misc.AI_Einstellungen.Salamander)
                            {
                                AI_BackofficeLogwareExport.exportiereSonderReduzierungSalamander(m_bAutoModus, 0, m_HISBackOfficeToolSettings.Server_PfadExportKasseDelta, worker, e);
                            }
                            break;
                        }
                    case "/EXPORTKASSE":
                    case "/EXPORTKASSE_S1":
                        {
                            // The _S1 variant runs regardless of the flag; plain /EXPORTKASSE runs
                            // only with it and otherwise does nothing. MANDANTEN= gives a comma
                            // list, null if absent. COMPLETE=1 selects the complete path instead
                            // of the delta path, and strDatum carries that path here.
                            if (m_vstrParameter[0].ToUpper() == "/EXPORTKASSE_S1" || MiroRo.Misc.AI_Einstellungen.Salamander)
                            {
                                bool bComplete = false;
                                string[] vstrMandanten = null;
                                if (m_vstrParameter.Count() > 1)
                                {
                                    for (int i = 1; i < m_vstrParameter.Count(); i++)
                                    {
                                        if (m_vstrParameter[i].ToUpper().StartsWith("MANDANTEN=") && m_vstrParameter[i].Length > 10)
                                        {
                                            vstrMandanten = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1).Split(',');
                                        }
                                        if (m_vstrParameter[i].ToUpper().StartsWith("COMPLETE=") && m_vstrParameter[i].Length > 9)
                                        {
                                            bComplete = (String.Compare(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), "1") == 0);
                                        }
                                    }
                                }

                                if (bComplete)
                                {
                                    strDatum = m_HISBackOfficeToolSettings.Server_PfadExportKasseComplete;
                                } 
                                else
                                {
                                    strDatum = m_HISBackOfficeToolSettings.Server_PfadExportKasseDelta; 
                                }

                                AI_BackofficeLogwareExport.DatenAufbereiten(m_bAutoModus, bComplete, vstrMandanten, strDatum, worker, e);
                            }
                            break;
                        }
                    case "/EXPORTKUNDEN":
                        {
                            // Same parameters and path choice as the cash export, but only when
                            // the flag is set.
                            if (MiroRo.Misc.AI_Einstellungen.Salamander)
                            {
                                bool bComplete = false;
                                string[] vstrMandanten = null;
                                if (m_vstrParameter.Count() > 1)
                                {
                                    for (int i = 1; i < m_vstrParameter.Count(); i++)
                                    {
                                        if (m_vstrParameter[i].ToUpper().StartsWith("MANDANTEN=") && m_vstrParameter[i].Length > 10)
                                        {
                                            vstrMandanten = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1).Split(',');
                                        }
                                        if (m_vstrParameter[i].ToUpper().StartsWith("COMPLETE=") && m_vstrParameter[i].Length > 9)
                                        {
                                            bComplete = (String.Compare(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), "1") == 0);
                                        }
                                    }
                                }

                                if (bComplete)
                                {
                                    strDatum = m_HISBackOfficeToolSettings.Server_PfadExportKasseComplete;
                                }
                                else
                                {
                                    strDatum = m_HISBackOfficeToolSettings.Server_PfadExportKasseDelta;
                                }

                                AI_BackofficeLogwareExport.KundenAufbereiten(m_bAutoModus, bComplete, vstrMandanten, strDatum, worker, e);
                            }
                            break;
                        }
                    case "/EXPORTSAPDI":
                        {
                            // Reads TAGE= as for /AUTOERLWV, but only a positive value moves the
                            // start date. TAGE=7 gives today minus seven days as yyyyMMdd; a
                            // missing, zero, negative or unparsable value keeps the fixed literal.
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTage))
                                    {
                                        break;
                                    }
                                }
                            }

                            strDatum = "20120101";
                            if (iTage > 0)
                            {
                                DateTime dt = DateTime.Now;
                                dt = dt.AddDays(-1 * iTage);
                                strDatum = dt.ToString("yyyyMMdd");
                            }

                            // Stores the export's result code for holeReturnText. This command has
                            // no progress or cancellation.
                            m_iReturn = DIS_Disposition.erzeugeSAPDispoDaten(strDatum, m_HISBackOfficeToolSettings.Server_DateiExportSAPDispo);

                            break;
                        }
                    case "/EXPORTSAPWE":
                        {
                            // Identical to /EXPORTSAPDI except for the export that is called and
                            // its target file setting.
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTage))
                                    {
                                        break;
                                    }
                                }
                            }

                            strDatum = "20120101";
                            if (iTage > 0)
                            {
                                DateTime dt = DateTime.Now;
                                dt = dt.AddDays(-1 * iTage);
                                strDatum = dt.ToString("yyyyMMdd");
                            }

                            m_iReturn = EIN_Wareneingang.erzeugeSAPWEDaten(strDatum, m_HISBackOfficeToolSettings.Server_DateiExportSAPWE);

                            break;
                        }
                    case "/EXTERN":
                        {
                            // The default working directory comes from DBCode.GetSCHUH(). The
                            // else-if chain lets each token set at most one of the three values,
                            // and later tokens override earlier ones.
                            string strWorkingDirectory = TaldeVik.DBCode.GetSCHUH();
                            string strProgName = "";
                            string strParameter = "";

                            // Parameter einlesen
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("WORKDIR=") && m_vstrParameter[i].Length > 8)
                                    {
                                        strWorkingDirectory = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }
                                    else if (m_vstrParameter[i].ToUpper().StartsWith("PROGNAME=") && m_vstrParameter[i].Length > 9)
                                    {
                                        strProgName = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }
                                    else if (m_vstrParameter[i].ToUpper().StartsWith("PARAMETER=") && m_vstrParameter[i].Length > 10)
                                    {
                                        strParameter = m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1);
                                    }
                                }
                            }

                            // Starts the program and blocks the worker thread until it exits. The
                            // command is not cancellable, so the dialog waits for the program. An
                            // exception from Start, for example when no PROGNAME= was given,
                            // reaches RunWorkerCompleted as e.Error.
                            System.Diagnostics.Process pProcess = new System.Diagnostics.Process();
                            pProcess.StartInfo = new System.Diagnostics.ProcessStartInfo(strProgName);
                            pProcess.StartInfo.WorkingDirectory = strWorkingDirectory;
                            pProcess.StartInfo.Arguments = strParameter;

                            pProcess.Start();
                            pProcess.WaitForExit();

                            break;
                        }
                    case "/IMPORTKASSE":
                    case "/IMPORTKASSE_S1":
                        {
                            // The _S1 variant or the flag selects the journal import with its
                            // three server paths and with progress. Otherwise a call without
                            // worker arguments is made, which reports nothing.
                            if (m_vstrParameter[0].ToUpper() == "/IMPORTKASSE_S1" || MiroRo.Misc.AI_Einstellungen.Salamander)
                            {
                                Misc.importiereJournaldateienSalamander(m_bAutoModus, m_HISBackOfficeToolSettings.Server_PfadImportKasse, m_HISBackOfficeToolSettings.Server_PfadImportKasseOK, m_HISBackOfficeToolSettings.Server_PfadImportKasseFehler, worker, e);
                            }
                            else
                            {
                                Misc.importiereKassendatenHISPOS();
                            }
                            break;
                        }
                    case "/IMPORTMDESALA":
                        {
                            // In branch mode the configured branch number and branch paths are
                            // used; otherwise the fixed literal number and the server paths.
                            if (m_HISBackOfficeToolSettings.Filialmodus())
                            {
                                Misc.importiereMDESalamander(m_bAutoModus, m_HISBackOfficeToolSettings.Filiale, m_HISBackOfficeToolSettings.Filiale_PfadImportMDE, m_HISBackOfficeToolSettings.Filiale_PfadImportMDEOK, m_HISBackOfficeToolSettings.Filiale_PfadImportMDEFehler, worker, e);
                            }
                            else
                            {
                                Misc.importiereMDESalamander(m_bAutoModus, "000", m_HISBackOfficeToolSettings.Server_PfadImportMDE, m_HISBackOfficeToolSettings.Server_PfadImportMDEOK, m_HISBackOfficeToolSettings.Server_PfadImportMDEFehler, worker, e);
                            }
                            break;
                        }
                    case "/LOESCHIMPVK":
                        {
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    // Parsed into iTageWert so that a failed TryParse cannot
                                    // overwrite iTage: TAGE=abc leaves -1. An explicit TAGE=-3 is
                                    // accepted, stays negative and therefore falls back as well.
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTageWert))
                                    {
                                        iTage = iTageWert;
                                        break;
                                    }
                                }
                            }
                            // The fallback comes from the INI setting when no TAGE value was
                            // given or none parses.
                            if (iTage < 0)
                            {
                                iTage = m_HISBackOfficeToolSettings.LoeschTageGebuchteVerkaeufe;
                            }

                            Misc.bereinigeVERKFEHL(m_bAutoModus, iTage, worker, e);
                            break;
                        }
                    case "/LOESCHIMPWE":
                        {
                            // Same TAGE= rule as for the sales cleanup, with the goods-receipt
                            // delete days as fallback.
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTageWert))
                                    {
                                        iTage = iTageWert;
                                        break;
                                    }
                                }
                            }
                            if (iTage < 0)
                            {
                                iTage = m_HISBackOfficeToolSettings.LoeschTageGebuchteWareneingaenge;
                            }

                            Misc.bereinigeWEIMPKAS(m_bAutoModus, iTage, worker, e);
                            break;
                        }
                    case "/LOESCHIMPWV":
                        {
                            // Same TAGE= rule again, falling back to the goods-transfer delete
                            // days.
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTageWert))
                                    {
                                        iTage = iTageWert;
                                        break;
                                    }
                                }
                            }
                            if (iTage < 0)
                            {
                                iTage = m_HISBackOfficeToolSettings.LoeschTageGebuchteWarenverschiebungen;
                            }

                            Misc.bereinigeWVIMPKAS(m_bAutoModus, iTage, worker, e);
                            break;
                        }
                    case "/MISCHEK_ALL":
                        {
                            // The timestamp is taken before the calculation, so the stored mark is
                            // this run's start time. A run started at 14:05:00 that ends at 14:20
                            // records the 14:05:00 stamp as yyyyMMddHHmmss. It is written back
                            // only when berechneMischEK returns a positive value.
                            DateTime dt = DateTime.Now;
                            strDatum = dt.ToString("yyyyMMddHHmmss");
                            int iErgebnis = Misc.berechneMischEK(m_bAutoModus, string.Empty, worker, e);
                            if (iErgebnis > 0)
                            {
                                m_HISBackOfficeToolSettings.MischEKDatum = strDatum;
                                m_HISBackOfficeToolSettings.schreibeINI_MischEKDatum();
                            }
                            break;
                        }
                    case "/MISCHEK_UPDATE":
                        {
                            DateTime dt = DateTime.Now;
                            strDatum = dt.ToString("yyyyMMddHHmmss");
                            // Passes the mark of the last successful run, where /MISCHEK_ALL
                            // passes an empty string. The shared settings object and the INI are
                            // then updated the same way.
                            int iErgebnis = Misc.berechneMischEK(m_bAutoModus, m_HISBackOfficeToolSettings.MischEKDatum, worker, e);
                            if (iErgebnis > 0)
                            {
                                m_HISBackOfficeToolSettings.MischEKDatum = strDatum;
                                m_HISBackOfficeToolSettings.schreibeINI_MischEKDatum();
                            }
                            break;
                        }
                    case "/PREISAENDPDF":
                        {
                            Misc.erzeugePreisaenderungPDF(m_bAutoModus, 10, true, false);
                            break;
                        }
                    case "/SQLBLOCKOFF":
                        {
                            // Both block commands share the static stream through ref and leave
                            // their code in m_iReturn for holeReturnText.
                            m_iReturn = Misc.SQLBlockOFF(ref m_fsSQLBlock);
                            break;
                        }
                    case "/SQLBLOCKON":
                        {
                            m_iReturn = Misc.SQLBlockON(ref m_fsSQLBlock);
                            break;
                        }
                    case "/IMPORTVERKTEMPSALA":
                        {
                            Misc.importiereVERKTEMPSalamander(m_bAutoModus, m_HISBackOfficeToolSettings.Server_PfadImportVERKTEMP, m_HISBackOfficeToolSettings.Server_PfadImportVERKTEMP_OK, m_HISBackOfficeToolSettings.Server_PfadImportVERKTEMP_Fehler, worker, e);
                            break;
                        }
                    case "/LOESCHVERKTEMPSALA":
                        {
                            if (m_vstrParameter.Count() > 1)
                            {
                                for (int i = 1; i < m_vstrParameter.Count(); i++)
                                {
                                    if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTageWert))
                                    {
                                        iTage = iTageWert;
                                        break;
                                    }
                                }
                            }
                            // Without a usable non-negative TAGE= value, this command falls back
                            // to a fixed 30 days rather than an INI setting.
                            if (iTage < 0)
                            {
                                iTage = 30;
                            }

                            Misc.bereinigeVERKTEMPSalamander(m_bAutoModus, iTage, worker, e);
                            break;
                        }
                }
            }

            /// <summary>
            /// Inline body, used when WorkerSupportsBackgroundWorker is false, which is only for
            /// /PREISAENDPDF. It runs on the UI thread without worker or event args, so it reports
            /// nothing and cannot be cancelled. iTage starts at 0 and an unparsable TAGE= also
            /// yields 0, so 0 is passed when no valid value is given.
            /// </summary>
            public void run()
            {
                int iTage = 0;

                if (m_vstrParameter[0].ToUpper() == "/PREISAENDPDF")
                {
                    if (m_vstrParameter.Count() > 1)
                    {
                        for (int i = 1; i < m_vstrParameter.Count(); i++)
                        {
                            if (m_vstrParameter[i].ToUpper().StartsWith("TAGE=") && m_vstrParameter[i].Length > 5 && Int32.TryParse(m_vstrParameter[i].Substring(m_vstrParameter[i].IndexOf("=") + 1), out iTage))
                            {
                                break;
                            }
                        }
                    }

                    Misc.erzeugePreisaenderungPDF(m_bAutoModus, iTage, true, false);
                }
            }

            /// <summary>
            /// Lists the 21 commands whose operations receive the worker and may report through it.
            /// The two SAP exports, /EXTERN and the block commands run in the worker without
            /// progress, and unknown commands return false.
            /// </summary>
            public bool WorkerReportsProgress()
            {
                return m_vstrParameter[0].ToUpper() == "/AUTOERLWV"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEVK"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEVKFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWE"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWEFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWV"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWVFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTFIXNACHLASS"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKASSE"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKASSE_S1"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKUNDEN"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTKASSE"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTKASSE_S1"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTMDESALA"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPVK"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPWE"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPWV"
                    || m_vstrParameter[0].ToUpper() == "/MISCHEK_ALL"
                    || m_vstrParameter[0].ToUpper() == "/MISCHEK_UPDATE"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTVERKTEMPSALA"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHVERKTEMPSALA";
            }
            
            /// <summary>
            /// Same 21 commands as WorkerReportsProgress. The form uses this to set
            /// WorkerSupportsCancellation and to show the cancel buttons, so an operation that
            /// honours cancellation must appear here.
            /// </summary>
            public bool WorkerSupportsCancellation()
            {
                return m_vstrParameter[0].ToUpper() == "/AUTOERLWV"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEVK"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEVKFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWE"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWEFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWV"
                    || m_vstrParameter[0].ToUpper() == "/BUCHEWVFEHLER"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTFIXNACHLASS"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKASSE"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKASSE_S1"
                    || m_vstrParameter[0].ToUpper() == "/EXPORTKUNDEN"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTKASSE"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTKASSE_S1"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTMDESALA"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPVK"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPWE"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHIMPWV"
                    || m_vstrParameter[0].ToUpper() == "/MISCHEK_ALL"
                    || m_vstrParameter[0].ToUpper() == "/MISCHEK_UPDATE"
                    || m_vstrParameter[0].ToUpper() == "/IMPORTVERKTEMPSALA"
                    || m_vstrParameter[0].ToUpper() == "/LOESCHVERKTEMPSALA";
            }
            
            /// <summary>
            /// Every command except /PREISAENDPDF goes through RunWorkerAsync, unknown commands
            /// included.
            /// </summary>
            public bool WorkerSupportsBackgroundWorker()
            {
                return m_vstrParameter[0].ToUpper() != "/PREISAENDPDF";
            }
            
            /// <summary>
            /// Label text for the current entry, shown in lblVorgang at the start. Unknown commands
            /// get an empty label. For the cash import, the text follows the same variant and flag
            /// test that run uses.
            /// </summary>
            public string holeVorgangText()
            {
                string strVorgang = "";

                switch (m_vstrParameter[0].ToUpper())
                {
                    case "/AUTOERLWV":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 30);
                            break;
                        }
                    case "/BUCHEVK":
                    case "/BUCHEVKFEHLER":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 3);
                            break;
                        }
                    case "/BUCHEWE":
                    case "/BUCHEWEFEHLER":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 20);
                            break;
                        }
                    case "/BUCHEWV":
                    case "/BUCHEWVFEHLER":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 24);
                            break;
                        }
                    case "/EXPORTFIXNACHLASS":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 34);
                            break;
                        }
                    case "/EXPORTKASSE":
                    case "/EXPORTKASSE_S1":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 35);
                            break;
                        }
                    case "/EXPORTKUNDEN":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 41);
                            break;
                        }
                    case "/EXPORTSAPDI":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 32);
                            break;
                        }
                    case "/EXPORTSAPWE":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 33);
                            break;
                        }
                    case "/EXTERN":
                        {
                            strVorgang = "Auführung eines externen Programms";
                            break;
                        }
                    case "/IMPORTKASSE":
                    case "/IMPORTKASSE_S1":
                        {
                            if (m_vstrParameter[0].ToUpper() == "/IMPORTKASSE_S1" || MiroRo.Misc.AI_Einstellungen.Salamander)
                            {
                                strVorgang = DBCode.DBGetText(117, 6, 10);
                            }
                            else
                            {
                                strVorgang = DBCode.DBGetText(117, 6, 31);
                            }
                            break;
                        }
                    case "/IMPORTMDESALA":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 11);
                            break;
                        }
                    case "/LOESCHIMPVK":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 2);
                            break;
                        }
                    case "/LOESCHIMPWE":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 19);
                            break;
                        }
                    case "/LOESCHIMPWV":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 23);
                            break;
                        }
                    case "/MISCHEK_ALL":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 39);
                            break;
                        }
                    case "/MISCHEK_UPDATE":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 40);
                            break;
                        }
                    case "/PREISAENDPDF":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 36);
                            break;
                        }
                    case "/SQLBLOCKOFF":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 38);
                            break;
                        }
                    case "/SQLBLOCKON":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 37);
                            break;
                        }
                    case "/IMPORTVERKTEMPSALA":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 42);
                            break;
                        }
                    case "/LOESCHVERKTEMPSALA":
                        {
                            strVorgang = DBCode.DBGetText(117, 6, 44);
                            break;
                        }
                }

                return strVorgang;
            }

            /// <summary>
            /// Maps m_iReturn to a status suffix after the step, but only for the two SAP exports
            /// and the two block commands. Every other command yields an empty string, which
            /// RunCompleted treats as no suffix.
            /// </summary>
            public string holeReturnText()
            {
                string strReturn = string.Empty;

                switch (m_vstrParameter[0].ToUpper())
                {
                    case "/EXPORTSAPDI":
                        {
                            // Codes 1, 0, -1, -2 and -3 each have their own text. Any other code,
                            // such as -7, uses a text with the code inserted.
                            switch (m_iReturn)
                            {
                                case 1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 93);
                                        break;
                                    }
                                case 0:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 89);
                                        break;
                                    }
                                case -1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 90);
                                        break;
                                    }
                                case -2:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 91);
                                        break;
                                    }
                                case -3:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 92);
                                        break;
                                    }
                                default:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 103, m_iReturn);
                                        break;
                                    }
                            }

                            break;
                        }
                    case "/EXPORTSAPWE":
                        {
                            switch (m_iReturn)
                            {
                                case 1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 93);
                                        break;
                                    }
                                case 0:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 89);
                                        break;
                                    }
                                case -1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 90);
                                        break;
                                    }
                                case -2:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 91);
                                        break;
                                    }
                                case -3:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 92);
                                        break;
                                    }
                                default:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 103, m_iReturn);
                                        break;
                                    }
                            }

                            break;
                        }
                    case "/SQLBLOCKOFF":
                        {
                            switch (m_iReturn)
                            {
                                // A 0 from the block commands gives no suffix.
                                case 0:
                                    {
                                        strReturn = "";
                                        break;
                                    }
                                case -1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 100);
                                        break;
                                    }
                                case -2:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 101);
                                        break;
                                    }
                                case -3:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 102);
                                        break;
                                    }
                                default:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 103, m_iReturn);
                                        break;
                                    }
                            }

                            break;
                        }
                    case "/SQLBLOCKON":
                        {
                            // Unlike /SQLBLOCKOFF there is no default case, so any code outside 0
                            // to -3 also yields no suffix.
                            switch (m_iReturn)
                            {
                                case 0:
                                    {
                                        strReturn = "";
                                        break;
                                    }
                                case -1:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 97);
                                        break;
                                    }
                                case -2:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 98);
                                        break;
                                    }
                                case -3:
                                    {
                                        strReturn = DBCode.DBGetText(117, 2, 99);
                                        break;
                                    }
                            }

                            break;
                        }

                }

                return strReturn;
            }

            /// <summary>
            /// Splits an entry line into tokens at spaces outside quotes. Each quote character
            /// toggles its mode and is itself turned into a break, and spaces outside quotes become
            /// breaks; the text is then split on those breaks, dropping empty pieces.
            /// "PROGNAME=C:\A B\x.exe" in quotes stays one token, while PARAMETER="a b" becomes the
            /// two tokens PARAMETER= and a b.
            /// </summary>
            private string[] SplitArguments(string commandLine)
            {
                // Works on a char copy so characters can be replaced in place. '\n' serves as the
                // break marker; lines read from the file cannot contain one, because Load split on
                // it.
                char[] parmChars = commandLine.ToCharArray();
                bool inSingleQuote = false;
                bool inDoubleQuote = false;
                for (int index = 0; index < parmChars.Length; index++)
                {
                    // A double quote toggles only outside single quotes, and a single quote only
                    // outside double quotes. Once replaced, the character is no longer a quote, so
                    // the later checks in this iteration do not see it.
                    if (parmChars[index] == '"' && !inSingleQuote)
                    {
                        inDoubleQuote = !inDoubleQuote;
                        parmChars[index] = '\n';
                    }
                    if (parmChars[index] == '\'' && !inDoubleQuote)
                    {
                        inSingleQuote = !inSingleQuote;
                        parmChars[index] = '\n';
                    }
                    // Only the space character separates tokens; tabs and other whitespace stay
                    // inside a token.
                    if (!inSingleQuote && !inDoubleQuote && parmChars[index] == ' ')
                    {
                        parmChars[index] = '\n';
                    }
                }
                // Empty pieces from adjacent breaks, such as a space next to a quote, are removed,
                // so an empty quoted value "" disappears entirely.
                return (new string(parmChars)).Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            }

        }

    }
}
