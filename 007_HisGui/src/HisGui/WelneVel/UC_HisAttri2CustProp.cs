/*
 * Shows one grid row per value of an article attribute, such as colour or supplier, lets the user
 * set custom-property values on each row, and writes those values back to the attribute's link
 * table. The constructor picks the link table and the DEFPROPS flag column for the attribute. The
 * grid's InitializeLayout handler then reads DEFPROPS, DEFCOLLS and CUSTPROP and adds a drop-down
 * column and a button column for each usable property. Load fills the rows through one lade*
 * method per attribute, each of which calls GridZeile for every row. Edits happen only through a
 * selection dialog opened from a cell, which sets the dirty flag; btnSpeichern_Click writes or
 * deletes link records, SpeichernCheck offers to save first, and a separate button counts articles
 * per row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using MiroRo.Misc;
using System.Linq;
using Infragistics.Win.UltraWinGrid;
using MiroRo.Basisdaten;
using TaldeVik;
using MiroRo;

namespace HisGui.WelneVel
{
    public partial class UC_HisAttri2CustProp : UserControl
    {
        /// <summary>
        /// Warengruppe is 1 and the other members follow in order up to Herkunft at 12; each value
        /// selects one case in the constructor, in the article-count handler and in Load.
        /// </summary>
        public enum HISAttributTyp { Warengruppe = 1, Artikelart, Lieferant, Farbe, Material, Weite, Form, Saison, Signal, Preisklasse, Zielgruppe, Herkunft };

        private HISAttributTyp m_iAttribut;
        /// <summary>
        /// Name of the link table that Load and the save handler open; the constructor's switch
        /// sets it for every member of the enum.
        /// </summary>
        private string m_strDB;
        /// <summary>
        /// Column in DEFPROPS whose trimmed value "1" marks a property as meant for this attribute;
        /// it is read only when the caller passed no property IDs.
        /// </summary>
        private string m_strFeldname;
        private string m_strDatatype = string.Empty;
        /// <summary>
        /// Width of the attribute number in the NrHis column, right-aligned with spaces. Most lade*
        /// methods set it from AI_Einstellungen; ladeSignale, ladeZielgruppen and ladeHerkunft
        /// leave it unchanged, and their article fields are read as text in btnAnzahlArtikel_Click,
        /// so the padding is not used there. It stays 0 until Load runs.
        /// </summary>
        private int m_iLenHisNr;
        /// <summary>
        /// Dirty flag. The two cell handlers set it when a value really changes, and it is cleared
        /// only after a save in which every write succeeded.
        /// </summary>
        private bool m_bUngespeicherteAenderungen;
        /// <summary>
        /// Display text for the row that stands for "no selection", read once in the constructor
        /// and used by the lade* methods.
        /// </summary>
        private string m_strKeineAuswahl;

        /// <summary>
        /// Property IDs requested by the caller. When this list is empty, InitializeLayout fills it
        /// with every property flagged for this attribute.
        /// </summary>
        private List<string> m_listCustPropIDs = new List<string>();
        /// <summary>
        /// Requested IDs that exist in DEFPROPS with MITLISTE set and whose collection exists in
        /// DEFCOLLS. Only these get grid columns, and both GridZeile and the save handler loop over
        /// this list.
        /// </summary>
        private List<string> m_listCustPropIDs_OK = new List<string>();
        /// <summary>
        /// Subset of the accepted IDs whose collection has DATATYPE "N". Their keys are shown
        /// without leading zeros and are padded back to the KEY width when saved.
        /// </summary>
        private List<string> m_listCustPropIDs_OK_Numeric = new List<string>();

        /// <summary>
        /// strCustPropIDs must not be null. It is split on commas with empty entries dropped, so
        /// "3,,7," gives ["3", "7"] and an empty string gives an empty list, which makes
        /// InitializeLayout take all flagged properties. Entries are not trimmed, so "3, 7" keeps a
        /// leading space in the second ID.
        /// </summary>
        public UC_HisAttri2CustProp(HISAttributTyp iAttribut, string strCustPropIDs)
        {
            // The fields below are set only after InitializeComponent returns; InitializeLayout,
            // Load and the click handlers read them, so they rely on running later.
            InitializeComponent();

            m_strKeineAuswahl = DBCode.DBGetText(32, 1, 100018);

            m_iAttribut = iAttribut;

            m_listCustPropIDs = strCustPropIDs.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries).ToList();

            // Each attribute gets a link table name, its flag column in DEFPROPS and a type
            // letter. Table names have at most eight characters, while flag columns carry full
            // names such as AART2CUST.
            switch (m_iAttribut)
            {
                case HISAttributTyp.Warengruppe:
                    m_strDB = "WG2CUST";
                    m_strFeldname = "WG2CUST";
                    m_strDatatype = "C";
                    break;
                case HISAttributTyp.Artikelart:
                    m_strDB = "AART2CUS";
                    m_strFeldname = "AART2CUST";
                    m_strDatatype = "C";
                    break;
                case HISAttributTyp.Lieferant:
                    m_strDB = "LIEF2CUS";
                    m_strFeldname = "LIEF2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Farbe:
                    m_strDB = "FARB2CUS";
                    m_strFeldname = "FARB2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Material:
                    m_strDB = "MAT2CUST";
                    m_strFeldname = "MAT2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Weite:
                    m_strDB = "WEIT2CUS";
                    m_strFeldname = "WEIT2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Form:
                    m_strDB = "FORM2CUS";
                    m_strFeldname = "FORM2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Saison:
                    m_strDB = "SAIS2CUS";
                    m_strFeldname = "SAIS2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Signal:
                    m_strDB = "FKEN2CUS";
                    m_strFeldname = "FKEN2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Preisklasse:
                    m_strDB = "PRKL2CUS";
                    m_strFeldname = "PRKL2CUST";
                    m_strDatatype = "N";
                    break;
                case HISAttributTyp.Zielgruppe:
                    m_strDB = "ZIEL2CUS";
                    m_strFeldname = "ZIEL2CUST";
                    m_strDatatype = "C";
                    break;
                case HISAttributTyp.Herkunft:
                    m_strDB = "HERK2CUS";
                    m_strFeldname = "HERK2CUST";
                    m_strDatatype = "C";
                    break;
            }
        }

        /// <summary>
        /// Lets the owner ask whether edits are pending without showing a prompt; SpeichernCheck is
        /// the variant that asks the user.
        /// </summary>
        public bool hatUngespeicherteAenderungen
        {
            get { return m_bUngespeicherteAenderungen; }
        }

        /// <summary>
        /// For every attribute value, counts the ARTIKEL records that use it, how many of those
        /// have a record in ISHOPART, and how many have at least one active ISHOPART record. It
        /// then writes the counts into the grid rows with the matching NrHis and shows the three
        /// count columns.
        /// </summary>
        private void btnAnzahlArtikel_Click(object sender, EventArgs e)
        {
            string strNr;
            string strArtnr;
            bool bTrimNr = false;
            // Katalog maps each ARTIKEL field that holds this attribute to "N" (read as an
            // integer) or "C" (read as text). The keys built from these fields must equal the
            // NrHis texts written by the lade* methods, because results are matched to rows by
            // NrHis alone.
            SortedList<string, string> Katalog = new SortedList<string, string>();
            // The three count lists always receive a key together, so indexing the shop lists with
            // a key taken from listAnzArtikel cannot fail.
            SortedList<string, int> listAnzArtikel = new SortedList<string, int>();
            SortedList<string, int> listAnzArtikelShop = new SortedList<string, int>();
            SortedList<string, int> listAnzArtikelShopAktiv = new SortedList<string, int>();

            switch (m_iAttribut)
            {
                case HISAttributTyp.Artikelart:
                    Katalog.Add("ART", "N");
                    break;

                case HISAttributTyp.Farbe:
                    Katalog.Add("FARBE", "N");
                    break;

                case HISAttributTyp.Form:
                    Katalog.Add("FORM", "N");
                    break;

                // Suppliers are read from three article fields. Each field that gives a non-empty
                // key adds one count, so one article can count under up to three keys, or more
                // than once under a single key.
                case HISAttributTyp.Lieferant:
                    Katalog.Add("LIEFERANT", "C");
                    Katalog.Add("BEZUGNR", "N");
                    Katalog.Add("MARKE", "C");
                    break;

                case HISAttributTyp.Material:
                    Katalog.Add("MATERIAL", "N");
                    break;

                case HISAttributTyp.Preisklasse:
                    Katalog.Add("PREISKLASS", "N");
                    break;

                case HISAttributTyp.Saison:
                    Katalog.Add("SAISON", "N");
                    break;

                case HISAttributTyp.Signal:
                    Katalog.Add("KENNNR", "C");
                    Katalog.Add("SIGNAL1", "C");
                    Katalog.Add("SIGNAL2", "C");
                    Katalog.Add("SIGNAL3", "C");
                    break;

                case HISAttributTyp.Weite:
                    Katalog.Add("WEITE", "N");
                    break;

                case HISAttributTyp.Zielgruppe:
                    Katalog.Add("ZIELGRP", "C");
                    break;

                // Only Warengruppe and Herkunft values are trimmed before they are used as keys;
                // ladeWarengruppen also writes trimmed numbers into NrHis, so the two match.
                case HISAttributTyp.Warengruppe:
                    Katalog.Add("WARGRP", "C");
                    bTrimNr = true;
                    break;

                case HISAttributTyp.Herkunft:
                    Katalog.Add("HERKUNFTIS", "C");
                    bTrimNr = true;
                    break;
            }

            using (DBDatei DATEIArt = new DBDatei("ARTIKEL"))
            {
                using (DBDatei DATEIArt2 = new DBDatei("ISHOPART"))
                {
                    // Counting runs only when both tables open and select. Otherwise the lists
                    // stay empty, and the handler still unhides the count columns with the values
                    // the rows already hold.
                    if (DATEIArt.isValid() && DATEIArt.select("ARTIKEL") == DBCode.__r4success
                        && DATEIArt2.isValid() && DATEIArt2.select("ISHOPART") == DBCode.__r4success)
                    {
                        // The wait form's range is the article count plus one, and it steps once
                        // for each article record.
                        using (HISForm.Tools.AI_WaitForm Wait = new HISForm.Tools.AI_WaitForm("Ermittele",
                            DATEIArt.recCount() + 1, 1))
                        {
                            Wait.NoEscape = true;
                            Wait.Show();

                            // Full sequential scan of ARTIKEL; for each article, every Katalog
                            // field is checked.
                            DATEIArt.HISTop();
                            while (!DATEIArt.eof())
                            {
                                Wait.stepIt();

                                foreach (KeyValuePair<string, string> Item in Katalog)
                                {
                                    strNr = "";
                                    if (Item.Value == "N")
                                    {
                                        // Numeric fields are right-aligned with spaces to
                                        // m_iLenHisNr, the same form NrHis has. With a width of 3,
                                        // the value 7 becomes "  7". A numeric field always gives
                                        // a non-empty key, so articles holding 0 count under "
                                        // 0", which is the no-selection row added by
                                        // ladeArtikelarten and ladePreisklassen.
                                        strNr = DATEIArt.GetInt(Item.Key).ToString().PadLeft(m_iLenHisNr);
                                    }
                                    else
                                    {
                                        strNr = DATEIArt.GetStr(Item.Key);
                                        if (bTrimNr)
                                            strNr = strNr.Trim();
                                    }

                                    // Empty text fields are skipped, so articles with no value in
                                    // a text attribute are not counted anywhere.
                                    if (strNr != string.Empty)
                                    {
                                        if (!listAnzArtikel.ContainsKey(strNr))
                                        {
                                            listAnzArtikel.Add(strNr, 0);
                                            listAnzArtikelShop.Add(strNr, 0);
                                            listAnzArtikelShopAktiv.Add(strNr, 0);
                                        }
                                        listAnzArtikel[strNr] += 1;

                                        strArtnr = DATEIArt.GetStr("IARTNR");
                                        // ISHOPART is positioned by the article number. A hit
                                        // counts the article as a shop article once per matching
                                        // Katalog field, however many ISHOPART records it has.
                                        if (DATEIArt2.HISSeek(strArtnr) == DBCode.__r4success)
                                        {
                                            listAnzArtikelShop[strNr] += 1;

                                            // Walks the following ISHOPART records of the same
                                            // article and stops at the first active one, so an
                                            // article adds at most one to the active count per
                                            // key, even when it has several active records.
                                            while (DATEIArt2.GetStr("IARTNR") == strArtnr && !DATEIArt2.eof())
                                            {
                                                if (DATEIArt2.GetBool("AKTIV"))
                                                {
                                                    listAnzArtikelShopAktiv[strNr] += 1;
                                                    break;
                                                }
                                                DATEIArt2.HISSkip();
                                            }
                                        }
                                    }
                                }

                                DATEIArt.HISSkip();
                            }

                            Wait.Close();
                        }
                    }

                    // Each table is closed whenever it opened, even if its select failed.
                    if (DATEIArt.isValid())
                        DATEIArt.close();
                    if (DATEIArt2.isValid())
                        DATEIArt2.close();
                }
            }

            // Rows are matched by their NrHis text. Rows with no counted article are left
            // untouched, so they keep the column default of 0 or the values from an earlier click.
            foreach (Infragistics.Win.UltraWinDataSource.UltraDataRow DataRow in udsHisAttri2CustProp.Rows)
            {
                strNr = DataRow["NrHis"].ToString();
                if (listAnzArtikel.ContainsKey(strNr))
                {
                    DataRow["AnzArtikel"] = listAnzArtikel[strNr];
                    DataRow["AnzArtikelShop"] = listAnzArtikelShop[strNr];
                    DataRow["AnzArtikelShopAktiv"] = listAnzArtikelShopAktiv[strNr];
                }
            }

            // The count columns start hidden in the designer and get their captions only here, on
            // the first click.
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikel"].Header.Caption = "Anz Art";
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikel"].Hidden = false;
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikelShop"].Header.Caption = "Anz Shop-Art";
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikelShop"].Hidden = false;
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikelShopAktiv"].Header.Caption = "Anz Shop-Art Aktiv";
            ugHisAttri2CustProp.DisplayLayout.Bands[0].Columns["AnzArtikelShopAktiv"].Hidden = false;

            // Auto-sizing runs after the columns are unhidden, so the newly shown count columns
            // get widths based on the visible rows.
            foreach (UltraGridBand Band in ugHisAttri2CustProp.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn Col in Band.Columns)
                {
                    Col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                }
            }
        }

        /// <summary>
        /// Builds the custom-property columns from three tables: DEFPROPS lists the properties and
        /// the collection each one draws its values from, DEFCOLLS describes each collection, and
        /// CUSTPROP holds the collection entries. GridZeile fills only columns whose IDs are in
        /// m_listCustPropIDs_OK, so this handler must run before Load adds rows. It ends by hiding
        /// the grid, and Load shows it again.
        /// </summary>
        private void ugHisAttri2CustProp_InitializeLayout(object sender, Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs e)
        {

            using (DBDatei DATACP = new DBDatei("DEFPROPS"))
            {
                using (DBDatei DATACC = new DBDatei("DEFCOLLS"))
                {
                    using (DBDatei DATACust = new DBDatei("CUSTPROP"))
                    {
                        if (DATACP.isValid() && DATACP.select("DEFPROPS") == DBCode.__r4success
                            && DATACC.isValid() && DATACC.select("DEFCOLLS") == DBCode.__r4success
                            && DATACust.isValid() && DATACust.select("CUSTPROP") == DBCode.__r4success)
                        {
                            string CAPTION;

                            // With no IDs from the caller, every DEFPROPS record whose flag column
                            // for this attribute reads "1" is taken, in table order.
                            if (m_listCustPropIDs.Count == 0)
                            {
                                DATACP.HISTop();
                                while (!DATACP.eof())
                                {
                                    if (DATACP.GetTrim(m_strFeldname) == "1")
                                        m_listCustPropIDs.Add(DATACP.GetStr("ID"));
                                    DATACP.HISSkip();
                                }
                            }

                            // A requested ID is skipped without any notice when it is not found in
                            // DEFPROPS, when MITLISTE is false, or when its collection is missing
                            // from DEFCOLLS.
                            foreach (string strCP_ID in m_listCustPropIDs)
                            {
                                if (DATACP.HISSeek(strCP_ID) == DBCode.__r4success && DATACP.GetBool("MITLISTE"))
                                {
                                    string strCC_ID = DATACP.GetStr("COLL_ID");
                                    if (DATACC.HISSeek(strCC_ID) == DBCode.__r4success)
                                    {
                                        // SHOWVAL2 chooses VALUE2 instead of VALUE as the text
                                        // shown in the drop-down, and DATATYPE "N" marks the
                                        // collection's keys as numbers.
                                        bool bValue2 = DATACC.GetBool("SHOWVAL2");
                                        bool bNumeric = DATACC.GetStr("DATATYPE") == "N";
                                        m_listCustPropIDs_OK.Add(strCP_ID);
                                        if (bNumeric)
                                            m_listCustPropIDs_OK_Numeric.Add(strCP_ID);

                                        // CustProp-Spalten
                                        CAPTION = DATACP.GetTrim("NAME");

                                        // The cell handlers recover the property ID by removing
                                        // the "CustProp" prefix from this column key, so
                                        // everything after the prefix is the ID.
                                        string strCPcolName = String.Format("CustProp{0}", strCP_ID);
                                        udsHisAttri2CustProp.Band.Columns.Add(strCPcolName, typeof(string));
                                        e.Layout.Bands[0].Columns[strCPcolName].Header.Caption = CAPTION;
                                        e.Layout.Bands[0].Columns[strCPcolName].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                                        // ActivateOnly blocks typing in the cell; values change
                                        // only through the selection dialog, opened from the
                                        // button column or by a double click.
                                        e.Layout.Bands[0].Columns[strCPcolName].CellActivation = Activation.ActivateOnly;
                                        e.Layout.Bands[0].Columns[strCPcolName].Header.FixedHeaderIndicator = FixedHeaderIndicator.Button;

                                        // Value lists are named after the collection, not the
                                        // property. Properties that share a collection therefore
                                        // share one list, and each list is read from CUSTPROP only
                                        // once.
                                        string strValListName = String.Format("ValueList{0}", strCC_ID);
                                        if (!e.Layout.ValueLists.Exists(strValListName))
                                        {
                                            // The wait form is shown only while a new value list
                                            // is being read.
                                            using (HISForm.Tools.AI_WaitForm Wait = new HISForm.Tools.AI_WaitForm("Lade Liste der Custom Properties",
                                                MiroRo.Basisdaten.AI_Lieferant.getObjList().Count(), 1))
                                            {
                                                Wait.NoEscape = true;
                                                Wait.Show();

                                                e.Layout.ValueLists.Add(strValListName);
                                                // The first entry maps the empty string to an empty
                                                // text, so rows with no stored value show a blank
                                                // cell.
                                                e.Layout.ValueLists[strValListName].ValueListItems.Add("", "");

                                                string strValue;
                                                string strValue2;
                                                // Entries are read from the seek position onward
                                                // until the ID changes. This relies on a
                                                // collection's entries being contiguous in the order
                                                // HISSeek uses.
                                                DATACust.HISSeek(strCC_ID);
                                                while (DATACust.GetStr("ID") == strCC_ID)
                                                {
                                                    strValue = DATACust.GetStr("KEY");
                                                    if (bNumeric)
                                                        strValue = Convert.ToInt32(strValue).ToString();

                                                    if (bValue2)
                                                        strValue2 = DATACust.GetTrim("VALUE2");
                                                    else
                                                        strValue2 = DATACust.GetTrim("VALUE");

                                                    // Each entry maps the stored key to the text shown,
                                                    // so cells hold keys while the grid displays names.
                                                    e.Layout.ValueLists[strValListName].ValueListItems.Add(strValue, strValue2);

                                                    DATACust.HISSkip();
                                                }

                                                Wait.Close();
                                            }
                                        }
                                        // Runs whether the list was just created or already
                                        // existed, so every property column gets its collection's
                                        // list.
                                        e.Layout.Bands[0].Columns[strCPcolName].ValueList = e.Layout.ValueLists[strValListName];

                                        // Companion button column CustPropAuswahl{ID}. Its cells
                                        // always show a button that opens the selection dialog for
                                        // this property.
                                        string strCPcolNameAuswahl = String.Format("CustPropAuswahl{0}", strCP_ID);
                                        udsHisAttri2CustProp.Band.Columns.Add(strCPcolNameAuswahl, typeof(string));
                                        e.Layout.Bands[0].Columns[strCPcolNameAuswahl].Header.Caption = "...";
                                        e.Layout.Bands[0].Columns[strCPcolNameAuswahl].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button;
                                        e.Layout.Bands[0].Columns[strCPcolNameAuswahl].ButtonDisplayStyle
                                            = ButtonDisplayStyle.Always;
                                    }
                                }
                            }
                        }

                        DATACP.close();
                        DATACC.close();
                        DATACust.close();
                    }
                }
            }

            // Hidden until Load has filled the rows; Load's finally block makes it visible again.
            ugHisAttri2CustProp.Visible = false;
        }

        /// <summary>
        /// Picks the wait text and count for the attribute, clears the rows and refills them from
        /// the attribute's lookup list through the matching lade* method. Binding notifications are
        /// suspended meanwhile, so the grid is not notified of each added row.
        /// </summary>
        private void UC_HisAttri2CustProp_Load(object sender, EventArgs e)
        {
            string strText = "";
            // Stays 1 if no case matches, so the wait form still gets a positive range.
            int iAnzahl = 1;

            switch (m_iAttribut)
            {
                case HISAttributTyp.Warengruppe:
                    strText = "Lade Liste der Warengruppen";
                    iAnzahl = MiroRo.Basisdaten.AI_Warengruppe.getObjList().Length;
                    break;

                case HISAttributTyp.Artikelart:
                    strText = "Lade Liste der Artikelarten";
                    iAnzahl = MiroRo.Basisdaten.AI_ArtikelArt.getObjList().Length;
                    break;

                case HISAttributTyp.Lieferant:
                    strText = "Lade Liste der Lieferanten";
                    iAnzahl = MiroRo.Basisdaten.AI_Lieferant.getObjList().Length;
                    break;

                case HISAttributTyp.Farbe:
                    strText = "Lade Liste der Farben";
                    iAnzahl = AI_Farbe.getObjList().Length;
                    break;

                case HISAttributTyp.Material:
                    strText = "Lade Liste der Materialien";
                    iAnzahl = MiroRo.Basisdaten.AI_Material.getObjList().Length;
                    break;

                case HISAttributTyp.Weite:
                    strText = "Lade Liste der Weiten";
                    iAnzahl = MiroRo.Basisdaten.AI_Weite.getObjList().Length;
                    break;

                case HISAttributTyp.Form:
                    strText = "Lade Liste der Formen";
                    iAnzahl = MiroRo.Basisdaten.AI_Form.getObjList().Length;
                    break;

                case HISAttributTyp.Saison:
                    strText = "Lade Liste der Saisons";
                    iAnzahl = MiroRo.Basisdaten.AI_Saison.getObjList().Length;
                    break;

                case HISAttributTyp.Signal:
                    strText = "Lade Liste der Artikelarten";
                    iAnzahl = MiroRo.Basisdaten.AI_Signal.getObjList().Length;
                    break;

                case HISAttributTyp.Preisklasse:
                    strText = "Lade Liste der Preisklassen";
                    iAnzahl = MiroRo.Basisdaten.AI_Preisklasse.getObjList().Length;
                    break;

                case HISAttributTyp.Zielgruppe:
                    strText = "Lade Liste der Zielgruppen";
                    iAnzahl = MiroRo.Basisdaten.AI_Zielgrp.getObjList().Length;
                    break;

                case HISAttributTyp.Herkunft:
                    strText = "Lade Liste der Herkunftsländer";
                    iAnzahl = MiroRo.Basisdaten.AI_Herkunft.getObjList().Length;
                    break;
            }

            HISForm.Tools.AI_WaitForm Wait = new HISForm.Tools.AI_WaitForm(strText, iAnzahl, 1);
            Wait.NoEscape = true;
            Wait.Show();

            udsHisAttri2CustProp.SuspendBindingNotifications();
            udsHisAttri2CustProp.Rows.Clear();

            DBDatei DATEI = null;
            try
            {
                // The link table is opened here and handed to the lade* method, which uses it in
                // GridZeile to look up the stored property values for each row.
                DATEI = new DBDatei(m_strDB);
                if (DATEI.isValid() && DATEI.select(m_strDB) == DBCode.__r4success)
                {
                    int iLenNrPadding = DATEI.GetStr("NUMMER").Length;

                    switch (m_iAttribut)
                    {
                        case HISAttributTyp.Warengruppe:
                            ladeWarengruppen(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Artikelart:
                            ladeArtikelarten(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Lieferant:
                            ladeLieferanten(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Farbe:
                            ladeFarben(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Material:
                            ladeMaterialien(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Weite:
                            ladeWeiten(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Form:
                            ladeFormen(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Saison:
                            ladeSaisons(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Signal:
                            ladeSignale(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Preisklasse:
                            ladePreisklassen(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Zielgruppe:
                            ladeZielgruppen(ref DATEI, ref Wait);
                            break;

                        case HISAttributTyp.Herkunft:
                            ladeHerkunft(ref DATEI, ref Wait);
                            break;
                    }
                }
            }
            catch
            {
                // Any exception from opening the table or from a lade* method ends the load
                // without a message. The finally block still runs, so the grid and buttons appear
                // with whatever rows were added before the failure.
                return;
            }
            finally
            {
                if (DATEI != null)
                {
                    // The table is closed only if it opened, but it is disposed in every case once
                    // it was created.
                    if (DATEI.isValid())
                        DATEI.close();
                    DATEI.Dispose();
                }

                // Resumed in finally, so a failed load does not leave the data source with its
                // notifications suspended.
                udsHisAttri2CustProp.ResumeBindingNotifications();

                Wait.Close();
                Wait.Dispose();

                // The buttons start hidden in the designer and appear only here, after the first
                // load attempt; the save button stays disabled until an edit enables it.
                ugHisAttri2CustProp.Visible = true;
                btnAnzahlArtikel.Visible = true;
                btnSpeichern.Visible = true;

                foreach (UltraGridBand Band in ugHisAttri2CustProp.DisplayLayout.Bands)
                {
                    foreach (UltraGridColumn Col in Band.Columns)
                    {
                        Col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                    }
                }
            }
        }

        /// <summary>
        /// Lists article types: a fixed no-selection row with number 0 first, then every type with
        /// non-empty text. strNrFormat zero-pads to the width of the link table's NUMMER field.
        /// With a width of 5, the format is "{0:D05}" and 12 becomes "00012" in Nr, while NrHis
        /// gets 12 space-padded to LenArtikelArtenNr.
        /// </summary>
        private void ladeArtikelarten(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            int iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            // Must be set before the rows are built, because the NrHis padding below and the later
            // article count both use it.
            m_iLenHisNr = MiroRo.Misc.AI_Einstellungen.LenArtikelArtenNr;

            iNrHis = 0;
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);

            foreach (MiroRo.Basisdaten.AI_ArtikelArt item in MiroRo.Basisdaten.AI_ArtikelArt.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Adds no fixed first row. Instead, an entry with number 0 and empty text is labelled as
        /// no selection, and any other entry with empty text is left out.
        /// </summary>
        private void ladeFarben(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            Int32 iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenFarbNr;

            foreach (AI_Farbe item in AI_Farbe.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();

                if (strNr == string.Empty && iNrHis == 0)
                    strNr = m_strKeineAuswahl;

                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Follows the same listing rule as ladeFarben, for forms, with the width LenFormNr.
        /// </summary>
        private void ladeFormen(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            Int32 iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenFormNr;

            foreach (MiroRo.Basisdaten.AI_Form item in MiroRo.Basisdaten.AI_Form.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();

                if (strNr == string.Empty && iNrHis == 0)
                    strNr = m_strKeineAuswahl;

                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Supplier numbers arrive as strings. Nr converts them to an integer and zero-pads it to
        /// the NUMMER width, while NrHis keeps the string as delivered. A supplier number that is
        /// not an integer throws and ends the load through Load's catch block.
        /// </summary>
        private void ladeLieferanten(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            string strNrHis;
            string strNr;
            int iLenNrPadding = DATEI.GetStr("NUMMER").Length;
            string strNrFormat = String.Format("{{0:D0{0}}}", iLenNrPadding);

            m_iLenHisNr = AI_Einstellungen.LenLiefNr;

            // The no-selection row uses LenLiefNr zeros as its number, for example "00000" for a
            // width of 5, so its Nr is 0 zero-padded like every other supplier.
            strNrHis = new string('0', m_iLenHisNr);
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, String.Format(strNrFormat, Convert.ToInt32(strNrHis)), strNrHis, strNr);

            foreach (AI_Lieferant item in AI_Lieferant.getObjList())
            {
                wait.stepIt();

                strNrHis = item.getNummer();
                strNr = item.getName1().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, Convert.ToInt32(strNrHis)),
                        strNrHis, strNr);
                }
            }
        }

        /// <summary>
        /// Follows the same listing rule as ladeFarben, for materials, with the width
        /// LenMaterialNr.
        /// </summary>
        private void ladeMaterialien(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            Int32 iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenMaterialNr;

            foreach (AI_Material item in AI_Material.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();

                if (strNr == string.Empty && iNrHis == 0)
                    strNr = m_strKeineAuswahl;

                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Follows the same listing rule as ladeFarben, for widths, with the width LenWeiteNr.
        /// </summary>
        private void ladeWeiten(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            Int32 iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenWeiteNr;

            foreach (AI_Weite item in AI_Weite.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();

                if (strNr == string.Empty && iNrHis == 0)
                    strNr = m_strKeineAuswahl;

                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Product-group numbers are text. Nr is the trimmed number padded with trailing spaces to
        /// the NUMMER width, and NrHis is the trimmed number itself. Only groups whose number has
        /// exactly LenWarenGrpNr characters are listed, so with a width of 3 a group "12" is left
        /// out.
        /// </summary>
        private void ladeWarengruppen(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            string strNrHis;
            string strNr;
            int iLenNrPadding = DATEI.GetStr("NUMMER").Length;

            m_iLenHisNr = AI_Einstellungen.LenWarenGrpNr;

            strNrHis = "";
            strNr = m_strKeineAuswahl;
            // The no-selection row has an empty number, so its Nr consists of spaces only.
            GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding), strNrHis, strNr);

            foreach (AI_Warengruppe item in AI_Warengruppe.getObjList())
            {
                wait.stepIt();

                strNrHis = item.getNummer().Trim();
                strNr = item.getText().Trim();
                if (strNrHis.Length == m_iLenHisNr && strNr != string.Empty)
                {
                    GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding),
                        strNrHis, strNr);
                }
            }
        }


        /// <summary>
        /// Adds three fixed rows for the numbers -2, -1 and 0 before the regular season list;
        /// regular entries with empty text are skipped.
        /// </summary>
        private void ladeSaisons(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            Int32 iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenSaisonNr;

            // Numbers -2 to 0 are fixed season entries whose text comes from AI_Saison. They are
            // added even when that text is empty.
            // Negative numbers get one digit less so the minus sign keeps Nr at the NUMMER width.
            string strNrFormatNeg = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length - 1);
            for (iNrHis = -2; iNrHis <= 0; iNrHis++)
            {
                strNr = MiroRo.Basisdaten.AI_Saison.getText(iNrHis).Trim();
                // Example with a NUMMER width of 4: -2 is formatted with "D03" to "-002", and 0
                // with "D04" to "0000", both four characters long.
                GridZeile(ref DATEI, String.Format(iNrHis < 0 ? strNrFormatNeg : strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
            }

            foreach (MiroRo.Basisdaten.AI_Saison item in MiroRo.Basisdaten.AI_Saison.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Signal numbers are text, padded with trailing spaces to the NUMMER width for Nr and used
        /// as returned for NrHis, after a no-selection row with an empty number.
        /// </summary>
        private void ladeSignale(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            string strNrHis;
            string strNr;
            int iLenNrPadding = DATEI.GetStr("NUMMER").Length;

            strNrHis = "";
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding), strNrHis, strNr);

            foreach (AI_Signal item in AI_Signal.getObjList())
            {
                wait.stepIt();

                // Not trimmed, unlike the numbers in ladeWarengruppen, so any padding in the
                // returned number stays in NrHis.
                strNrHis = item.getNummer();
                strNr = item.getText().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding),
                        strNrHis, strNr);
                }
            }
        }

        /// <summary>
        /// Same shape as ladeArtikelarten: a fixed no-selection row with number 0, then every price
        /// class with non-empty text, using the width LenPreisklNr.
        /// </summary>
        private void ladePreisklassen(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            int iNrHis;
            string strNr;
            string strNrFormat = String.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            m_iLenHisNr = AI_Einstellungen.LenPreisklNr;

            iNrHis = 0;
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);

            foreach (MiroRo.Basisdaten.AI_Preisklasse item in MiroRo.Basisdaten.AI_Preisklasse.getObjList())
            {
                wait.stepIt();

                iNrHis = item.getNr();
                strNr = item.getText().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, String.Format(strNrFormat, iNrHis), iNrHis.ToString().PadLeft(m_iLenHisNr), strNr);
                }
            }
        }

        /// <summary>
        /// Same shape as ladeSignale, for target groups.
        /// </summary>
        private void ladeZielgruppen(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            string strNrHis;
            string strNr;
            int iLenNrPadding = DATEI.GetStr("NUMMER").Length;

            strNrHis = "";
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding), strNrHis, strNr);

            foreach (AI_Zielgrp item in AI_Zielgrp.getObjList())
            {
                wait.stepIt();

                strNrHis = item.getNummer();
                strNr = item.getText().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, strNrHis.PadRight(iLenNrPadding),
                        strNrHis, strNr);
                }
            }
        }

        /// <summary>
        /// Countries are keyed by their ISO code, used as returned for NrHis and padded with
        /// trailing spaces for Nr; the row text is the country name.
        /// </summary>
        private void ladeHerkunft(ref DBDatei DATEI, ref HISForm.Tools.AI_WaitForm wait)
        {
            string strISO;
            string strNr;
            int iLenNrPadding = DATEI.GetStr("NUMMER").Length;

            strISO = "";
            strNr = m_strKeineAuswahl;
            GridZeile(ref DATEI, strISO.PadRight(iLenNrPadding), strISO, strNr);

            foreach (AI_Herkunft item in AI_Herkunft.getObjList())
            {
                wait.stepIt();

                strISO = item.getISO();
                strNr = item.getLand().Trim();
                if (strNr != string.Empty)
                {
                    GridZeile(ref DATEI, strISO.PadRight(iLenNrPadding), strISO, strNr);
                }
            }
        }

        /// <summary>
        /// Adds one row and fills every accepted property column from the link table. The lookup
        /// key is the Nr text followed directly by the property ID, so Nr must already have the
        /// NUMMER width; the save handler builds the same key with PadRight. A missing record gives
        /// an empty cell.
        /// </summary>
        private void GridZeile(ref DBDatei DATEI, string strNr, string strNrHis, string strName)
        {
            Infragistics.Win.UltraWinDataSource.UltraDataRow ROW = udsHisAttri2CustProp.Rows.Add();

            ROW["Nr"] = strNr;
            ROW["NrHis"] = strNrHis;
            ROW["Name"] = strName;

            string strCustPropColName;
            string strValue;
            foreach (string strCustPropID in m_listCustPropIDs_OK)
            {
                strCustPropColName = String.Format("CustProp{0}", strCustPropID);
                strValue = "";
                // Example: Nr "00012" and property ID "3" give the seek key "000123".
                if (DATEI.HISSeek(strNr + strCustPropID) == DBCode.__r4success)
                {
                    strValue = DATEI.GetStr("KEY");
                    // The empty check keeps Convert.ToInt32 from throwing on a blank KEY. Numeric
                    // keys lose their leading zeros here to match the value-list entries.
                    if (m_listCustPropIDs_OK_Numeric.Contains(strCustPropID) && strValue != string.Empty)
                        strValue = Convert.ToInt32(strValue).ToString();
                }
                // Written for every accepted property, so each cell is set, even if only to an
                // empty string.
                ROW[strCustPropColName] = strValue;
            }
        }

        /// <summary>
        /// Handles a click on a property's button column. The target column and the ID come from
        /// the button column key: CustPropAuswahl7 gives column CustProp7 and ID 7. The cell, the
        /// dirty flag and the save button change only when the dialog returns true with a value
        /// that differs from the current one.
        /// </summary>
        private void ugHisAttri2CustProp_ClickCellButton(object sender, CellEventArgs e)
        {
            if (e.Cell.Column.Key.StartsWith("CustPropAuswahl"))
            {
                string strCustPropColName = e.Cell.Column.Key.Replace("Auswahl", "");
                string strCustPropID = e.Cell.Column.Key.Replace("CustPropAuswahl", "");
                string strText = e.Cell.Row.Cells[strCustPropColName].Value.ToString();
                // The last argument tells the dialog whether this property is in the numeric list.
                if (AI_Selektiere.SelektiereCustomProperty(strCustPropID, out strText, true,
                    1, this, m_listCustPropIDs_OK_Numeric.Contains(strCustPropID))
                    && e.Cell.Row.Cells[strCustPropColName].Value.ToString() != strText)
                {
                    m_bUngespeicherteAenderungen = true;
                    e.Cell.Row.Cells[strCustPropColName].Value = strText;
                    btnSpeichern.Enabled = m_bUngespeicherteAenderungen;
                }
            }
        }

        /// <summary>
        /// Same flow as the button handler, started by a double click on the value cell itself.
        /// Button columns are excluded explicitly because their keys also begin with "CustProp".
        /// </summary>
        private void ugHisAttri2CustProp_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
        {
            if (e.Cell.Column.Key.StartsWith("CustProp") && !e.Cell.Column.Key.StartsWith("CustPropAuswahl"))
            {
                string strCustPropColName = e.Cell.Column.Key;
                // Removes the prefix to get the ID, so "CustProp7" gives "7".
                string strCustPropID = e.Cell.Column.Key.Replace("CustProp", "");
                string strText = e.Cell.Row.Cells[strCustPropColName].Value.ToString();
                if (AI_Selektiere.SelektiereCustomProperty(strCustPropID, out strText, true,
                    1, this, m_listCustPropIDs_OK_Numeric.Contains(strCustPropID))
                    && e.Cell.Row.Cells[strCustPropColName].Value.ToString() != strText)
                {
                    m_bUngespeicherteAenderungen = true;
                    e.Cell.Row.Cells[strCustPropColName].Value = strText;
                    btnSpeichern.Enabled = m_bUngespeicherteAenderungen;
                }
            }
        }

        /// <summary>
        /// Writes each row's property values back to the link table, with one record per row and
        /// property keyed by Nr plus ID. A non-empty value updates the existing record or appends a
        /// new one, and an empty value deletes an existing record. Each write happens under a
        /// record lock; a failed lock or append is noted and the loop moves on to the next value.
        /// </summary>
        private void btnSpeichern_Click(object sender, EventArgs e)
        {
            // The whole control is disabled while rows are written, so no cell can change during
            // the save; finally enables it again on every path.
            this.Enabled = false;
            try
            {
                string strNr;
                string strCustPropColName;
                string strValue;
                bool bAllesGespeichert = true;
                using (DBDatei DATEI = new DBDatei(m_strDB))
                {
                    if (DATEI.isValid() && DATEI.select(m_strDB) == DBCode.__r4success)
                    {
                        // Field widths are read from the current record. iLenNr pads Nr to build
                        // the seek key, and iLenKey is the width numeric values are padded back
                        // to.
                        int iLenNr = DATEI.GetStr("NUMMER").Length;
                        int iLenKey = DATEI.GetStr("KEY").Length;
                        foreach (Infragistics.Win.UltraWinDataSource.UltraDataRow DataRow in udsHisAttri2CustProp.Rows)
                        {
                            strNr = DataRow["Nr"].ToString();
                            foreach (string strCustPropID in m_listCustPropIDs_OK)
                            {
                                strCustPropColName = String.Format("CustProp{0}", strCustPropID);
                                strValue = DataRow[strCustPropColName].ToString();
                                if (strValue != string.Empty)
                                {
                                    // Reverses the normalisation done on load: with a KEY width of
                                    // 4, "7" is written as "0007". Values already at full width,
                                    // and values of non-numeric properties, are written unchanged.
                                    if (m_listCustPropIDs_OK_Numeric.Contains(strCustPropID) && strValue.Length < iLenKey)
                                        strValue = String.Format(String.Format("{{0:D0{0}}}", iLenKey), Convert.ToInt32(strValue));

                                    // Same key as GridZeile uses when loading, so an existing
                                    // record is updated instead of duplicated.
                                    if (DATEI.HISSeek(strNr.PadRight(iLenNr) + strCustPropID) == DBCode.__r4success)
                                    {
                                        if (DATEI.HISLock())
                                        {
                                            DATEI.Put("KEY", strValue);
                                            DATEI.unlock();
                                        }
                                        else
                                            bAllesGespeichert = false;
                                    }
                                    else
                                    {
                                        // The record is appended, then locked, and only then are
                                        // its three fields written.
                                        if (DATEI.NeuAppend() == DBCode.__r4success && DATEI.HISLock())
                                        {
                                            DATEI.Put("NUMMER", strNr);
                                            DATEI.Put("ID", strCustPropID);
                                            DATEI.Put("KEY", strValue);
                                            DATEI.unlock();
                                        }
                                        else
                                            bAllesGespeichert = false;
                                    }
                                }
                                else
                                {
                                    // An empty cell means no value, so a stored record is removed;
                                    // if none exists, nothing happens.
                                    if (DATEI.HISSeek(strNr.PadRight(iLenNr) + strCustPropID) == DBCode.__r4success)
                                    {
                                        if (DATEI.HISLock())
                                        {
                                            DATEI.LoeschSatz();
                                            DATEI.unlock();
                                        }
                                        else
                                            bAllesGespeichert = false;
                                    }
                                }
                            }
                        }

                        // This is reached only after every row has been processed. After an
                        // exception or a failed write the flag stays set, and rows written before
                        // the failure stay written.
                        if (bAllesGespeichert)
                        {
                            m_bUngespeicherteAenderungen = false;
                            MessageBox.Show("Änderungen erfolgreich gespeichert!");
                        }
                        else
                            MessageBox.Show("Fehler beim Speichern!");
                    }
                    DATEI.close();
                }
            }
            catch
            {
                // Any exception, such as a non-numeric value in a numeric property, ends the save
                // with an error message, and the dirty flag stays set.
                MessageBox.Show("Fehler beim Speichern!");
                return;
            }
            finally
            {
                this.Enabled = true;
            }
        }

        /// <summary>
        /// Asks whether pending edits should be saved and returns the answer. It returns No without
        /// asking when nothing is pending, Yes after running the save, or Cancel, which the caller
        /// can use to abort. A Yes result does not show whether the save succeeded;
        /// hatUngespeicherteAenderungen still reports true if it failed.
        /// </summary>
        public DialogResult SpeichernCheck()
        {
            DialogResult DR = DialogResult.No;
            if (m_bUngespeicherteAenderungen)
            {
                DR = MessageBox.Show("Es gibt noch ungespeicherte Änderungen. Sollen die Änderungen jetzt gespeichert werden?",
                    "", MessageBoxButtons.YesNoCancel);
                if (DR == DialogResult.Yes)
                {
                    // Runs the same save as the button, including its message boxes.
                    btnSpeichern_Click(btnSpeichern, new EventArgs());
                }
            }
            return DR;
        }
    }
}
