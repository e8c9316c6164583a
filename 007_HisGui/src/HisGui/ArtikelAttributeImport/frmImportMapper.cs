/*
 * Shows a dialog that maps the columns of a CSV file, or of column data passed in by the caller,
 * onto HIS target attributes and saves the mapping in an INI-backed settings object. On Load the
 * settings are read from the INI path and the article-ID and encoding combo boxes are filled.
 * ladeGrid then builds one grid row per source column and restores a saved target wherever both
 * the column number and the column name match. The grid's InitializeLayout handler builds the
 * sorted target list that setzeSpaltenoptionen, the selection dialog and pruefeImportMapping all
 * look up. Buttons page through sample values from row 2 onwards, and changing the encoding
 * captures the current mapping and reloads the grid. OK re-evaluates the row options, validates,
 * and only then writes the settings and closes with DialogResult.OK.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using MiroRo.ArtikelAttributeImport;
using HISForm;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;

namespace HisGui.ArtikelAttributeImport
{
    public partial class frmImportMapper : HISForm.AI_Form
    {
        /// <summary>
        /// Path of the CSV file read in ladeGrid; it stays empty when the form is built from column
        /// data, which sends ladeGrid to its in-memory branch.
        /// </summary>
        private string m_strCSVDatei = "";
        /// <summary>
        /// Path of the INI file from which the settings are loaded on Load and to which btnOK_Click
        /// writes them.
        /// </summary>
        private string m_strIniDatei;

        /// <summary>
        /// Row currently shown in the SpalteBeispieltext column; row 1 holds the column names, so
        /// samples start at 2.
        /// </summary>
        private int m_iZeile = 2;
        /// <summary>
        /// Lowest sample row; the navigation buttons keep m_iZeile between m_iZeileMin and
        /// m_iZeileMax.
        /// </summary>
        private int m_iZeileMin = 2;
        /// <summary>
        /// Highest row number, set by the CSV reader through ref or computed from the row keys of
        /// the column data; a value below m_iZeileMin hides the sample navigation.
        /// </summary>
        private int m_iZeileMax;
        /// <summary>
        /// Per-row error codes filled by getSpaltenZeilenCSVDatei through its ref parameter.
        /// </summary>
        private SortedList<int, EArtikelAttributeImport_FehlerCode> m_slistZeileFehlerCode = new SortedList<int, EArtikelAttributeImport_FehlerCode>();
        /// <summary>
        /// Source data keyed by column number, then by row number, to the cell text; row 1 of each
        /// column is used as the column name.
        /// </summary>
        private SortedList<int, SortedList<int, string>> m_slistSpaltenZeilen;
        /// <summary>
        /// Optional info texts keyed by column name, shown in the SpalteInfotext column.
        /// </summary>
        private SortedList<string, string> m_slistSpalteNameInfotext;

        /// <summary>
        /// Target attributes keyed by attribute name, rebuilt in ugImportMapper_InitializeLayout;
        /// setzeSpaltenoptionen, the selection dialog and pruefeImportMapping look names up here.
        /// </summary>
        private SortedList<string, AI_ArtikelAttributeImport_AttributInfo> m_slistArtikelAttributeInfo;
        /// <summary>
        /// The same attributes stored under a sort key built in InitializeLayout, so enumerating
        /// them yields the display order for the drop-down and the selection dialog; each value is
        /// the attribute name.
        /// </summary>
        private SortedList<string, string> m_slistArtikelAttributeAuswahl;

        /// <summary>
        /// Settings loaded on Load, matched against the grid rows in ladeGrid and rewritten on OK.
        /// </summary>
        private AI_ArtikelAttributeImport_Settings m_oSettings;
        /// <summary>
        /// These flags are set by the setters below and read in Load, ladeGrid, InitializeLayout
        /// and pruefeImportMapping, so they must be set before the form is shown.
        /// </summary>
        private bool m_bEditModus = true;
        private bool m_bAuswahlArtikelID = true;
        private bool m_bAuswahlZeichensatz = true;
        private bool m_bAnzeigeSpalteNr = true;

        /// <summary>
        /// Set at the end of Load so that cbZeichensatz_SelectedIndexChanged ignores the selection
        /// changes caused by binding and preselecting the combo box during Load.
        /// </summary>
        private bool bGeladen = false;

        /// <summary>
        /// Constructor for a CSV file; the file itself is read later in ladeGrid, using the
        /// encoding chosen in cbZeichensatz.
        /// </summary>
        public frmImportMapper(string strCSVDatei, string strIniDatei)
        {
            InitializeComponent();

            m_strCSVDatei = strCSVDatei;
            m_strIniDatei = strIniDatei;
        }

        //FNAnzeigeData
        public frmImportMapper(SortedList<int, SortedList<int, string>> slistSpaltenZeilen,
                SortedList<string, string> slistSpalteNameInfotext ,string strIniDatei)
        {
            InitializeComponent();

            // The column data is taken as given; m_strCSVDatei stays at its initial value, so
            // ladeGrid uses this data instead of a file.
            m_slistSpaltenZeilen = slistSpaltenZeilen;
            m_slistSpalteNameInfotext = slistSpalteNameInfotext;
            m_strIniDatei = strIniDatei;
        }

        /// <summary>
        /// When false, Load disables both combo boxes and the editable grid columns, and
        /// InitializeLayout hides the selection button column.
        /// </summary>
        public void setEditModus(bool bEditModus)
        {
            m_bEditModus = bEditModus;
        }
        /// <summary>
        /// When false, the article-ID combo box is disabled and pruefeImportMapping no longer
        /// requires HISARTIKELID to be mapped.
        /// </summary>
        public void setAuswahlArtikelID(bool bAuswahlArtikelID)
        {
            m_bAuswahlArtikelID = bAuswahlArtikelID;
        }
        /// <summary>
        /// When false, the encoding combo box is disabled, so the encoding stored in the settings
        /// is used.
        /// </summary>
        public void setAuswahlZeichensatz(bool bAuswahlZeichensatz)
        {
            m_bAuswahlZeichensatz = bAuswahlZeichensatz;
        }
        /// <summary>
        /// Controls only whether the SpalteNr column is visible; ladeGrid applies it.
        /// </summary>
        public void setAnzeigeSpalteNr(bool bAnzeigeSpalteNr)
        {
            m_bAnzeigeSpalteNr = bAnzeigeSpalteNr;
        }

        private void frmImportMapper_Load(object sender, EventArgs e)
        {
            // Programmsettings 
            m_oSettings = new AI_ArtikelAttributeImport_Settings(m_strIniDatei);
            // The article-ID choices go into a two-column DataTable so the combo box shows the
            // info text but returns the attribute name as SelectedValue.
            DataTable dtableArtikelID = new DataTable();
            dtableArtikelID.Columns.Add(new DataColumn("HISAttribut", typeof(string)));
            dtableArtikelID.Columns.Add(new DataColumn("Info", typeof(string)));

            // Key / Value Paare für Match (Master) suche HIS Artikelnummer
            // K -> Artikelnummer, V -> Info
            foreach (KeyValuePair<string, string> kvp in AI_ArtikelAttributeImport.getListeArtikelIDInfo())
            {
                DataRow dRow = dtableArtikelID.Rows.Add();
                dRow["HISAttribut"] = kvp.Key;
                dRow["Info"] = kvp.Value;
            }
            cbArtikelID.DataSource = dtableArtikelID;
            cbArtikelID.ValueMember = "HISAttribut";
            cbArtikelID.DisplayMember = "Info";
            cbArtikelID.SelectedValue = m_oSettings.HISAttribut_ArtikelID;

            // The encoding list follows the same pattern: the value is the encoding key passed to
            // the CSV reader, and the display text is its info.
            DataTable dtableZeichensatz = new DataTable();
            dtableZeichensatz.Columns.Add(new DataColumn("Zeichensatz", typeof(string)));
            dtableZeichensatz.Columns.Add(new DataColumn("Info", typeof(string)));
            // Key / Value Paare für Dateizeichensatz
            // K -> Encoding 
            // V -> Info
            foreach (KeyValuePair<string, string> kvp in AI_ArtikelAttributeImport.getListeZeichensatz())
            {
                DataRow dRow = dtableZeichensatz.Rows.Add();
                dRow["Zeichensatz"] = kvp.Key;
                dRow["Info"] = kvp.Value;
            }
            cbZeichensatz.DataSource = dtableZeichensatz;
            cbZeichensatz.ValueMember = "Zeichensatz";
            cbZeichensatz.DisplayMember = "Info";
            // The encoding must be selected before ladeGrid runs, because ladeGrid reads the CSV
            // file with cbZeichensatz.SelectedValue.
            cbZeichensatz.SelectedValue = m_oSettings.Zeichensatz;

            // CSV-Datei in Tabellendarstellung umformen 
            ladeGrid(ref m_oSettings);
            
            // Each combo box is editable only when the form is in edit mode and its own option is
            // on.
            cbArtikelID.Enabled = m_bEditModus && m_bAuswahlArtikelID;
            cbZeichensatz.Enabled = m_bEditModus && m_bAuswahlZeichensatz;

            // Editmodus für die Zeilen
            if (!m_bEditModus)
            {
                // In view-only mode the target, selection, replace and delete cells cannot be
                // activated, so the loaded mapping is shown read-only.
                ugImportMapper.DisplayLayout.Bands[0].Columns["HISAttribut"].CellActivation = Activation.Disabled;
                ugImportMapper.DisplayLayout.Bands[0].Columns["HISAttributAuswahl"].CellActivation = Activation.Disabled;
                ugImportMapper.DisplayLayout.Bands[0].Columns["Ersetzen"].CellActivation = Activation.Disabled;
                ugImportMapper.DisplayLayout.Bands[0].Columns["Loeschen"].CellActivation = Activation.Disabled;
            }
            bGeladen = true;
        }
        /// <summary>
        /// CSV-Datei wird in Tabellendarstellung formatiert und Felder zum HIS-Attribut zugeordnet.
        /// </summary>
        /// <param name="oSettings"></param>
        private void ladeGrid(ref AI_ArtikelAttributeImport_Settings oSettings)
        {
            // The rows are cleared first because this method also runs after an encoding change.
            udsImportMapper.Rows.Clear();
            // The file branch is taken only for a non-empty path to an existing file; otherwise
            // the data from the second constructor is used, or an empty list, in which case the
            // grid stays empty.
            if (m_strCSVDatei != string.Empty && File.Exists(m_strCSVDatei))
            {
                // Re-reads the whole file with the selected encoding; the reader also returns the
                // per-row error codes and the last row number.
                m_slistSpaltenZeilen = AI_ArtikelAttributeImport.getSpaltenZeilenCSVDatei(m_strCSVDatei, (string)cbZeichensatz.SelectedValue,
                    ref m_slistZeileFehlerCode, ref m_iZeileMax);
            }
            else
            {
                // z.B. bei FNAnzeigeData
                if (m_slistSpaltenZeilen == null)
                    m_slistSpaltenZeilen = new SortedList<int, SortedList<int, string>>();
                // Without a file, the last row is the largest row key over all columns; for
                // example, columns with rows 1..5 and 1..7 give m_iZeileMax 7.
                foreach (var kvpSpalte in m_slistSpaltenZeilen)
                {
                    m_iZeileMax = Math.Max(m_iZeileMax, kvpSpalte.Value.Keys.Max());
                }
            }
            if (m_slistSpaltenZeilen.Count > 0)
            {
                bool bInfotext = false;
                foreach (var kvpSpalte in m_slistSpaltenZeilen)
                {
                    // Adds one grid row per source column, in ascending column order, with row 1
                    // as the displayed column name.
                    UltraDataRow dRow = udsImportMapper.Rows.Add();
                    dRow["SpalteNr"] = kvpSpalte.Key;
                    dRow["SpalteName"] = kvpSpalte.Value[1];
                    if (m_slistSpalteNameInfotext != null && m_slistSpalteNameInfotext.ContainsKey(kvpSpalte.Value[1]))
                    {
                        dRow["SpalteInfotext"] = m_slistSpalteNameInfotext[kvpSpalte.Value[1]];
                        bInfotext = true;
                    }
                    // Text of the edit button that opens the target selection dialog.
                    dRow["HISAttributAuswahl"] = "...";
                    // A saved mapping is restored only when both the column number and the column
                    // name match, so a renamed or moved CSV column comes up unmapped; the first
                    // matching attribute wins.
                    foreach (AI_ArtikelAttributeImport_Attribut oAttribut in oSettings.Attribute)
                    {
                        if (oAttribut.SpalteNr == kvpSpalte.Key && oAttribut.SpalteName == kvpSpalte.Value[1])
                        {
                            dRow["HISAttribut"] = oAttribut.HISAttribut;
                            dRow["Ersetzen"] = oAttribut.Ersetzen;
                            dRow["Loeschen"] = oAttribut.Loeschen;
                            break;
                        }
                    }
                }
                // With only the header row, m_iZeileMax is below 2 and there is no sample to show,
                // so the navigation controls and the sample column are hidden.
                if (m_iZeileMax >= m_iZeileMin)
                {
                    // Zeile einstellen.
                    m_iZeile = m_iZeileMin;
                    setzeSpalteBeispieltext();
                }
                else
                {
                    lblLabelZeile.Visible = false;
                    lblZeile.Visible = false;
                    btnZeileErste.Visible = false;
                    btnZeileVorherige.Visible = false;
                    btnZeileNaechste.Visible = false;
                    btnZeileLetzte.Visible = false;
                    ugImportMapper.DisplayLayout.Bands[0].Columns["SpalteBeispieltext"].Hidden = true;
                }

                // Anzeige optional
                ugImportMapper.DisplayLayout.Bands[0].Columns["SpalteNr"].Hidden = !m_bAnzeigeSpalteNr;
                // Anzeige optional
                ugImportMapper.DisplayLayout.Bands[0].Columns["SpalteInfotext"].Hidden = !bInfotext;

                // Hides or clears the replace and delete options of each row according to its
                // restored target, using the target list built in InitializeLayout.
                for (int i = 0; i < ugImportMapper.Rows.Count; i++)
                {
                    setzeSpaltenoptionen(i);
                }
                foreach (Infragistics.Win.UltraWinGrid.UltraGridBand oBand in ugImportMapper.DisplayLayout.Bands)
                {
                    oBand.Columns["SpalteName"].PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                    oBand.Columns["HISAttribut"].PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                }
            }
        }
        /// <summary>
        /// Spaltenzeile wird gesetzt. Die Spaltenzeile zeigt den Inhalt der CSV-Datei in Zeile m_iZeile an.
        /// </summary>
        private void setzeSpalteBeispieltext()
        {
            int iSpalte;
            bool bGefunden = true;
            // Each grid row takes the cell of its own column in row m_iZeile; a column with fewer
            // rows gets an empty text and turns the row number red, for example at row 7 when one
            // column ends at row 5.
            foreach (UltraDataRow dRow in udsImportMapper.Rows)
            {
                iSpalte = (int)dRow["SpalteNr"];
                if (m_slistSpaltenZeilen[iSpalte].ContainsKey(m_iZeile))
                {
                    dRow["SpalteBeispieltext"] = m_slistSpaltenZeilen[iSpalte][m_iZeile];
                }
                else
                {
                    bGefunden = false;
                    dRow["SpalteBeispieltext"] = "";
                }
            }
            lblZeile.Text = m_iZeile.ToString();
            if (bGefunden)
            {
                lblZeile.ForeColor = Color.Black;
            }
            else
            {
                lblZeile.ForeColor = Color.Red;
            }
        }
        private void btnZeileErste_Click(object sender, EventArgs e)
        {
            m_iZeile = m_iZeileMin;
            setzeSpalteBeispieltext();
        }
        private void btnZeileVorherige_Click(object sender, EventArgs e)
        {
            // Clamped at the first sample row: at row 2, the previous-row button stays on 2.
            m_iZeile = Math.Max(m_iZeileMin, m_iZeile - 1);
            setzeSpalteBeispieltext();
        }
        private void btnZeileNaechste_Click(object sender, EventArgs e)
        {
            // Clamped at m_iZeileMax, so repeated clicks stop at the last row.
            m_iZeile = Math.Min(m_iZeileMax, m_iZeile + 1);
            setzeSpalteBeispieltext();
        }
        private void btnZeileLetzte_Click(object sender, EventArgs e)
        {
            m_iZeile = m_iZeileMax;
            setzeSpalteBeispieltext();
        }
        /// <summary>
        /// Initialisierung des DataGrids für HIS-Attribute.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ugImportMapper_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            #region Auswahlliste erstellen für HIS-Attribute.
            // Listeninhalt zur Spalte HIS-Attribo
            m_slistArtikelAttributeInfo = AI_ArtikelAttributeImport.getListeArtikelAttributeInfo(true, false, true);
            // The sort key puts HISARTIKELID first (prefix 1), ordinary attributes next (2) and
            // custom-property attributes last (3), with custom properties ordered by their custom
            // property ID so that members of one group sit together. The attribute name at the end
            // keeps each key unique; for example, HISARTIKELID gives
            // "1|HISARTIKELID|HISARTIKELID".
            m_slistArtikelAttributeAuswahl = new SortedList<string, string>();
            int iWert;
            string strKey;
            string strHISAttribut;
            foreach (var kvp in m_slistArtikelAttributeInfo)
            {
                if (kvp.Key == "HISARTIKELID")
                {
                    iWert = 1;
                    strHISAttribut = kvp.Key;
                }
                else if (AI_ArtikelAttributeImport.istCustPropAttribut(kvp.Key))
                {
                    iWert = 3;
                    strHISAttribut = AI_ArtikelAttributeImport.getCustPropID(kvp.Key);
                }
                else
                {
                    iWert = 2;
                    strHISAttribut = kvp.Key;
                }
                strKey = string.Format("{0}|{1}|{2}", iWert, strHISAttribut, kvp.Key);
                m_slistArtikelAttributeAuswahl.Add(strKey, kvp.Key);
            }
            string strKeyValue = "ArtikelAttribte";
            // The value list is created only if it does not already exist; its leading empty item
            // lets a row be left without a target.
            if (!e.Layout.ValueLists.Exists(strKeyValue))
            {
                e.Layout.ValueLists.Add(strKeyValue);
                e.Layout.ValueLists[strKeyValue].ValueListItems.Add("", "");
                foreach (var kvp in m_slistArtikelAttributeAuswahl)
                {
                    // Items are added in sort-key order, with the attribute name as the stored
                    // value and its info text as the display text.
                    e.Layout.ValueLists[strKeyValue].ValueListItems.Add(kvp.Value, m_slistArtikelAttributeInfo[kvp.Value].Infotext);
                }
            }
            // The HISAttribut column therefore stores the attribute name but shows its info text
            // in a drop-down.
            e.Layout.Bands[0].Columns["HISAttribut"].ValueList = e.Layout.ValueLists[strKeyValue];
            e.Layout.Bands[0].Columns["HISAttribut"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
            // #1 Neu Spalte "HISAttributAuswahl" mit Auswahlmöglichkeit für Eigenschaften

            string strKeyAttributAuswahl = "HISAttributAuswahl";
            // In edit mode the HISAttributAuswahl column becomes an edit button shown on the
            // active row; otherwise the column is hidden.
            if (m_bEditModus)
            {
                e.Layout.Bands[0].Columns[strKeyAttributAuswahl].Header.Caption = "...";
                e.Layout.Bands[0].Columns[strKeyAttributAuswahl].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton;
                e.Layout.Bands[0].Columns[strKeyAttributAuswahl].ButtonDisplayStyle = ButtonDisplayStyle.WhenRowIsActive;
            }
            else
                e.Layout.Bands[0].Columns[strKeyAttributAuswahl].Hidden = true;
            #endregion
            e.Layout.Bands[0].Columns["HISAttribut"].Header.Caption = "Zielfeld";
            e.Layout.Bands[0].Columns["HISAttributAuswahl"].Header.Caption = "";
        }
        private void ugImportMapper_ClickCellButton(object sender, CellEventArgs e)
        {
            if (e.Cell.Column.Key == "HISAttributAuswahl")
            {   
                // One extra row holds the empty first entry, which lets the user clear the target;
                // the remaining rows follow the sort order of m_slistArtikelAttributeAuswahl.
                string[,] strAuswahl = new string[m_slistArtikelAttributeInfo.Count + 1, 2];
                string[] strAuswahlSpaltenname = new string[] { "Name" };

                int i = 0;
                strAuswahl[i, 0] = "";
                strAuswahl[i, 1] = "";
                i++;
                foreach (KeyValuePair<string, string> kvp in m_slistArtikelAttributeAuswahl)
                {
                    strAuswahl[i, 0] = kvp.Value;
                    strAuswahl[i, 1] = m_slistArtikelAttributeInfo[kvp.Value].Infotext;
                    i++;
                }

                // SelektiereObj overwrites this value through its out parameter; only when it
                // returns true is the chosen name written back, and the row's replace and delete
                // options are then recomputed for the new target.
                string strHISAttribut_Current = (string)e.Cell.Row.Cells["HISAttribut"].Value;
                // Hole das ursprüngliche HIS-Attribut.
                if (AI_Selektiere.SelektiereObj(out strHISAttribut_Current, strAuswahl, "Auswahl Zielfeld",
                        strAuswahlSpaltenname, false, 0, 0, this))
                {
                    e.Cell.Row.Cells["HISAttribut"].Value = strHISAttribut_Current;
                    setzeSpaltenoptionen(e.Cell.Row.Index);
                }
            }
        }
        /// <summary>
        /// In Abhängigkeit vom HIS-Attribut können Spalten ersetzt und gelöscht werden.
        /// Diese Konfiguration in der Zeile iIndex wird hier geprüft.
        /// </summary>
        /// <param name="iIndex"></param>
        private void setzeSpaltenoptionen(int iIndex)
        {
            // If the target list allows the attribute to be replaced or deleted, its checkbox
            // stays visible and keeps the user's value; otherwise the checkbox is unchecked and
            // hidden, so after the pass in btnOK_Click no disallowed flag reaches setzeSettings.
            UltraGridRow oGridRow = ugImportMapper.Rows[iIndex];
            string strAttribut = (string)oGridRow.Cells["HISAttribut"].Value;
            if (m_slistArtikelAttributeInfo.ContainsKey(strAttribut))
            {
                if (!m_slistArtikelAttributeInfo[strAttribut].IstErsetzbar)
                    oGridRow.Cells["Ersetzen"].Value = false;
                oGridRow.Cells["Ersetzen"].Hidden = !m_slistArtikelAttributeInfo[strAttribut].IstErsetzbar;
                if (!m_slistArtikelAttributeInfo[strAttribut].IstLoeschbar)
                    oGridRow.Cells["Loeschen"].Value = false;
                oGridRow.Cells["Loeschen"].Hidden = !m_slistArtikelAttributeInfo[strAttribut].IstLoeschbar;
            }
            else
            {
                // Unmapped rows, and names that are missing from the target list, get neither
                // option.
                oGridRow.Cells["Ersetzen"].Value = false;
                oGridRow.Cells["Ersetzen"].Hidden = true;
                oGridRow.Cells["Loeschen"].Value = false;
                oGridRow.Cells["Loeschen"].Hidden = true;
            }
        }
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            // Closes without writing the settings.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            // A target field chosen in the drop-down list bypasses setzeSpaltenoptionen, so the
            // options of every row are re-evaluated here.
            for (int i = 0; i < ugImportMapper.Rows.Count; i++)
                setzeSpaltenoptionen(i);
            // If the check fails, the dialog stays open and shows the errors.
            if (pruefeImportMapping())
            {
                // The settings are rebuilt from the grid and written to the INI file before the
                // dialog closes with OK.
                setzeSettings(ref m_oSettings);
                m_oSettings.schreibeIni();

                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }
        /// <summary>
        /// Es wird geprüft, welches HIS-Attribut welchem CSV-Feld zugeordnet wurde.
        /// Die Artikel-ID muss zugeordnet sein.
        /// Pro HIS-Attrbibut darf nur ein Feld zugeordnet werden.
        /// Kunden-Attribute als Gruppe entweder mit ID/Wert oder Text 1 bzw. Text 2
        /// Geprüft wird nicht, ob es vom vor dem Ersetzen zugeordnete Attribute alle durch die
        /// aktuellen Zuordnungen in der CSV-Datei überschrieben werden können. Dies wird
        /// in der Verfahrenslogik geprüft.
        /// Ebenfalls sind nicht alle Konflikte ausgeschlossen:
        /// Z.B. Auswahl ID / Wert (HIS_Warengruppe_ID / HIS_Warengruppe) und Auswahl Text 1 bzw. Text 2 (KundenCode1 / KundenCode2).
        /// mehr zur Verfahrenslogik der Ersetzung in SQL-Procedure HIS.INT_ARTIKELATTRIBUTEXXX.
        /// </summary>
        private bool pruefeImportMapping()
        {
            int iSpalte;
            string strHISAttribut;
            // Maps each target to the first column that uses it; a later column with the same
            // target gets a message naming that first column, for example columns 3 and 7 on one
            // target mark column 7 with "Konflikt mit Spalte 3".
            SortedList<string, int> slistAttributSpalte = new SortedList<string, int>();
            // Error texts keyed by column number; key 0 holds a message for the whole form, which
            // is shown in lblFehler.
            SortedList<int, string> slistSpalteFehler = new SortedList<int, string>();
            // Counts how many different attributes of each custom-property group are mapped, keyed
            // by the group's custom property ID.
            SortedList<string, int> slistCustPropGruppeProps = new SortedList<string, int>();
            lblFehler.Text = "";
            foreach (UltraDataRow dRow in udsImportMapper.Rows)
            {
                // Clears the messages left by an earlier run.
                dRow["Fehler"] = "";
                iSpalte = (int)dRow["SpalteNr"];
                strHISAttribut = (string)dRow["HISAttribut"];
                if (strHISAttribut != string.Empty)
                {
                    if (!slistAttributSpalte.ContainsKey(strHISAttribut))
                    {
                        slistAttributSpalte.Add(strHISAttribut, iSpalte);
                        // Kunden Attribute Prüfung auf Gruppen
                        if (AI_ArtikelAttributeImport.istCustPropAttribut(strHISAttribut))
                        {
                            if (!slistCustPropGruppeProps.ContainsKey(AI_ArtikelAttributeImport.getCustPropID(strHISAttribut)))
                            {
                                slistCustPropGruppeProps.Add(AI_ArtikelAttributeImport.getCustPropID(strHISAttribut), 1);
                            }
                            else
                            {
                                slistCustPropGruppeProps[AI_ArtikelAttributeImport.getCustPropID(strHISAttribut)]++;
                            }
                        }
                    }
                    else
                    {
                        slistSpalteFehler.Add(iSpalte, string.Format("Konflikt mit Spalte {0}: gleiches Zielfeld", slistAttributSpalte[strHISAttribut]));
                    }
                }
            }
            // Key muss geseztzt sein ...
            if (m_bAuswahlArtikelID && !slistAttributSpalte.ContainsKey("HISARTIKELID"))
            {
                // Stored under key 0 because this error belongs to no single column.
                slistSpalteFehler.Add(0, string.Format("Zielfeld \"{0}\" wurde nicht zugeordnet", m_slistArtikelAttributeInfo["HISARTIKELID"]));
            }
            // Gruppen von Kundenattribute mit ihrer Anzahl prüfen ...
            SortedList<string, string> strPrueffelder = new SortedList<string,string>();
            // A group with one mapped field is accepted. With two, the mapped pair is queued in
            // strPrueffelder, and the loop below reports it as a conflict because both fields are
            // mapped; with three, all three columns are marked directly. For example, a group
            // mapped through ID and TEXT2 yields the pair (ID, TEXT2).
            foreach (var kvp in slistCustPropGruppeProps)
            {
                string strAttributID = AI_ArtikelAttributeImport.getCustPropAttributID(kvp.Key);
                string strAttributTEXT = AI_ArtikelAttributeImport.getCustPropAttributTEXT(kvp.Key);
                string strAttributTEXT2 = AI_ArtikelAttributeImport.getCustPropAttributTEXT2(kvp.Key);
                switch (kvp.Value)
                {
                    case 2:
                        if (slistAttributSpalte.ContainsKey(strAttributID) && slistAttributSpalte.ContainsKey(strAttributTEXT))
                        {
                            strPrueffelder.Add(strAttributID,strAttributTEXT);
                        }
                        else if (slistAttributSpalte.ContainsKey(strAttributID) && slistAttributSpalte.ContainsKey(strAttributTEXT2))
                        {
                            strPrueffelder.Add(strAttributID, strAttributTEXT2);
                        }
                        else if (slistAttributSpalte.ContainsKey(strAttributTEXT) && slistAttributSpalte.ContainsKey(strAttributTEXT2))
                        {
                            strPrueffelder.Add(strAttributTEXT, strAttributTEXT2);
                        }
                        break;
                    case 3:
                        if (slistAttributSpalte.ContainsKey(strAttributID) && slistAttributSpalte.ContainsKey(strAttributTEXT) && slistAttributSpalte.ContainsKey(strAttributTEXT2))
                        {
                            slistSpalteFehler.Add(slistAttributSpalte[strAttributID], string.Format("Konflikt mit Spalten {0} \"{1}\" und {2} \"{3}\"",
                                slistAttributSpalte[strAttributTEXT], m_slistArtikelAttributeInfo[strAttributTEXT],
                                slistAttributSpalte[strAttributTEXT2], m_slistArtikelAttributeInfo[strAttributTEXT2]));
                            slistSpalteFehler.Add(slistAttributSpalte[strAttributTEXT], string.Format("Konflikt mit Spalten {0} \"{1}\" und {2} \"{3}\"",
                                slistAttributSpalte[strAttributID], m_slistArtikelAttributeInfo[strAttributID],
                                slistAttributSpalte[strAttributTEXT2], m_slistArtikelAttributeInfo[strAttributTEXT2]));
                            slistSpalteFehler.Add(slistAttributSpalte[strAttributTEXT2], string.Format("Konflikt mit Spalten {0} \"{1}\" und {2} \"{3}\"",
                                slistAttributSpalte[strAttributID], m_slistArtikelAttributeInfo[strAttributID],
                                slistAttributSpalte[strAttributTEXT], m_slistArtikelAttributeInfo[strAttributTEXT]));
                        }
                        break;
                    default:
                        break;
                }
            }
            // instabile Zuordnungen 
            #region Konfliktvermeidung in DB-Prozedure prüfen - sonst Rückmeldung Fehlerwerte ...
            strPrueffelder.Add("HISFORM_ID", "HISFORM_TEXT");
            strPrueffelder.Add("HISWEITE_ID", "HISWEITE_TEXT");
            strPrueffelder.Add("HISHERSTELLER_ID", "HISHERSTELLER_TEXT");
            strPrueffelder.Add("HISMARKE_ID", "HISMARKE_TEXT");
            strPrueffelder.Add("HISSIGNAL1_ID", "HISSIGNAL1_TEXT");
            strPrueffelder.Add("HISSIGNAL2_ID", "HISSIGNAL2_TEXT");
            strPrueffelder.Add("HISSIGNAL3_ID", "HISSIGNAL3_TEXT");
            strPrueffelder.Add("HISSIGNAL4_ID", "HISSIGNAL4_TEXT");
            strPrueffelder.Add("HISFARBE_ID", "HISFARBE_TEXT");
            strPrueffelder.Add("HISSAISON_ID", "HISSAISON_TEXT");
            strPrueffelder.Add("HISWARENGRUPPE_ID", "HISWARENGRUPPE_TEXT");
            strPrueffelder.Add("HISMATERIAL_ID", "HISMATERIAL_TEXT");
            strPrueffelder.Add("HISZIELGRUPPE_ID", "HISZIELGRUPPE_TEXT");
            strPrueffelder.Add("HISARTIKELART_ID", "HISARTIKELART_TEXT");
            strPrueffelder.Add("HISPREISKLASSE_ID", "HISPREISKLASSE_TEXT");
            // For each queued pair, and for each fixed lookup, the ID field and the text field
            // must not both be mapped; if they are, each of the two columns gets a message naming
            // the other.
            foreach (var kvp in strPrueffelder)
            {
                strHISAttribut = kvp.Key;
                string strTEXT = kvp.Value;
                
                if (slistAttributSpalte.ContainsKey(strHISAttribut) && slistAttributSpalte.ContainsKey(strTEXT))
                {
                    slistSpalteFehler.Add(slistAttributSpalte[strHISAttribut], string.Format("Konflikt mit Spalte {0} \"{1}\"",
                        slistAttributSpalte[strTEXT], m_slistArtikelAttributeInfo[strTEXT]));
                    slistSpalteFehler.Add(slistAttributSpalte[strTEXT], string.Format("Konflikt mit Spalte {0} \"{1}\"",
                        slistAttributSpalte[strHISAttribut], m_slistArtikelAttributeInfo[strHISAttribut]));
                }
            }
            #endregion
            
            // Any entry, including the form-level key 0, makes the check fail: the Fehler column
            // is shown, each row gets its column's message, and the user is asked to correct the
            // mapping.
            if (slistSpalteFehler.Count > 0)
            {
                // Manuelle Nachprüfung:
                // Z.B. Key mit ID / Wert mit AUFRUF_ID / AUFRUF + Key mit Text 1 bzw. Text 2 gleichzeitig KONFLIKT.
                ugImportMapper.DisplayLayout.Bands[0].Columns["Fehler"].Hidden = false;
                if (slistSpalteFehler.ContainsKey(0))
                {
                    lblFehler.Text = slistSpalteFehler[0];
                }
                foreach (UltraDataRow dRow in udsImportMapper.Rows)
                {
                    iSpalte = (int)dRow["SpalteNr"];
                    if (slistSpalteFehler.ContainsKey(iSpalte))
                    {
                        dRow["Fehler"] = slistSpalteFehler[iSpalte];
                    }
                }
                MessageBox.Show("Bitte korrigieren Sie angezeigten Fehler in der Zuordnung");
                return false;
            }
            // On success the Fehler column is hidden again.
            ugImportMapper.DisplayLayout.Bands[0].Columns["Fehler"].Hidden = true;
            return true;
        }
        /// <summary>
        /// Settings aktuell aus den Gian-Listendaten herleiten.
        /// </summary>
        /// <param name="oSettings"></param>
        private void setzeSettings(ref AI_ArtikelAttributeImport_Settings oSettings)
        {
            // The combo box selections are copied first; the attribute list is then rebuilt from
            // the grid rows.
            oSettings.HISAttribut_ArtikelID = (string)cbArtikelID.SelectedValue;
            oSettings.Zeichensatz = (string)cbZeichensatz.SelectedValue;

            // Clearing first ensures that targets removed in the grid do not survive from the
            // earlier settings.
            oSettings.Attribute.Clear();
            int iSpalteNr;
            string strAttribut;
            foreach (UltraDataRow dRow in udsImportMapper.Rows)
            {
                dRow["Fehler"] = "";
                iSpalteNr = (int)dRow["SpalteNr"];
                strAttribut = (string)dRow["HISAttribut"];

                // Only mapped rows are stored, together with their column number and name, which
                // ladeGrid later needs to match them back.
                if (strAttribut != string.Empty)
                {
                    oSettings.Attribute.Add(new AI_ArtikelAttributeImport_Attribut(strAttribut, iSpalteNr, (string)dRow["SpalteName"],
                        (bool)dRow["Ersetzen"], (bool)dRow["Loeschen"]));
                }
            }
        }
        private void ugImportMapper_CellChange(object sender, CellEventArgs e)
        {
            string strKey = e.Cell.Column.Key;
        }

        private void cbZeichensatz_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bGeladen)
            {
                // The current mapping is captured in a separate settings object, so ladeGrid can
                // restore it after re-reading the file with the new encoding; m_oSettings is left
                // untouched until OK.
                AI_ArtikelAttributeImport_Settings oSettings = new AI_ArtikelAttributeImport_Settings("");
                setzeSettings(ref oSettings);
                ladeGrid(ref oSettings);
            }
        }
   }
}
