/*
 * Lists the records of the DEFCOLLS table whose ID is below 8000 in a read-only grid and lets the
 * user create, edit and delete them. On load, the toolbar and column captions are translated, the
 * grid is filled, and each toolbar button is shown only if its mode value from the constructor is
 * above zero. Creating and editing go through the frmCustProps_DefColl dialog, after which only
 * the affected grid row is re-read from DEFCOLLS by its ID. Deleting collects the selected IDs and
 * drops any still referenced in DEFPROPS.COLL_ID. It then counts matching records in CUSTPROP, and
 * in CUSTLANG when a selected row has TRANSLATE set, and lets frmCustProps_DefCollsLoeschen choose
 * which tables to purge before the whole grid is reloaded.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using HISForm.Tools;
using TaldeVik;


namespace HisGui.WelneVel
{
    public partial class UC_CustProps_DefColls : UserControl
    {
        /// <summary>
        /// Mode values from the constructor: a value above zero shows the matching toolbar button,
        /// and the value itself is passed on to the edit dialog.
        /// </summary>
        private int m_iModusNeu;
        private int m_iModusBearbeiten;
        private int m_iModusLoeschen;
        public UC_CustProps_DefColls(int iModusNeu, int iModusBearbeiten, int iModusLoeschen)
        {
            InitializeComponent();
            m_iModusNeu = iModusNeu;
            m_iModusBearbeiten = iModusBearbeiten;
            m_iModusLoeschen = iModusLoeschen;
            // Deletion works on Selected.Rows, so multi-row selection is enabled only when
            // deleting is allowed; otherwise the designer's single-row selection stays.
            if (m_iModusLoeschen> 0)
            {
                this.ugDefColls.DisplayLayout.Override.SelectTypeRow = SelectType.Extended;
            }
        }

        /// <summary>
        /// Captions are set by column key before the rows are loaded. The "Standard-Set hinzufügen"
        /// button is hidden in every mode.
        /// </summary>
        private void UC_CustProps_DefColls_Load(object sender, EventArgs e)
        {
            this.translateNonAIControls();
            fillGrid();

            this.tsbNeu.Visible     = (m_iModusNeu > 0);
            this.tsbBearbeiten.Visible = (m_iModusBearbeiten > 0);
            this.tsbLoeschen.Visible   = (m_iModusLoeschen > 0);
            this.tsbStandardSet.Visible = false;
        }

        /// <summary>
        /// The designer texts embed the same three arguments that are passed to DBGetText here, and
        /// the runtime lookup replaces them. TRANSLATE gets no caption because that column is
        /// hidden.
        /// </summary>
        private void translateNonAIControls()
        {
            this.tsbNeu.Text        = TaldeVik.DBCode.DBGetText(2, 66, 33);
            this.tsbBearbeiten.Text = TaldeVik.DBCode.DBGetText(2, 66, 34);
            this.tsbLoeschen.Text  = TaldeVik.DBCode.DBGetText(2, 66, 35);

            this.ugDefColls.DisplayLayout.Bands[0].Columns["ID"].Header.Caption       = TaldeVik.DBCode.DBGetText(2, 66, 1);
            this.ugDefColls.DisplayLayout.Bands[0].Columns["NAME"].Header.Caption     = TaldeVik.DBCode.DBGetText(2, 66, 3);
            this.ugDefColls.DisplayLayout.Bands[0].Columns["PLURAL"].Header.Caption   = TaldeVik.DBCode.DBGetText(2, 66, 29);
            this.ugDefColls.DisplayLayout.Bands[0].Columns["DATATYPE"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 4);
            this.ugDefColls.DisplayLayout.Bands[0].Columns["LAENGE"].Header.Caption   = TaldeVik.DBCode.DBGetText(2, 66, 5);
            this.ugDefColls.DisplayLayout.Bands[0].Columns["SHOWVAL2"].Header.Caption = TaldeVik.DBCode.DBGetText(2, 66, 22);
        }

        /// <summary>
        /// Appends rows without clearing the data source, so any caller that reloads must clear
        /// Rows first, as the delete path does. Binding notifications are suspended so each added
        /// row does not trigger a grid refresh.
        /// </summary>
        private void fillGrid()
        {
            udsDefColls.SuspendBindingNotifications();
            UltraDataRow row;
            using (DBDatei DEFCOLLS = new DBDatei("DEFCOLLS"))
            {
                if (DEFCOLLS.isValid())
                {
                    if (DEFCOLLS.select("DEFCOLLS") == DBCode.__r4success)
                    {
                        DEFCOLLS.HISTop();
                        while(!DEFCOLLS.eof())
                        {
                            // Only IDs below 8000 are shown: "7999" is added and "8000" is
                            // skipped. A non-numeric ID makes Convert.ToInt32 throw.
                            if (Convert.ToInt32(DEFCOLLS.GetStr("ID")) < 8000)
                            {
                                row = udsDefColls.Rows.Add();
                                setRowData(DEFCOLLS, ref row);
                            }
                            DEFCOLLS.HISSkip();
                        }
                    }
                }
                // The file is closed only if it is still valid, whether or not the select
                // succeeded.
                if (DEFCOLLS.isValid())
                {
                    DEFCOLLS.close();
                }
            }
            udsDefColls.ResumeBindingNotifications();
            // Column widths are sized after notifications resume, so they fit the rows just
            // loaded.
            foreach (UltraGridBand band in ugDefColls.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn col in band.Columns)
                {
                    col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                }
            }
        }

        /// <summary>
        /// An empty ID opens the dialog for a new record. On OK, updateRowData adds a row for the
        /// returned ID if none exists yet. That path does not apply the below-8000 filter used by
        /// fillGrid.
        /// </summary>
        private void tsbNeu_Click(object sender, EventArgs e)
        {
            frmCustProps_DefColl frm = new frmCustProps_DefColl("", m_iModusNeu);
            if (frm.ShowDialog() == DialogResult.OK)
            {
                updateRowData(frm.getID(), false);
            }
        }

        /// <summary>
        /// Does nothing when no row is active.
        /// </summary>
        private void tsbBearbeiten_Click(object sender, EventArgs e)
        {
            if (ugDefColls.ActiveRow != null)
            {
                string strID = ugDefColls.ActiveRow.Cells["ID"].Value.ToString();
                bearbeiteDefColl(strID);
            }

        }
        /// <summary>
        /// A double-click opens the editor whatever the edit mode is; the edit mode value, possibly
        /// zero, is handed to the dialog unchanged.
        /// </summary>
        private void ugDefColls_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
        {
            string strID = e.Cell.Row.Cells["ID"].Value.ToString();
            bearbeiteDefColl(strID);
        }

        /// <summary>
        /// Convert.ToInt32 throws for a non-numeric ID before the dialog opens. On OK, only the
        /// returned ID's row is refreshed from DEFCOLLS.
        /// </summary>
        private void bearbeiteDefColl(string strID)
        {
            int iID = Convert.ToInt32(strID);
            
            frmCustProps_DefColl frm = new frmCustProps_DefColl(strID, m_iModusBearbeiten);
            if (frm.ShowDialog() == DialogResult.OK)
            {
                updateRowData(frm.getID(), false);
            }
        }

        /// <summary>
        /// Deletion runs in stages: collect the selected IDs, reject those still referenced by
        /// DEFPROPS, count references in CUSTPROP and CUSTLANG, confirm in a dialog, delete, then
        /// reload the grid.
        /// </summary>
        private void tsbLoeschen_Click(object sender, EventArgs e)
        {
            if (ugDefColls.Selected.Rows.Count < 1)
            {
                MessageBox.Show("Wählen Sie mindestens eine Zeile aus!");
                return;
            }
            bool bTrans = false;
            // Keyed by the ID text, so duplicate selections collapse to one entry. Keys are
            // ordered as strings, so "10" sorts before "9" in the messages.
            SortedList<string, string> slistLoeschIDName = new SortedList<string, string>();
            foreach (UltraGridRow rowSel in ugDefColls.Selected.Rows)
            {
                string strID = (string)rowSel.Cells["ID"].Value.ToString();
                int iID = Convert.ToInt32(strID);
                if (!slistLoeschIDName.ContainsKey(strID))
                {
                    slistLoeschIDName.Add(strID, (string)rowSel.Cells["NAME"].Value.ToString());
                }
                // bTrans becomes true if any selected row has TRANSLATE set. It decides later
                // whether CUSTLANG is counted.
                if ((bool)rowSel.Cells["TRANSLATE"].Value == true)
                {
                    bTrans = true;
                }
            }
            // suche nach IDs in DEFPROPS
            List<string> liUsedIDs = new List<string>();
            // Collects each selected ID that appears at least once as COLL_ID in DEFPROPS; each ID
            // is listed only once.
            using (DBDatei DEFPROPS = new DBDatei("DEFPROPS"))
            {
                if (DEFPROPS.isValid())
                {
                    if (DEFPROPS.select() == DBCode.__r4success)
                    {
                        globaleFunktionen.getWaitStep(DEFPROPS.recCount());
                        DEFPROPS.HISTop();
                        while (!DEFPROPS.eof())
                        { 
                            if(slistLoeschIDName.ContainsKey(DEFPROPS.GetStr("COLL_ID"))&& !liUsedIDs.Contains(DEFPROPS.GetStr("COLL_ID")))
                            {
                                liUsedIDs.Add(DEFPROPS.GetStr("COLL_ID"));
                            }
                            DEFPROPS.HISSkip();
                        }
                    }
                }
                DEFPROPS.close();
            }
            // Meldung für Nicht-Löschbare
            if (liUsedIDs.Count > 0)
            {
                if (slistLoeschIDName.Count - liUsedIDs.Count > 0)
                {
                    string strListAll = "";
                    string strListLeft = "";
                    foreach (KeyValuePair<string, string> pair in slistLoeschIDName)
                    {
                        if (liUsedIDs.Contains(pair.Key))
                        {
                            // strListAll collects the blocked IDs, and strListLeft the ones that
                            // would still be deleted.
                            strListAll += string.Format("{0} {1}\r\n", pair.Key, pair.Value);
                        }
                        else
                        {
                            strListLeft += string.Format("{0} {1}\r\n", pair.Key, pair.Value);
                        }
                    }
                    if (MessageBox.Show("Folgende Auswahl-Listen können nicht gelöscht werden, da dies noch Artikelattributen zugeordnet sind!\r\n"
                        +strListAll+"\r\n\r\nMöchten Sie mir dem Löschen der restlichen Auswahl-Listen fortfahren?\r\n"+strListLeft, "ACHTUNG", MessageBoxButtons.YesNo) == DialogResult.Yes)
                    {
                        // On Yes, the referenced IDs are removed, so every later count and
                        // deletion covers only the unreferenced ones.
                        foreach (string strUsedID in liUsedIDs)
                        {
                            slistLoeschIDName.Remove(strUsedID);
                        }
                    }
                    else // Abbruch
                    {
                        return;
                    }
                }
                else
                {
                    MessageBox.Show("Die ausgewählten Auswahl-Listen können nicht gelöscht werden, da dies noch Artikelattributen zugeordnet sind!");
                    return;
                }
            }

            // NoEscape is set on this progress form for the two counting scans; it is closed
            // before the confirmation dialog opens.
            HISForm.Tools.AI_WaitForm form;
            form = new HISForm.Tools.AI_WaitForm();
            form.Text = "CustProp / DefColls löschen";
            form.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            form.NoEscape = true;
            form.Show();

            int iVorhCountProps = 0;
            using (DBDatei CUSTPROP = new DBDatei("CUSTPROP"))
            {
                if (CUSTPROP.isValid())
                {
                    if (CUSTPROP.select() == DBCode.__r4success)
                    {
                        int step = 1;
                        int i = 0;
                        int iRecCount = CUSTPROP.recCount();
                        step = globaleFunktionen.getWaitStep(iRecCount);
                        form.MeldText = "Zähle Referenzen in Datei: CUSTPROP";
                        // Math.Max keeps the range at least 0..1, so an empty file still gives a
                        // non-empty progress range.
                        form.setRange(0, (int)System.Math.Max(iRecCount, 1), step);
                        form.Value = form.Minimum;
                        CUSTPROP.HISTop();
                        while (!CUSTPROP.eof())
                        {
                            globaleFunktionen.WaitStepIt(ref form, step, ref i);
                            // Counts CUSTPROP records whose ID field equals one of the remaining
                            // IDs. The count is shown in the confirmation dialog.
                            if (slistLoeschIDName.ContainsKey(CUSTPROP.GetStr("ID")))
                            {
                                iVorhCountProps++;
                            }
                            CUSTPROP.HISSkip();
                        }
                    }
                }
                CUSTPROP.close();
            }

            int iVorhCountLangs = 0;
            // CUSTLANG is scanned only when bTrans is set; otherwise its count stays 0.
            if (bTrans)
            {
                using (DBDatei CUSTLANG = new DBDatei("CUSTLANG"))
                {
                    if (CUSTLANG.isValid())
                    {
                        if (CUSTLANG.select() == DBCode.__r4success)
                        {
                            int step = 1;
                            int i = 0;
                            int iRecCount = CUSTLANG.recCount();
                            step = globaleFunktionen.getWaitStep(iRecCount);
                            form.MeldText = "Zähle Referenzen in Datei: CUSTLANG";
                            form.setRange(0, (int)System.Math.Max(iRecCount, 1), step);
                            form.Value = form.Minimum;
                            CUSTLANG.HISTop();
                            while (!CUSTLANG.eof())
                            {
                                globaleFunktionen.WaitStepIt(ref form, step, ref i);
                                if (slistLoeschIDName.ContainsKey(CUSTLANG.GetStr("ID")))
                                {
                                    iVorhCountLangs++;
                                }
                                CUSTLANG.HISSkip();
                            }
                        }
                    }
                    CUSTLANG.close();
                }
            }

            form.Close();
            form.Dispose();

            //Löschmeldung:
            frmCustProps_DefCollsLoeschen frmDelCPDC // Delete - CustPropt DefColls
                = new frmCustProps_DefCollsLoeschen(slistLoeschIDName, iVorhCountProps, bTrans, iVorhCountLangs);
            // The dialog's three flags pick the tables to purge. Each table maps to its key field,
            // which is ID for all three. Because SortedList orders by table name, the deletion
            // runs CUSTLANG, then CUSTPROP, then DEFCOLLS.
            if (frmDelCPDC.ShowDialog() == DialogResult.OK)
            {
                SortedList<string, string> slistDatDatFeld = new SortedList<string, string>();
                if (frmDelCPDC.getCUSTPROP)
                {
                    slistDatDatFeld.Add("CUSTPROP","ID");
                }
                if (frmDelCPDC.getCUSTLANG)
                {
                    slistDatDatFeld.Add("CUSTLANG", "ID");
                }
                if (frmDelCPDC.getDEFCOLLS)
                {
                    slistDatDatFeld.Add("DEFCOLLS", "ID");
                }
                List<string> liAllesLoesch = new List<string>(slistLoeschIDName.Keys);
                deleteDefColls(liAllesLoesch, slistDatDatFeld);

                // Rows are cleared because fillGrid only appends. The grid is reloaded even when
                // DEFCOLLS was not chosen.
                udsDefColls.Rows.Clear();
                fillGrid();
            }
        }

        /// <summary>
        /// For each table, scans every record and deletes those whose key field text matches an ID
        /// in the list. A record that cannot be locked is skipped and remains.
        /// </summary>
        private void deleteDefColls(List<string> listIDs, SortedList<string,string> slistDateienFeld)
        {
            string strD;
            string strF;
            HISForm.Tools.AI_WaitForm form;
            form = new HISForm.Tools.AI_WaitForm();
            form.Text = "CustProp DefColls löschen";
            form.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            form.NoEscape = true;
            form.Show();
            foreach (KeyValuePair<string, string> pair in slistDateienFeld)
            {
                strD = pair.Key;
                strF = pair.Value;
                using (DBDatei DAT = new DBDatei(strD))
                {
                    if (DAT.isValid())
                    {
                        if (DAT.select() == DBCode.__r4success)
                        {
                            int step = 1;
                            int i = 0;
                            int iRecCount = DAT.recCount();
                            step = globaleFunktionen.getWaitStep(iRecCount);
                            form.MeldText = "Lösche Datensätze in Datei: " + strD;
                            form.setRange(0, (int)System.Math.Max(iRecCount, 1), step);
                            form.Value = form.Minimum;
                            DAT.HISTop();
                            while (!DAT.eof())
                            {
                                globaleFunktionen.WaitStepIt(ref form, step, ref i);
                                if (listIDs.Contains(DAT.GetStr(strF)))
                                {
                                    if (DAT.HISLock())
                                    {
                                        DAT.LoeschSatz();
                                        DAT.unlock();
                                    }
                                }
                                DAT.HISSkip();
                            }
                        }
                    }
                    DAT.close();
                }
            }
            form.Close();
            form.Dispose();
        }
        #region DataRows
        /// <summary>
        /// Finds the row by exact ID text match. With bDelete, the row is removed if found.
        /// Otherwise a missing ID gets a new row holding only the ID, and the row is then re-read
        /// from DEFCOLLS. Every call in this class passes false.
        /// </summary>
        private void updateRowData(string strID, bool bDelete)
        {
            int iIndex = -1;
            foreach (UltraDataRow row in udsDefColls.Rows)
            {
                if (row["ID"].ToString() == strID)
                {
                    iIndex = row.Index;
                    break;
                }
            }
            if (bDelete)
            {
                if (iIndex >= 0)
                {
                    udsDefColls.Rows.RemoveAt(iIndex);
                }
            }
            else
            {
                UltraDataRow row = null;
                if (iIndex == -1)
                {
                    row = udsDefColls.Rows.Add();
                    row["ID"] = strID;
                }
                else
                {
                    row = udsDefColls.Rows[iIndex];
                }
                setRowData(ref row);
            }
        }
        
        /// <summary>
        /// Seeks DEFCOLLS by the row's ID. If the file is invalid, the select fails or the seek
        /// misses, the row keeps its current values; for a new row these are the ID and the column
        /// defaults "", 0 and false.
        /// </summary>
        private void setRowData(ref UltraDataRow row)
        {
            using (DBDatei DEFCOLLS = new DBDatei("DEFCOLLS"))
            {
                if (DEFCOLLS.isValid() 
                    && DEFCOLLS.select("DEFCOLLS") == DBCode.__r4success
                    && DEFCOLLS.HISSeek(row["ID"].ToString()) == DBCode.__r4success)
                {
                    setRowData(DEFCOLLS, ref row);
                }
                if (DEFCOLLS.isValid())
                {
                    DEFCOLLS.close();
                }
            }
        }
        /// <summary>
        /// Copies the current DEFCOLLS record into the row. The ID is taken with GetStr and the
        /// text fields with GetTrim, so only the text fields are trimmed.
        /// </summary>
        private void setRowData(DBDatei DEFCOLLS, ref UltraDataRow row)
        {
            row["ID"]       = DEFCOLLS.GetStr("ID");
            row["NAME"]     = DEFCOLLS.GetTrim("NAME");
            row["PLURAL"]   = DEFCOLLS.GetTrim("PLURAL");
            row["DATATYPE"] = DEFCOLLS.GetTrim("DATATYPE");
            row["LAENGE"]   = DEFCOLLS.GetInt("LAENGE");
            row["SHOWVAL2"] = DEFCOLLS.GetBool("SHOWVAL2");
            row["TRANSLATE"] = DEFCOLLS.GetBool("TRANSLATE");
        }
        #endregion
        
    }
}
