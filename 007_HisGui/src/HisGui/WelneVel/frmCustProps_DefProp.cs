/*
 * Dialog for creating or editing one article attribute definition stored in the DEFPROPS table.
 * Load sizes the inputs from table field widths and fills the data type, collection and mapping
 * combo boxes from fixed rows and the DEFCOLLS table. When an ID was given, it reads that record,
 * then asks globaleFunktionen.pruefeDefPropBenutzt whether the field structure may still change.
 * While the user edits, setzeOptionen, the collection handler and nudLaenge_ValueChanged keep
 * type, length and decimals within the limits in m_slistDatatypeMaxLen. On OK, Speichern validates
 * the input, writes the DEFPROPS row and syncs the DEFPR2WG group rows; the dialog closes only
 * when it returns true.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Collections;

namespace HisGui.WelneVel
{
    public partial class frmCustProps_DefProp : HISForm.AI_Form
    {
        /// <summary>
        /// Key of the record being edited; empty means a new record. Speichern sets it to the
        /// zero-padded new key as soon as the row is appended, and getID hands it back to the
        /// caller.
        /// </summary>
        private string m_strID = "";
        /// <summary>
        /// Set only at the very end of Load, so radMitListe_1_CheckedChanged does not reload
        /// collection values while Load is still assigning controls.
        /// </summary>
        private bool m_bLoadOK = false;

        /// <summary>
        /// Values read from the stored record in manual-entry mode. setzeOptionen restores length
        /// and decimals from them when an existing record is switched back to its original data
        /// type.
        /// </summary>
        private bool m_bMITLISTE_ORG = false;
        private string m_strDATATYPE_ORG = "";
        private int m_iLAENGE_ORG = 0;
        private int m_iDEZ_ORG = 0;
        /// <summary>
        /// Edit mode passed by the caller. Only the value 1 lets the data structure change, and for
        /// IDs outside 1000..7999 it also decides whether name and short name are editable.
        /// </summary>
        private int m_iModusBearbeiten = 0;

        /// <summary>
        /// Maximum length per data type code: L is 1, D is 8, and C and N take the width of the
        /// VALUE field in ARTCUSTC and ARTCUSTN. Every later lookup by code needs its key present,
        /// and C and N are only added when those tables open.
        /// </summary>
        private SortedList<string, int> m_slistDatatypeMaxLen = new SortedList<string, int>();
        /// <summary>
        /// True when the current user's id equals int.MaxValue, evaluated once when the form is
        /// constructed. It lowers the smallest accepted new ID from m_iMinID to 1.
        /// </summary>
        private bool m_bAdmin = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId() == int.MaxValue;


        /// <summary>
        /// Digit count of a DEFPROPS ID. Load replaces the default 4 with the width of the ID
        /// field, and new keys are zero-padded to this width.
        /// </summary>
        private int m_iLenID = 4;
        /// <summary>
        /// Bounds for IDs typed by the user or proposed by btnNummer; m_bAdmin replaces the lower
        /// bound with 1.
        /// </summary>
        private int m_iMinID = 1000;
        private int m_iMaxID = 7999;


        /// <summary>
        /// An empty strID opens the dialog for a new record; iModusBearbeiten is kept for the
        /// enabling rules in Load.
        /// </summary>
        public frmCustProps_DefProp(string strID, int iModusBearbeiten)
        {
            InitializeComponent();
            m_strID = strID;
            m_iModusBearbeiten = iModusBearbeiten;
        }

        public string getID()
        {
            return m_strID;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Speichern shows its own messages on failure, so the dialog closes with OK only after
            // a successful save.
            if (Speichern())
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// The steps run in this order because later ones depend on earlier ones. The length table
        /// must exist before any data type is selected, since selecting one fires setzeOptionen.
        /// The enabling at the end overrides whatever the event handlers set while values were
        /// assigned.
        /// </summary>
        private void frmCustProps_DefProp_Load(object sender, EventArgs e)
        {
            //Form-Controls "AI-Translate"
            translateConrols(Controls);

            m_slistDatatypeMaxLen.Add("L", 1);
            // HISTop positions on a record so GetStr can return the untrimmed VALUE string; its
            // length serves as the field width.
            using (TaldeVik.DBDatei dbdateiARTCUST = new TaldeVik.DBDatei("ARTCUSTC"))
            {
                if (dbdateiARTCUST.isValid())
                {
                    dbdateiARTCUST.HISTop();
                    m_slistDatatypeMaxLen.Add("C", dbdateiARTCUST.GetStr("VALUE").Length);
                    dbdateiARTCUST.close();
                }
            }
            m_slistDatatypeMaxLen.Add("D", 8);
            using (TaldeVik.DBDatei dbdateiARTCUST = new TaldeVik.DBDatei("ARTCUSTN"))
            {
                if (dbdateiARTCUST.isValid())
                {
                    dbdateiARTCUST.HISTop();
                    m_slistDatatypeMaxLen.Add("N", dbdateiARTCUST.GetStr("VALUE").Length);
                    dbdateiARTCUST.close();
                }
            }

            //Datatypes
            DataTable dtDatatypes = new DataTable();
            dtDatatypes.Columns.Add(new DataColumn("ID", typeof(string)));
            dtDatatypes.Columns.Add(new DataColumn("Text", typeof(string)));

            // Fixed data type choices. Their ID values are the codes used as keys in
            // m_slistDatatypeMaxLen and stored in DATATYPE.
            DataRow drowDatatype = dtDatatypes.Rows.Add();
            drowDatatype["ID"] = "C";
            drowDatatype["Text"] = "Text";

            drowDatatype = dtDatatypes.Rows.Add();
            drowDatatype["ID"] = "N";
            drowDatatype["Text"] = "Zahl";

            drowDatatype = dtDatatypes.Rows.Add();
            drowDatatype["ID"] = "L";
            drowDatatype["Text"] = "Logisch (Ja/Nein)";

            drowDatatype = dtDatatypes.Rows.Add();
            drowDatatype["ID"] = "D";
            drowDatatype["Text"] = "Datum";

            cbDatatype.DataSource = dtDatatypes;
            cbDatatype.ValueMember = "ID";
            cbDatatype.DisplayMember = "Text";


            //Datagroups
            DataTable dtDatagroups = new DataTable();
            dtDatagroups.Columns.Add(new DataColumn("ID", typeof(string)));
            dtDatagroups.Columns.Add(new DataColumn("Text", typeof(string)));

            // A blank first row lets the collection combo show no selection. Speichern treats an
            // empty value as no collection and fails without a message.
            DataRow drowDatagroup = dtDatagroups.Rows.Add();
            drowDatagroup["ID"] = "";
            drowDatagroup["Text"] = "";

            using (TaldeVik.DBDatei dbdateiDEFCOLLS = new TaldeVik.DBDatei("DEFCOLLS"))
            {
                if (dbdateiDEFCOLLS.isValid() && dbdateiDEFCOLLS.select("DEFCOLLS") == TaldeVik.DBCode.__r4success)
                {
                    dbdateiDEFCOLLS.HISTop();
                    while (!dbdateiDEFCOLLS.eof())
                    {
                        // One row per DEFCOLLS record, with the ID untrimmed and NAME trimmed.
                        drowDatagroup = dtDatagroups.Rows.Add();
                        drowDatagroup["ID"] = dbdateiDEFCOLLS.GetStr("ID");
                        drowDatagroup["Text"] = dbdateiDEFCOLLS.GetTrim("NAME");

                        dbdateiDEFCOLLS.HISSkip();
                    }
                }
                if (dbdateiDEFCOLLS.isValid())
                {
                    dbdateiDEFCOLLS.close();
                }
            }

            cbCollID.DataSource = dtDatagroups;
            cbCollID.ValueMember = "ID";
            cbCollID.DisplayMember = "Text";

            // Only the blank row means no collections exist, so the list/no-list choice is locked.
            if (dtDatagroups.Rows.Count == 1)
            {
                radMitListe_0.Enabled = false;
                radMitListe_1.Enabled = false;
            }


            //Mapping
            DataTable dtMappings = new DataTable();
            dtMappings.Columns.Add(new DataColumn("ID", typeof(string)));
            dtMappings.Columns.Add(new DataColumn("Text", typeof(string)));

            // Mapping choices. Each ID is also the name of a DEFPROPS column, which Speichern sets
            // to "1" for the selected entry.
            DataRow drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "";
            drowMapping["Text"] = "";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "AART2CUST";
            drowMapping["Text"] = "Artikelart";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "FARB2CUST";
            drowMapping["Text"] = "Farbe";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "FORM2CUST";
            drowMapping["Text"] = "Form";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "HERK2CUST";
            drowMapping["Text"] = "Herkunftsland";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "LIEF2CUST";
            drowMapping["Text"] = "Hersteller";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "MAT2CUST";
            drowMapping["Text"] = "Material";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "PRKL2CUST";
            drowMapping["Text"] = "Preisklasse";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "SAIS2CUST";
            drowMapping["Text"] = "Saison";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "FKEN2CUST";
            drowMapping["Text"] = "Signal";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "WG2CUST";
            drowMapping["Text"] = "Warengruppe";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "WEIT2CUST";
            drowMapping["Text"] = "Weite";

            drowMapping = dtMappings.Rows.Add();
            drowMapping["ID"] = "ZIEL2CUST";
            drowMapping["Text"] = "Zielgruppe";

            cbMapping.DataSource = dtMappings;
            cbMapping.ValueMember = "ID";
            cbMapping.DisplayMember = "Text";

            if (dtMappings.Rows.Count == 1)
            {
                radMitListe_0.Enabled = false;
                radMitListe_1.Enabled = false;
            }


            using (TaldeVik.DBDatei dbdateiDEFPROPS = new TaldeVik.DBDatei("DEFPROPS"))
            {
                if (dbdateiDEFPROPS.isValid() && dbdateiDEFPROPS.select("DEFPROPS") == TaldeVik.DBCode.__r4success)
                {
                    // Input limits come from the DEFPROPS field widths, so the text boxes accept
                    // no more characters than the column holds.
                    m_iLenID = dbdateiDEFPROPS.GetStr("ID").Length;
                    txtNummer.MaxLength = m_iLenID;

                    // The position maximum is a string of nines as long as the POS field; a width
                    // of 3 gives 999.
                    nudPos.Maximum = Convert.ToInt32(new string('9', dbdateiDEFPROPS.GetStr("POS").Length));
                    txtKurzname.MaxLength = dbdateiDEFPROPS.GetStr("KURZNAME").Length;
                    txtName.MaxLength = dbdateiDEFPROPS.GetStr("NAME").Length;
                    txtMaske.MaxLength = dbdateiDEFPROPS.GetStr("MASKE").Length;

                    if (m_strID != string.Empty)
                    {
                        // If the seek fails, the controls keep their designer defaults.
                        if (dbdateiDEFPROPS.HISSeek(m_strID) == TaldeVik.DBCode.__r4success)
                        {
                            dbdateiDEFPROPS.HISLock();

                            txtNummer.Text = dbdateiDEFPROPS.GetStr("ID");
                            // A blank POS counts as 0; otherwise the trimmed digits are parsed as
                            // Int16.
                            if (dbdateiDEFPROPS.GetTrim("POS") == string.Empty)
                            {
                                nudPos.Value = 0;
                            }
                            else
                            {
                                nudPos.Value = Convert.ToInt16(dbdateiDEFPROPS.GetTrim("POS"));
                            }
                            txtKurzname.Text = dbdateiDEFPROPS.GetTrim("KURZNAME");
                            txtName.Text = dbdateiDEFPROPS.GetTrim("NAME");
                            // List mode takes its type and length from the chosen collection.
                            // Setting SelectedValue raises cbCollID_SelectedIndexChanged, which
                            // copies them from DEFCOLLS.
                            if (dbdateiDEFPROPS.GetBool("MITLISTE"))
                            {
                                m_bMITLISTE_ORG = true;
                                radMitListe_1.Checked = m_bMITLISTE_ORG;

                                cbCollID.SelectedValue = dbdateiDEFPROPS.GetTrim("COLL_ID");
                            }
                            else
                            {
                                m_bMITLISTE_ORG = true;

                                // Manual mode keeps the stored type, length and decimals as
                                // originals for setzeOptionen and shows them in the controls.
                                m_strDATATYPE_ORG = dbdateiDEFPROPS.GetTrim("DATATYPE");
                                m_iLAENGE_ORG = dbdateiDEFPROPS.GetInt("LAENGE");
                                m_iDEZ_ORG = dbdateiDEFPROPS.GetInt("DEZ");
                                radMitListe_0.Checked = true;
                                // Setting the type raises setzeOptionen, which sets the length and
                                // decimals limits for that type and restores the originals just
                                // stored.
                                cbDatatype.SelectedValue = m_strDATATYPE_ORG;
                                nudLaenge.Value = m_iLAENGE_ORG;
                                nudDez.Value = m_iDEZ_ORG;
                                txtMaske.Text = dbdateiDEFPROPS.GetTrim("MASKE");
                            }
                            chkIstPflicht.Checked = dbdateiDEFPROPS.GetBool("ISTPFLICHT");
                            chkShopExport.Checked = dbdateiDEFPROPS.GetBool("SHOPEXPORT");
                            chkListeAUSW.Checked = dbdateiDEFPROPS.GetBool("LISTENAUSW");
                            chkAnzeigKass.Checked = dbdateiDEFPROPS.GetBool("ANZEIGKASS");

                            //WG-Zuordnung
                            chkDEFPR2WG.Checked = dbdateiDEFPROPS.GetBool("DEFPR2WG");
                            // The group list is read through the DEFPR2W2 index, starting at the
                            // first row for this ID and stopping when the ID changes or the table
                            // ends. Trimmed WARGRP values are joined with commas, so rows 10 and
                            // 20 give "10,20".
                            if (chkDEFPR2WG.Checked)
                            {
                                using (TaldeVik.DBDatei datei = new TaldeVik.DBDatei("DEFPR2WG"))
                                {
                                    if (datei.isValid() && datei.select("DEFPR2W2") == TaldeVik.DBCode.__r4success)
                                    {
                                        if (datei.HISSeek(m_strID) == TaldeVik.DBCode.__r4success)
                                        {
                                            while ((datei.GetStr("ID") == m_strID) && !datei.eof())
                                            {
                                                txtDEFPR2WG.Text += (datei.GetTrim("WARGRP") + ",");

                                                datei.HISSkip();
                                            }
                                        }
                                        txtDEFPR2WG.Text = txtDEFPR2WG.Text.TrimEnd(',');
                                    }
                                    if (datei.isValid())
                                    {
                                        datei.close();
                                    }
                                }
                            }

                            // The first mapping column holding "1", checked in this fixed order,
                            // picks the combo entry; if none holds "1", the blank entry is
                            // selected.
                            if (radMitListe_1.Checked)
                            {
                                if (dbdateiDEFPROPS.GetTrim("AART2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "AART2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("FARB2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "FARB2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("FKEN2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "FKEN2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("FORM2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "FORM2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("LIEF2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "LIEF2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("MAT2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "MAT2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("PRKL2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "PRKL2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("SAIS2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "SAIS2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("WEIT2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "WEIT2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("WG2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "WG2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("ZIEL2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "ZIEL2CUST";
                                }
                                else if (dbdateiDEFPROPS.GetTrim("HERK2CUST") == "1")
                                {
                                    cbMapping.SelectedValue = "HERK2CUST";
                                }
                                else
                                {
                                    cbMapping.SelectedValue = "";
                                }
                            }
                            else
                            {
                                // Mapping applies only to list mode, so it is blanked and locked
                                // otherwise.
                                cbMapping.SelectedValue = "";
                                cbMapping.Enabled = false;
                            }
                        }
                    }
                    else
                    {
                        // New record defaults: manual entry, text type at its maximum length, no
                        // decimals and an empty mask.
                        radMitListe_0.Checked = true;
                        cbDatatype.SelectedValue = "C";
                        nudLaenge.Value = m_slistDatatypeMaxLen["C"];
                        nudDez.Value = 0;
                        txtMaske.Text = "";
                    }
                }
                if (dbdateiDEFPROPS.isValid())
                {
                    dbdateiDEFPROPS.close();
                }
            }


            //Soll Datenstruktur geändert werden?
            bool bDatenstrukturVeraenderbar = false;
            // The structure may change only in edit mode 1 with dorraTor off, and only when
            // pruefeDefPropBenutzt reports the attribute as unused for its current list flag and
            // type. In every other mode, even for a new record, the structure controls end up
            // disabled.
            if (m_iModusBearbeiten == 1 && !MiroRo.Misc.AI_Einstellungen.dorraTor)
            {
                //Datenstruktur änderbar?
                bDatenstrukturVeraenderbar = !globaleFunktionen.pruefeDefPropBenutzt(m_strID, radMitListe_1.Checked, cbDatatype.SelectedValue.ToString());
            }

            //Felder einstellen
            lblHinweisDS.Visible = m_iModusBearbeiten == 1 && !MiroRo.Misc.AI_Einstellungen.dorraTor && !bDatenstrukturVeraenderbar;
            // A number can only be typed in, or proposed with btnNummer, for a new record.
            txtNummer.Enabled = m_strID == string.Empty;
            btnNummer.Visible = m_strID == string.Empty;
            if (m_strID != string.Empty)
            {
                // For IDs outside 1000..7999, names are editable only in mode 1. Inside that range
                // they keep the designer's enabled state.
                if (Convert.ToInt32(m_strID) <= 999 || Convert.ToInt32(m_strID) >= 8000)
                {
                    txtName.Enabled = m_iModusBearbeiten == 1;
                    txtKurzname.Enabled = m_iModusBearbeiten == 1;
                }
            }

            // These lines run after all value assignments, so they override whatever setzeOptionen
            // enabled while Load was raising change events.
            radMitListe_0.Enabled = bDatenstrukturVeraenderbar;
            cbDatatype.Enabled = bDatenstrukturVeraenderbar;
            nudLaenge.Enabled = bDatenstrukturVeraenderbar;
            nudDez.Enabled = bDatenstrukturVeraenderbar;
            txtMaske.Enabled = bDatenstrukturVeraenderbar;
            radMitListe_1.Enabled = bDatenstrukturVeraenderbar;
            cbCollID.Enabled = bDatenstrukturVeraenderbar;

            m_bLoadOK = true;
        }

        /// <summary>
        /// Both radio handlers reapply the enabling rules, using the type code from the row bound
        /// to the data type combo.
        /// </summary>
        private void radMitListe_0_CheckedChanged(object sender, EventArgs e)
        {
            setzeOptionen(radMitListe_1.Checked, ((DataRowView)cbDatatype.SelectedItem).Row["ID"].ToString());
        }

        private void radMitListe_1_CheckedChanged(object sender, EventArgs e)
        {
            setzeOptionen(radMitListe_1.Checked, ((DataRowView)cbDatatype.SelectedItem).Row["ID"].ToString());
            
            // After Load, every change of this radio reruns the collection handler. That handler
            // copies type and length from the selected collection when the collection is found in
            // DEFCOLLS.
            if (m_bLoadOK)
            {
                cbCollID_SelectedIndexChanged(cbCollID, new EventArgs());
            }
        }

        private void cbDatatype_SelectedIndexChanged(object sender, EventArgs e)
        {
            setzeOptionen(radMitListe_1.Checked, ((DataRowView)cbDatatype.SelectedItem).Row["ID"].ToString());
        }

        /// <summary>
        /// Enables the structure controls for the chosen mode and type, and keeps length and
        /// decimals inside the type's limits. List mode leaves only the collection editable; length
        /// needs type C or N, decimals need N, and the mask needs C.
        /// </summary>
        private void setzeOptionen(bool bMitListe, string strDatatype)
        {
            cbCollID.Enabled = bMitListe;
            cbDatatype.Enabled = !bMitListe;
            nudLaenge.Enabled = !bMitListe && (strDatatype == "C" || strDatatype == "N");
            nudDez.Enabled = !bMitListe && strDatatype == "N";
            txtMaske.Enabled = !bMitListe && strDatatype == "C";

            // The value is clamped before the maximum is lowered. For example, switching from C
            // with length 20 to D sets both the length and its maximum to 8.
            if (m_slistDatatypeMaxLen[strDatatype] < Convert.ToInt16(nudLaenge.Value))
            {
                nudLaenge.Value = m_slistDatatypeMaxLen[strDatatype];
            }
            nudLaenge.Maximum = m_slistDatatypeMaxLen[strDatatype];
            // When an existing record returns to its stored type in manual mode, its stored length
            // replaces the clamped one.
            if (m_strID != string.Empty && !bMitListe && strDatatype == m_strDATATYPE_ORG)
            {
                nudLaenge.Value = m_iLAENGE_ORG;
            }

            // For numbers, two positions of the length limit are kept out of the decimals: if N
            // allows 12, decimals allow at most 10. Other types get 0 decimals with a maximum of
            // 0.
            if (strDatatype == "N")
            {
                if (m_slistDatatypeMaxLen[strDatatype] - 2 < Convert.ToInt16(nudDez.Value))
                {
                    nudDez.Value = m_slistDatatypeMaxLen[strDatatype] - 2;
                }
                nudDez.Maximum = m_slistDatatypeMaxLen[strDatatype] - 2;
                if (m_strID != string.Empty && !bMitListe && strDatatype == m_strDATATYPE_ORG)
                {
                    nudDez.Value = m_iDEZ_ORG;
                }
            }
            else
            {
                nudDez.Value = 0;
                nudDez.Maximum = 0;
            }
        }

        /// <summary>
        /// Copies type and length from the selected DEFCOLLS record, clears decimals and mask, and
        /// shows its SHOWVAL2 flag. A blank or unknown ID leaves the controls unchanged.
        /// </summary>
        private void cbCollID_SelectedIndexChanged(object sender, EventArgs e)
        {
            string strCollID = cbCollID.SelectedValue.ToString();

            using (TaldeVik.DBDatei dbdateiDEFCOLLS = new TaldeVik.DBDatei("DEFCOLLS"))
            {
                if (dbdateiDEFCOLLS.isValid() && dbdateiDEFCOLLS.select("DEFCOLLS") == TaldeVik.DBCode.__r4success)
                {
                    if (dbdateiDEFCOLLS.HISSeek(strCollID) == TaldeVik.DBCode.__r4success)
                    {
                        cbDatatype.SelectedValue = dbdateiDEFCOLLS.GetTrim("DATATYPE");
                        nudLaenge.Value = dbdateiDEFCOLLS.GetInt("LAENGE");
                        nudDez.Value = 0;
                        txtMaske.Text = "";
                        chkShowVal2.Checked = dbdateiDEFCOLLS.GetBool("SHOWVAL2");
                    }
                }
                if (dbdateiDEFCOLLS.isValid())
                {
                    dbdateiDEFCOLLS.close();
                }
            }
        }

        /// <summary>
        /// Returns true only when the DEFPROPS row was written and the group rows were processed.
        /// It derives type and length, checks the ID (new records only), the name and the short
        /// name, then creates or finds the row, writes every field and syncs DEFPR2WG.
        /// </summary>
        private bool Speichern()
        {
            bool bRet = false;

            //Datentype
            string strDatatype = string.Empty;
            int iLaenge = 0;
            int iDez = 0;
            string strMaske = "";
            bool bShowVal2 = false;
            // In list mode, type, length and SHOWVAL2 come from the selected collection's record
            // rather than from the controls, and decimals and mask stay empty.
            if (radMitListe_1.Checked)
            {
                using (TaldeVik.DBDatei dbdateiDEFCOLLS = new TaldeVik.DBDatei("DEFCOLLS"))
                {
                    if (dbdateiDEFCOLLS.isValid() && dbdateiDEFCOLLS.select("DEFCOLLS") == TaldeVik.DBCode.__r4success)
                    {
                        if (cbCollID.SelectedValue.ToString() != string.Empty && dbdateiDEFCOLLS.HISSeek(cbCollID.SelectedValue.ToString()) == TaldeVik.DBCode.__r4success)
                        {
                            strDatatype = dbdateiDEFCOLLS.GetStr("DATATYPE");
                            iLaenge = dbdateiDEFCOLLS.GetInt("LAENGE");
                            iDez = 0;
                            strMaske = "";
                            bShowVal2 = dbdateiDEFCOLLS.GetBool("SHOWVAL2");
                        }
                    }
                }
            }
            else
            {
                strDatatype = cbDatatype.SelectedValue.ToString();
                iLaenge = Convert.ToInt32(nudLaenge.Value);
                iDez = Convert.ToInt32(nudDez.Value);
                strMaske = txtMaske.Text.Trim();
                bShowVal2 = false;
            }

            // An empty type means list mode without a collection found in DEFCOLLS; the save stops
            // without a message.
            if (strDatatype == string.Empty)
            {
                return bRet;
            }


            //ID
            string strID = txtNummer.Text.Trim();
            int iID = 0;
            // Only a new record's typed number is checked. It must parse and lie in
            // iMin..m_iMaxID, which is 1000..7999, or 1..7999 when m_bAdmin is true.
            if (m_strID == string.Empty)
            {
                int iMin = m_bAdmin ? 1 : m_iMinID;
                if (strID == string.Empty || !int.TryParse(strID, out iID) || iID < iMin || iID > m_iMaxID)
                {
                    MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 38, iMin, m_iMaxID));
                    txtNummer.Focus();
                    return bRet;
                }
            }

            //Name
            if (txtName.Text.Trim() == string.Empty)
            {
                MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 36));
                txtName.Focus();
                return bRet;
            }
            //Kurzname
            if (txtKurzname.Text.Trim() == string.Empty)
            {
                MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 43));
                txtKurzname.Focus();
                return bRet;
            }

            using (TaldeVik.DBDatei dbdateiDEFPROPS = new TaldeVik.DBDatei("DEFPROPS"))
            {
                if (dbdateiDEFPROPS.isValid() && dbdateiDEFPROPS.select("DEFPROPS") == TaldeVik.DBCode.__r4success)
                {
                    // SetAutoAZ is switched off here, and SchreibeAZ is called explicitly after
                    // the field writes below.
                    dbdateiDEFPROPS.SetAutoAZ(false);

                    if (m_strID == string.Empty)
                    {
                        // The number is zero-padded to the ID width: the format "{0:D04}" turns 42
                        // into "0042".
                        strID = string.Format("{0:D0" + m_iLenID.ToString() + "}", iID);
                        // A free key gets a new row that at first holds only the ID. m_strID is
                        // set right away, so the group sync below and getID use the new key. An
                        // existing key is refused with a message.
                        if (dbdateiDEFPROPS.HISSeek(strID) != TaldeVik.DBCode.__r4success)
                        {
                            dbdateiDEFPROPS.NeuAppend();
                            dbdateiDEFPROPS.HISLock();
                            dbdateiDEFPROPS.Put("ID", strID);
                            dbdateiDEFPROPS.unlock();
                            m_strID = strID;
                        }
                        else
                        {
                            MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 39));
                            txtNummer.Focus();
                            strID = "";
                        }
                    }
                    else
                    {
                        strID = m_strID;
                        // If the record cannot be found any more, nothing is written.
                        if (dbdateiDEFPROPS.HISSeek(strID) != TaldeVik.DBCode.__r4success)
                        {
                            MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 40));
                            strID = "";
                        }
                    }

                    if (strID != string.Empty)
                    {
                        // Fields are written only when the current row really carries this key.
                        if (dbdateiDEFPROPS.GetTrim("ID") == strID)
                        {
                            dbdateiDEFPROPS.HISLock();
                            // POS is written zero-padded to the width of the POS field; with a
                            // width of 3, position 7 becomes "007".
                            dbdateiDEFPROPS.Put("POS", string.Format("{0:D0" + dbdateiDEFPROPS.GetStr("POS").Length.ToString() + "}", Convert.ToInt32(nudPos.Value)));
                            dbdateiDEFPROPS.Put("KURZNAME", txtKurzname.Text);
                            dbdateiDEFPROPS.Put("NAME", txtName.Text);
                            if (radMitListe_1.Checked)
                            {
                                dbdateiDEFPROPS.Put("MITLISTE", true);
                                dbdateiDEFPROPS.Put("COLL_ID", cbCollID.SelectedValue.ToString());
                            }
                            else
                            {
                                dbdateiDEFPROPS.Put("MITLISTE", false);
                                dbdateiDEFPROPS.Put("COLL_ID", "");
                            }
                            dbdateiDEFPROPS.Put("DATATYPE", strDatatype);
                            dbdateiDEFPROPS.Put("LAENGE", iLaenge);
                            dbdateiDEFPROPS.Put("DEZ", iDez);
                            dbdateiDEFPROPS.Put("MASKE", strMaske);
                            dbdateiDEFPROPS.Put("SHOWVAL2", bShowVal2);
                            dbdateiDEFPROPS.Put("ISTPFLICHT", chkIstPflicht.Checked);
                            dbdateiDEFPROPS.Put("SHOPEXPORT", chkShopExport.Checked);
                            dbdateiDEFPROPS.Put("LISTENAUSW", chkListeAUSW.Checked);
                            dbdateiDEFPROPS.Put("ANZEIGKASS", chkAnzeigKass.Checked);
                            // At most one mapping column receives "1": the selected one, and only
                            // in list mode. All others are blanked.
                            dbdateiDEFPROPS.Put("AART2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "AART2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("FARB2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "FARB2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("FKEN2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "FKEN2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("FORM2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "FORM2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("LIEF2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "LIEF2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("MAT2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "MAT2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("PRKL2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "PRKL2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("SAIS2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "SAIS2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("WEIT2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "WEIT2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("WG2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "WG2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("ZIEL2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "ZIEL2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("HERK2CUST", radMitListe_1.Checked && cbMapping.SelectedValue.ToString() == "HERK2CUST" ? "1" : "");
                            dbdateiDEFPROPS.Put("DEFPR2WG", chkDEFPR2WG.Checked ? "1" : "");

                            dbdateiDEFPROPS.SchreibeAZ();
                            dbdateiDEFPROPS.unlock();

                            // Brings the DEFPR2WG rows for this key, read through the DEFPR2W2
                            // index, in line with the comma list in txtDEFPR2WG.
                            using (TaldeVik.DBDatei datei = new TaldeVik.DBDatei("DEFPR2WG"))
                            {
                                if (datei.isValid() && datei.select("DEFPR2W2") == TaldeVik.DBCode.__r4success)
                                {
                                    if (chkDEFPR2WG.Checked)
                                    {
                                        // Rows whose group is still listed are kept and removed
                                        // from lstWG; the rest are queued for deletion. After the
                                        // scan the queued rows are deleted and the remaining list
                                        // entries appended. For example, stored 10,20 and text
                                        // "20,30" deletes 10, keeps 20 and appends 30.
                                        List<string> lstWG = txtDEFPR2WG.Text.Split(',').ToList();
                                        List<string> lstWG_DELETE = new List<string>();
                                        if (datei.HISSeek(m_strID) == TaldeVik.DBCode.__r4success)
                                        {
                                            while ((datei.GetStr("ID") == m_strID) && !datei.eof())
                                            {
                                                if (lstWG.Contains(datei.GetTrim("WARGRP")))
                                                {
                                                    lstWG.Remove(datei.GetTrim("WARGRP"));
                                                }
                                                else
                                                {
                                                    lstWG_DELETE.Add(datei.GetTrim("WARGRP"));
                                                }

                                                datei.HISSkip();
                                            }
                                        }

                                        foreach (string strWG in lstWG_DELETE)
                                        {
                                            // Each queued row is found by the combined key: the ID
                                            // followed by the group padded to the WARGRP width.
                                            if (datei.HISSeek(m_strID + (strWG.PadRight(datei.GetStr("WARGRP").Length))) == TaldeVik.DBCode.__r4success)
                                            {
                                                datei.HISLock();
                                                datei.LoeschSatz();
                                                datei.unlock();
                                            }
                                        }

                                        foreach (string strWG in lstWG)
                                        {
                                            datei.NeuAppend();
                                            datei.HISLock();
                                            datei.Put("ID", m_strID);
                                            datei.Put("WARGRP", strWG);
                                            datei.unlock();
                                        }
                                    }
                                    else
                                    {
                                        //Alles löschen
                                        while (datei.HISSeek(m_strID) == TaldeVik.DBCode.__r4success)
                                        {
                                            // Each pass seeks the first remaining row for this key
                                            // and deletes it; the loop ends when the seek fails.
                                            datei.HISLock();
                                            datei.LoeschSatz();
                                            datei.unlock();
                                        }
                                    }
                                }
                                if (datei.isValid())
                                {
                                    datei.close();
                                }
                            }


                            bRet = true;
                        }
                    }
                }
                if (dbdateiDEFPROPS.isValid())
                {
                    dbdateiDEFPROPS.close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// On true, the groups returned by AI_Selektiere.SelektiereWarGrp replace the text as a
        /// comma list.
        /// </summary>
        private void btnDEFPR2WG_Click(object sender, EventArgs e)
        {
            string[] strWGs = null;
            if (txtDEFPR2WG.Text != string.Empty)
            {
                strWGs = txtDEFPR2WG.Text.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
            }


            if (AI_Selektiere.SelektiereWarGrp(out strWGs, true, 1, this))
            {
                string strWGTemp = "";
                foreach (string st in strWGs)
                {
                    strWGTemp += (st + ",");
                }
                // Trim(',') drops the trailing comma left by the loop, so groups 10 and 20 give
                // "10,20".
                txtDEFPR2WG.Text = strWGTemp.Trim(',');
            }
        }

        private void chkDEFPR2WG_CheckedChanged(object sender, EventArgs e)
        {
            // The text box itself stays disabled, so groups change only through this button.
            btnDEFPR2WG.Enabled = chkDEFPR2WG.Checked;
        }

        /// <summary>
        /// Proposes the lowest unused ID from m_iMinID upward, starting at no less than 2000 when
        /// dorraTor is set, by seeking each zero-padded candidate. With 1000 and 1001 taken it
        /// shows "1002". Past m_iMaxID, or when DEFPROPS cannot be opened and iFreieID stays 0, a
        /// message appears instead.
        /// </summary>
        private void btnNummer_Click(object sender, EventArgs e)
        {
            int iFreieID = 0;
            string strFreieID = "";
            using (TaldeVik.DBDatei dbdatei = new TaldeVik.DBDatei("DEFPROPS"))
            {
                if (dbdatei.isValid() && dbdatei.select("DEFPROPS") == TaldeVik.DBCode.__r4success)
                {
                    iFreieID = m_iMinID;

                    if (MiroRo.Misc.AI_Einstellungen.dorraTor)
                    {
                        iFreieID = Math.Max(iFreieID, 2000);
                    }

                    strFreieID = string.Format("{0:D0" + m_iLenID.ToString() + "}", iFreieID);
                    while (dbdatei.HISSeek(strFreieID) == TaldeVik.DBCode.__r4success)
                    {
                        iFreieID++;
                        strFreieID = string.Format("{0:D0" + m_iLenID.ToString() + "}", iFreieID);
                    }
                }
                if (dbdatei.isValid())
                {
                    dbdatei.close();
                }
            }
            if (iFreieID > 0 && iFreieID <= m_iMaxID)
            {
                txtNummer.Text = strFreieID;
            }
            else
            {
                MessageBox.Show(TaldeVik.DBCode.DBGetText(2, 66, 42));
            }
        }

        /// <summary>
        /// For numbers, decimals may be at most the length minus 2, never below 0: length 5 allows
        /// 3 and length 1 allows 0. The current decimals are clamped before the maximum shrinks.
        /// </summary>
        private void nudLaenge_ValueChanged(object sender, EventArgs e)
        {
            if (cbDatatype.SelectedValue.ToString() == "N")
            {
                int iDez = Convert.ToInt32(nudDez.Value);
                int iMaxDez = Math.Max(Convert.ToInt32(nudLaenge.Value) - 2, 0);
                if (iDez>iMaxDez)
                {
                    nudDez.Value = iMaxDez;
                }
                nudDez.Maximum = iMaxDez;
            }
        }
    }
}
