/*
 * Lets the user assign categories of one internet shop to each value of a chosen HIS article
 * attribute and store those assignments. On Load the shop is taken from the constructor or picked
 * in a dialog. Its categories are then read into m_slistIShopKategorien, and ladeDaten fills the
 * grid through one lade* loader per attribute type, each passing its rows to GridZeile. GridZeile
 * reads the stored category IDs from the assignment table named by m_strDB. Editing a row's
 * categories changes only its KategorienIDs_NEU cell and sets the unsaved flag; btnSpeichern_Click
 * rewrites the stored records of every row whose NEU list differs from its loaded ALT list.
 * btnAnzahlArtikel_Click scans the article tables on its own to show how many articles carry each
 * attribute value.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;
using MiroRo;
using MiroRo.DrareFen;
using TaldeVik;
using HISForm;
using HISForm.Tools;
using MiroRo.Basisdaten;
using MiroRo.Misc;

#endregion

namespace HisGui.WelneVel
{
    /// <summary>
    /// IShop-Daten: Zuweisung HisAttribut zu IShop-Kategorie
    /// </summary>
    public partial class UC_IShop_HisAttri2ShopKategorie : UserControl
    {
        /// <summary>
        /// Chosen once per instance in the constructor. It decides which assignment table m_strDB
        /// names, which article fields btnAnzahlArtikel_Click counts and which lade* method
        /// ladeDaten calls.
        /// </summary>
        public enum HISAttributTyp
        {
            Warengruppe = 1,
            Artikelart = 2,
            Lieferant = 3,
            Farbe = 4,
            Material = 5,
            Weite = 6,
            Form = 7,
            Saison = 8,
            Signal = 9,
            Preisklasse = 10,
            Zielgruppe = 11,
            Herkunft = 12,
            /// <summary>
            /// The only member whose article values are read from ISHOPART instead of ARTIKEL when
            /// articles are counted.
            /// </summary>
            IShopWarengruppe = 20
        }

        #region Attribute

        /// <summary>
        /// Fixed by the constructor and read by every switch in this class, so the control shows
        /// one attribute type for its whole life.
        /// </summary>
        private HISAttributTyp m_iAttribut;
                
        /// <summary>
        /// Name of the assignment table that holds NUMMER, ISHOPNR and KATEGORIE records. ladeDaten
        /// reads it and btnSpeichern_Click rewrites it.
        /// </summary>
        private string m_strDB;
        /// <summary>
        /// Shop number as written to ISHOPNR, for example zero-padded by AuswahlIShop. It is
        /// appended to the attribute number to form seek keys. An empty value means no shop is
        /// chosen, and Load then skips loading.
        /// </summary>
        private string m_strIShopNr = "";
        /// <summary>
        /// Width to which numeric HIS numbers are space-padded on the left. It is set by the
        /// numeric lade* methods and by ladeWarengruppen from AI_Einstellungen.
        /// btnAnzahlArtikel_Click pads article values to the same width so they match the grid's
        /// NrHis keys.
        /// </summary>
        private int m_iLenHisNr;

        /// <summary>
        /// The current shop's categories, keyed by category ID with the trimmed category text as
        /// value. GridZeile and the edit handlers use it to turn IDs into names, and
        /// AuswahlIShopKategorien offers it for selection.
        /// </summary>
        SortedList<string, string> m_slistIShopKategorien = new SortedList<string, string>();

        /// <summary>
        /// Set when a row's category list is edited and cleared only after btnSpeichern_Click has
        /// gone through all rows.
        /// </summary>
        private bool m_bUngespeicherteAenderungen;

        #endregion Attribute

        #region Konstruktor

        /// <summary>
        /// InitializeComponent runs first so that the grid and buttons exist before Load uses them.
        /// The shop number may be empty, and Load then asks the user to pick a shop.
        /// </summary>
        public UC_IShop_HisAttri2ShopKategorie(HISAttributTyp iAttribut, string strIShopNr)
        {
            InitializeComponent();

            m_iAttribut = iAttribut;
            m_strIShopNr = strIShopNr;

            // Of all the cases, only Lieferant and IShopWarengruppe assign a non-empty table name
            // here, LIEF2KAT and ISHOPW2K.
            switch (m_iAttribut)
            {
                case HISAttributTyp.Artikelart:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Farbe:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Form:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Lieferant:
                    m_strDB = "LIEF2KAT";
                    break;
                case HISAttributTyp.Material:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Preisklasse:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Saison:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Signal:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Warengruppe:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Weite:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Zielgruppe:
                    m_strDB = "";
                    break;
                case HISAttributTyp.Herkunft:
                    m_strDB = "";
                    break;
                case HISAttributTyp.IShopWarengruppe:
                    m_strDB = "ISHOPW2K";
                    break;
            }
        }

        #endregion

        #region Eigenschaften

        /// <summary>
        /// Lets the host ask whether edits are pending, for example before closing; SpeichernCheck
        /// reads the same field.
        /// </summary>
        public bool hatUngespeicherteAenderungen
        {
            get { return m_bUngespeicherteAenderungen; }
        }

        #endregion

        /// <summary>
        /// Counts, for each attribute value, the articles that carry it, those of them with an
        /// ISHOPART record for the current shop, and those whose ISHOPART record is active. It then
        /// writes the counts into matching grid rows by NrHis. The grid must already be loaded,
        /// because only existing rows receive counts.
        /// </summary>
        private void btnAnzahlArtikel_Click(object sender, EventArgs e)
        {
            string strNrHis;
            string strValue;

            // Set only for Warengruppe, where the character value is trimmed so it matches the
            // trimmed NrHis that ladeWarengruppen writes.
            bool bAlsZeichenketteGespeichert = false;

            // Maps an article field name to its kind: N for a numeric field that is read as int
            // and padded, C for a character field that is read as a string.
            SortedList<string, string> slist_Attri_ArtikelNr = new SortedList<string, string>();
            SortedList<string, int> slist_AnzArtikel = new SortedList<string, int>();
            SortedList<string, int> slist_AnzArtikelIShop = new SortedList<string, int>();
            SortedList<string, int> slist_AnzArtikelIShopAktiv = new SortedList<string, int>();
            // Switched to ISHOPART only for IShopWarengruppe. The value is then read from the
            // shop's article record instead of the general one.
            string strDB_Artikel = "ARTIKEL";
            switch (m_iAttribut)
            {
                case HISAttributTyp.Artikelart:
                    slist_Attri_ArtikelNr.Add("ART", "N");
                    break;

                case HISAttributTyp.Farbe:
                    slist_Attri_ArtikelNr.Add("FARBE", "N");
                    break;

                case HISAttributTyp.Form:
                    slist_Attri_ArtikelNr.Add("FORM", "N");
                    break;

                // A supplier is looked for in three fields, and each field that holds a value
                // counts the article under that value on its own.
                case HISAttributTyp.Lieferant:
                    slist_Attri_ArtikelNr.Add("LIEFERANT", "C");
                    slist_Attri_ArtikelNr.Add("BEZUGNR", "N");
                    slist_Attri_ArtikelNr.Add("MARKE", "C");
                    break;

                case HISAttributTyp.Material:
                    slist_Attri_ArtikelNr.Add("MATERIAL", "N");
                    break;

                case HISAttributTyp.Preisklasse:
                    slist_Attri_ArtikelNr.Add("PREISKLASS", "N");
                    break;

                case HISAttributTyp.Saison:
                    slist_Attri_ArtikelNr.Add("SAISON", "N");
                    break;

                // Four signal fields are checked, each counted separately under its own value.
                case HISAttributTyp.Signal:
                    slist_Attri_ArtikelNr.Add("KENNNR", "C");
                    slist_Attri_ArtikelNr.Add("SIGNAL1", "C");
                    slist_Attri_ArtikelNr.Add("SIGNAL2", "C");
                    slist_Attri_ArtikelNr.Add("SIGNAL3", "C");
                    break;

                case HISAttributTyp.Warengruppe:
                    slist_Attri_ArtikelNr.Add("WARGRP", "C");
                    bAlsZeichenketteGespeichert = true;
                    break;

                case HISAttributTyp.Weite:
                    slist_Attri_ArtikelNr.Add("WEITE", "N");
                    break;

                case HISAttributTyp.Zielgruppe:
                    slist_Attri_ArtikelNr.Add("ZIELGRP", "C");
                    break;

                case HISAttributTyp.Herkunft:
                    slist_Attri_ArtikelNr.Add("HERKUNFTIS", "C");
                    break;

                case HISAttributTyp.IShopWarengruppe:
                    slist_Attri_ArtikelNr.Add("WARGRP", "C");
                    strDB_Artikel = "ISHOPART";
                    break;
            }

            #region Artikelstatistik
            // Both tables are opened even when values come only from ARTIKEL, because ISHOPART is
            // still needed to find the shop record and its AKTIV flag.
            using (DBDatei DATEI_ARTIKEL = new DBDatei("ARTIKEL"))
            using (DBDatei DATEI_ISHOPART = new DBDatei("ISHOPART"))
            {
                if (DATEI_ARTIKEL.isValid() &&
                    DATEI_ARTIKEL.select("ARTIKEL") == DBCode.__r4success &&
                    DATEI_ISHOPART.isValid() &&
                    DATEI_ISHOPART.select("ISHOPART") == DBCode.__r4success)
                {
                    // One progress step per ARTIKEL record, plus one more step in the maximum.
                    // NoEscape is set so the scan cannot be cancelled halfway.
                    AI_WaitForm wait = new AI_WaitForm("Ermittele", DATEI_ARTIKEL.recCount() + 1, 1);
                    wait.NoEscape = true;
                    wait.Show();
                    DATEI_ARTIKEL.HISTop();

                    while (!DATEI_ARTIKEL.eof())
                    {
                        wait.stepIt();

                        // IARTNR followed by the shop number is the seek key into ISHOPART, so one
                        // article has at most one shop record per shop under that key.
                        strNrHis = DATEI_ARTIKEL.GetStr("IARTNR");
                        foreach (var AttriFeld in slist_Attri_ArtikelNr)
                        {
                            strValue = "";
                            // For a numeric field the int is padded to m_iLenHisNr the same way
                            // the lade* methods build NrHis. For example, colour 7 with width 3
                            // becomes "  7" in both places.
                            if (AttriFeld.Value == "N")
                            {
                                // In ISHOPART mode an article without a shop record leaves
                                // strValue empty, so it is not counted at all.
                                if (strDB_Artikel == "ISHOPART")
                                {
                                    if (DATEI_ISHOPART.HISSeek(strNrHis + m_strIShopNr) ==
                                        DBCode.__r4success)
                                    {
                                        int iZahl = DATEI_ISHOPART.GetInt(AttriFeld.Key);
                                        strValue = iZahl.ToString().PadLeft(m_iLenHisNr);
                                    }
                                }
                                else
                                {
                                    int iZahl = DATEI_ARTIKEL.GetInt(AttriFeld.Key);
                                     strValue = iZahl.ToString().PadLeft(m_iLenHisNr);
                                }
                            }
                            else
                            {
                                //Alphamerkmale
                                if (strDB_Artikel == "ISHOPART")
                                {
                                    if (DATEI_ISHOPART.HISSeek(strNrHis + m_strIShopNr) ==
                                        DBCode.__r4success)
                                    {
                                        strValue = DATEI_ISHOPART.GetStr(AttriFeld.Key);
                                    }
                                }
                                else
                                {
                                    strValue = DATEI_ARTIKEL.GetStr(AttriFeld.Key);
                                }
                                // Only Warengruppe values are trimmed. Other character values keep
                                // the field's padding and must match NrHis in the same form.
                                if (bAlsZeichenketteGespeichert)
                                {
                                    strValue = strValue.Trim();
                                }
                            }
                            // Empty values are skipped, so articles without the attribute add to
                            // no count.
                            if (strValue != string.Empty)
                            {
                                // All three lists get the key together, which lets the indexers
                                // below and the grid step rely on every key being present in each
                                // of them.
                                if (!slist_AnzArtikel.ContainsKey(strValue)
                                )
                                {
                                    slist_AnzArtikel.Add(strValue, 0);
                                    slist_AnzArtikelIShop.Add(strValue, 0);
                                    slist_AnzArtikelIShopAktiv.Add(strValue, 0);
                                }
                                slist_AnzArtikel[strValue]++;

                                strNrHis = DATEI_ARTIKEL.GetStr("IARTNR");
                                // In ISHOPART mode the condition short-circuits, because the shop
                                // record was already found when the value was read; AnzArtikel and
                                // AnzArtikelShop are then always equal. Otherwise the seek
                                // positions ISHOPART on the shop record, and its AKTIV flag is
                                // read next.
                                if ((strDB_Artikel == "ISHOPART") ||
                                    DATEI_ISHOPART.HISSeek(strNrHis + m_strIShopNr) == DBCode.__r4success)
                                {
                                    slist_AnzArtikelIShop[strValue]++;
                                    if (DATEI_ISHOPART.GetBool("AKTIV"))
                                    {
                                        slist_AnzArtikelIShopAktiv[strValue]++;
                                    }
                                }
                            }
                        }

                        // Advances to the next article. Without it eof would never turn true.
                        DATEI_ARTIKEL.HISSkip();
                    }
                    wait.Close();
                    wait.Dispose();
                }
                // The tables are closed only if they opened, and the using blocks dispose them
                // after that.
                if (DATEI_ARTIKEL.isValid())
                {
                    DATEI_ARTIKEL.close();
                }
                if (DATEI_ISHOPART.isValid())
                {
                    DATEI_ISHOPART.close();
                }
            }
            #endregion

            #region Grid einstellen
            // Rows whose NrHis never occurred keep the value they already had, for example the
            // designer default of 0.
            foreach (UltraDataRow row in udsHisAttri2ShopKategorie.Rows)
            {
                strNrHis = row["NrHis"].ToString();
                if (slist_AnzArtikel.ContainsKey(strNrHis))
                {
                    row["AnzArtikel"] = slist_AnzArtikel[strNrHis];
                    row["AnzArtikelShop"] = slist_AnzArtikelIShop[strNrHis];
                    row["AnzArtikelShopAktiv"] = slist_AnzArtikelIShopAktiv[strNrHis];
                }
            }

            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikel"].Header.Caption = "Anz Art";
            // In ISHOPART mode the total column is hidden, since it would repeat the shop count.
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikel"].Hidden = strDB_Artikel == "ISHOPART";
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikelShop"].Header.Caption = "Anz Shop-Art";
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikelShop"].Hidden = false;
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikelShopAktiv"].Header.Caption = "Anz Shop-Art Aktiv";
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikelShopAktiv"].Hidden = false;

            // Resizes to the visible rows so the count columns that have just been shown fit their
            // contents.
            foreach (Infragistics.Win.UltraWinGrid.UltraGridBand band in ugHisAttri2ShopKategorie.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn col in band.Columns)
                {
                    col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                }
            }
            #endregion
        }

        /// <summary>
        /// Hides the grid until a shop is chosen and data is loaded; Load, ladeDaten or
        /// btnAuswahlIShop_Click make it visible again.
        /// </summary>
        private void ugHisAttri2ShopKategorie_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            ugHisAttri2ShopKategorie.Visible = false;

            switch (m_iAttribut)
            {
                case HISAttributTyp.Warengruppe:
                    break;

                case HISAttributTyp.Artikelart:
                    break;

                case HISAttributTyp.Lieferant:
                    break;

                case HISAttributTyp.Farbe:
                    break;

                case HISAttributTyp.Material:
                    break;

                case HISAttributTyp.Weite:
                    break;

                case HISAttributTyp.Form:
                    break;

                case HISAttributTyp.Saison:
                    break;

                case HISAttributTyp.Signal:
                    break;

                case HISAttributTyp.Preisklasse:
                    break;

                case HISAttributTyp.Zielgruppe:
                    break;

                case HISAttributTyp.Herkunft:
                    break;

                // Only the IShop product group changes the caption of the number column; every
                // other type keeps the designer's captions.
                case HISAttributTyp.IShopWarengruppe:
                    ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["NrHis"].Header.Caption = "IShop-WG";
                    break;

            }

            // These captions are set for every attribute type. AnzArtikel stays hidden until
            // btnAnzahlArtikel_Click shows it.
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzKategorien"].Header.Caption = "Anz Kat";
            ugHisAttri2ShopKategorie.DisplayLayout.Bands[0].Columns["AnzArtikel"].Header.Caption = "Anz Art";

        }

        /// <summary>
        /// Without a shop from the constructor, the shop-change button is shown and the selection
        /// dialog opens at once. The second check is needed because the dialog can leave the number
        /// empty, for example when no shop has categories.
        /// </summary>
        private void UC_IShop_HisAttri2ShopKategorie_Load(object sender, EventArgs e)
        {
            if (m_strIShopNr == string.Empty)
            {
                btnAuswahIlShop.Visible = true;
                AuswahlIShop();
            }
            else
            {
                setzeIShopName();
            }
            if (m_strIShopNr != string.Empty)
            {
                // Categories must be loaded before the rows, because GridZeile looks up category
                // names in m_slistIShopKategorien.
                ladeIShopKategorien();

                ladeDaten();

                ugHisAttri2ShopKategorie.Visible = true;
                btnSpeichern.Visible = true;
            }
        }

        /// <summary>
        /// Rebuilds m_slistIShopKategorien for the current shop from the shop-to-category table
        /// ISHOPK2S, taking each category's text from ISHOPKAT. It also shows or hides the save
        /// button depending on whether any category was found.
        /// </summary>
        private void ladeIShopKategorien()
        {
            string strKategorieID;

            m_slistIShopKategorien.Clear();

            using (DBDatei DATEI_ISHOPK2S = new DBDatei("ISHOPK2S"))
            using (DBDatei DATEI_ISHOPKATEGORIE = new DBDatei("ISHOPKAT"))
            {
                if (DATEI_ISHOPK2S.isValid() &&
                    DATEI_ISHOPK2S.select("ISHOPK2S") == DBCode.__r4success &&
                    DATEI_ISHOPKATEGORIE.isValid() &&
                    DATEI_ISHOPKATEGORIE.select("ISHOPKAT") == DBCode.__r4success)
                {
                    // The seek places the cursor on the first record of the shop, and the loop
                    // reads on while ISHOPNR still equals the shop number.
                    if (DATEI_ISHOPK2S.HISSeek(m_strIShopNr) == DBCode.__r4success)
                    {
                        while ((DATEI_ISHOPK2S.GetStr("ISHOPNR") == m_strIShopNr) &&
                                !DATEI_ISHOPK2S.eof())
                        {
                            strKategorieID = DATEI_ISHOPK2S.GetStr("KATEGORIE");

                            // Blank IDs, and IDs without an ISHOPKAT record, are left out, so only
                            // categories with a text reach the list.
                            if (strKategorieID.Trim() != string.Empty &&
                                DATEI_ISHOPKATEGORIE.HISSeek(strKategorieID) == DBCode.__r4success)
                            {
                                // SortedList.Add throws on a key that is already present, so each
                                // category ID has to appear only once per shop in ISHOPK2S.
                                m_slistIShopKategorien.Add(strKategorieID, DATEI_ISHOPKATEGORIE.GetTrim("TEXT"));
                            }

                            DATEI_ISHOPK2S.HISSkip();
                        }
                    }
                }
                if (DATEI_ISHOPK2S.isValid())
                {
                    DATEI_ISHOPK2S.close();
                }
                if (DATEI_ISHOPKATEGORIE.isValid())
                {
                    DATEI_ISHOPKATEGORIE.close();
                }
            }
            // With no categories the save button is hidden, and both edit handlers refuse to open
            // the selection.
            if (m_slistIShopKategorien.Count == 0)
            {
                MessageBox.Show("Diesem Shop sind keine Kategorien zugewiesen!");
                btnSpeichern.Visible = false;
            }
            else
            {
                btnSpeichern.Visible = true;
            }
        }


        /// <summary>
        /// Clears the grid and refills it with one row per value of the current attribute, each row
        /// carrying the categories stored for the current shop. The progress maximum comes from the
        /// size of the attribute's object list, or from the ISHOPWRP record count.
        /// </summary>
        private void ladeDaten()
        {
            #region Ladeanzeige
            string strText = "";
            // Stays 1 if the switch matches no case or ISHOPWRP cannot be opened.
            int iMax = 1;
            switch (m_iAttribut)
            {
                case HISAttributTyp.Warengruppe:
                    strText = "Lade Liste der Warengruppen";
                    iMax = MiroRo.Basisdaten.AI_Warengruppe.getObjList().Length;
                    break;

                case HISAttributTyp.Artikelart:
                    strText = "Lade Liste der Artikelarten";
                    iMax = MiroRo.Basisdaten.AI_ArtikelArt.getObjList().Length;
                    break;

                case HISAttributTyp.Lieferant:
                    strText = "Lade Liste der Lieferanten";
                    iMax = MiroRo.Basisdaten.AI_Lieferant.getObjList().Length;
                    break;

                case HISAttributTyp.Farbe:
                    strText = "Lade Liste der Farben";
                    iMax = MiroRo.Basisdaten.AI_Farbe.getObjList().Length;
                    break;

                case HISAttributTyp.Material:
                    strText = "Lade Liste der Materialien";
                    iMax = MiroRo.Basisdaten.AI_Material.getObjList().Length;
                    break;

                case HISAttributTyp.Weite:
                    strText = "Lade Liste der Weiten";
                    iMax = MiroRo.Basisdaten.AI_Weite.getObjList().Length;
                    break;

                case HISAttributTyp.Form:
                    strText = "Lade Liste der Formen";
                    iMax = MiroRo.Basisdaten.AI_Form.getObjList().Length;
                    break;

                case HISAttributTyp.Saison:
                    strText = "Lade Liste der Saisons";
                    iMax = MiroRo.Basisdaten.AI_Saison.getObjList().Length;
                    break;

                case HISAttributTyp.Signal:
                    strText = "Lade Liste der Artikelarten";
                    iMax = MiroRo.Basisdaten.AI_Signal.getObjList().Length;
                    break;

                case HISAttributTyp.Preisklasse:
                    strText = "Lade Liste der Preisklassen";
                    iMax = MiroRo.Basisdaten.AI_Preisklasse.getObjList().Length;
                    break;

                case HISAttributTyp.Zielgruppe:
                    strText = "Lade Liste der Zielgruppen";
                    iMax = MiroRo.Basisdaten.AI_Zielgrp.getObjList().Length;
                    break;

                case HISAttributTyp.Herkunft:
                    strText = "Lade Liste der Herkunftsländer";
                    iMax = MiroRo.Basisdaten.AI_Herkunft.getObjList().Length;
                    break;

                // IShop product groups have no object list, so the maximum is taken from the
                // record count of their table.
                case HISAttributTyp.IShopWarengruppe:
                    strText = "Lade Liste der iShop-Warengruppen";
                    using (DBDatei DATEI = new DBDatei("ISHOPWRP"))
                    {
                        if (DATEI.isValid())
                        {
                            iMax = DATEI.recCount();
                            DATEI.close();
                        }
                    }
                    break;
            }

            AI_WaitForm wait = new AI_WaitForm(strText, iMax, 1);
            wait.NoEscape = true;
            wait.Show();
            #endregion

            // Binding notifications stay suspended while rows are added and are resumed in
            // finally, so the grid redraws once instead of once per row.
            udsHisAttri2ShopKategorie.SuspendBindingNotifications();
            udsHisAttri2ShopKategorie.Rows.Clear();

            HISAttributTyp iAttribut = m_iAttribut;

            DBDatei DATEI_ZUORDNUNG = null;
            try
            {
                // The assignment table is created outside a using block, so that finally can close
                // and dispose it on both the success and the failure path.
                DATEI_ZUORDNUNG = new DBDatei(m_strDB);
                if (DATEI_ZUORDNUNG.isValid() && DATEI_ZUORDNUNG.select(m_strDB) == DBCode.__r4success)
                {
                    int iLen = DATEI_ZUORDNUNG.GetStr("NUMMER").Length;

                    // Each loader receives the same open assignment table and moves its cursor
                    // through GridZeile. The table is therefore shared state for the duration of
                    // one loader.
                    switch (iAttribut)
                    {
                        case HISAttributTyp.Artikelart:
                            ladeArtikelarten(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Farbe:
                            ladeFarben(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Form:
                            ladeFormen(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Lieferant:
                            ladeLieferanten(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Material:
                            ladeMaterialien(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Preisklasse:
                            ladePreisklassen(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Saison:
                            ladeSaisons(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Signal:
                            ladeSignale(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Warengruppe:
                            ladeWarengruppen(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Weite:
                            ladeWeiten(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Zielgruppe:
                            ladeZielgruppen(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.Herkunft:
                            ladeHerkunft(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                        case HISAttributTyp.IShopWarengruppe:
                            ladeIShopWarengruppen(ref DATEI_ZUORDNUNG, ref wait);
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any error while loading, such as a non-numeric supplier number, is shown to the
                // user and stops the loading; the rows added so far stay in the grid.
                MessageBox.Show(ex.ToString());
            }
            finally
            {
                // Closes the table only if it opened, but disposes it in every case once it was
                // created.
                if (DATEI_ZUORDNUNG != null)
                {
                    if (DATEI_ZUORDNUNG.isValid())
                    {
                        DATEI_ZUORDNUNG.close();
                    }
                    DATEI_ZUORDNUNG.Dispose();
                }

                // Resumed before the wait form closes, so the grid shows the new rows as soon as
                // the form is gone.
                udsHisAttri2ShopKategorie.ResumeBindingNotifications();

                wait.Close();
                wait.Dispose();

                // Grid and buttons are shown even after a failed load, in which case the grid may
                // be empty or only partly filled.
                ugHisAttri2ShopKategorie.Visible = true;
                btnAnzahlArtikel.Visible = true;
                btnSpeichern.Visible = true;

                // Columns are sized to the rows that have just been loaded.
                foreach (UltraGridBand band in ugHisAttri2ShopKategorie.DisplayLayout.Bands)
                {
                    foreach (UltraGridColumn col in band.Columns)
                    {
                        col.PerformAutoResize(PerformAutoSizeType.VisibleRows, true);
                    }
                }
            }
        }

        /// <summary>
        /// Reloads categories and rows only when the dialog really switched to another shop.
        /// Reloading rebuilds every row from the stored assignments.
        /// </summary>
        private void btnAuswahlIShop_Click(object sender, EventArgs e)
        {
            string strIShopNrAlt = m_strIShopNr;
            AuswahlIShop();
            if (strIShopNrAlt != m_strIShopNr)
            {
                ladeIShopKategorien();
                ladeDaten();

                ugHisAttri2ShopKategorie.Visible = true;
                btnSpeichern.Visible = true;
            }
        }

        /// <summary>
        /// Offers, for selection, every shop that has at least one record in ISHOPK2S, then stores
        /// the picked number in m_strIShopNr and updates the label. If the dialog is cancelled, the
        /// previous number stays.
        /// </summary>
        private void AuswahlIShop()
        {
            List<string> listIShopNrs = new List<string>();
            using (DBDatei DATEI_ISHOPK2S = new DBDatei("ISHOPK2S"))
            {
                if (DATEI_ISHOPK2S.isValid() &&
                    DATEI_ISHOPK2S.select("ISHOPK2S") == DBCode.__r4success)
                {
                    // Builds a format that zero-pads to the width of the ISHOPNR field. For width
                    // 3 it yields "{0:D03}", so shop 7 becomes "007", which matches the stored
                    // keys.
                    string strIShopNrFormat = string.Format("{{0:D0{0}}}", DATEI_ISHOPK2S.GetStr("ISHOPNR").Length);

                    // Every known shop is tried; a shop is kept only if a seek with its padded
                    // number finds a record, and each number is added once.
                    foreach (AI_DrareFen ISHOP in AI_DrareFen.getObjList())
                    {
                        string strIShopNr = string.Format(strIShopNrFormat, ISHOP.getShopNr());
                        if (DATEI_ISHOPK2S.HISSeek(strIShopNr) == DBCode.__r4success &&
                            !listIShopNrs.Contains(strIShopNr)
                            )
                        {
                            listIShopNrs.Add(strIShopNr);
                        }
                    }
                }
                DATEI_ISHOPK2S.close();
            }

            if (listIShopNrs.Count > 0)
            {
                string strIShopNr = m_strIShopNr;

                // Two columns per shop: the padded number, which the dialog returns, and the
                // shop's first name line.
                string[,] Daten = new string[listIShopNrs.Count, 2];
                string[] Ueberschrift = new string[] { "Firma", "Name", "System" };
                int i = 0;
                foreach (string strIShopNrNeu in listIShopNrs)
                {
                    // Convert.ToInt32 turns the padded number back into the shop's integer key, so
                    // "007" looks up shop 7.
                    using (AI_DrareFen ISHOP = AI_DrareFen.getObject(Convert.ToInt32(strIShopNrNeu)))
                    {
                        Daten[i, 0] = strIShopNrNeu;
                        Daten[i, 1] = ISHOP.getName1();
                        i++;
                    }
                }

                // Only a confirmed selection overwrites the current shop; the local copy is merely
                // the out target.
                if (AI_Selektiere.SelektiereObj(out strIShopNr, Daten, "IShop-Auswahl", Ueberschrift, false, 0, 1, this))
                {
                    m_strIShopNr = strIShopNr;
                }
            }
            else
            {
                // Returns before setzeIShopName, so the label keeps its previous text.
                MessageBox.Show("Es gibt keine Shops mit zugewiesenen Kategorien!");
                return;
            }
            setzeIShopName();
        }

        /// <summary>
        /// Writes the current shop's number and trimmed name into the label, a placeholder with the
        /// number when the shop is not valid, or "- keine Auswahl -" when no shop is chosen.
        /// </summary>
        private void setzeIShopName()
        {
            if (m_strIShopNr != string.Empty)
            {
                using (AI_DrareFen ISHOP = AI_DrareFen.getObject(Convert.ToInt32(m_strIShopNr)))
                {
                    if (ISHOP.istGueltig())
                    {
                        lblIShop.Text = string.Format("{0} {1}", ISHOP.getShopNr(), ISHOP.getName1().Trim());
                    }
                    else
                    {
                        lblIShop.Text = string.Format("UNBEKANNT ({0})", m_strIShopNr);
                    }
                }
            }
            else
            {
                lblIShop.Text = "- keine Auswahl -";
            }
        }

        private bool AuswahlIShopKategorien(ref string[] vstrIDs)
        {
            // One row per category of the current shop, in ID order, because the source list is
            // sorted by key.
            string[,] Daten = new string[m_slistIShopKategorien.Count(), 3];
            string[] Ueberschrift = new string[] { "ID", "Nr", "Name" };

            int i = 0;
            foreach (KeyValuePair<string, string> Kategorie in m_slistIShopKategorien)
            {
                // The ID is written into both the first and the second column, so either one
                // identifies the category.
                Daten[i, 0] = Kategorie.Key;
                Daten[i, 1] = Kategorie.Key;
                Daten[i, 2] = Kategorie.Value;
                i++;
            }

            // Returns the dialog's result. Callers read vstrIDs only when it is true, treating it
            // then as the chosen category IDs.
            bool bErg = AI_Selektiere.SelektiereObj(out vstrIDs, Daten, "IShop-Kategorien", Ueberschrift,
                                        true, 0, 1, this);
            return bErg;
        }

        /// <summary>
        /// Like the other numeric loaders, it builds Nr, the key stored in the assignment table, by
        /// zero-padding the number to the width of NUMMER. NrHis is the number space-padded to the
        /// HIS width. For example, with a NUMMER width of 4 and an HIS width of 3, type 12 gives Nr
        /// "0012" and NrHis " 12".
        /// </summary>
        private void ladeArtikelarten(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            // The width is the length of the NUMMER field as read from the table's current record.
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);

            // Sets the shared width that btnAnzahlArtikel_Click later uses to pad article values
            // for this attribute.
            m_iLenHisNr = AI_Einstellungen.LenArtikelArtenNr;

            foreach (AI_ArtikelArt ARTART in AI_ArtikelArt.getObjList())
            {
                wait.stepIt();

                iNr = ARTART.getNr();
                strName = ARTART.getText().Trim();
                // Values with a blank text get no row, so they can neither be assigned nor shown
                // with counts.
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Same numbering scheme as ladeArtikelarten, with the colour number width taken from the
        /// settings.
        /// </summary>
        private void ladeFarben(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenFarbNr;

            foreach (AI_Farbe FARBE in AI_Farbe.getObjList())
            {
                wait.stepIt();

                iNr = FARBE.getNr();
                strName = FARBE.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Same numbering scheme as ladeArtikelarten, with the form number width taken from the
        /// settings.
        /// </summary>
        private void ladeFormen(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenFormNr;

            foreach (MiroRo.Basisdaten.AI_Form FORM in MiroRo.Basisdaten.AI_Form.getObjList())
            {
                wait.stepIt();

                iNr = FORM.getNr();
                strName = FORM.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Suppliers have string numbers. NrHis is the number exactly as the supplier returns it,
        /// and Nr is that number parsed as int and zero-padded to the NUMMER width.
        /// </summary>
        private void ladeLieferanten(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenLiefNr;

            foreach (AI_Lieferant LIEF in AI_Lieferant.getObjList())
            {
                wait.stepIt();

                strNr = LIEF.getNummer();
                strName = LIEF.getName1().Trim();
                if (strName != string.Empty)
                {
                    // Convert.ToInt32 throws on a non-numeric supplier number. ladeDaten catches
                    // the exception, shows it and stops loading the remaining suppliers.
                    GridZeile(ref DATEI, string.Format(strNrFormat, Convert.ToInt32(strNr)),
                              strNr, strName);
                }
            }
        }

        /// <summary>
        /// Same numbering scheme as ladeArtikelarten, with the material number width taken from the
        /// settings.
        /// </summary>
        private void ladeMaterialien(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenMaterialNr;

            foreach (AI_Material MATERIAL in AI_Material.getObjList())
            {
                wait.stepIt();

                iNr = MATERIAL.getNr();
                strName = MATERIAL.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Same numbering scheme as ladeArtikelarten, with the price class number width taken from
        /// the settings.
        /// </summary>
        private void ladePreisklassen(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenPreisklNr;

            foreach (AI_Preisklasse PREIS in AI_Preisklasse.getObjList())
            {
                wait.stepIt();

                iNr = PREIS.getNr();
                strName = PREIS.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Adds the fixed standard seasons -2 to 0 first and then the user's own seasons, all with
        /// the usual Nr and NrHis formatting.
        /// </summary>
        private void ladeSaisons(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenSaisonNr;

            //Standard-Seasions (Werte vorne plus Spezialfälle):
            for (iNr = -2; iNr <= 0; iNr++)
            {
                // The standard seasons get a row even if their text is blank and take no progress
                // step. Negative numbers keep their sign when formatted: -2 with "{0:D04}" gives
                // "-0002".
                strName = AI_Saison.getText(iNr).Trim();
                GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
            }

            //Eigene Saisons ...
            foreach (AI_Saison SAISON in AI_Saison.getObjList())
            {
                wait.stepIt();

                iNr = SAISON.getNr();
                strName = SAISON.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Signals keep their string number as Nr. NrHis is that number space-padded on the right
        /// to the NUMMER width, and m_iLenHisNr is not changed.
        /// </summary>
        private void ladeSignale(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNr;
            string strName;
            int iLenNr = DATEI.GetStr("NUMMER").Length;

            foreach (AI_Signal SIGNAL in AI_Signal.getObjList())
            {
                wait.stepIt();

                strNr = SIGNAL.getNummer();
                strName = SIGNAL.getText().Trim();
                if (strName != string.Empty)
                {
                    // Right-padding means that for a NUMMER width of 3 the signal "A" gets the
                    // NrHis "A  ".
                    GridZeile(ref DATEI, strNr,
                              strNr.PadRight(iLenNr), strName);
                }
            }
        }

        /// <summary>
        /// Product groups are string numbers. NrHis is the trimmed number, which matches the
        /// trimmed article values counted in btnAnzahlArtikel_Click, and Nr is that number
        /// right-padded to the NUMMER width.
        /// </summary>
        private void ladeWarengruppen(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNrHis;
            string strName;
            int iLenNr = DATEI.GetStr("NUMMER").Length;
            m_iLenHisNr = AI_Einstellungen.LenWarenGrpNr;

            foreach (AI_Warengruppe WRGRUPPE in AI_Warengruppe.getObjList())
            {
                wait.stepIt();

                strNrHis = WRGRUPPE.getNummer().Trim();
                strName = WRGRUPPE.getText().Trim();
                // Only groups whose trimmed number has exactly the configured length are listed.
                // With a length of 3, for example, "12" and "1234" are left out.
                if (strNrHis.Length == m_iLenHisNr && strName != string.Empty)
                {
                    GridZeile(ref DATEI, strNrHis.PadRight(iLenNr),
                              strNrHis, strName);
                }
            }
        }

        /// <summary>
        /// Same numbering scheme as ladeArtikelarten, with the width number width taken from the
        /// settings.
        /// </summary>
        private void ladeWeiten(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            int iNr;
            string strName;
            string strNrFormat = string.Format("{{0:D0{0}}}", DATEI.GetStr("NUMMER").Length);
            m_iLenHisNr = AI_Einstellungen.LenWeiteNr;

            foreach (AI_Weite WEITE in AI_Weite.getObjList())
            {
                wait.stepIt();

                iNr = WEITE.getNr();
                strName = WEITE.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, string.Format(strNrFormat, iNr),
                              iNr.ToString().PadLeft(m_iLenHisNr), strName);
                }
            }
        }

        /// <summary>
        /// Target groups follow the string scheme of ladeSignale: Nr is the number unchanged, and
        /// NrHis is padded on the right to the NUMMER width.
        /// </summary>
        private void ladeZielgruppen(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNr;
            string strName;
            int iLenNr = DATEI.GetStr("NUMMER").Length;

            foreach (AI_Zielgrp ZIELGRP in AI_Zielgrp.getObjList())
            {
                wait.stepIt();

                strNr = ZIELGRP.getNummer();
                strName = ZIELGRP.getText().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, strNr,
                              strNr.PadRight(iLenNr), strName);
                }
            }
        }

        /// <summary>
        /// Origins use the ISO code as number and the country name as display text, with the same
        /// right-padding as ladeSignale.
        /// </summary>
        private void ladeHerkunft(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNr;
            string strName;
            int iLenNr = DATEI.GetStr("NUMMER").Length;

            foreach (AI_Herkunft ZIELGRP in AI_Herkunft.getObjList())
            {
                wait.stepIt();

                strNr = ZIELGRP.getISO();
                strName = ZIELGRP.getLand().Trim();
                if (strName != string.Empty)
                {
                    GridZeile(ref DATEI, strNr,
                              strNr.PadRight(iLenNr), strName);
                }
            }
        }

        /// <summary>
        /// Reads the shop's product groups directly from ISHOPWRP. The table can hold several
        /// records with the same NUMMER, and only the first record of each number produces a row.
        /// </summary>
        private void ladeIShopWarengruppen(ref DBDatei DATEI, ref AI_WaitForm wait)
        {
            string strNr;
            string strName;
            int iLenNr = DATEI.GetStr("NUMMER").Length;

            using (DBDatei DATEI_ISHOPWRP = new DBDatei("ISHOPWRP"))
            {
                if (DATEI_ISHOPWRP.isValid() &&
                    DATEI_ISHOPWRP.select("ISHOPWRP") == DBCode.__r4success)
                {
                    DATEI_ISHOPWRP.HISTop();
                    while (!DATEI_ISHOPWRP.eof())
                    {
                        wait.stepIt();

                        strNr = DATEI_ISHOPWRP.GetStr("NUMMER");
                        strName = DATEI_ISHOPWRP.GetTrim("TEXT");
                        if (strName != string.Empty)
                        {
                            GridZeile(ref DATEI, strNr,
                                      strNr.PadRight(iLenNr), strName);
                        }

                        // After the current record, every record that repeats the same NUMMER is
                        // skipped, so each product group is shown once with the text of its first
                        // record.
                        DATEI_ISHOPWRP.HISSkip();
                        while (DATEI_ISHOPWRP.GetStr("NUMMER") == strNr && !DATEI_ISHOPWRP.eof())
                        {
                            DATEI_ISHOPWRP.HISSkip();
                        }
                    }
                }
                if (DATEI_ISHOPWRP.isValid())
                {
                    DATEI_ISHOPWRP.close();
                }
            }
        }

        /// <summary>
        /// Adds one grid row and fills its category cells from the assignment records under the key
        /// strNr plus shop number. The cursor of the shared table moves past those records as a
        /// result.
        /// </summary>
        private void GridZeile(ref DBDatei DATEI, string strNr, string strNrHis, string strName)
        {
            UltraDataRow newRow;
            newRow = udsHisAttri2ShopKategorie.Rows.Add();
            newRow["Nr"] = strNr;
            newRow["NrHis"] = strNrHis;
            newRow["Name"] = strName;

            #region IShop-Kategorien
            string strKategorieID;
            List<string> listKategorieIDs = new List<string>();
            // The seek key is the row's Nr followed by the shop number. The loop reads on while
            // both ISHOPNR and NUMMER still match, which collects every category record of this
            // value for this shop.
            if (DATEI.HISSeek(strNr + m_strIShopNr) == DBCode.__r4success)
            {
                while ((DATEI.GetStr("ISHOPNR") == m_strIShopNr) &&
                    (DATEI.GetStr("NUMMER") == strNr))
                {
                    strKategorieID = DATEI.GetTrim("KATEGORIE");

                    // Duplicate and blank category IDs are dropped, so each ID counts once.
                    if (!listKategorieIDs.Contains(strKategorieID) && strKategorieID != string.Empty)
                    {
                        listKategorieIDs.Add(strKategorieID);
                    }

                    DATEI.HISSkip();
                }
            }

            // Counts every distinct ID, including IDs that are missing from the shop's current
            // category list and so have no name in Kategorien.
            newRow["AnzKategorien"] = listKategorieIDs.Count();
            // NEU and ALT start out identical. Later edits change only NEU, and btnSpeichern_Click
            // rewrites a row only when NEU differs from ALT.
            newRow["KategorienIDs_NEU"] = "";
            newRow["KategorienIDs_ALT"] = "";
            newRow["Kategorien"] = "";
            foreach (string s in listKategorieIDs)
            {
                // Each ID is followed by a comma. For the IDs 12 and 15 this builds "12,15,",
                // which the Trim below reduces to "12,15".
                newRow["KategorienIDs_NEU"] = newRow["KategorienIDs_NEU"] + s + ",";
                newRow["KategorienIDs_ALT"] = newRow["KategorienIDs_ALT"] + s + ",";
                // A name is added only for IDs present in the shop's category list, so the name
                // list can be shorter than the ID list.
                if (m_slistIShopKategorien.ContainsKey(s))
                {
                    newRow["Kategorien"] = newRow["Kategorien"] + m_slistIShopKategorien[s] + ", ";
                }
            }
            // Trimming commas removes the trailing separator; an empty list stays an empty string.
            newRow["KategorienIDs_NEU"] = newRow["KategorienIDs_NEU"].ToString().Trim(new char[] { ',' });
            newRow["KategorienIDs_ALT"] = newRow["KategorienIDs_ALT"].ToString().Trim(new char[] { ',' });
            // The plain Trim first removes the trailing space of ", ", and the comma trim then
            // removes the comma. "Schuhe, Taschen, " becomes "Schuhe, Taschen".
            newRow["Kategorien"] = newRow["Kategorien"].ToString().Trim().Trim(new char[] { ',' });
            #endregion
        }

        /// <summary>
        /// Opens the category selection from the "..." button column and writes the chosen IDs,
        /// names and count back into the row. The stored records are not changed until the user
        /// saves.
        /// </summary>
        private void ugHisAttri2ShopKategorie_ClickCellButton(object sender, CellEventArgs e)
        {
            if (m_slistIShopKategorien.Count == 0)
            {
                MessageBox.Show("Diesem Shop sind keine Kategorien zugewiesen!");
            }
            else
            {
                // Only the button column KategorienAuswahl reacts; the handler ignores clicks on
                // any other cell button.
                if (e.Cell.Column.Key == "KategorienAuswahl")
                {
                    // Splitting an empty list gives an array holding one empty string, not an
                    // empty array.
                    string strIDsAlt = e.Cell.Row.Cells["KategorienIDs_NEU"].Value.ToString();
                    string[] vstrIDs = strIDsAlt.Split(new char[] { ',' });
                    if (AuswahlIShopKategorien(ref vstrIDs))
                    {
                        string strIDsNeu = "";
                        string strKategorien = "";
                        // The chosen IDs are joined back into the same comma format that GridZeile
                        // builds, so they can be compared as strings.
                        foreach (string s in vstrIDs)
                        {
                            strIDsNeu = strIDsNeu + s + ",";
                            if (m_slistIShopKategorien.ContainsKey(s))
                            {
                                strKategorien = strKategorien + m_slistIShopKategorien[s] + ", ";
                            }
                        }

                        strIDsNeu = strIDsNeu.Trim(new char[] { ',' });
                        strKategorien = strKategorien.Trim().Trim(new char[] { ',' });

                        // Compares with the row's current NEU list, not with ALT. Choosing the
                        // loaded categories again after an edit therefore still sets the flag,
                        // while btnSpeichern_Click skips the row because NEU equals ALT.
                        if (strIDsNeu != strIDsAlt)
                        {
                            m_bUngespeicherteAenderungen = true;
                            // The count is the number of IDs the dialog returned, including any
                            // without a name.
                            e.Cell.Row.Cells["AnzKategorien"].Value = vstrIDs.Length;
                            e.Cell.Row.Cells["KategorienIDs_NEU"].Value = strIDsNeu;
                            e.Cell.Row.Cells["Kategorien"].Value = strKategorien;
                            // Enables saving the first time a row changes. The button is hidden
                            // while the shop has no categories.
                            btnSpeichern.Enabled = m_bUngespeicherteAenderungen;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same editing logic as the cell-button handler, started by a double click on the
        /// Kategorien column.
        /// </summary>
        private void ugHisAttri2ShopKategorie_DoubleClickCell(object sender, DoubleClickCellEventArgs e)
        {
            if (m_slistIShopKategorien.Count == 0)
            {
                MessageBox.Show("Diesem Shop sind keine Kategorien zugewiesen!");
            }
            else
            {
                // Only the name column opens the selection; double clicks on other cells are
                // ignored.
                if (e.Cell.Column.Key == "Kategorien")
                {
                    string strIDsAlt = e.Cell.Row.Cells["KategorienIDs_NEU"].Value.ToString();
                    string[] vstrIDs = strIDsAlt.Split(new char[] { ',' });
                    if (AuswahlIShopKategorien(ref vstrIDs))
                    {
                        string strIDsNeu = "";
                        string strKategorien = "";
                        foreach (string s in vstrIDs)
                        {
                            strIDsNeu = strIDsNeu + s + ",";
                            if (m_slistIShopKategorien.ContainsKey(s))
                            {
                                strKategorien = strKategorien + m_slistIShopKategorien[s] + ", ";
                            }
                        }

                        strIDsNeu = strIDsNeu.Trim(new char[] { ',' });
                        strKategorien = strKategorien.Trim().Trim(new char[] { ',' });

                        if (strIDsNeu != strIDsAlt)
                        {
                            m_bUngespeicherteAenderungen = true;
                            e.Cell.Row.Cells["AnzKategorien"].Value = vstrIDs.Length;
                            e.Cell.Row.Cells["KategorienIDs_NEU"].Value = strIDsNeu;
                            e.Cell.Row.Cells["Kategorien"].Value = strKategorien;
                            btnSpeichern.Enabled = m_bUngespeicherteAenderungen;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes every changed row back to the assignment table: it first deletes all records of
        /// that value for the shop and then appends one record per chosen category ID.
        /// </summary>
        private void btnSpeichern_Click(object sender, EventArgs e)
        {
            // Disables the whole control while saving, so no edit or second click can interleave;
            // finally turns it back on.
            Enabled = false;
            try
            {
                string strNr;
                using (DBDatei DATEI = new DBDatei(m_strDB))
                {
                    if (DATEI.isValid() && DATEI.select(m_strDB) == DBCode.__r4success)
                    {
                        // The width of NUMMER is used to pad a row's Nr before building the seek
                        // key for deletion.
                        int iLen = DATEI.GetStr("NUMMER").Length;
                        foreach (UltraDataRow httpRow in udsHisAttri2ShopKategorie.Rows)
                        {
                            string strIDsNeu = httpRow["KategorienIDs_NEU"].ToString();
                            string strIDsAlt = httpRow["KategorienIDs_ALT"].ToString();
                            // Rows whose list still equals the loaded one are not touched.
                            // KategorienIDs_ALT is left unchanged after saving, so a later save
                            // writes these rows again.
                            if (strIDsNeu != strIDsAlt)
                            {
                                strNr = httpRow["Nr"].ToString();

                                //-----------------------------------------------
                                //Satz(SÄTZE) löschen
                                while (DATEI.HISSeek(strNr.PadRight(iLen) + m_strIShopNr) == DBCode.__r4success)
                                {
                                    // The loop deletes the record the seek has just found, under
                                    // lock, and seeks again until no record with that key remains.
                                    // A lock that cannot be taken ends the save through the catch
                                    // below.
                                    if (DATEI.HISLock())
                                    {
                                        DATEI.LoeschSatz();
                                        DATEI.unlock();
                                    }
                                    else
                                    {
                                        throw new InvalidOperationException();
                                    }
                                }

                                //-----------------------------------------------                                
                                //Satz(SÄTZE) neu anlegen
                                if (strIDsNeu != string.Empty)
                                {
                                    // Each ID in the comma list becomes its own appended record
                                    // holding the row's number, the shop number and that ID.
                                    string[] strArr = strIDsNeu.Split(new char[] { ',' });
                                    foreach (string strIDs in strArr)
                                    {
                                        // The new record is filled under lock. A failed append or
                                        // lock throws, and records written up to that point remain
                                        // in the table.
                                        if (DATEI.NeuAppend() == DBCode.__r4success)
                                        {
                                            if (DATEI.HISLock())
                                            {
                                                DATEI.Put("NUMMER", strNr);
                                                DATEI.Put("ISHOPNR", m_strIShopNr);
                                                DATEI.Put("KATEGORIE", strIDs);
                                                DATEI.unlock();
                                            }
                                            else
                                                throw new InvalidOperationException();
                                        }
                                        else
                                            throw new InvalidOperationException();
                                    }
                                }

                            }
                        }
                        // Cleared only after every row has been processed. After a failure the
                        // flag stays set, so SpeichernCheck still reports unsaved edits.
                        m_bUngespeicherteAenderungen = false;
                        MessageBox.Show("Änderungen erfolgreich gespeichert!");
                    }
                    DATEI.close();
                }
            }
            catch 
            {
                // Every failure, including the lock and append exceptions thrown above, ends in
                // this one message, without details.
                MessageBox.Show("Fehler beim Speichern!");
            }
            finally
            {
                // Runs on success and failure alike, so the control never stays disabled.
                Enabled = true;
            }
        }

        /// <summary>
        /// Fragt bei ungespeicherten Änderungen nach und speichert auf Wunsch
        /// </summary>
        /// <returns>Klick-Ergebnis des Nutzers</returns>
        public DialogResult SpeichernCheck()
        {
            // No is returned when nothing is pending, which lets the caller continue without
            // asking the user.
            DialogResult dr = DialogResult.No;
            if (m_bUngespeicherteAenderungen)
            {
                dr = MessageBox.Show("Es gibt noch ungespeicherte Änderungen. " +
                    "Sollen die Änderungen jetzt gespeichert werden?", "",
                    MessageBoxButtons.YesNoCancel);
                if (dr == DialogResult.Yes)
                {
                    // Saves through the same handler as the button. A failed save still returns
                    // Yes, because the handler shows its own message and does not report the
                    // failure to this method.
                    btnSpeichern_Click(btnSpeichern, new EventArgs());
                }
            }
            // The caller should treat Cancel as a request to stay in the control.
            return dr;
        }
    }
}
