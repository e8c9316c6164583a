/*
 * Lists property definitions from the DEFPROPS file in a read-only grid and lets the user create,
 * edit and delete them or copy in a standard set. On Load, captions are translated and fillGrid
 * reads DEFPROPS record by record into the grid's data source through setRowData(DBDatei, ...).
 * New and edit open frmCustProps_DefProp modally and, on OK, refresh a single row through
 * updateRowData, which seeks the record by ID. Delete counts references in dependent files, lets
 * frmCustProps_DefPropsLoeschen choose which files to purge, runs deleteDefProps, then rebuilds
 * the grid. The three mode integers passed to the constructor decide which toolbar buttons are
 * visible.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using TaldeVik;
using HISForm.Tools;
using MiroRo;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;
using _MM = HisGui.Properties.Resources;


namespace HisGui.WelneVel
{
    public partial class UC_CustProps_DefProps : UserControl
    {
        /// <summary>
        /// Mode for creating entries; a value above zero shows the "Neu" button.
        /// </summary>
        private int m_iModusNeu;
        /// <summary>
        /// Mode for editing; a value above zero shows "Bearbeiten", and this value is also handed
        /// to frmCustProps_DefProp for both new and edited entries.
        /// </summary>
        private int m_iModusBearbeiten;
        /// <summary>
        /// Mode for deleting; a value above zero shows "Löschen" and switches the grid to multi-row
        /// selection.
        /// </summary>
        private int m_iModusLoeschen;

        /// <summary>
        /// The modes are only stored here and are read in the Load handler, so they must be set
        /// before the control is first shown.
        /// </summary>
        public UC_CustProps_DefProps(int iModusNeu, int iModusBearbeiten, int iModusLoeschen)
        {
            // Builds the grid, its 19-column data source and the toolbar before the mode fields
            // are assigned.
            InitializeComponent();
            
            m_iModusNeu = iModusNeu;
            m_iModusBearbeiten = iModusBearbeiten;
            m_iModusLoeschen = iModusLoeschen;
        }

        private void UC_CustProps_DefProps_Load(object sender, EventArgs e)
        {
            // Captions are set first so the headers carry translated text before fillGrid
            // auto-sizes the columns to their content.
            translateNonAIControls();
            fillGrid();


            // Only values greater than zero count as enabled: 0 or any negative mode hides the
            // button.
            tsbNeu.Visible = (m_iModusNeu > 0);
            tsbBearbeiten.Visible = (m_iModusBearbeiten > 0);
            tsbLoeschen.Visible = (m_iModusLoeschen > 0);
            // The designer allows a single selected row; extended selection is turned on only when
            // deletion is possible, because tsbLoeschen_Click works on every selected row.
            if (m_iModusLoeschen > 0)
            {
                // With extended selection more than one row can be selected, and
                // tsbBearbeiten_Click then refuses to edit because it requires exactly one
                // selected row.
                ugDefProps.DisplayLayout.Override.SelectTypeRow = SelectType.Extended;
                
            }
            // The standard-set button is hidden after Load whatever the modes are, so
            // tsbStandardSet_Click runs only if other code makes the button visible again.
            tsbStandardSet.Visible = false;
        }

        /// <summary>
        /// Replaces the toolbar texts and column headers with strings from DBCode.DBGetText, keyed
        /// by three numbers. HATTRI2CUST and TRANSLATE are left out because those columns are
        /// hidden in the designer.
        /// </summary>
        private void translateNonAIControls()
        {
            // The designer texts such as "Neu|2, 66, 33" carry the same three numbers used here,
            // which is how each button is matched to its text entry.
            tsbNeu.Text = TaldeVik.DBCode.DBGetText(2, 66, 33);
            tsbBearbeiten.Text = TaldeVik.DBCode.DBGetText(2, 66, 34);
            tsbLoeschen.Text = TaldeVik.DBCode.DBGetText(2, 66, 35);

            // Columns are looked up by key in band 0, so every key must match a column name
            // declared in the designer, or the lookup fails at run time.
            ugDefProps.DisplayLayout.Bands[0].Columns["ID"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 1);
            ugDefProps.DisplayLayout.Bands[0].Columns["KURZNAME"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 2);
            ugDefProps.DisplayLayout.Bands[0].Columns["NAME"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 3);
            ugDefProps.DisplayLayout.Bands[0].Columns["DATATYPE"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 4);
            ugDefProps.DisplayLayout.Bands[0].Columns["LAENGE"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 5);
            ugDefProps.DisplayLayout.Bands[0].Columns["DEZ"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 16);
            ugDefProps.DisplayLayout.Bands[0].Columns["MITLISTE"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 17);
            ugDefProps.DisplayLayout.Bands[0].Columns["COLL_ID"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 18);
            ugDefProps.DisplayLayout.Bands[0].Columns["ISTPFLICHT"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 19);
            ugDefProps.DisplayLayout.Bands[0].Columns["SHOPEXPORT"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 20);
            ugDefProps.DisplayLayout.Bands[0].Columns["MASKE"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 11);
            ugDefProps.DisplayLayout.Bands[0].Columns["POS"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 12);
            ugDefProps.DisplayLayout.Bands[0].Columns["SHOWVAL2"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 22);
            ugDefProps.DisplayLayout.Bands[0].Columns["LISTENAUSW"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 23);
            ugDefProps.DisplayLayout.Bands[0].Columns["ANZEIGKASS"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 24);
            ugDefProps.DisplayLayout.Bands[0].Columns["HATTRI2CUST_Info"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 25);
            ugDefProps.DisplayLayout.Bands[0].Columns["DEFPR2WG"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 26);

        }

        /// <summary>
        /// Appends every qualifying DEFPROPS record to udsDefProps and does not clear existing rows
        /// first; callers that reload must call udsDefProps.Rows.Clear() beforehand, as
        /// tsbLoeschen_Click does.
        /// </summary>
        private void fillGrid()
        {

            // Binding notifications stay suspended while rows are added, so the grid does not
            // redraw once per row; the matching resume comes after both file loops.
            udsDefProps.SuspendBindingNotifications();

            //Orchestratoreigenschaften ermitteln
            List<string> lIDsOrchestrator = new List<string>();
            // Only when this setting is true are IDs referenced by OR_CUSTP collected; otherwise
            // the exclusion list stays empty and no DEFPROPS record is hidden for that reason.
            if (MiroRo.Misc.AI_Einstellungen.dorraTor)
            {
                // The using block disposes the file handle even if reading throws; close() is
                // additionally called when the handle is valid.
                using (DBDatei orchprops = new DBDatei("OR_CUSTP"))
                {
                    // The file is only read when it opened validly and the select of the OR_CUSTP
                    // tag succeeds; otherwise the exclusion list stays empty.
                    if (orchprops.isValid() && orchprops.select("OR_CUSTP") == DBCode.__r4success)
                    {

                        // Starts at the first record and walks to eof with HISSkip, the scan
                        // pattern used by every file loop in this control.
                        orchprops.HISTop();
                        while (!orchprops.eof())
                        {
                            // Each OR_CUSTP record can contribute two IDs, one from CST_IARTNR and
                            // one from CST_ARTNR. Empty values are skipped, and Contains keeps the
                            // list free of duplicates.
                            string strRef = orchprops.GetTrim("CST_IARTNR");
                            if ((strRef != string.Empty) && !lIDsOrchestrator.Contains(strRef))
                            {
                                lIDsOrchestrator.Add(strRef);
                            }
                            strRef = orchprops.GetTrim("CST_ARTNR");
                            if ((strRef != string.Empty) && !lIDsOrchestrator.Contains(strRef))
                            {
                                lIDsOrchestrator.Add(strRef);
                            }

                            orchprops.HISSkip();
                        }

                    }
                    if (orchprops.isValid())
                    {
                        orchprops.close();
                    }
                }
            }

            // Reads every DEFPROPS record in the order of the DEFPROPS tag and turns each accepted
            // one into a grid row.
            using (DBDatei DEFPROPS = new DBDatei("DEFPROPS"))
            {
                if (DEFPROPS.isValid() && DEFPROPS.select("DEFPROPS") == DBCode.__r4success)
                {
                    DEFPROPS.HISTop();

                    while (!DEFPROPS.eof())
                    {
                        // A record is shown only when its ID, parsed as an integer, is below 8000
                        // and is not in the orchestrator list. For example, "0042" is shown unless
                        // OR_CUSTP references "0042", while "8000" is never shown. The list check
                        // uses the untrimmed GetStr value, so it matches only when OR_CUSTP holds
                        // the same text after trimming.
                        if ((Convert.ToInt32(DEFPROPS.GetStr("ID")) < 8000) && !lIDsOrchestrator.Contains(DEFPROPS.GetStr("ID")))
                        {
                            // Rows.Add creates a row filled with the designer defaults ("" for
                            // text, false for flags, 0 for lengths), and setRowData then
                            // overwrites every column from the current record.
                            UltraDataRow row = udsDefProps.Rows.Add();
                            setRowData(DEFPROPS, ref row);
                        }

                        DEFPROPS.HISSkip();
                    }
                }
                if (DEFPROPS.isValid())
                {
                    DEFPROPS.close();
                }
            }
            // Resuming notifications before the resize lets the grid see all new rows, so
            // PerformAutoResize measures real content.
            udsDefProps.ResumeBindingNotifications();
            foreach (UltraGridBand band in ugDefProps.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn col in band.Columns)
                {
                    // Each column is sized to fit its visible rows, and the true argument includes
                    // the header text, so the translated captions are not cut off.
                    col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                }
            }
        }

        /// <summary>
        /// Opens the editor with an empty ID for a new entry. Only after OK does it ask the dialog
        /// for the resulting ID and add or refresh that single row.
        /// </summary>
        private void tsbNeu_Click(object sender, EventArgs e)
        {
            frmCustProps_DefProp frmCustProps_DefProp = new frmCustProps_DefProp("", m_iModusBearbeiten);
            if (frmCustProps_DefProp.ShowDialog() == DialogResult.OK)
            {
                // false means insert or refresh; updateRowData adds a row because the new ID is
                // not yet in the grid.
                updateRowData(frmCustProps_DefProp.getID(), false);
            }
        }

        private void tsbBearbeiten_Click(object sender, EventArgs e)
        {
            // Editing needs exactly one selected row and an active row. The ID is taken from the
            // active row, which is assumed to be the selected one.
            if ((ugDefProps.Selected.Rows.Count == 1) && (this.ugDefProps.ActiveRow != null))
            {
                string strID = this.ugDefProps.ActiveRow.Cells["ID"].Value.ToString();
                bearbeiteDefProp(strID);
            }
            else
            {
                // Shown both when nothing is selected and when several rows are selected under
                // extended selection.
                MessageBox.Show("Bitte wählen Sie eine Zeile zur Bearbeitung aus!");
            }
        }

        /// <summary>
        /// A double-click on any cell edits that cell's row, without the selection checks that the
        /// toolbar button applies.
        /// </summary>
        private void ugDefProps_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
        {
            string strID = e.Cell.Row.Cells["ID"].Value.ToString();
            bearbeiteDefProp(strID);
        }

        /// <summary>
        /// Shared by the edit button and the double-click. After OK, the row for the ID the dialog
        /// reports is re-read from DEFPROPS.
        /// </summary>
        private void bearbeiteDefProp(string strID)
        {
            int iID = Convert.ToInt32(strID);
            frmCustProps_DefProp frmCustProps_DefProp = new frmCustProps_DefProp(strID, m_iModusBearbeiten);
            if (frmCustProps_DefProp.ShowDialog() == DialogResult.OK)
            {
                // The dialog's ID is used rather than strID; if it returns an ID not yet in the
                // grid, updateRowData adds a new row for it.
                updateRowData(frmCustProps_DefProp.getID(), false);
            }
        }

        /// <summary>
        /// Deletes the selected definitions in three phases: gather target files from the selected
        /// rows, count how many records in each file reference the selected IDs, then let the user
        /// confirm which files to purge before deleteDefProps runs.
        /// </summary>
        private void tsbLoeschen_Click(object sender, EventArgs e)
        {
            if (ugDefProps.Selected.Rows.Count < 1)
            {
                MessageBox.Show("Wählen Sie mindestens eine Zeile aus!");
            }
            else
            {

                // Becomes true if any selected row has the DEFPR2WG flag, which decides whether
                // the DEFPR2WG file is counted at all.
                bool bDefPr2WG = false;

                // Maps each selected ID to its display name; the SortedList key removes duplicates
                // and gives the dialog a stable order.
                SortedList<string, string> listIDs = new SortedList<string, string>();
                // Maps each value-file name to the number of records in it that reference a
                // selected ID; counts start at 0 and are filled in later.
                SortedList<string, int> listDateienAnzahl = new SortedList<string, int>();
                // Maps each HATTRI2CUST file name to its reference count, filled in the same way
                // as listDateienAnzahl.
                SortedList<string, int> listDateienHATTRI2CUST = new SortedList<string, int>();
                // Maps each HATTRI2CUST file name to the readable label that setRowData stored in
                // HATTRI2CUST_Info, for display in the confirmation dialog.
                SortedList<string, string> listHATTRI2CUSTInfo = new SortedList<string, string>();

                //Welche Listen sollen bearbeitet werden? Welche IDs beinhalten sie?
                foreach (UltraGridRow row in ugDefProps.Selected.Rows)
                {
                    string strID = row.Cells["ID"].Value.ToString();

                    int ID=Convert.ToInt32(strID);
                    if (!listIDs.ContainsKey(strID))
                    {
                        listIDs.Add(strID, row.Cells["NAME"].Value.ToString());
                    }

                    string strFeldDateiCustomer;
                    // Picks the file that holds the values for this definition. Definitions with a
                    // list use ART_CUST; others use "ARTCUST" plus the DATATYPE text, so DATATYPE
                    // "C" gives ARTCUSTC.
                    if ((bool)row.Cells["MITLISTE"].Value) 
                    {
                        strFeldDateiCustomer = "ART_CUST";
                        if (!listDateienAnzahl.ContainsKey(strFeldDateiCustomer))
                        {
                            listDateienAnzahl.Add(strFeldDateiCustomer, 0);
                        }
                    }
                    else
                    {
                        strFeldDateiCustomer = "ARTCUST" + row.Cells["DATATYPE"].Value.ToString();
                        if (!listDateienAnzahl.ContainsKey(strFeldDateiCustomer))
                        {
                            listDateienAnzahl.Add(strFeldDateiCustomer, 0);
                        }
                    }
                    if ((bool)row.Cells["DEFPR2WG"].Value)
                    {
                        bDefPr2WG = true;
                    }
                    // HATTRI2CUST is empty unless setRowData found one of the *2CUST flags set, so
                    // only such rows add a file to count.
                    if (row.Cells["HATTRI2CUST"].Value.ToString() != string.Empty) 
                    {
                        if (!listDateienHATTRI2CUST.ContainsKey(row.Cells["HATTRI2CUST"].Value.ToString()))
                        {
                            listDateienHATTRI2CUST.Add(row.Cells["HATTRI2CUST"].Value.ToString(),0);
                        }
                        if (!listHATTRI2CUSTInfo.ContainsKey(row.Cells["HATTRI2CUST"].Value.ToString())) 
                        {
                            listHATTRI2CUSTInfo.Add(row.Cells["HATTRI2CUST"].Value.ToString(), row.Cells["HATTRI2CUST_Info"].Value.ToString());
                        }
                    }

                }

                // A progress window without Escape stays open for all the counting loops below and
                // is closed before the confirmation dialog opens.
                AI_WaitForm fLoading = new AI_WaitForm();
                fLoading.Text = "CustProp / DefProps löschen";
                fLoading.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                fLoading.NoEscape = true;
                fLoading.Show();


                // Referenzen auf die Listen bilden
                int iAnzahlArtCust = 0;
                // The keys are copied into a new list because the loop writes counts back into
                // listDateienAnzahl, and changing a SortedList while enumerating its Keys would
                // break the enumeration.
                foreach (string strFeldDateiCustomer in new List<string>(listDateienAnzahl.Keys))
                {
                    int iZaehler = 0;
                    using (TaldeVik.DBDatei dateiCustomer = new DBDatei(strFeldDateiCustomer)) 
                    {
                        // If a file cannot be opened or selected, its count stays 0, but it still
                        // appears in the dialog and can still be chosen for deletion.
                        if (dateiCustomer.isValid() && dateiCustomer.select() == DBCode.__r4success) 
                        {
                            // Anzeige MDI-Leiste / Fortschrittsbalken
                            int waitStep = 1;
                            int wait = 0;
                            int elCount = dateiCustomer.recCount();
                            // globaleFunktionen supplies a step size derived from the record count
                            // so the progress bar is not updated for every record.
                            waitStep = globaleFunktionen.getWaitStep(elCount);
                            fLoading.MeldText = "Zähle Referenzen in Datei: " + strFeldDateiCustomer;
                            // Max(elCount, 1) keeps the range non-empty when the file has no
                            // records, so the maximum never equals the minimum of 0.
                            fLoading.setRange(0, System.Math.Max(elCount, 1), waitStep);
                            fLoading.Value = fLoading.Minimum;


                            dateiCustomer.HISTop();
                            while (!dateiCustomer.eof())
                            {
                                globaleFunktionen.WaitStepIt(ref fLoading, waitStep, ref wait);
                                // Counts records whose ID field matches a selected ID. Several
                                // records per ID are each counted, so the total can exceed the
                                // number of selected rows.
                                if (listIDs.ContainsKey(dateiCustomer.GetStr("ID")))
                                {
                                    iZaehler++;
                                }
                                dateiCustomer.HISSkip();
                            }

                        }
                        dateiCustomer.close();
                    }
                    // Writing through the indexer replaces the placeholder 0 with the real count;
                    // the running total goes to the dialog alongside the per-file numbers.
                    listDateienAnzahl[strFeldDateiCustomer] = iZaehler;
                    iAnzahlArtCust += iZaehler;
                }
                int iAnzahlHATTRI2CUST = 0;
                // Same counting pattern for the HATTRI2CUST files, again iterating over a copy of
                // the keys so the counts can be written back.
                foreach (string strFeldDateiHATTRI2CUST in new List<string>(listDateienHATTRI2CUST.Keys))
                {
                    int iZaehler = 0;
                    using (TaldeVik.DBDatei dateiHATTRI2CUST = new DBDatei(strFeldDateiHATTRI2CUST))
                    {
                        if (dateiHATTRI2CUST.isValid() && dateiHATTRI2CUST.select() == DBCode.__r4success)
                        {
                            // Anzeige MDI-Leiste / Fortschrittsbalken
                            int waitStep = 1;
                            int wait = 0;
                            int elCount = dateiHATTRI2CUST.recCount();
                            waitStep = globaleFunktionen.getWaitStep(elCount);
                            fLoading.MeldText = "Zähle Referenzen in Datei: " + strFeldDateiHATTRI2CUST;
                            fLoading.setRange(0, System.Math.Max(elCount, 1), waitStep);
                            fLoading.Value = fLoading.Minimum;


                            dateiHATTRI2CUST.HISTop();
                            while (!dateiHATTRI2CUST.eof())
                            {
                                globaleFunktionen.WaitStepIt(ref fLoading, waitStep, ref wait);
                                if (listIDs.ContainsKey(dateiHATTRI2CUST.GetStr("ID")))
                                {
                                    iZaehler++;
                                }
                                dateiHATTRI2CUST.HISSkip();

                            }

                        }
                        dateiHATTRI2CUST.close();
                    }

                    listDateienHATTRI2CUST[strFeldDateiHATTRI2CUST] = iZaehler;
                    iAnzahlHATTRI2CUST += iZaehler;
                }
                int iAnzahlDefPr2Wg = 0;
                // DEFPR2WG is opened only if at least one selected row had that flag; otherwise
                // both the flag and the count passed to the dialog stay false and 0.
                if (bDefPr2WG) 
                {
                    using (TaldeVik.DBDatei dateiDefPr2WG = new DBDatei("DEFPR2WG"))
                    {
                        if (dateiDefPr2WG.isValid() && dateiDefPr2WG.select() == DBCode.__r4success)
                        {
                            // Anzeige MDI-Leiste / Fortschrittsbalken
                            int waitStep = 1;
                            int wait = 0;
                            int elCount = dateiDefPr2WG.recCount();
                            waitStep = globaleFunktionen.getWaitStep(elCount);
                            fLoading.MeldText = "Zähle Referenzen in Datei: DEFPR2WG";
                            fLoading.setRange(0, System.Math.Max(elCount, 1), waitStep);
                            fLoading.Value = fLoading.Minimum;


                            dateiDefPr2WG.HISTop();
                            while (!dateiDefPr2WG.eof())
                            {
                                globaleFunktionen.WaitStepIt(ref fLoading, waitStep, ref wait);
                                if (listIDs.ContainsKey(dateiDefPr2WG.GetStr("ID")))
                                {
                                    iAnzahlDefPr2Wg++;
                                }
                                dateiDefPr2WG.HISSkip();

                            }

                        }
                        dateiDefPr2WG.close();
                    }
                }
                fLoading.Close();
                fLoading.Dispose();
                // The dialog gets the IDs, the per-file counts and totals, and the DEFPR2WG data.
                // Its four get* properties then report which groups of files the user chose to
                // purge.
                frmCustProps_DefPropsLoeschen delDlg = new frmCustProps_DefPropsLoeschen(
                    listIDs, 
                    listDateienAnzahl, iAnzahlArtCust, 
                    listDateienHATTRI2CUST, 
                    listHATTRI2CUSTInfo,
                    iAnzahlHATTRI2CUST, 
                    bDefPr2WG, 
                    iAnzahlDefPr2Wg);
                if (delDlg.ShowDialog() == DialogResult.OK)
                {
                    // Collects file name → name of the ID field. Every entry uses "ID", so
                    // deleteDefProps compares each chosen file's ID field against the selected
                    // IDs.
                    SortedList<string,string> slistDateienFeld = new SortedList<string,string>();
                    if (delDlg.getARTCUST) 
                    {
                        foreach (string strDateiName in listDateienAnzahl.Keys)
                        {
                            slistDateienFeld.Add(strDateiName,"ID");
                        }
                    }
                    if (delDlg.getHATTRI2CUST)
                    {
                        foreach (string strDateiName in listDateienHATTRI2CUST.Keys)
                        {
                            slistDateienFeld.Add(strDateiName, "ID");
                        }
                    }
                    // DEFPROPS itself is purged only if the user ticks it, so definitions can stay
                    // while only their values are removed.
                    if (delDlg.getDEFPROPS)
                    {
                        slistDateienFeld.Add("DEFPROPS", "ID");
                    }
                    if (delDlg.getDEFPR2WG)
                    {
                        slistDateienFeld.Add("DEFPR2WG", "ID");
                    }
                    // Only the IDs are passed on; the names in listIDs were needed just for the
                    // dialog.
                    List<string> lIDs = new List<string>(listIDs.Keys);
                    deleteDefProps(lIDs, slistDateienFeld);


                    // Alle Zeilen löschen
                    udsDefProps.Rows.Clear();
                    // The grid is rebuilt from the files instead of removing rows one by one, so
                    // it reflects exactly what deletion left behind; the Clear above is required
                    // because fillGrid only appends.
                    fillGrid();

                }

            }
        }

        /// <summary>
        /// For each file in slistDateienFeld, scans all records and deletes those whose named field
        /// matches one of listIDs exactly as GetStr returns it. Files that fail to open or select
        /// are skipped without notice.
        /// </summary>
        private void deleteDefProps(List<string> listIDs, SortedList<string, string> slistDateienFeld)
        {
            string strDateiName;
            string strFeldID;

            //Fortschrittsbalken festlegen
            AI_WaitForm dlgFortschritt = new AI_WaitForm();
            dlgFortschritt.Text = "CustProp / DefProps löschen";
            dlgFortschritt.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            dlgFortschritt.NoEscape = true;
            dlgFortschritt.Show();

            // Satzinhalt in Dateien löschen
            foreach (KeyValuePair<string,string> kvp in slistDateienFeld)
            {
                strDateiName = kvp.Key;
                strFeldID = kvp.Value;

                using (DBDatei dbDatei = new DBDatei(strDateiName))
                {
                    if (dbDatei.isValid() && dbDatei.select() == DBCode.__r4success)
                    {
                        // Anzeige MDI-Leiste / Fortschrittsbalken
                        int waitStep = 1;
                        int wait = 0;
                        int elCount = dbDatei.recCount();
                        waitStep = globaleFunktionen.getWaitStep(elCount);
                        dlgFortschritt.MeldText = "Lösche Datensätze in Datei: " + strDateiName;
                        dlgFortschritt.setRange(0, System.Math.Max(elCount, 1), waitStep);
                        dlgFortschritt.Value = dlgFortschritt.Minimum;


                        dbDatei.HISTop();

                        while (!dbDatei.eof())
                        {
                            globaleFunktionen.WaitStepIt(ref dlgFortschritt, waitStep, ref wait);
                            // A record is deleted only after HISLock succeeds; a record that
                            // cannot be locked is left in place and the scan moves on.
                            if (listIDs.Contains(dbDatei.GetStr(strFeldID)) && dbDatei.HISLock())
                            {
                                // The skip after deletion follows the same top-to-eof pattern as
                                // the counting loops, so a file is walked exactly once per call.
                                dbDatei.LoeschSatz();
                                dbDatei.unlock();
                            }
                            dbDatei.HISSkip();
                        }

                    }
                    dbDatei.close();
                }

            }


            //Fortschrittsbalken schließen
            dlgFortschritt.Close();
            dlgFortschritt.Dispose();

        }

        /// <summary>
        /// Finds the grid row whose ID text equals strID by a linear scan. With bDelete it removes
        /// that row if present; otherwise it reuses the row or appends one holding only the ID, and
        /// then fills it from DEFPROPS.
        /// </summary>
        private void updateRowData(string strID, bool bDelete)
        {
            int iIndex = -1;
            foreach (UltraDataRow row in udsDefProps.Rows)
            {
                if (row["ID"].ToString() == strID)
                {
                    // The index is taken from the first match, and the break stops the scan; if
                    // IDs were duplicated in the grid, later duplicates would not be touched.
                    iIndex = row.Index;
                    break;
                }
            }

            if (bDelete)
            {
                if (iIndex >= 0)
                {
                    udsDefProps.Rows.RemoveAt(iIndex);
                }
            }
            else
            {
                UltraDataRow row = null;
                if (iIndex == -1)
                {
                    // The ID is written before setRowData because that overload seeks DEFPROPS by
                    // row["ID"].
                    row = udsDefProps.Rows.Add();
                    row["ID"] = strID;
                }
                else
                {
                    row = udsDefProps.Rows[iIndex];
                }

                // If the seek in setRowData fails, a newly added row keeps only its ID and the
                // designer defaults.
                setRowData(ref row);
            }
        }

        /// <summary>
        /// Opens DEFPROPS, seeks the record whose key matches the row's ID and copies it into the
        /// row with the overload below. If the file or the seek fails, the row is left as it was.
        /// </summary>
        private void setRowData(ref UltraDataRow row)
        {
            using (DBDatei DEFPROPS = new DBDatei("DEFPROPS"))
            {
                if (DEFPROPS.isValid() && DEFPROPS.select("DEFPROPS") == DBCode.__r4success)
                {
                    if (DEFPROPS.HISSeek(row["ID"].ToString()) == DBCode.__r4success)
                    {
                        setRowData(DEFPROPS, ref row);
                    }

                }
                if (DEFPROPS.isValid())
                {
                    DEFPROPS.close();
                }
            }
        }

        /// <summary>
        /// Copies the current record of an already positioned DEFPROPS handle into the row; the
        /// caller decides which record that is, either during the sequential fillGrid scan or after
        /// a seek.
        /// </summary>
        private void setRowData(DBDatei DEFPROPS, ref UltraDataRow row)
        {
            row["ID"] = DEFPROPS.GetStr("ID");
            row["KURZNAME"] = DEFPROPS.GetTrim("KURZNAME");
            row["NAME"] = DEFPROPS.GetTrim("NAME");
            row["DATATYPE"] = DEFPROPS.GetTrim("DATATYPE");
            // LAENGE and DEZ are declared as ushort in the data source, so the value from GetInt
            // is stored into a ushort column.
            row["LAENGE"] = DEFPROPS.GetInt("LAENGE");
            row["DEZ"] = DEFPROPS.GetInt("DEZ");
            row["MITLISTE"] = DEFPROPS.GetBool("MITLISTE");
            // The raw COLL_ID is stored first and stays as is when the definition has no list, the
            // ID is empty, or DEFCOLLS has no matching record.
            row["COLL_ID"] = DEFPROPS.GetTrim("COLL_ID");
            if (DEFPROPS.GetBool("MITLISTE") && DEFPROPS.GetTrim("COLL_ID") != string.Empty) 
            {
                using (DBDatei dbDEFCOLLS = new DBDatei("DEFCOLLS"))
                {
                    if (dbDEFCOLLS.isValid() && dbDEFCOLLS.select("DEFCOLLS") == DBCode.__r4success)
                    {
                        if (dbDEFCOLLS.HISSeek(DEFPROPS.GetTrim("COLL_ID")) == DBCode.__r4success)
                        {
                            // When the collection is found, the cell shows its plural name with
                            // the ID in parentheses. For example, PLURAL "Farben" and COLL_ID
                            // "003" give "Farben (003)". The cell then no longer holds a bare ID.
                            row["COLL_ID"] = dbDEFCOLLS.GetTrim("PLURAL") + " (" + DEFPROPS.GetTrim("COLL_ID") + ")";
                        }
                    }
                    if (DEFPROPS.isValid())
                    {
                        dbDEFCOLLS.close();
                    }
                }
            }
            row["ISTPFLICHT"] = DEFPROPS.GetBool("ISTPFLICHT");
            row["SHOPEXPORT"] = DEFPROPS.GetBool("SHOPEXPORT");
            row["MASKE"] = DEFPROPS.GetTrim("MASKE");
            row["POS"] = DEFPROPS.GetTrim("POS");
            row["SHOWVAL2"] = DEFPROPS.GetBool("SHOWVAL2");
            row["LISTENAUSW"] = DEFPROPS.GetBool("LISTENAUSW");
            row["ANZEIGKASS"] = DEFPROPS.GetBool("ANZEIGKASS");
            // The first *2CUST flag equal to "1", in the order listed below, decides the value. If
            // both AART2CUST and FARB2CUST are "1", the row gets AART2CUS. HATTRI2CUST holds a
            // file name that tsbLoeschen_Click opens to count and delete references, and
            // HATTRI2CUST_Info holds the label shown to the user.
            if (DEFPROPS.GetTrim("AART2CUST") == "1")
            {
                row["HATTRI2CUST"] = "AART2CUS";
                row["HATTRI2CUST_Info"] = "Artikelart";
            }
            else if (DEFPROPS.GetTrim("FARB2CUST") == "1")
            {
                row["HATTRI2CUST"] = "FARB2CUS";
                row["HATTRI2CUST_Info"] = "Farbe";
            }
            else if (DEFPROPS.GetTrim("FKEN2CUST") == "1")
            {
                row["HATTRI2CUST"] = "FKEN2CUS";
                row["HATTRI2CUST_Info"] = "Signal";
            }
            else if (DEFPROPS.GetTrim("FORM2CUST") == "1")
            {
                row["HATTRI2CUST"] = "FORM2CUS";
                row["HATTRI2CUST_Info"] = "Form";
            }
            else if (DEFPROPS.GetTrim("HERK2CUST") == "1")
            {
                row["HATTRI2CUST"] = "HERK2CUS";
                row["HATTRI2CUST_Info"] = "Herkunftsland";
            }
            else if (DEFPROPS.GetTrim("LIEF2CUST") == "1")
            {
                row["HATTRI2CUST"] = "LIEF2CUS";
                row["HATTRI2CUST_Info"] = "Hersteller";
            }
            else if (DEFPROPS.GetTrim("MAT2CUST") == "1")
            {
                row["HATTRI2CUST"] = "MAT2CUST";
                row["HATTRI2CUST_Info"] = "Material";
            }
            else if (DEFPROPS.GetTrim("PRKL2CUST") == "1")
            {
                row["HATTRI2CUST"] = "PRKL2CUS";
                row["HATTRI2CUST_Info"] = "Preisklasse";
            }
            else if (DEFPROPS.GetTrim("SAIS2CUST") == "1")
            {
                row["HATTRI2CUST"] = "SAIS2CUS";
                row["HATTRI2CUST_Info"] = "Saison";
            }
            else if (DEFPROPS.GetTrim("WEIT2CUST") == "1")
            {
                row["HATTRI2CUST"] = "WEIT2CUS";
                row["HATTRI2CUST_Info"] = "Weite";
            }
            else if (DEFPROPS.GetTrim("WG2CUST") == "1")
            {
                row["HATTRI2CUST"] = "WG2CUST";
                row["HATTRI2CUST_Info"] = "Warengruppe";
            }
            else if (DEFPROPS.GetTrim("ZIEL2CUST") == "1")
            {
                row["HATTRI2CUST"] = "ZIEL2CUS";
                row["HATTRI2CUST_Info"] = "Zielgruppe";
            }
            else 
            {
                // With no flag set both cells become empty, and tsbLoeschen_Click then adds no
                // HATTRI2CUST file for this row.
                row["HATTRI2CUST"] = "";
                row["HATTRI2CUST_Info"] = "";
            }
            row["DEFPR2WG"] = DEFPROPS.GetBool("DEFPR2WG");
            row["TRANSLATE"] = DEFPROPS.GetBool("TRANSLATE");
        }

        /// <summary>
        /// Lets the user pick a set from STDCPSET and copies the standard definitions flagged for
        /// that set from STDDEFPR and STDDEFCO into DEFPROPS and DEFCOLLS. Existing copies are
        /// found through their STD_ID link and updated; others are created with new IDs.
        /// </summary>
        private void tsbStandardSet_Click(object sender, EventArgs e)
        {
            //Selektieroptionen
            string strSelektierSpalte = "";
            using (DBDatei dbDateiStandard = new DBDatei("STDCPSET"))
            {
                if (dbDateiStandard.isValid() && dbDateiStandard.select("STDCPSET") == DBCode.__r4success)
                {
                    // The array is sized from recCount before the scan, and each record fills one
                    // row of two strings: ID and NAME.
                    string[,] sarrInhalt = new string[dbDateiStandard.recCount(), 2];
                    int iZaehler = 0;

                    string[] sarrColumn = { "ID", "Name" };

                    dbDateiStandard.HISTop();
                    while (!dbDateiStandard.eof())
                    {

                        sarrInhalt[iZaehler, 0] = dbDateiStandard.GetTrim("ID");
                        sarrInhalt[iZaehler, 1] = dbDateiStandard.GetTrim("NAME");

                        dbDateiStandard.HISSkip();
                        iZaehler++;
                    }
                    // If the selection is cancelled or fails, the chosen value is reset to empty,
                    // and the whole copy step below is skipped.
                    if (!AI_Selektiere.SelektiereObj(out strSelektierSpalte, sarrInhalt, "Auswahl Standard-Set", sarrColumn, false, 0, 1, this))
                    {
                        strSelektierSpalte = "";
                    }

                }
            }

            // The selected value is later used as a field name in STDDEFPR and STDCUSTP, so it
            // must name a boolean column in those files.
            if (strSelektierSpalte != string.Empty )
            {
                //Artikelstamminhalte zuweisen
                using (DBDatei dbDateiSTDDEFPR = new DBDatei("STDDEFPR"))
                {
                    using (DBDatei dbDateiDEFPROPS = new DBDatei("DEFPROPS"))
                    {
                        using (DBDatei dbDateiSTDDEFCO = new DBDatei("STDDEFCO"))
                        {
                            using (DBDatei dbDateiDEFCOLLS = new DBDatei("DEFCOLLS"))
                            {
                                using (DBDatei dbDateiSTDCUSTP = new DBDatei("STDCUSTP"))
                                {
                                    using (DBDatei dbDateiCUSTVALU = new DBDatei("CUSTVALU"))
                                    {
                                        // All six files must open and select their tags, or
                                        // nothing is copied. CUSTVALU starts on its CUSTPROP tag.
                                        if (dbDateiSTDDEFPR.isValid() && dbDateiSTDDEFPR.select("STDDEFPR") == DBCode.__r4success
                                            && dbDateiDEFPROPS.isValid() && dbDateiDEFPROPS.select("DEFPROPS") == DBCode.__r4success
                                            && dbDateiSTDDEFCO.isValid() && dbDateiSTDDEFCO.select("STDDEFCO") == DBCode.__r4success
                                            && dbDateiDEFCOLLS.isValid() && dbDateiDEFCOLLS.select("DEFCOLLS") == DBCode.__r4success
                                            && dbDateiSTDCUSTP.isValid() && dbDateiSTDCUSTP.select("STDCUSTP") == DBCode.__r4success
                                            && dbDateiCUSTVALU.isValid() && dbDateiCUSTVALU.select("CUSTPROP") == DBCode.__r4success)
                                        {
                                            string strActIArtNr;
                                            string strStdIArtNr;
                                            string strActCollID;
                                            string strStdCollID;
                                            // Builds a zero-padding format whose width is the
                                            // length of the ID text of the current DEFPROPS
                                            // record. A 3-character ID gives "{0:D03}", so the
                                            // number 7 is formatted as "007".
                                            string strFmtCustProp = string.Format("{{0:D0{0}}}", dbDateiDEFPROPS.GetStr("ID").Length);//Platzhalterformat für Customerpropertie
                                            string strFmtDefCo = string.Format("{{0:D0{0}}}", dbDateiDEFCOLLS.GetStr("ID").Length);//Platzhalterformat für Listen
                                            // Will hold the highest numeric DEFPROPS ID among
                                            // records that carry a STD_ID; new IDs continue from
                                            // there.
                                            int iIArtNr = 0;
                                            // Will hold the highest numeric DEFCOLLS ID among
                                            // records that carry a STD_ID, the counter for new
                                            // collection IDs.
                                            int iAnzahlPropColl = 0;
                                            bool bNewSatz;

                                            //sortiererte Liste mit folgendem Inhalt:
                                            // Schlüssel: Standard-ID
                                            // Wert: Customerlistenname
                                            SortedList<string, string> sliCustListen = new SortedList<string, string>();
                                            dbDateiSTDDEFPR.HISTop();
                                            while (!dbDateiSTDDEFPR.eof()) 
                                            {
                                                // A standard property belongs to the set when its
                                                // boolean field named after the selected set is
                                                // true; its collection ID becomes the value for the
                                                // later loop.
                                                if (dbDateiSTDDEFPR.GetBool(strSelektierSpalte)) 
                                                {
                                                    // SortedList.Add throws on a repeated key, so
                                                    // STDDEFPR IDs must be unique for this scan.
                                                    sliCustListen.Add(dbDateiSTDDEFPR.GetTrim("ID"), dbDateiSTDDEFPR.GetTrim("COLL_ID")); 
                                                }
                                                dbDateiSTDDEFPR.HISSkip();
                                            }

                                            // Standardlisten mit Kennzeichen SETDEPVALS
                                            List<string> lCollsSetDepVals = new List<string>();
                                            dbDateiSTDDEFCO.HISTop();
                                            while (!dbDateiSTDDEFCO.eof())
                                            {
                                                // For collections flagged SETDEPVALS, only values
                                                // flagged for the selected set are considered in the
                                                // value loop below; other collections take all their
                                                // values.
                                                if (dbDateiSTDDEFCO.GetBool("SETDEPVALS"))
                                                {
                                                    lCollsSetDepVals.Add(dbDateiSTDDEFCO.GetTrim("ID"));
                                                }
                                                dbDateiSTDDEFCO.HISSkip();
                                            }


                                            // sortierte Liste mit folgendem Inhalt:
                                            // Schlüssel: Standard-ID
                                            // Wert: neuer Datensatzindex
                                            SortedList<string, string> sliPropNeuWert = new SortedList<string, string>();
                                            dbDateiDEFPROPS.HISTop();
                                            while (!dbDateiDEFPROPS.eof())
                                            {
                                                // Records copied from a standard carry its ID in
                                                // STD_ID. The first DEFPROPS record found per STD_ID
                                                // wins, and records without STD_ID are ignored.
                                                strStdIArtNr = dbDateiDEFPROPS.GetTrim("STD_ID");
                                                if (strStdIArtNr != string.Empty && !sliPropNeuWert.ContainsKey(strStdIArtNr))
                                                {
                                                    sliPropNeuWert.Add(strStdIArtNr, dbDateiDEFPROPS.GetTrim("ID"));

                                                    // Only records linked to a standard raise the
                                                    // maximum. With linked IDs "012" and "019", the next
                                                    // new number is 20.
                                                    iIArtNr = Math.Max(iIArtNr, Convert.ToInt32(dbDateiDEFPROPS.GetStr("ID")));
                                                }

                                                dbDateiDEFPROPS.HISSkip();
                                            }

                                            SortedList<string, string> sliCollNeuWert = new SortedList<string, string>();
                                            dbDateiDEFCOLLS.HISTop();
                                            while (!dbDateiDEFCOLLS.eof())
                                            {
                                                // Same mapping for collections: STD_ID → existing
                                                // DEFCOLLS ID, with the largest linked numeric ID
                                                // kept in iAnzahlPropColl.
                                                strStdCollID = dbDateiDEFCOLLS.GetTrim("STD_ID");
                                                if (strStdCollID != string.Empty && !sliCollNeuWert.ContainsKey(strStdCollID))
                                                {
                                                    sliCollNeuWert.Add(strStdCollID, dbDateiDEFCOLLS.GetTrim("ID"));

                                                    iAnzahlPropColl = Math.Max(iAnzahlPropColl, Convert.ToInt32(dbDateiDEFCOLLS.GetStr("ID")));
                                                }

                                                dbDateiDEFCOLLS.HISSkip();
                                            }

                                            // Processes each standard property of the set in
                                            // ascending standard-ID order, creating or updating
                                            // its collection first and then the property that
                                            // refers to it.
                                            foreach (KeyValuePair<string, string> kvpCustList in sliCustListen)
                                            {
                                                bNewSatz = false;
                                                strStdIArtNr = kvpCustList.Key;
                                                strStdCollID = kvpCustList.Value;



                                                // Switches CUSTVALU to the CUSTVALU tag before the
                                                // value lookups; it is switched back to CUSTPROP
                                                // after them.
                                                dbDateiCUSTVALU.select("CUSTVALU");

                                                // DEFPROPS / DEFCOLLS neuen Satz / Index bilden
                                                if (dbDateiSTDDEFPR.HISSeek(strStdIArtNr) == DBCode.__r4success
                                                    && dbDateiSTDDEFCO.HISSeek(strStdCollID) == DBCode.__r4success)
                                                {
                                                    //strActIArtNr: Index der DEFPROPS
                                                    if (sliPropNeuWert.ContainsKey(strStdIArtNr))
                                                    {
                                                        strActIArtNr = sliPropNeuWert[strStdIArtNr];
                                                    }
                                                    else 
                                                    {
                                                        strActIArtNr = "";
                                                    }

                                                    //strActCollID: Index der DEFCOLLS
                                                    if (strStdCollID != string.Empty && sliCollNeuWert.ContainsKey(strStdCollID))
                                                    {
                                                        strActCollID = sliCollNeuWert[strStdCollID];
                                                    }
                                                    else
                                                    {
                                                        strActCollID = "";
                                                    }


                                                    //Artikelliste
                                                    if (strActCollID == string.Empty)
                                                    {
                                                        // When the standard collection ID is not yet taken
                                                        // in DEFCOLLS, it is reused as the new ID. Otherwise
                                                        // the next counter value is used, as long as it does
                                                        // not exceed 999.
                                                        if (dbDateiDEFCOLLS.HISSeek(strStdCollID) != DBCode.__r4success)
                                                        {
                                                            strActCollID = strStdCollID;
                                                        }
                                                        else
                                                        {
                                                            iAnzahlPropColl++;
                                                            if (iAnzahlPropColl <= 999)
                                                            {
                                                                strActCollID = string.Format(strFmtDefCo, iAnzahlPropColl);
                                                            }
                                                        }
                                                        // No usable ID was found, so this property is
                                                        // skipped entirely, and no collection or property
                                                        // record is written for it.
                                                        if (strActCollID == string.Empty)
                                                        {
                                                            continue;
                                                        }
                                                        // Marks that a record was created in this pass. The
                                                        // flag is also set when only the collection is new,
                                                        // and then the initial-only property fields below
                                                        // are written as well.
                                                        bNewSatz = true;
                                                        // A new record is appended and locked, then stamped
                                                        // with its own ID and the STD_ID link that later
                                                        // runs use to find and update it.
                                                        dbDateiDEFCOLLS.NeuAppend();
                                                        dbDateiDEFCOLLS.HISLock();
                                                        dbDateiDEFCOLLS.Put("ID", strActCollID);
                                                        dbDateiDEFCOLLS.Put("STD_ID", strStdCollID);
                                                    }
                                                    else
                                                    {
                                                        // An existing linked collection is positioned by its
                                                        // DEFCOLLS ID and locked before its fields are
                                                        // overwritten.
                                                        dbDateiDEFCOLLS.HISSeek(strActCollID);
                                                        dbDateiDEFCOLLS.HISLock();
                                                    }

                                                    // These collection fields are refreshed from the
                                                    // standard on every run, for both new and existing
                                                    // records.
                                                    dbDateiDEFCOLLS.Put("NAME", dbDateiSTDDEFCO.GetStr("NAME"));
                                                    dbDateiDEFCOLLS.Put("PLURAL", dbDateiSTDDEFCO.GetStr("PLURAL"));
                                                    dbDateiDEFCOLLS.Put("DATATYPE", dbDateiSTDDEFCO.GetStr("DATATYPE"));
                                                    dbDateiDEFCOLLS.Put("LAENGE", dbDateiSTDDEFCO.GetInt("LAENGE"));
                                                    dbDateiDEFCOLLS.Put("SHOWVAL2", dbDateiSTDDEFCO.GetBool("SHOWVAL2"));
                                                    dbDateiDEFCOLLS.unlock();

                                                    // Customerpropertielisten Wertebereich befüllen
                                                    if (strStdCollID != string.Empty && strActCollID != string.Empty)
                                                    {
                                                        //STDCUSTP:Wertehilfstabelle mit ID-Kette
                                                        List<string> lCustPropStand = new List<string>();
                                                        // STDCUSTP is positioned at the first value row for
                                                        // this collection, and the loop continues while the
                                                        // ID field still matches.
                                                        dbDateiSTDCUSTP.HISSeek(strStdCollID);
                                                        while (dbDateiSTDCUSTP.GetStr("ID") == strStdCollID)
                                                        {
                                                            // For SETDEPVALS collections only values flagged for
                                                            // the selected set pass; all other collections take
                                                            // every value.
                                                            if (!lCollsSetDepVals.Contains(strStdCollID) || dbDateiSTDCUSTP.GetBool(strSelektierSpalte))
                                                            {

                                                                if (dbDateiCUSTVALU.HISHartSeek(dbDateiSTDDEFCO.GetTrim("VALUE").ToUpper().Trim()) != DBCode.__r4success)
                                                                {
                                                                    lCustPropStand.Add(dbDateiCUSTVALU.GetStr("KEY"));
                                                                }
                                                            }
                                                            dbDateiSTDCUSTP.HISSkip();
                                                        }
                                                        // Restores the CUSTPROP tag on CUSTVALU after the
                                                        // value lookups.
                                                        dbDateiCUSTVALU.select("CUSTPROP");
                                                    }

                                                    // Artikelstamm-Listen/Sammlung
                                                    if (strActIArtNr == string.Empty)
                                                    {
                                                        // Same ID rule as for collections: reuse the
                                                        // standard ID if DEFPROPS does not have it yet,
                                                        // otherwise take the next counter value while it
                                                        // stays below 999.
                                                        if (dbDateiDEFPROPS.HISSeek(strStdIArtNr) != DBCode.__r4success)
                                                        {
                                                            strActIArtNr = strStdIArtNr;
                                                        }
                                                        else
                                                        {
                                                            iIArtNr++;
                                                            if (iIArtNr < 999)
                                                            {
                                                                strActIArtNr = string.Format(strFmtCustProp, iIArtNr);
                                                            }
                                                        }

                                                        // Skips the property when no ID could be formed; any
                                                        // collection written above for it remains.
                                                        if (strActIArtNr == string.Empty)
                                                        {
                                                            continue;
                                                        }
                                                        bNewSatz = true;
                                                        // The new DEFPROPS record gets its ID and the STD_ID
                                                        // link so the next run finds it through
                                                        // sliPropNeuWert.
                                                        dbDateiDEFPROPS.NeuAppend();
                                                        dbDateiDEFPROPS.Put("ID", strActIArtNr);
                                                        dbDateiDEFPROPS.Put("STD_ID", strStdIArtNr);
                                                    }
                                                    else
                                                    {
                                                        dbDateiDEFPROPS.HISSeek(strActIArtNr);
                                                        dbDateiDEFPROPS.HISLock();
                                                    }
                                                    // These fields are copied from the standard on every
                                                    // run, and COLL_ID is set to the collection ID
                                                    // resolved above, not the standard one.
                                                    dbDateiDEFPROPS.Put("KURZNAME", dbDateiSTDDEFPR.GetStr("KURZNAME"));
                                                    dbDateiDEFPROPS.Put("NAME", dbDateiSTDDEFPR.GetStr("NAME"));
                                                    dbDateiDEFPROPS.Put("DATATYPE", dbDateiSTDDEFPR.GetStr("DATATYPE"));
                                                    dbDateiDEFPROPS.Put("LAENGE", dbDateiSTDDEFPR.GetInt("LAENGE"));
                                                    dbDateiDEFPROPS.Put("DEZ", dbDateiSTDDEFPR.GetInt("DEZ"));
                                                    dbDateiDEFPROPS.Put("MITLISTE", dbDateiSTDDEFPR.GetBool("MITLISTE"));
                                                    dbDateiDEFPROPS.Put("COLL_ID", strActCollID);
                                                    dbDateiDEFPROPS.Put("MASKE", dbDateiSTDDEFPR.GetStr("MASKE"));
                                                    dbDateiDEFPROPS.Put("SHOWVAL2", dbDateiSTDDEFPR.GetBool("SHOWVAL2"));
                                                    // Position, mandatory, shop-export, list-selection
                                                    // and register-display flags are set only when a
                                                    // record was created in this pass, so existing
                                                    // values keep their local settings.
                                                    if (bNewSatz)
                                                    {
                                                        dbDateiDEFPROPS.Put("POS", dbDateiSTDDEFPR.GetStr("POS"));
                                                        dbDateiDEFPROPS.Put("ISTPFLICHT", dbDateiSTDDEFPR.GetBool("ISTPFLICHT"));
                                                        dbDateiDEFPROPS.Put("SHOPEXPORT", dbDateiSTDDEFPR.GetBool("SHOPEXPORT"));
                                                        dbDateiDEFPROPS.Put("LISTENAUSW", dbDateiSTDDEFPR.GetBool("LISTENAUSW"));
                                                        dbDateiDEFPROPS.Put("ANZEIGKASS", dbDateiSTDDEFPR.GetBool("ANZEIGKASS"));
                                                    }
                                                    dbDateiDEFPROPS.unlock();
                                                }
                                            }
                                        }
                                        // Each handle is closed only if it is valid; the
                                        // surrounding using blocks dispose all six handles
                                        // afterwards.
                                        if (dbDateiSTDDEFPR.isValid())
                                        {
                                            dbDateiSTDDEFPR.close();
                                        }
                                        if (dbDateiDEFPROPS.isValid())
                                        {
                                            dbDateiDEFPROPS.close();
                                        }
                                        if (dbDateiSTDDEFCO.isValid())
                                        {
                                            dbDateiSTDDEFCO.close();
                                        }
                                        if (dbDateiDEFPROPS.isValid())
                                        {
                                            dbDateiDEFPROPS.close();
                                        }
                                        if (dbDateiSTDCUSTP.isValid())
                                        {
                                            dbDateiSTDCUSTP.close();
                                        }
                                        if (dbDateiCUSTVALU.isValid())
                                        {
                                            dbDateiCUSTVALU.close();
                                        }
                                    }

                                }
                            }
                        }
                    }
                }

            }
        }

    }
}
