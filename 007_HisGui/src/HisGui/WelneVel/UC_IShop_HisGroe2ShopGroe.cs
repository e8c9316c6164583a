/*
 * Lets the user map a shop's sizes to the sizes of each Größengang, either as a default per
 * Größengang or per Größengang and supplier, and stores these mappings in the ISHOPGRO table. On
 * load the control takes or asks for a shop number and fills the drop-down of allowed shop sizes.
 * ladeDaten then reads that shop's ISHOPGRO records into the data source bound to the grid. The
 * add buttons create rows through GridZeile, which refuses duplicate pairs, and the save button
 * writes every grid row back, appending records whose key is not yet in the table. m_strIShopNr,
 * m_iMaxGr and the pad formats taken from the table's field widths are shared by these steps. The
 * add and save buttons are only made visible after ladeDaten has run.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using WinTec = Infragistics.Win;
using WinGrid = Infragistics.Win.UltraWinGrid;
using WinData = Infragistics.Win.UltraWinDataSource;
using HISForm;
using TaldeVik;
using MiroRo;
using HisUsr;
using MiroRo.DrareFen;
using MiroRo.Basisdaten;

namespace HisGui.WelneVel
{
    /// <summary>
    /// Hosted either with a fixed shop number or without one; without one, the user is asked to
    /// pick a shop when the control loads.
    /// </summary>
    public class UC_IShop_HisGroe2ShopGroe : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugHisGroe2ShopGroe;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsHisGroe2ShopGroe;
        private Infragistics.Win.UltraWinGrid.UltraDropDown uddShopGroessen;
        private HISForm.AI_Label aI_Label1;
        private HISForm.AI_Label lblIShop;
        private HISForm.AI_Button btnAuswahlIShop;
        private HISForm.AI_Button btnSpeichern;
        private HISForm.AI_Button btnGGStandard;
        private HISForm.AI_Button btnGGLief;

        /// <summary>
        /// Shop number as text; empty means no shop is chosen yet, which Load and setzeIShopName
        /// treat as a separate case. It is parsed with Convert.ToInt32, so a non-empty value must
        /// hold digits only.
        /// </summary>
        private string m_strIShopNr = "";
        /// <summary>
        /// Supplier number used for the default mapping; GridZeile parses it to 0, and 0 is what
        /// marks a row as the default mapping of its Größengang.
        /// </summary>
        private string m_strStandardMapping_LiefNr = "000000";
        private string m_strStandardMapping_LiefName = "Standard-Mapping";

        /// <summary>
        /// Zero-pad formats for GG and supplier numbers; ladeDaten replaces both with formats built
        /// from the widths of the GGNR and LIEFNR fields, and save builds the record key from them.
        /// </summary>
        private string m_strFormatGGNr = "{{0:D03}}";
        private string m_strFormatLiefNr = "{{0:D06}}";

        private string m_strUNBEKANNT = "UNBEKANNT";

        /// <summary>
        /// Number of size columns in use; the grid and data source define 40, so this must stay
        /// within 1 to 40. The constructor that takes a shop number reads it from the MaxGroesse
        /// setting.
        /// </summary>
        private int m_iMaxGr = 19;

        public UC_IShop_HisGroe2ShopGroe()
        {
            InitializeComponent();
        }

        public UC_IShop_HisGroe2ShopGroe(string strIShopNr)
        {
            InitializeComponent();

            m_strIShopNr = strIShopNr;

            m_iMaxGr = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
        }

        /// <summary>
        /// Builds the list of allowed shop sizes: 16 and 17, then each whole number from 18 to 55,
        /// each followed by its half variant when strHalb is not empty, then 56 and the letter
        /// sizes. With ".5" the middle reads 18, 18.5, 19, ... 55, 55.5; with "½" it reads 18, 18½,
        /// and so on.
        /// </summary>
        private void BindUltraDropDown(string strHalb)
        {
            string strFile;
            StreamReader srRead;
            bool bExist;

            DataTable dtDropValues = new DataTable();
            dtDropValues.Columns.Add("IShopGroesse", typeof(string));

            dtDropValues.Rows.Add(new object[] { "16" });
            dtDropValues.Rows.Add(new object[] { "17" });
            for (int i = 18; i <= 55; i++)
            {
                dtDropValues.Rows.Add(new object[] { string.Format("{0}", i) });

                if (strHalb != string.Empty)
                {
                    dtDropValues.Rows.Add(new object[] { string.Format("{0}{1}", i, strHalb) });
                }
            }

            dtDropValues.Rows.Add(new object[] { "56" });
            dtDropValues.Rows.Add(new object[] { "L" });
            dtDropValues.Rows.Add(new object[] { "M" });
            dtDropValues.Rows.Add(new object[] { "One Si" });
            dtDropValues.Rows.Add(new object[] { "S" });
            dtDropValues.Rows.Add(new object[] { "XL" });
            dtDropValues.Rows.Add(new object[] { "XS" });
            dtDropValues.Rows.Add(new object[] { "XXL" });

            // Extra sizes can be listed one per line in this file in the user directory. Blank
            // lines are dropped, and a line that exactly matches an existing entry (case and
            // spaces included) is skipped, so a line repeated in the file is added only once.
            strFile = DBCode.GetUSER() + "HisShop_ShopGroessen.txt";

            if (System.IO.File.Exists(strFile))
            {
                using (srRead = new StreamReader(strFile))
                {
                    string[] strLines;

                    strLines = srRead.ReadToEnd().Split(new string[] { "\r\n", "\n", "\r" },
                                 StringSplitOptions.RemoveEmptyEntries);
                    srRead.Close();

                    foreach (string strRow in strLines)
                    {
                        bExist = false;
                        foreach (DataRow drRow in dtDropValues.Rows)
                        {
                            bExist = (drRow[0].ToString() == strRow);
                            if (bExist)
                            {
                                break;
                            }
                        }

                        if (!bExist)
                        {
                            dtDropValues.Rows.Add(new object[] { strRow });
                        }
                    }
                }
            }

            // Binding a new table replaces the previous list, so each call rebuilds the drop-down
            // from scratch.
            dtDropValues.AcceptChanges();
            uddShopGroessen.SetDataBinding(dtDropValues, null);
            uddShopGroessen.ValueMember = "IShopGroesse";
        }

        #region UltraGrid Event
        /// <summary>
        /// Sets captions and attaches the size drop-down to shop size columns 1 to m_iMaxGr, with
        /// DropDownValidate so a cell accepts only a value from that list. The size columns above
        /// m_iMaxGr, up to the 40 that exist, are hidden.
        /// </summary>
        private void ugHisGroe2ShopGroe_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            e.Layout.Bands[0].Columns["GGNr"].Header.Caption = "GG Nr";
            e.Layout.Bands[0].Columns["GGName"].Header.Caption = "GG Name";

            e.Layout.Bands[0].Columns["LiefNr"].Header.Caption = "Lief Nr";
            e.Layout.Bands[0].Columns["LiefName"].Header.Caption = "Lief Name";

            for (int i = 1; i <= m_iMaxGr; i++)
            {
                e.Layout.Bands[0].Columns[string.Format("Groesse{0}", i)].Header.Caption = string.Format("Gr {0}", i);

                e.Layout.Bands[0].Columns[string.Format("ShopGroesse{0}", i)].Header.Caption = string.Format("Shop-Gr {0}", i);
                e.Layout.Bands[0].Columns[string.Format("ShopGroesse{0}", i)].ValueList = uddShopGroessen;
                e.Layout.Bands[0].Columns[string.Format("ShopGroesse{0}", i)].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate;
            }
            e.Layout.Bands[0].Columns["Zusatz_OrgGroesse"].Header.Caption = "Zusatz OrgGr";

            for (int i = (m_iMaxGr + 1); i <= 40; i++)
            {
                ugHisGroe2ShopGroe.DisplayLayout.Bands[0].Columns[string.Format("Groesse{0}", i)].Hidden = true;
                ugHisGroe2ShopGroe.DisplayLayout.Bands[0].Columns[string.Format("ShopGroesse{0}", i)].Hidden = true;
            }
        }
        #endregion

        /// <summary>
        /// Binds the list with ".5" first so it is filled even when no valid shop is found;
        /// setzeIShopName may then rebind it for the chosen shop. The grid and the buttons are only
        /// shown once a shop number is set and ladeDaten has filled the grid and the formats.
        /// </summary>
        private void UC_IShop_Groessen_Load(object sender, System.EventArgs e)
        {
            BindUltraDropDown(".5");

            if (m_strIShopNr == string.Empty)
            {
                btnAuswahlIShop.Visible = true;

                AuswahlIShop();
            }
            else
            {
                setzeIShopName();
            }

            if (m_strIShopNr != string.Empty)
            {
                ladeDaten();

                ugHisGroe2ShopGroe.Visible = true;
                btnSpeichern.Visible = true;

                btnGGStandard.Visible = true;
                btnGGLief.Visible = true;
            }
        }

        /// <summary>
        /// Reloads only when the selection changed the shop number; a cancelled or unchanged
        /// selection keeps the current rows, including unsaved edits.
        /// </summary>
        private void btnAuswahlIShop_Click(object sender, System.EventArgs e)
        {
            string strIShopNr_Save = m_strIShopNr;

            AuswahlIShop();

            if (strIShopNr_Save != m_strIShopNr)
            {
                ladeDaten();

                ugHisGroe2ShopGroe.Visible = true;
                btnSpeichern.Visible = true;

                btnGGStandard.Visible = true;
                btnGGLief.Visible = true;
            }
        }

        /// <summary>
        /// If the selection dialog returns false, the previous shop number stays. The label and
        /// drop-down are refreshed either way.
        /// </summary>
        private void AuswahlIShop()
        {
            string strIShopNr = m_strIShopNr;

            if (AI_Selektiere.SelektiereIShop(out strIShopNr, false))
            {
                m_strIShopNr = strIShopNr;
            }

            setzeIShopName();
        }

        /// <summary>
        /// Shows the shop number and name, or UNBEKANNT with the number when the shop record is not
        /// valid. A valid shop with a non-empty TradeXId gets half sizes written as ".5"; any other
        /// valid shop gets "½".
        /// </summary>
        private void setzeIShopName()
        {
            if (m_strIShopNr != string.Empty)
            {
                using (AI_DrareFen ishop = AI_DrareFen.getObject(Convert.ToInt32(m_strIShopNr)))
                {
                    if (ishop.istGueltig())
                    {
                        lblIShop.Text = string.Format("{0} {1}", ishop.getShopNr(), ishop.getName1().Trim());

                        if (ishop.getTradeXId().Trim() != string.Empty)
                        {
                            BindUltraDropDown(".5");
                        }
                        else
                        {
                            BindUltraDropDown("½");
                        }
                    }
                    else
                    {
                        lblIShop.Text = string.Format("{0} ({1})", m_strUNBEKANNT, m_strIShopNr);
                    }
                }
            }
            else
            {
                lblIShop.Text = "- keine Auswahl -";
            }
        }

        private void btnGGStandard_Click(object sender, System.EventArgs e)
        {
            string strGGNr = AuswahlGG();
            if (strGGNr != string.Empty)
            {
                GridZeile(strGGNr, m_strStandardMapping_LiefNr);
            }
        }

        /// <summary>
        /// Returns the chosen GG number zero-padded with m_strFormatGGNr, e.g. 12 becomes "012"
        /// when the format pads to three digits, or an empty string when the selection is
        /// cancelled.
        /// </summary>
        private string AuswahlGG()
        {
            string strGGNr = "";

            if (AI_Selektiere.SelektiereGroessengang(out strGGNr, false, 0))
            {
                strGGNr = string.Format(m_strFormatGGNr, Convert.ToInt32(strGGNr));
            }
            else
            {
                strGGNr = "";
            }

            return strGGNr;
        }

        /// <summary>
        /// A row is only added when both a GG number and a supplier were chosen; cancelling either
        /// dialog adds nothing.
        /// </summary>
        private void btnGGLief_Click(object sender, System.EventArgs e)
        {
            string strGGNr = AuswahlGG();
            if (strGGNr != string.Empty)
            {
                string strLiefNr = AuswahlLief();
                if (strLiefNr != string.Empty)
                {
                    GridZeile(strGGNr, strLiefNr);
                }
            }
        }

        /// <summary>
        /// Returns the supplier number as the dialog gave it, or an empty string on cancel.
        /// </summary>
        private string AuswahlLief()
        {
            string strLiefNr = "";

            if (!AI_Selektiere.SelektiereLief(out strLiefNr, false))
            {
                strLiefNr = "";
            }

            return strLiefNr;
        }

        /// <summary>
        /// Binding notifications are held while rows are cleared and added, so the grid refreshes
        /// once at the end.
        /// </summary>
        private void ladeDaten()
        {
            udsHisGroe2ShopGroe.SuspendBindingNotifications();
            udsHisGroe2ShopGroe.Rows.Clear();

            using (DBDatei dbAI_ShopGro = new DBDatei("ISHOPGRO"))
            {
                if ((dbAI_ShopGro.isValid()) && (dbAI_ShopGro.select("ISHOPGRO") == DBCode.__r4success))
                {
                    // The first record is read so that field widths can be taken from the lengths
                    // GetStr returns. Each GRn length becomes the MaxLength of the matching shop
                    // size column, and the ISHOPNR, GGNR and LIEFNR lengths become pad formats.
                    // For a length of 4 and shop 7, the inner Format gives "{0:D04}" and the outer
                    // one gives "0007".
                    dbAI_ShopGro.HISTop();

                    for (int i = 1; i <= m_iMaxGr; i++)
                    {
                        ugHisGroe2ShopGroe.DisplayLayout.Bands[0].Columns[string.Format("ShopGroesse{0}", i)].MaxLength = dbAI_ShopGro.GetStr(string.Format("GR{0}", i)).Length;
                    }
                    ugHisGroe2ShopGroe.DisplayLayout.Bands[0].Columns["Zusatz_orgGroesse"].MaxLength = dbAI_ShopGro.GetStr("ZUSATZ_ORG").Length;

                    string strIShop = string.Format(string.Format("{{0:D0{0}}}", dbAI_ShopGro.GetStr("ISHOPNR").Length), Convert.ToInt32(m_strIShopNr));
                    m_strFormatGGNr = string.Format("{{0:D0{0}}}", dbAI_ShopGro.GetStr("GGNR").Length);
                    m_strFormatLiefNr = string.Format("{{0:D0{0}}}", dbAI_ShopGro.GetStr("LIEFNR").Length);

                    // Reads forward from the seek position while ISHOPNR still equals the padded
                    // shop number and the end of the table has not been reached.
                    dbAI_ShopGro.HISSeek(strIShop);
                    while ((dbAI_ShopGro.GetStr("ISHOPNR") == strIShop) && (!dbAI_ShopGro.eof()))
                    {
                        // GridZeile fills in the names and reference sizes; the stored shop sizes
                        // are then copied over its empty defaults.
                        UltraDataRow drNew = GridZeile(dbAI_ShopGro.GetTrim("GGNR"), dbAI_ShopGro.GetTrim("LIEFNR"));

                        for (int i = 1; i <= m_iMaxGr; i++)
                        {
                            drNew[string.Format("ShopGroesse{0}", i)] = dbAI_ShopGro.GetTrim(string.Format("GR{0}", i));
                        }
                        drNew["Zusatz_OrgGroesse"] = dbAI_ShopGro.GetStr("ZUSATZ_ORG").TrimEnd();

                        dbAI_ShopGro.HISSkip();
                    }
                }
                dbAI_ShopGro.close();
            }

            udsHisGroe2ShopGroe.ResumeBindingNotifications();

            // Column widths are fitted to the rows now visible.
            foreach (UltraGridBand band in ugHisGroe2ShopGroe.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn col in band.Columns)
                {
                    col.PerformAutoResize(PerformAutoSizeType.VisibleRows);
                }
            }
        }

        /// <summary>
        /// Adds a grid row for a GG number and supplier and returns it, or returns null after a
        /// message when that pair is already in the grid. Numbers are compared as integers, so
        /// "012" and "12" count as the same GG.
        /// </summary>
        private UltraDataRow GridZeile(string strGGNr, string strLiefNr)
        {
            int iGGNr = Convert.ToInt32(strGGNr);
            int iLiefNr = Convert.ToInt32(strLiefNr);
            UltraDataRow drNew;

            foreach (UltraDataRow drRow in udsHisGroe2ShopGroe.Rows)
            {
                if ((Convert.ToInt32(drRow["GGNr"].ToString()) == iGGNr) &&
                    (Convert.ToInt32(drRow["LiefNr"].ToString()) == iLiefNr))
                {
                    if (iLiefNr == 0)
                    {
                        MessageBox.Show(string.Format("Standard-Mapping für Größengang {0} bereits vorhanden", strGGNr));
                    }
                    else
                    {
                        MessageBox.Show(string.Format("Mapping für Größengang {0} / Hersteller {1} bereits vorhanden", strGGNr, strLiefNr));
                    }

                    return null;
                }
            }

            drNew = udsHisGroe2ShopGroe.Rows.Add();
            drNew["GGNr"] = strGGNr;

            // Reference sizes 1 to m_iMaxGr come from the Größengang record; the shop sizes start
            // empty for the user to fill in.
            using (AI_Groessen gr = AI_Groessen.getObject(Convert.ToInt32(drNew["GGNr"])))
            {
                drNew["GGName"] = gr.getText();

                for (int i = 1; i <= m_iMaxGr; i++)
                {
                    drNew[string.Format("Groesse{0}", i)] = gr.getGroesse(i);
                    drNew[string.Format("ShopGroesse{0}", i)] = "";
                }
            }

            drNew["LiefNr"] = strLiefNr;

            // Supplier 0 is the default mapping and needs no lookup; any other number shows the
            // supplier's name, or UNBEKANNT if the record is not valid.
            if (Convert.ToInt32(strLiefNr) == 0)
            {
                drNew["LiefName"] = m_strStandardMapping_LiefName;
            }
            else
            {
                using (AI_Lieferant lief = AI_Lieferant.getObject(Convert.ToInt32(strLiefNr)))
                {
                    if (lief.istGueltig())
                    {
                        drNew["LiefName"] = lief.getName1().Trim();
                    }
                    else
                    {
                        drNew["LiefName"] = m_strUNBEKANNT;
                    }
                }
            }

            return drNew;
        }

        /// <summary>
        /// Writes every grid row back to ISHOPGRO. The key is the padded shop, GG and supplier
        /// numbers joined together, e.g. "0007" + "012" + "000000" for widths 4, 3 and 6. A missing
        /// key gets a new record with its key fields set; an existing record is locked and
        /// overwritten. Records with no row in the grid are left unchanged.
        /// </summary>
        private void btnSpeichern_Click(object sender, System.EventArgs e)
        {
            string strIShop, strGGNr, strLiefNr;

            using (DBDatei dbAI_ShopGro = new DBDatei("ISHOPGRO"))
            {
                if ((dbAI_ShopGro.isValid()) && (dbAI_ShopGro.select("ISHOPGRO") == DBCode.__r4success))
                {
                    strIShop = string.Format(string.Format("{{0:D0{0}}}", dbAI_ShopGro.GetStr("ISHOPNR").Length), Convert.ToInt32(m_strIShopNr));

                    foreach (UltraDataRow drRow in udsHisGroe2ShopGroe.Rows)
                    {
                        strGGNr = string.Format(m_strFormatGGNr, Convert.ToInt32(drRow["GGNr"].ToString()));
                        strLiefNr = string.Format(m_strFormatLiefNr, Convert.ToInt32(drRow["LiefNr"].ToString()));

                        if (dbAI_ShopGro.HISSeek(strIShop + strGGNr + strLiefNr) != DBCode.__r4success)
                        {
                            dbAI_ShopGro.NeuAppend();
                            dbAI_ShopGro.HISLock();
                            dbAI_ShopGro.Put("ISHOPNR", strIShop);
                            dbAI_ShopGro.Put("GGNR", strGGNr);
                            dbAI_ShopGro.Put("LIEFNR", strLiefNr);
                        }
                        else
                        {
                            dbAI_ShopGro.HISLock();
                        }

                        // All m_iMaxGr size fields and ZUSATZ_ORG are written for new and existing
                        // records alike, and only then is the lock released.
                        for (int i = 1; i <= m_iMaxGr; i++)
                        {
                            dbAI_ShopGro.Put(string.Format("GR{0}", i), drRow[string.Format("ShopGroesse{0}", i)].ToString());
                        }
                        dbAI_ShopGro.Put("ZUSATZ_ORG", drRow["Zusatz_OrgGroesse"].ToString().TrimEnd());

                        dbAI_ShopGro.unlock();
                    }
                }
                dbAI_ShopGro.close();
            }
        }
        #region Designer
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer-created components are disposed only on an explicit Dispose, not from a
            // finalizer.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("GGNr");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("GGName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefNr");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse1");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse2");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse3");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse4");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse5");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse6");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse7");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse8");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse9");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse10");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse11");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn16 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse12");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn17 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse13");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn18 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse14");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn19 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse15");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn20 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse16");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn21 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse17");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn22 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse18");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn23 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse19");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn24 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse20");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn25 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse21");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn26 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse22");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn27 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse23");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn28 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse24");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn29 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse25");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn30 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse26");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn31 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse27");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn32 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse28");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn33 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse29");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn34 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse30");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn35 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse31");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn36 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse32");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn37 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse33");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn38 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse34");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn39 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse35");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn40 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse36");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn41 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse37");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn42 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse38");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn43 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse39");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn44 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse40");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn45 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse1");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn46 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse2");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn47 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse3");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn48 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse4");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn49 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse5");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn50 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse6");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn51 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse7");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn52 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse8");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn53 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse9");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn54 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse10");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn55 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse11");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn56 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse12");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn57 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse13");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn58 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse14");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn59 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse15");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn60 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse16");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn61 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse17");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn62 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse18");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn63 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse19");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn64 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse20");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn65 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse21");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn66 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse22");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn67 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse23");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn68 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse24");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn69 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse25");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn70 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse26");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn71 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse27");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn72 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse28");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn73 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse29");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn74 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse30");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn75 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse31");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn76 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse32");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn77 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse33");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn78 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse34");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn79 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse35");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn80 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse36");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn81 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse37");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn82 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse38");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn83 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse39");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn84 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ShopGroesse40");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn85 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Zusatz_OrgGroesse");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("GGNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("GGName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse1");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse2");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse3");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse4");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse5");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse6");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse7");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn12 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse8");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn13 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse9");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn14 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse10");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn15 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse11");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn16 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse12");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn17 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse13");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn18 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse14");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn19 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse15");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn20 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse16");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn21 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse17");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn22 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse18");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn23 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse19");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn24 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse20");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn25 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse21");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn26 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse22");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn27 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse23");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn28 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse24");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn29 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse25");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn30 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse26");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn31 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse27");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn32 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse28");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn33 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse29");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn34 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse30");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn35 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse31");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn36 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse32");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn37 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse33");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn38 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse34");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn39 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse35");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn40 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse36");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn41 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse37");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn42 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse38");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn43 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse39");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn44 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse40");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn45 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse1");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn46 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse2");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn47 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse3");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn48 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse4");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn49 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse5");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn50 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse6");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn51 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse7");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn52 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse8");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn53 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse9");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn54 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse10");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn55 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse11");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn56 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse12");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn57 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse13");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn58 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse14");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn59 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse15");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn60 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse16");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn61 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse17");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn62 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse18");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn63 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse19");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn64 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse20");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn65 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse21");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn66 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse22");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn67 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse23");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn68 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse24");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn69 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse25");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn70 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse26");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn71 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse27");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn72 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse28");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn73 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse29");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn74 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse30");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn75 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse31");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn76 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse32");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn77 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse33");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn78 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse34");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn79 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse35");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn80 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse36");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn81 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse37");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn82 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse38");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn83 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse39");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn84 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ShopGroesse40");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn85 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Zusatz_OrgGroesse");
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            this.ugHisGroe2ShopGroe = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.udsHisGroe2ShopGroe = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.uddShopGroessen = new Infragistics.Win.UltraWinGrid.UltraDropDown();
            this.aI_Label1 = new HISForm.AI_Label();
            this.lblIShop = new HISForm.AI_Label();
            this.btnAuswahlIShop = new HISForm.AI_Button();
            this.btnSpeichern = new HISForm.AI_Button();
            this.btnGGStandard = new HISForm.AI_Button();
            this.btnGGLief = new HISForm.AI_Button();
            ((System.ComponentModel.ISupportInitialize)(this.ugHisGroe2ShopGroe)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.udsHisGroe2ShopGroe)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uddShopGroessen)).BeginInit();
            this.SuspendLayout();
            // 
            // ugHisGroe2ShopGroe
            // 
            this.ugHisGroe2ShopGroe.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ugHisGroe2ShopGroe.DataMember = "Band 0";
            this.ugHisGroe2ShopGroe.DataSource = this.udsHisGroe2ShopGroe;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugHisGroe2ShopGroe.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            appearance2.TextHAlignAsString = "Right";
            ultraGridColumn1.CellAppearance = appearance2;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn1.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn1.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn1.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn1.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn2.Header.VisiblePosition = 1;
            ultraGridColumn2.RowLayoutColumnInfo.OriginX = 2;
            ultraGridColumn2.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn2.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn2.RowLayoutColumnInfo.SpanY = 2;
            appearance3.TextHAlignAsString = "Right";
            ultraGridColumn3.CellAppearance = appearance3;
            ultraGridColumn3.Header.VisiblePosition = 2;
            ultraGridColumn3.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn3.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn3.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn3.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn4.RowLayoutColumnInfo.OriginX = 2;
            ultraGridColumn4.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn4.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn4.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn5.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn5.Header.VisiblePosition = 4;
            ultraGridColumn5.RowLayoutColumnInfo.OriginX = 4;
            ultraGridColumn5.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn5.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn5.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn6.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn6.Header.VisiblePosition = 5;
            ultraGridColumn6.RowLayoutColumnInfo.OriginX = 6;
            ultraGridColumn6.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn6.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn6.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn7.Header.VisiblePosition = 6;
            ultraGridColumn7.RowLayoutColumnInfo.OriginX = 8;
            ultraGridColumn7.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn7.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn7.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn8.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn8.Header.VisiblePosition = 7;
            ultraGridColumn8.RowLayoutColumnInfo.OriginX = 10;
            ultraGridColumn8.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn8.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn8.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn9.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn9.Header.VisiblePosition = 8;
            ultraGridColumn9.RowLayoutColumnInfo.OriginX = 12;
            ultraGridColumn9.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn9.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn9.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn10.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn10.Header.VisiblePosition = 9;
            ultraGridColumn10.RowLayoutColumnInfo.OriginX = 14;
            ultraGridColumn10.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn10.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn10.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn11.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn11.Header.VisiblePosition = 10;
            ultraGridColumn11.RowLayoutColumnInfo.OriginX = 16;
            ultraGridColumn11.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn11.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn11.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn12.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn12.Header.VisiblePosition = 11;
            ultraGridColumn12.RowLayoutColumnInfo.OriginX = 18;
            ultraGridColumn12.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn12.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn12.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn13.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn13.Header.VisiblePosition = 12;
            ultraGridColumn13.RowLayoutColumnInfo.OriginX = 20;
            ultraGridColumn13.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn13.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn13.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn14.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn14.Header.VisiblePosition = 13;
            ultraGridColumn14.RowLayoutColumnInfo.OriginX = 22;
            ultraGridColumn14.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn14.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn14.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn15.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn15.Header.VisiblePosition = 14;
            ultraGridColumn15.RowLayoutColumnInfo.OriginX = 24;
            ultraGridColumn15.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn15.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn15.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn16.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn16.Header.VisiblePosition = 15;
            ultraGridColumn16.RowLayoutColumnInfo.OriginX = 26;
            ultraGridColumn16.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn16.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn16.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn17.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn17.Header.VisiblePosition = 16;
            ultraGridColumn17.RowLayoutColumnInfo.OriginX = 28;
            ultraGridColumn17.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn17.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn17.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn18.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn18.Header.VisiblePosition = 17;
            ultraGridColumn18.RowLayoutColumnInfo.OriginX = 30;
            ultraGridColumn18.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn18.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn18.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn19.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn19.Header.VisiblePosition = 18;
            ultraGridColumn19.RowLayoutColumnInfo.OriginX = 32;
            ultraGridColumn19.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn19.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn19.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn20.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn20.Header.VisiblePosition = 19;
            ultraGridColumn20.RowLayoutColumnInfo.OriginX = 34;
            ultraGridColumn20.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn20.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn20.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn21.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn21.Header.VisiblePosition = 20;
            ultraGridColumn21.RowLayoutColumnInfo.OriginX = 36;
            ultraGridColumn21.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn21.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn21.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn22.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn22.Header.VisiblePosition = 21;
            ultraGridColumn22.RowLayoutColumnInfo.OriginX = 38;
            ultraGridColumn22.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn22.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn22.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn23.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn23.Header.VisiblePosition = 22;
            ultraGridColumn23.RowLayoutColumnInfo.OriginX = 40;
            ultraGridColumn23.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn23.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn23.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn24.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn24.Header.VisiblePosition = 23;
            ultraGridColumn24.RowLayoutColumnInfo.OriginX = 42;
            ultraGridColumn24.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn24.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn24.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn25.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn25.Header.VisiblePosition = 24;
            ultraGridColumn25.RowLayoutColumnInfo.OriginX = 44;
            ultraGridColumn25.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn25.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn25.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn26.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn26.Header.VisiblePosition = 25;
            ultraGridColumn26.RowLayoutColumnInfo.OriginX = 46;
            ultraGridColumn26.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn26.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn26.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn27.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn27.Header.VisiblePosition = 26;
            ultraGridColumn27.RowLayoutColumnInfo.OriginX = 48;
            ultraGridColumn27.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn27.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn27.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn28.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn28.Header.VisiblePosition = 27;
            ultraGridColumn28.RowLayoutColumnInfo.OriginX = 50;
            ultraGridColumn28.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn28.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn28.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn29.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn29.Header.VisiblePosition = 28;
            ultraGridColumn29.RowLayoutColumnInfo.OriginX = 52;
            ultraGridColumn29.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn29.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn29.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn30.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn30.Header.VisiblePosition = 29;
            ultraGridColumn30.RowLayoutColumnInfo.OriginX = 54;
            ultraGridColumn30.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn30.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn30.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn31.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn31.Header.VisiblePosition = 30;
            ultraGridColumn31.RowLayoutColumnInfo.OriginX = 56;
            ultraGridColumn31.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn31.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn31.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn32.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn32.Header.VisiblePosition = 31;
            ultraGridColumn32.RowLayoutColumnInfo.OriginX = 58;
            ultraGridColumn32.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn32.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn32.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn33.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn33.Header.VisiblePosition = 32;
            ultraGridColumn33.RowLayoutColumnInfo.OriginX = 60;
            ultraGridColumn33.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn33.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn33.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn34.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn34.Header.VisiblePosition = 33;
            ultraGridColumn34.RowLayoutColumnInfo.OriginX = 62;
            ultraGridColumn34.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn34.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn34.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn35.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn35.Header.VisiblePosition = 34;
            ultraGridColumn35.RowLayoutColumnInfo.OriginX = 64;
            ultraGridColumn35.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn35.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn35.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn36.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn36.Header.VisiblePosition = 35;
            ultraGridColumn36.RowLayoutColumnInfo.OriginX = 66;
            ultraGridColumn36.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn36.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn36.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn37.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn37.Header.VisiblePosition = 36;
            ultraGridColumn37.RowLayoutColumnInfo.OriginX = 68;
            ultraGridColumn37.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn37.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn37.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn38.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn38.Header.VisiblePosition = 37;
            ultraGridColumn38.RowLayoutColumnInfo.OriginX = 70;
            ultraGridColumn38.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn38.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn38.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn39.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn39.Header.VisiblePosition = 38;
            ultraGridColumn39.RowLayoutColumnInfo.OriginX = 72;
            ultraGridColumn39.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn39.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn39.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn40.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn40.Header.VisiblePosition = 39;
            ultraGridColumn40.RowLayoutColumnInfo.OriginX = 74;
            ultraGridColumn40.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn40.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn40.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn41.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn41.Header.VisiblePosition = 40;
            ultraGridColumn41.RowLayoutColumnInfo.OriginX = 76;
            ultraGridColumn41.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn41.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn41.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn42.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn42.Header.VisiblePosition = 41;
            ultraGridColumn42.RowLayoutColumnInfo.OriginX = 78;
            ultraGridColumn42.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn42.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn42.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn43.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn43.Header.VisiblePosition = 42;
            ultraGridColumn43.RowLayoutColumnInfo.OriginX = 80;
            ultraGridColumn43.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn43.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn43.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn44.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn44.Header.VisiblePosition = 43;
            ultraGridColumn44.RowLayoutColumnInfo.OriginX = 82;
            ultraGridColumn44.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn44.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn44.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn45.Header.VisiblePosition = 44;
            ultraGridColumn45.RowLayoutColumnInfo.OriginX = 4;
            ultraGridColumn45.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn45.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn45.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn46.Header.VisiblePosition = 45;
            ultraGridColumn46.RowLayoutColumnInfo.OriginX = 6;
            ultraGridColumn46.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn46.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn46.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn47.Header.VisiblePosition = 46;
            ultraGridColumn47.RowLayoutColumnInfo.OriginX = 8;
            ultraGridColumn47.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn47.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn47.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn48.Header.VisiblePosition = 47;
            ultraGridColumn48.RowLayoutColumnInfo.OriginX = 10;
            ultraGridColumn48.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn48.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn48.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn49.Header.VisiblePosition = 48;
            ultraGridColumn49.RowLayoutColumnInfo.OriginX = 12;
            ultraGridColumn49.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn49.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn49.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn50.Header.VisiblePosition = 49;
            ultraGridColumn50.RowLayoutColumnInfo.OriginX = 14;
            ultraGridColumn50.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn50.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn50.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn51.Header.VisiblePosition = 50;
            ultraGridColumn51.RowLayoutColumnInfo.OriginX = 16;
            ultraGridColumn51.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn51.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn51.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn52.Header.VisiblePosition = 51;
            ultraGridColumn52.RowLayoutColumnInfo.OriginX = 18;
            ultraGridColumn52.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn52.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn52.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn53.Header.VisiblePosition = 52;
            ultraGridColumn53.RowLayoutColumnInfo.OriginX = 20;
            ultraGridColumn53.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn53.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn53.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn54.Header.VisiblePosition = 53;
            ultraGridColumn54.RowLayoutColumnInfo.OriginX = 22;
            ultraGridColumn54.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn54.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn54.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn55.Header.VisiblePosition = 54;
            ultraGridColumn55.RowLayoutColumnInfo.OriginX = 24;
            ultraGridColumn55.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn55.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn55.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn56.Header.VisiblePosition = 55;
            ultraGridColumn56.RowLayoutColumnInfo.OriginX = 26;
            ultraGridColumn56.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn56.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn56.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn57.Header.VisiblePosition = 56;
            ultraGridColumn57.RowLayoutColumnInfo.OriginX = 28;
            ultraGridColumn57.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn57.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn57.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn58.Header.VisiblePosition = 57;
            ultraGridColumn58.RowLayoutColumnInfo.OriginX = 30;
            ultraGridColumn58.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn58.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn58.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn59.Header.VisiblePosition = 58;
            ultraGridColumn59.RowLayoutColumnInfo.OriginX = 32;
            ultraGridColumn59.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn59.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn59.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn60.Header.VisiblePosition = 59;
            ultraGridColumn60.RowLayoutColumnInfo.OriginX = 34;
            ultraGridColumn60.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn60.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn60.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn61.Header.VisiblePosition = 60;
            ultraGridColumn61.RowLayoutColumnInfo.OriginX = 36;
            ultraGridColumn61.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn61.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn61.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn62.Header.VisiblePosition = 61;
            ultraGridColumn62.RowLayoutColumnInfo.OriginX = 38;
            ultraGridColumn62.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn62.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn62.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn63.Header.VisiblePosition = 62;
            ultraGridColumn63.RowLayoutColumnInfo.OriginX = 40;
            ultraGridColumn63.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn63.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn63.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn64.Header.VisiblePosition = 63;
            ultraGridColumn64.RowLayoutColumnInfo.OriginX = 42;
            ultraGridColumn64.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn64.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn64.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn65.Header.VisiblePosition = 64;
            ultraGridColumn65.RowLayoutColumnInfo.OriginX = 44;
            ultraGridColumn65.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn65.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn65.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn66.Header.VisiblePosition = 65;
            ultraGridColumn66.RowLayoutColumnInfo.OriginX = 46;
            ultraGridColumn66.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn66.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn66.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn67.Header.VisiblePosition = 66;
            ultraGridColumn67.RowLayoutColumnInfo.OriginX = 48;
            ultraGridColumn67.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn67.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn67.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn68.Header.VisiblePosition = 67;
            ultraGridColumn68.RowLayoutColumnInfo.OriginX = 50;
            ultraGridColumn68.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn68.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn68.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn69.Header.VisiblePosition = 68;
            ultraGridColumn69.RowLayoutColumnInfo.OriginX = 52;
            ultraGridColumn69.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn69.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn69.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn70.Header.VisiblePosition = 69;
            ultraGridColumn70.RowLayoutColumnInfo.OriginX = 54;
            ultraGridColumn70.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn70.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn70.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn71.Header.VisiblePosition = 70;
            ultraGridColumn71.RowLayoutColumnInfo.OriginX = 56;
            ultraGridColumn71.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn71.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn71.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn72.Header.VisiblePosition = 71;
            ultraGridColumn72.RowLayoutColumnInfo.OriginX = 58;
            ultraGridColumn72.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn72.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn72.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn73.Header.VisiblePosition = 72;
            ultraGridColumn73.RowLayoutColumnInfo.OriginX = 60;
            ultraGridColumn73.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn73.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn73.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn74.Header.VisiblePosition = 73;
            ultraGridColumn74.RowLayoutColumnInfo.OriginX = 62;
            ultraGridColumn74.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn74.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn74.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn75.Header.VisiblePosition = 74;
            ultraGridColumn75.RowLayoutColumnInfo.OriginX = 64;
            ultraGridColumn75.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn75.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn75.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn76.Header.VisiblePosition = 75;
            ultraGridColumn76.RowLayoutColumnInfo.OriginX = 66;
            ultraGridColumn76.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn76.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn76.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn77.Header.VisiblePosition = 76;
            ultraGridColumn77.RowLayoutColumnInfo.OriginX = 68;
            ultraGridColumn77.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn77.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn77.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn78.Header.VisiblePosition = 77;
            ultraGridColumn78.RowLayoutColumnInfo.OriginX = 70;
            ultraGridColumn78.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn78.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn78.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn79.Header.VisiblePosition = 78;
            ultraGridColumn79.RowLayoutColumnInfo.OriginX = 72;
            ultraGridColumn79.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn79.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn79.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn80.Header.VisiblePosition = 79;
            ultraGridColumn80.RowLayoutColumnInfo.OriginX = 74;
            ultraGridColumn80.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn80.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn80.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn81.Header.VisiblePosition = 80;
            ultraGridColumn81.RowLayoutColumnInfo.OriginX = 76;
            ultraGridColumn81.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn81.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn81.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn82.Header.VisiblePosition = 81;
            ultraGridColumn82.RowLayoutColumnInfo.OriginX = 78;
            ultraGridColumn82.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn82.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn82.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn83.Header.VisiblePosition = 82;
            ultraGridColumn83.RowLayoutColumnInfo.OriginX = 80;
            ultraGridColumn83.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn83.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn83.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn84.Header.VisiblePosition = 83;
            ultraGridColumn84.RowLayoutColumnInfo.OriginX = 82;
            ultraGridColumn84.RowLayoutColumnInfo.OriginY = 2;
            ultraGridColumn84.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn84.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn85.Header.VisiblePosition = 84;
            ultraGridColumn85.RowLayoutColumnInfo.OriginX = 84;
            ultraGridColumn85.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn85.RowLayoutColumnInfo.SpanX = 2;
            ultraGridColumn85.RowLayoutColumnInfo.SpanY = 2;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11,
            ultraGridColumn12,
            ultraGridColumn13,
            ultraGridColumn14,
            ultraGridColumn15,
            ultraGridColumn16,
            ultraGridColumn17,
            ultraGridColumn18,
            ultraGridColumn19,
            ultraGridColumn20,
            ultraGridColumn21,
            ultraGridColumn22,
            ultraGridColumn23,
            ultraGridColumn24,
            ultraGridColumn25,
            ultraGridColumn26,
            ultraGridColumn27,
            ultraGridColumn28,
            ultraGridColumn29,
            ultraGridColumn30,
            ultraGridColumn31,
            ultraGridColumn32,
            ultraGridColumn33,
            ultraGridColumn34,
            ultraGridColumn35,
            ultraGridColumn36,
            ultraGridColumn37,
            ultraGridColumn38,
            ultraGridColumn39,
            ultraGridColumn40,
            ultraGridColumn41,
            ultraGridColumn42,
            ultraGridColumn43,
            ultraGridColumn44,
            ultraGridColumn45,
            ultraGridColumn46,
            ultraGridColumn47,
            ultraGridColumn48,
            ultraGridColumn49,
            ultraGridColumn50,
            ultraGridColumn51,
            ultraGridColumn52,
            ultraGridColumn53,
            ultraGridColumn54,
            ultraGridColumn55,
            ultraGridColumn56,
            ultraGridColumn57,
            ultraGridColumn58,
            ultraGridColumn59,
            ultraGridColumn60,
            ultraGridColumn61,
            ultraGridColumn62,
            ultraGridColumn63,
            ultraGridColumn64,
            ultraGridColumn65,
            ultraGridColumn66,
            ultraGridColumn67,
            ultraGridColumn68,
            ultraGridColumn69,
            ultraGridColumn70,
            ultraGridColumn71,
            ultraGridColumn72,
            ultraGridColumn73,
            ultraGridColumn74,
            ultraGridColumn75,
            ultraGridColumn76,
            ultraGridColumn77,
            ultraGridColumn78,
            ultraGridColumn79,
            ultraGridColumn80,
            ultraGridColumn81,
            ultraGridColumn82,
            ultraGridColumn83,
            ultraGridColumn84,
            ultraGridColumn85});
            ultraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout;
            this.ugHisGroe2ShopGroe.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugHisGroe2ShopGroe.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisGroe2ShopGroe.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance4.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance4.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisGroe2ShopGroe.DisplayLayout.GroupByBox.Appearance = appearance4;
            appearance5.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisGroe2ShopGroe.DisplayLayout.GroupByBox.BandLabelAppearance = appearance5;
            this.ugHisGroe2ShopGroe.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisGroe2ShopGroe.DisplayLayout.GroupByBox.Hidden = true;
            appearance6.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance6.BackColor2 = System.Drawing.SystemColors.Control;
            appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance6.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisGroe2ShopGroe.DisplayLayout.GroupByBox.PromptAppearance = appearance6;
            this.ugHisGroe2ShopGroe.DisplayLayout.MaxColScrollRegions = 1;
            this.ugHisGroe2ShopGroe.DisplayLayout.MaxRowScrollRegions = 1;
            appearance7.BackColor = System.Drawing.SystemColors.Window;
            appearance7.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.ActiveCellAppearance = appearance7;
            appearance8.BackColor = System.Drawing.SystemColors.Highlight;
            appearance8.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.ActiveRowAppearance = appearance8;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance9.BackColor = System.Drawing.SystemColors.Window;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.CardAreaAppearance = appearance9;
            appearance10.BorderColor = System.Drawing.Color.Silver;
            appearance10.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.CellAppearance = appearance10;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.CellPadding = 0;
            appearance11.BackColor = System.Drawing.SystemColors.Control;
            appearance11.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance11.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance11.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.GroupByRowAppearance = appearance11;
            appearance12.TextHAlignAsString = "Left";
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.HeaderAppearance = appearance12;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed;
            appearance13.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.RowAlternateAppearance = appearance13;
            appearance14.BackColor = System.Drawing.SystemColors.Window;
            appearance14.BorderColor = System.Drawing.Color.Silver;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.RowAppearance = appearance14;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            appearance15.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugHisGroe2ShopGroe.DisplayLayout.Override.TemplateAddRowAppearance = appearance15;
            this.ugHisGroe2ShopGroe.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugHisGroe2ShopGroe.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugHisGroe2ShopGroe.Location = new System.Drawing.Point(8, 32);
            this.ugHisGroe2ShopGroe.Name = "ugHisGroe2ShopGroe";
            this.ugHisGroe2ShopGroe.Size = new System.Drawing.Size(632, 480);
            this.ugHisGroe2ShopGroe.TabIndex = 0;
            this.ugHisGroe2ShopGroe.Text = "ultraGrid1";
            this.ugHisGroe2ShopGroe.Visible = false;
            this.ugHisGroe2ShopGroe.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugHisGroe2ShopGroe_InitializeLayout);
            // 
            // udsHisGroe2ShopGroe
            // 
            ultraDataColumn1.DefaultValue = "";
            ultraDataColumn2.DefaultValue = "";
            ultraDataColumn3.DefaultValue = "";
            ultraDataColumn5.DefaultValue = "";
            ultraDataColumn6.DefaultValue = "";
            ultraDataColumn7.DefaultValue = "";
            ultraDataColumn8.DefaultValue = "";
            ultraDataColumn9.DefaultValue = "";
            ultraDataColumn10.DefaultValue = "";
            ultraDataColumn11.DefaultValue = "";
            ultraDataColumn12.DefaultValue = "";
            ultraDataColumn13.DefaultValue = "";
            ultraDataColumn14.DefaultValue = "";
            ultraDataColumn15.DefaultValue = "";
            ultraDataColumn16.DefaultValue = "";
            ultraDataColumn17.DefaultValue = "";
            ultraDataColumn18.DefaultValue = "";
            ultraDataColumn19.DefaultValue = "";
            ultraDataColumn20.DefaultValue = "";
            ultraDataColumn21.DefaultValue = "";
            ultraDataColumn22.DefaultValue = "";
            ultraDataColumn23.DefaultValue = "";
            ultraDataColumn24.DefaultValue = "";
            ultraDataColumn25.DefaultValue = "";
            ultraDataColumn26.DefaultValue = "";
            ultraDataColumn27.DefaultValue = "";
            ultraDataColumn28.DefaultValue = "";
            ultraDataColumn29.DefaultValue = "";
            ultraDataColumn30.DefaultValue = "";
            ultraDataColumn31.DefaultValue = "";
            ultraDataColumn32.DefaultValue = "";
            ultraDataColumn33.DefaultValue = "";
            ultraDataColumn34.DefaultValue = "";
            ultraDataColumn35.DefaultValue = "";
            ultraDataColumn36.DefaultValue = "";
            ultraDataColumn37.DefaultValue = "";
            ultraDataColumn38.DefaultValue = "";
            ultraDataColumn39.DefaultValue = "";
            ultraDataColumn40.DefaultValue = "";
            ultraDataColumn41.DefaultValue = "";
            ultraDataColumn42.DefaultValue = "";
            ultraDataColumn43.DefaultValue = "";
            ultraDataColumn44.DefaultValue = "";
            ultraDataColumn45.DefaultValue = "";
            ultraDataColumn46.DefaultValue = "";
            ultraDataColumn47.DefaultValue = "";
            ultraDataColumn48.DefaultValue = "";
            ultraDataColumn49.DefaultValue = "";
            ultraDataColumn50.DefaultValue = "";
            ultraDataColumn51.DefaultValue = "";
            ultraDataColumn52.DefaultValue = "";
            ultraDataColumn53.DefaultValue = "";
            ultraDataColumn54.DefaultValue = "";
            ultraDataColumn55.DefaultValue = "";
            ultraDataColumn56.DefaultValue = "";
            ultraDataColumn57.DefaultValue = "";
            ultraDataColumn58.DefaultValue = "";
            ultraDataColumn59.DefaultValue = "";
            ultraDataColumn60.DefaultValue = "";
            ultraDataColumn61.DefaultValue = "";
            ultraDataColumn62.DefaultValue = "";
            ultraDataColumn63.DefaultValue = "";
            ultraDataColumn64.DefaultValue = "";
            ultraDataColumn65.DefaultValue = "";
            ultraDataColumn66.DefaultValue = "";
            ultraDataColumn67.DefaultValue = "";
            ultraDataColumn68.DefaultValue = "";
            ultraDataColumn69.DefaultValue = "";
            ultraDataColumn70.DefaultValue = "";
            ultraDataColumn71.DefaultValue = "";
            ultraDataColumn72.DefaultValue = "";
            ultraDataColumn73.DefaultValue = "";
            ultraDataColumn74.DefaultValue = "";
            ultraDataColumn75.DefaultValue = "";
            ultraDataColumn76.DefaultValue = "";
            ultraDataColumn77.DefaultValue = "";
            ultraDataColumn78.DefaultValue = "";
            ultraDataColumn79.DefaultValue = "";
            ultraDataColumn80.DefaultValue = "";
            ultraDataColumn81.DefaultValue = "";
            ultraDataColumn82.DefaultValue = "";
            ultraDataColumn83.DefaultValue = "";
            ultraDataColumn84.DefaultValue = "";
            ultraDataColumn85.DefaultValue = "";
            this.udsHisGroe2ShopGroe.Band.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4,
            ultraDataColumn5,
            ultraDataColumn6,
            ultraDataColumn7,
            ultraDataColumn8,
            ultraDataColumn9,
            ultraDataColumn10,
            ultraDataColumn11,
            ultraDataColumn12,
            ultraDataColumn13,
            ultraDataColumn14,
            ultraDataColumn15,
            ultraDataColumn16,
            ultraDataColumn17,
            ultraDataColumn18,
            ultraDataColumn19,
            ultraDataColumn20,
            ultraDataColumn21,
            ultraDataColumn22,
            ultraDataColumn23,
            ultraDataColumn24,
            ultraDataColumn25,
            ultraDataColumn26,
            ultraDataColumn27,
            ultraDataColumn28,
            ultraDataColumn29,
            ultraDataColumn30,
            ultraDataColumn31,
            ultraDataColumn32,
            ultraDataColumn33,
            ultraDataColumn34,
            ultraDataColumn35,
            ultraDataColumn36,
            ultraDataColumn37,
            ultraDataColumn38,
            ultraDataColumn39,
            ultraDataColumn40,
            ultraDataColumn41,
            ultraDataColumn42,
            ultraDataColumn43,
            ultraDataColumn44,
            ultraDataColumn45,
            ultraDataColumn46,
            ultraDataColumn47,
            ultraDataColumn48,
            ultraDataColumn49,
            ultraDataColumn50,
            ultraDataColumn51,
            ultraDataColumn52,
            ultraDataColumn53,
            ultraDataColumn54,
            ultraDataColumn55,
            ultraDataColumn56,
            ultraDataColumn57,
            ultraDataColumn58,
            ultraDataColumn59,
            ultraDataColumn60,
            ultraDataColumn61,
            ultraDataColumn62,
            ultraDataColumn63,
            ultraDataColumn64,
            ultraDataColumn65,
            ultraDataColumn66,
            ultraDataColumn67,
            ultraDataColumn68,
            ultraDataColumn69,
            ultraDataColumn70,
            ultraDataColumn71,
            ultraDataColumn72,
            ultraDataColumn73,
            ultraDataColumn74,
            ultraDataColumn75,
            ultraDataColumn76,
            ultraDataColumn77,
            ultraDataColumn78,
            ultraDataColumn79,
            ultraDataColumn80,
            ultraDataColumn81,
            ultraDataColumn82,
            ultraDataColumn83,
            ultraDataColumn84,
            ultraDataColumn85});
            // 
            // uddShopGroessen
            // 
            appearance16.BackColor = System.Drawing.SystemColors.Window;
            appearance16.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.uddShopGroessen.DisplayLayout.Appearance = appearance16;
            this.uddShopGroessen.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.uddShopGroessen.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance17.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance17.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance17.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance17.BorderColor = System.Drawing.SystemColors.Window;
            this.uddShopGroessen.DisplayLayout.GroupByBox.Appearance = appearance17;
            appearance18.ForeColor = System.Drawing.SystemColors.GrayText;
            this.uddShopGroessen.DisplayLayout.GroupByBox.BandLabelAppearance = appearance18;
            this.uddShopGroessen.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance19.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance19.BackColor2 = System.Drawing.SystemColors.Control;
            appearance19.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance19.ForeColor = System.Drawing.SystemColors.GrayText;
            this.uddShopGroessen.DisplayLayout.GroupByBox.PromptAppearance = appearance19;
            this.uddShopGroessen.DisplayLayout.MaxColScrollRegions = 1;
            this.uddShopGroessen.DisplayLayout.MaxRowScrollRegions = 1;
            appearance20.BackColor = System.Drawing.SystemColors.Window;
            appearance20.ForeColor = System.Drawing.SystemColors.ControlText;
            this.uddShopGroessen.DisplayLayout.Override.ActiveCellAppearance = appearance20;
            appearance21.BackColor = System.Drawing.SystemColors.Highlight;
            appearance21.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.uddShopGroessen.DisplayLayout.Override.ActiveRowAppearance = appearance21;
            this.uddShopGroessen.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.uddShopGroessen.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance22.BackColor = System.Drawing.SystemColors.Window;
            this.uddShopGroessen.DisplayLayout.Override.CardAreaAppearance = appearance22;
            appearance23.BorderColor = System.Drawing.Color.Silver;
            appearance23.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.uddShopGroessen.DisplayLayout.Override.CellAppearance = appearance23;
            this.uddShopGroessen.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this.uddShopGroessen.DisplayLayout.Override.CellPadding = 0;
            appearance24.BackColor = System.Drawing.SystemColors.Control;
            appearance24.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance24.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance24.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance24.BorderColor = System.Drawing.SystemColors.Window;
            this.uddShopGroessen.DisplayLayout.Override.GroupByRowAppearance = appearance24;
            appearance25.TextHAlignAsString = "Left";
            this.uddShopGroessen.DisplayLayout.Override.HeaderAppearance = appearance25;
            this.uddShopGroessen.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.uddShopGroessen.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed;
            appearance26.BackColor = System.Drawing.SystemColors.Window;
            appearance26.BorderColor = System.Drawing.Color.Silver;
            this.uddShopGroessen.DisplayLayout.Override.RowAppearance = appearance26;
            this.uddShopGroessen.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            appearance27.BackColor = System.Drawing.SystemColors.ControlLight;
            this.uddShopGroessen.DisplayLayout.Override.TemplateAddRowAppearance = appearance27;
            this.uddShopGroessen.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.uddShopGroessen.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.uddShopGroessen.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy;
            this.uddShopGroessen.Location = new System.Drawing.Point(343, 385);
            this.uddShopGroessen.Name = "uddShopGroessen";
            this.uddShopGroessen.PreferredDropDownSize = new System.Drawing.Size(0, 0);
            this.uddShopGroessen.Size = new System.Drawing.Size(424, 80);
            this.uddShopGroessen.TabIndex = 1;
            this.uddShopGroessen.Text = "ultraDropDown1";
            this.uddShopGroessen.Visible = false;
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new System.Drawing.Point(8, 8);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(32, 13);
            this.aI_Label1.TabIndex = 30;
            this.aI_Label1.Text = "Shop";
            // 
            // lblIShop
            // 
            this.lblIShop.AutoSize = true;
            this.lblIShop.Location = new System.Drawing.Point(48, 8);
            this.lblIShop.Name = "lblIShop";
            this.lblIShop.Size = new System.Drawing.Size(38, 13);
            this.lblIShop.TabIndex = 31;
            this.lblIShop.Text = "(Shop)";
            // 
            // btnAuswahlIShop
            // 
            this.btnAuswahlIShop.Location = new System.Drawing.Point(170, 3);
            this.btnAuswahlIShop.Name = "btnAuswahlIShop";
            this.btnAuswahlIShop.Size = new System.Drawing.Size(116, 23);
            this.btnAuswahlIShop.TabIndex = 32;
            this.btnAuswahlIShop.Text = "Shop wechseln";
            this.btnAuswahlIShop.Visible = false;
            this.btnAuswahlIShop.Click += new System.EventHandler(this.btnAuswahlIShop_Click);
            // 
            // btnSpeichern
            // 
            this.btnSpeichern.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSpeichern.Location = new System.Drawing.Point(498, 521);
            this.btnSpeichern.Name = "btnSpeichern";
            this.btnSpeichern.Size = new System.Drawing.Size(142, 23);
            this.btnSpeichern.TabIndex = 33;
            this.btnSpeichern.Text = "Änderungen speichern";
            this.btnSpeichern.Visible = false;
            this.btnSpeichern.Click += new System.EventHandler(this.btnSpeichern_Click);
            // 
            // btnGGStandard
            // 
            this.btnGGStandard.Location = new System.Drawing.Point(319, 3);
            this.btnGGStandard.Name = "btnGGStandard";
            this.btnGGStandard.Size = new System.Drawing.Size(157, 23);
            this.btnGGStandard.TabIndex = 36;
            this.btnGGStandard.Text = "Standard-Mapping für GG";
            this.btnGGStandard.Visible = false;
            this.btnGGStandard.Click += new System.EventHandler(this.btnGGStandard_Click);
            // 
            // btnGGLief
            // 
            this.btnGGLief.Location = new System.Drawing.Point(487, 3);
            this.btnGGLief.Name = "btnGGLief";
            this.btnGGLief.Size = new System.Drawing.Size(157, 23);
            this.btnGGLief.TabIndex = 37;
            this.btnGGLief.Text = "Mapping für GG/Hersteller";
            this.btnGGLief.Visible = false;
            this.btnGGLief.Click += new System.EventHandler(this.btnGGLief_Click);
            // 
            // UC_IShop_HisGroe2ShopGroe
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnGGLief);
            this.Controls.Add(this.btnGGStandard);
            this.Controls.Add(this.btnSpeichern);
            this.Controls.Add(this.btnAuswahlIShop);
            this.Controls.Add(this.lblIShop);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.uddShopGroessen);
            this.Controls.Add(this.ugHisGroe2ShopGroe);
            this.Name = "UC_IShop_HisGroe2ShopGroe";
            this.Size = new System.Drawing.Size(656, 553);
            this.Load += new System.EventHandler(this.UC_IShop_Groessen_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ugHisGroe2ShopGroe)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.udsHisGroe2ShopGroe)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uddShopGroessen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #endregion
    }
}
