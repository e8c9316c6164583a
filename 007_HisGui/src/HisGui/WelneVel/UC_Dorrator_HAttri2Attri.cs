/*
 * Lets a user map one kind of article attribute, such as colour, supplier or season, from one
 * company's entries in a mapping table onto the program's own attribute numbers, then save the
 * chosen numbers back. The constructor fixes the attribute type and the table and field names. On
 * load, BindUltraDropDown builds the list of target attributes, a company is taken or picked, and
 * ladeDaten fills the grid with that company's records. In the grid, a drop-down or a button picks
 * the target number. btnSpeichern_Click finds each grid row's record again by company, number and
 * name, and writes only the target field back.
 */
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;
using MiroRo.Basisdaten;

namespace HisGui.WelneVel {
    /// <summary>
    /// Benutzersteuerelement HAttri2Attri
    /// </summary>
    public partial class UC_Dorrator_HAttri2Attri : UserControl {
        /// <summary>
        /// Company number as text; empty means none is chosen yet. Load, ladeDaten and saving
        /// convert it with Convert.ToInt32, so once set it must hold a number.
        /// </summary>
        private string m_strFirma = "";
        /// <summary>
        /// Each member has an explicit value from 1 to 11. The switches in this class branch on
        /// these members, not on the numbers.
        /// </summary>
        public enum HISAttributTyp { Warengruppe = 1, Artikelart = 2, Lieferant = 3, Farbe = 4, Material = 5, Weite = 6, Form = 7, Saison = 8, Signal = 9, Preisklasse = 10, Zielgruppe = 11, };
        private HISAttributTyp m_iAttribut;     // Welches Attribut ?
        private string m_strDB;                 // DB-Name (der Master-DB für das Attribut)
        /// <summary>
        /// The three field names are set once in the constructor and are only read from the mapping
        /// table; they are never used as grid column names.
        /// </summary>
        private string m_strFeldname_HAttriNr;  // Feldname im DBD-Satz für H-Attr-Nummer
        private string m_strFeldname_HAttriName;// Feldname im DBD-Satz für H-Attr-Name
        private string m_strFeldname_AttriNr;   // Feldname im DBD-Satz für Nummer des HIS-Attributs (so wie es im Import erscheint)
        /// <summary>
        /// The three lengths stay 0 until ladeDaten has read a record. Saving pads the number and
        /// name to these widths, and the colour lookup pads with the name width, so both need
        /// ladeDaten to have run first.
        /// </summary>
        private int m_iFeldlaenge_HAttriNr;     // Feldlänge H-Attr-Nummer
        private int m_iFeldlaenge_HAttriName;   // Feldlänge H-Attr-Name
        private int m_iFeldlaenge_AttriNr;      // Feldlänge des HIS-Attributs (so wie es im Import erscheint)
        /// <summary>
        /// Set only for the Warengruppe type in BindUltraDropDown; only groups whose trimmed number
        /// has exactly this length are listed.
        /// </summary>
        private int m_iLenHisNr = 0;            // Feldlänge Nummer Warengruppe
        /// <summary>
        /// Filled only for the Farbe type, and only when the cell button is clicked. Key is the
        /// upper-cased, trimmed colour name; each value lists the distinct colour numbers found for
        /// that name, so the table is read at most once per name.
        /// </summary>
        private SortedList<string, List<string>> m_slistHFarbNameFabrNr; // H-Farbcode -> Liste der HIS-Farbnummern
        /// <summary>
        /// Filled by BindUltraDropDown and passed to the selection dialog in AuswahlHisAttribut.
        /// Row 0 is "keine Auswahl" and row 1 is "KEIN Mapping"; every later row holds the number
        /// twice, in columns 0 and 1, and the text in column 2.
        /// </summary>
        private string[,] m_vstrAuswahlliste_Selektion; // Liste für die Artikelattributauswahl


        /// <summary>
        /// konstruktor
        /// </summary>
        /// <param name="iAttribut">Welches Attribut ?</param>
        public UC_Dorrator_HAttri2Attri(HISAttributTyp iAttribut, string strFirma) {
            // The designer controls must exist before anything else runs; the Load handler and the
            // grid's layout event depend on them.
            this.InitializeComponent();

            this.m_iAttribut = iAttribut;
            this.m_strFirma = strFirma;
            // Only Farbe, Lieferant, Material, Saison and Warengruppe get a table name and field
            // names here; every other type is given empty strings. Only the Farbe case creates the
            // colour cache, and the Farbe branch of the cell-button handler relies on that.
            switch (this.m_iAttribut) {
                case HISAttributTyp.Artikelart:         this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
                case HISAttributTyp.Farbe:              this.m_strDB = "OR_FARB";  this.m_strFeldname_HAttriNr = "H_FARBNR";  this.m_strFeldname_HAttriName = "H_FARBNAME";  this.m_strFeldname_AttriNr = "FARBNR";
                                                        this.m_slistHFarbNameFabrNr = new SortedList<string,List<string>>(); break;
                case HISAttributTyp.Form:               this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
                case HISAttributTyp.Lieferant:          this.m_strDB = "OR_LIEF";  this.m_strFeldname_HAttriNr = "H_LIEFNR";  this.m_strFeldname_HAttriName = "H_LIEFNAME";  this.m_strFeldname_AttriNr = "LIEFNR";  break;
                case HISAttributTyp.Material:           this.m_strDB = "OR_MAT";    this.m_strFeldname_HAttriNr = "H_MATNR";   this.m_strFeldname_HAttriName = "H_MATNAME";    this.m_strFeldname_AttriNr = "MATNR";    break;
                case HISAttributTyp.Preisklasse:        this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
                case HISAttributTyp.Saison:             this.m_strDB = "OR_SAIS" ; this.m_strFeldname_HAttriNr = "H_SAISNR";  this.m_strFeldname_HAttriName = "H_SAISNAME";  this.m_strFeldname_AttriNr = "SAISNR";  break;
                case HISAttributTyp.Signal:             this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
                case HISAttributTyp.Warengruppe:        this.m_strDB = "OR_WGRP";   this.m_strFeldname_HAttriNr = "H_WGRPNR";  this.m_strFeldname_HAttriName = "H_WGRPNAME";  this.m_strFeldname_AttriNr = "WGRPNR"; break;                
                case HISAttributTyp.Weite:              this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
                case HISAttributTyp.Zielgruppe:         this.m_strDB = "";         this.m_strFeldname_HAttriNr = "";        this.m_strFeldname_HAttriName = "";      this.m_strFeldname_AttriNr = ""; break;
            }
        }

        /// <summary>
        /// Datenbankgebundene "Auswahliste" für DropDown-Box im Grid
        /// </summary>
        private void BindUltraDropDown() {
            // DataSource für die DropDown-Box im Grid
            DataTable dtbl = new DataTable();
            // The drop-down is bound to this table: "AttriNr" is the value written into the grid
            // cell, and "AttriName" is the text the user sees.
            dtbl.Columns.Add("AttriNr", typeof(string));
            dtbl.Columns.Add("AttriName", typeof(string));

            // Vorbereitung für Selektionsbox für Artikelattributauswahl
            int iAnzahlAttribute = 0;
            string strAttributName = "";
            // This first pass only counts, to size the selection array and the progress form.
            // Saison adds 3 for the three seasons fetched one by one below. Warengruppe counts
            // only groups whose trimmed number has length LenNummer: with LenNummer 3, "123"
            // counts and "12" does not.
            switch(this.m_iAttribut){
                case HISAttributTyp.Artikelart:         iAnzahlAttribute = AI_ArtikelArt.getObjList().Count();  strAttributName="Artikelarten";	break;
                case HISAttributTyp.Farbe:              iAnzahlAttribute = AI_Farbe.getObjList().Count();       strAttributName="Farben"; break;
                case HISAttributTyp.Form:               iAnzahlAttribute = AI_Form.getObjList().Count();        strAttributName="Formen"; break;
                case HISAttributTyp.Lieferant:          iAnzahlAttribute = AI_Lieferant.getObjList().Count();   strAttributName="Hersteller"; break;
                case HISAttributTyp.Material:           iAnzahlAttribute = AI_Material.getObjList().Count();    strAttributName="Materialien"; break;
                case HISAttributTyp.Preisklasse:        iAnzahlAttribute = AI_Preisklasse.getObjList().Count(); strAttributName="Preisklassen"; break;
                case HISAttributTyp.Saison:             iAnzahlAttribute = AI_Saison.getObjList().Count() + 3;  strAttributName="Saisons"; break;
                case HISAttributTyp.Signal:             iAnzahlAttribute = AI_Signal.getObjList().Count();      strAttributName="Signale"; break;
                case HISAttributTyp.Warengruppe:
                    this.m_iLenHisNr  = AI_Warengruppe.LenNummer;
                    foreach(AI_Warengruppe objWgrp in AI_Warengruppe.getObjList()){
                        if (objWgrp.getNummer().Trim().Length == this.m_iLenHisNr)
                            iAnzahlAttribute++;
                    }
                    strAttributName="Warengruppen";
                    break;
                case HISAttributTyp.Weite:              iAnzahlAttribute = AI_Weite.getObjList().Count();      strAttributName="Weiten"; break;
                case HISAttributTyp.Zielgruppe:         iAnzahlAttribute = AI_Zielgrp.getObjList().Count();    strAttributName="Zielgruppen"; break;
            }
            // Two extra rows for the fixed entries. Example: 10 seasons give a count of 13, so the
            // array has 15 rows and 3 columns.
            this.m_vstrAuswahlliste_Selektion = new string[iAnzahlAttribute+2, 3];
            int iAttributindex = 0;

            // Jeweils "keine Auswahl" und "KEIN Mapping" zuerst
            this.m_vstrAuswahlliste_Selektion[iAttributindex,0] = "";
            this.m_vstrAuswahlliste_Selektion[iAttributindex,1] = "";
            // The empty number at the top lets the user clear a mapping.
            this.m_vstrAuswahlliste_Selektion[iAttributindex,2] = "keine Auswahl";
            iAttributindex++;
            // "#" is the marker for "KEIN Mapping". The colour lookup in the cell-button handler
            // skips it when it collects real colour numbers.
            this.m_vstrAuswahlliste_Selektion[iAttributindex,0] = "#";
            this.m_vstrAuswahlliste_Selektion[iAttributindex,1] = "#";
            this.m_vstrAuswahlliste_Selektion[iAttributindex,2] = "KEIN Mapping";
            iAttributindex++;


            // Lade-Fortschrittsbalken
            HISForm.Tools.AI_WaitForm waitform = new HISForm.Tools.AI_WaitForm("Lade Liste der " + strAttributName, iAnzahlAttribute, 1);
            // NoEscape is set before Show, so the user cannot close the progress form while the
            // list is being built.
            waitform.NoEscape = true;
            waitform.Show();

            // The same two fixed entries as in the selection array, so the drop-down and the
            // dialog both offer clearing a mapping and "KEIN Mapping".
            dtbl.Rows.Add(new object[] { "", "" });         // Keine Auswahl (Null-Wert)
            dtbl.Rows.Add(new object[] { "#", "KEIN Mapping" });

            // Every case adds one table row and one array row per object, in the same order, and
            // iAttributindex advances in step. An array row is written for each table row, so the
            // array must be sized from the same objects the loops visit.
            switch (this.m_iAttribut) {
                // Artikelart
                case HISAttributTyp.Artikelart:
                    foreach (AI_ArtikelArt objArtikelart in AI_ArtikelArt.getObjList()) {
                        waitform.stepIt();
                        // The number goes into the table as returned, while the array gets its
                        // ToString form, because the array holds only strings.
                        dtbl.Rows.Add(new object[] { objArtikelart.getNr(), objArtikelart.getText().Trim() });
                        
                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objArtikelart.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objArtikelart.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objArtikelart.getText();
                        iAttributindex++;

                    }
                    break;

                // Farbe
                case HISAttributTyp.Farbe:
                    foreach (AI_Farbe obj in AI_Farbe.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNr(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Form
                case HISAttributTyp.Form:
                    foreach (AI_Form obj in AI_Form.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNr(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Lieferant
                case HISAttributTyp.Lieferant:
                    // Suppliers are read sorted by name. Their text is name1 and name2, each
                    // trimmed and joined by one space, both in the table and in the array.
                    foreach (AI_Lieferant obj in AI_Lieferant.getObjList(AI_Lieferant.SortModus.sort_liefname)) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNummer(), string.Format("{0} {1}", obj.getName1().Trim(), obj.getName2().Trim()) });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = string.Format("{0} {1}", obj.getName1().Trim(), obj.getName2().Trim());
                        iAttributindex++;

                    }
                    break;

                // Material
                case HISAttributTyp.Material:
                    foreach (AI_Material obj in AI_Material.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNr(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Preisklasse
                case HISAttributTyp.Preisklasse:
                    foreach (AI_Preisklasse obj in AI_Preisklasse.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNr(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Saison
                case HISAttributTyp.Saison:
                    // Objects -2, -1 and 0 are fetched one at a time and come before the list from
                    // getObjList. These three are the extra rows counted as +3 above, and each is
                    // disposed once it is copied.
                    using (var objSaison = AI_Saison.getObject(-2)) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { objSaison.getNr(), objSaison.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objSaison.getText();
                        iAttributindex++;
                    }
                    using (var objSaison = AI_Saison.getObject(-1)) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { objSaison.getNr(), objSaison.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objSaison.getText();
                        iAttributindex++;
                    }
                    using (var objSaison = AI_Saison.getObject(0)) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { objSaison.getNr(), objSaison.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objSaison.getText();
                        iAttributindex++;
                    }

                    // After the three fixed seasons come all seasons from getObjList, so the array
                    // is full only if the count from the first pass still matches.
                    foreach (AI_Saison objSaison in AI_Saison.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { objSaison.getNr(), objSaison.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objSaison.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objSaison.getText();
                        iAttributindex++;
                    }
                break;

                // Signal
                case HISAttributTyp.Signal:
                    foreach (AI_Signal obj in AI_Signal.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNummer(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Warengruppe
                case HISAttributTyp.Warengruppe:
                    // The filter on trimmed length repeats the one in the counting pass, so that
                    // the same groups are counted and added. The table gets the trimmed number,
                    // while the array gets the number as returned.
                    foreach (AI_Warengruppe objWarengruppe in AI_Warengruppe.getObjList()) {
                        waitform.stepIt();
                        if (objWarengruppe.getNummer().Trim().Length == this.m_iLenHisNr) {
                            dtbl.Rows.Add(new object[] { objWarengruppe.getNummer().Trim(), objWarengruppe.getText().Trim() });

                            // Für Selektionsbox aufbereiten...
                            m_vstrAuswahlliste_Selektion[iAttributindex, 0] = objWarengruppe.getNummer();
                            m_vstrAuswahlliste_Selektion[iAttributindex, 1] = objWarengruppe.getNummer();
                            m_vstrAuswahlliste_Selektion[iAttributindex, 2] = objWarengruppe.getText();
                            iAttributindex++;
                        }
                    }
                    break;

                // Weite
                case HISAttributTyp.Weite:
                    foreach (AI_Weite obj in AI_Weite.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNr(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNr().ToString();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;

                // Zielgruppe
                case HISAttributTyp.Zielgruppe:
                    foreach (AI_Zielgrp obj in AI_Zielgrp.getObjList()) {
                        waitform.stepIt();
                        dtbl.Rows.Add(new object[] { obj.getNummer(), obj.getText().Trim() });

                        // Für Selektionsbox aufbereiten...
                        m_vstrAuswahlliste_Selektion[iAttributindex, 0] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 1] = obj.getNummer();
                        m_vstrAuswahlliste_Selektion[iAttributindex, 2] = obj.getText();
                        iAttributindex++;
                    }
                    break;
            }

            // AcceptChanges marks all rows as unchanged before the table is bound.
            dtbl.AcceptChanges();

            // Fortschrittsbalken entsorgen
            waitform.Close();
            waitform.Dispose();

            // Binding comes after the table is complete. Hiding the "AttriNr" column means the
            // drop-down shows only names, while the cell still stores the number.
            this.uddAttri.SetDataBinding(dtbl, null);
            this.uddAttri.ValueMember = "AttriNr";
            this.uddAttri.DisplayMember = "AttriName";
            this.uddAttri.DisplayLayout.Bands[0].Columns["AttriNr"].Hidden = true;
        }

        #region Events

        /// <summary>
        /// Spaltenname für H-Attribut je nach zu mappendem Attribut
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ugHAttri2Attri_InitializeLayout(object sender, InitializeLayoutEventArgs e) {
            // The captions depend on the attribute type chosen in the constructor; the column keys
            // themselves come from the designer and stay fixed.
            switch (this.m_iAttribut) {
                case HISAttributTyp.Artikelart:         e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-ArtikelartNr"; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-ArtikelartName"; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "ArtikelArt (HIS)"; break;
                case HISAttributTyp.Farbe:              e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-FarbeNr"     ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-FarbeName"     ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Farbe (HIS)"; break;
                case HISAttributTyp.Form:               e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-FormNr"      ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-FormName"      ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Form (HIS)"; break;
                case HISAttributTyp.Lieferant:          e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-LieferantNr" ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-LieferantName" ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Hersteller (HIS)"; break;
                case HISAttributTyp.Material:           e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-MaterialNr"  ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-MaterialName"  ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Material (HIS)"; break;
                case HISAttributTyp.Preisklasse:        e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-PreisklasseNr"; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-PreisklasseName"; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Preisklasse (HIS)"; break;
                case HISAttributTyp.Saison:             e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-SaisonNr"    ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-SaisonName"    ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Saison (HIS)"; break;
                case HISAttributTyp.Signal:             e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-SignalNr"    ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-SignalName"    ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Signal (HIS)"; break;
                case HISAttributTyp.Warengruppe:        e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-WarengruppeNr"; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-WarengruppeName"; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Warengruppe (HIS)"; break;
                case HISAttributTyp.Weite:              e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-WeiteNr"     ; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-WeiteName"     ; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Weite (HIS)"; break;
                case HISAttributTyp.Zielgruppe:         e.Layout.Bands[0].Columns["HAttriNr"].Header.Caption = "H-ZielgruppeNr"; e.Layout.Bands[0].Columns["HAttriName"].Header.Caption = "H-ZielgruppeName"; e.Layout.Bands[0].Columns["AttriNr"].Header.Caption = "Zielgruppe (HIS)"; break;
            }

            // DropDown-Box für HIS-Attribute im Grid
            e.Layout.Bands[0].Columns["AttriNr"].ValueList = this.uddAttri;
            e.Layout.Bands[0].Columns["AttriNr"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;

            // Button-Spalte initialisieren
            e.Layout.Bands[0].Columns["AttriAuswahl"].Header.Caption = "...";
            e.Layout.Bands[0].Columns["AttriAuswahl"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button;
            e.Layout.Bands[0].Columns["AttriAuswahl"].ButtonDisplayStyle = ButtonDisplayStyle.Always;
        }

        //Form-Load
        private void UC_dorraTor_HAttri2Attri_Load(object sender, EventArgs e) {
            // DataBinding für DropDownBox für evt. Bearbeitung der Grid-Felder
            this.BindUltraDropDown();

            // With no company given, the change button is shown and the user is asked to pick one
            // right away. With a company given, only the label is filled, and the button stays
            // hidden.
            if (m_strFirma == string.Empty) {
                this.btnAuswahlFirma.Visible = true;
                this.AuswahlFirma();
            }
            else
                this.setzeFirmenName();

            // Daten laden
            if (m_strFirma != string.Empty){
                this.ladeDaten();
                this.ugHAttri2Attri.Visible = true;
                this.btnSpeichern.Visible = true;
            }
        }

        /// <summary>
        /// Reads the row's current target number, then opens a selection dialog and writes the
        /// chosen number back only if the dialog returns true. Since strAttriNr is also the out
        /// argument, it is overwritten by each dialog.
        /// </summary>
        private void ugHAttri2Attri_ClickCellButton(object sender, CellEventArgs e) {
            // Änderung des HIS-Attributs in der Zeile
            string strAttriNr = e.Cell.Row.Cells["AttriNr"].Value.ToString();

            switch (this.m_iAttribut) {
                // ---------------------------------------------------------------- ARTIKELART ----------------------------------------------------------------
                case HISAttributTyp.Artikelart:
                    // Every type other than Farbe opens the full list built in BindUltraDropDown,
                    // with a title that fits the type.
                    if (AuswahlHisAttribut("Artikelart", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // -------------------------------------------------------------------- FARBE --------------------------------------------------------------------
                case HISAttributTyp.Farbe:
                    // von unseren H-Farben auf die von HIS mappbaren FarbNrn kommen...
                    string strHFarbname = AI_GlobalFnkt.AI_MakeUpper(e.Cell.Row.Cells["HAttriName"].Value.ToString()).Trim();
                    // The table is read only for a row without a target and for a name not yet in
                    // the cache. The empty list is added before the read, so even a name with no
                    // matches is never looked up again.
                    if (strAttriNr == string.Empty && !this.m_slistHFarbNameFabrNr.ContainsKey(strHFarbname)) {  // wir hatten den noch gar nicht
                        this.m_slistHFarbNameFabrNr.Add(strHFarbname, new List<string>());
                        using(DBDatei onrFarb = new DBDatei(this.m_strDB)) {
                            // Records are read by the "OR_FARB2" selection, seeking the colour
                            // name padded to the field width from ladeDaten. The loop then runs
                            // while the upper-cased, trimmed name still matches.
                            if (onrFarb.isValid() && onrFarb.select("OR_FARB2")==DBCode.__r4success){
                                onrFarb.HISSeek(strHFarbname.PadRight(this.m_iFeldlaenge_HAttriName));

                                while (AI_GlobalFnkt.AI_MakeUpper(onrFarb.GetTrim(this.m_strFeldname_HAttriName)).Trim() == strHFarbname){
                                    string strFabrNr = onrFarb.GetTrim(this.m_strFeldname_AttriNr);
                                    int iFabrNr = -1;
                                    // Empty values, "#" and text that does not parse as a number
                                    // are skipped. A kept value is stored in its parsed form, so
                                    // "007" and "7" both become "7" and are added only once.
                                    if (strFabrNr != string.Empty && strFabrNr != "#" && int.TryParse(strFabrNr, out iFabrNr) && !this.m_slistHFarbNameFabrNr[strHFarbname].Contains(iFabrNr.ToString()))
                                        this.m_slistHFarbNameFabrNr[strHFarbname].Add(iFabrNr.ToString());
                                
                                    onrFarb.HISSkip();
                                }
                            }
                            // close is called whether or not the selection worked, before the
                            // using block disposes the object.
                            onrFarb.close();
                        }
                    }

                    // The short choice is offered only when the row has no target and the name has
                    // known colour numbers. In every other case, including a row that already has
                    // a target, the full colour list is shown.
                    if (strAttriNr == string.Empty && this.m_slistHFarbNameFabrNr[strHFarbname].Count > 0){ // nur abhängige HIS-Farbnrn anzeigen
                        if (AuswahlFarben(this.m_slistHFarbNameFabrNr[strHFarbname], out strAttriNr)){
                            e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                        }
                    } else { //  alle anzeigen, auch wenn wohl kein Mapping notwendig
                        if (AuswahlHisAttribut("Farbe", out strAttriNr)){
                            e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                        }
                    }
                    break;

                // -------------------------------------------------------------------- FORM ---------------------------------------------------------------------
                case HISAttributTyp.Form:
                    if (AuswahlHisAttribut("Form", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;
                // ------------------------------------------------------------------ Lieferant ------------------------------------------------------------------
                case HISAttributTyp.Lieferant:
                    // Only the supplier dialog passes 2 as the sort column; every other call keeps
                    // the default of 1.
                    if (AuswahlHisAttribut("Hersteller", out strAttriNr, 2)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // ------------------------------------------------------------------ Material -------------------------------------------------------------------
                case HISAttributTyp.Material:
                    if (AuswahlHisAttribut("Material", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // ---------------------------------------------------------------- Preisklasse ------------------------------------------------------------------
                case HISAttributTyp.Preisklasse:
                    if (AuswahlHisAttribut("Preisklasse", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // -------------------------------------------------------------------- Saison -------------------------------------------------------------------
                case HISAttributTyp.Saison:
                    if (AuswahlHisAttribut("Saison", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // -------------------------------------------------------------------- Signal -------------------------------------------------------------------
                case HISAttributTyp.Signal:
                    if (AuswahlHisAttribut("Signal", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // ------------------------------------------------------------------ Warengruppe ----------------------------------------------------------------
                case HISAttributTyp.Warengruppe:
                    if (AuswahlHisAttribut("Warengruppe", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // --------------------------------------------------------------------  Weite  ------------------------------------------------------------------
                case HISAttributTyp.Weite:
                    if (AuswahlHisAttribut("Weite", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;

                // ------------------------------------------------------------------ Zielgruppe -----------------------------------------------------------------
                case HISAttributTyp.Zielgruppe:
                    if (AuswahlHisAttribut("Zielgruppe", out strAttriNr)) {
                        e.Cell.Row.Cells["AttriNr"].Value = strAttriNr;
                    }
                    break;
            }

        }
        #endregion

        /// <summary>
        /// Allgemeines HIS-Attribut auswählen
        /// </summary>
        private bool AuswahlHisAttribut(string strText, out string strAttriNr, int iSortSpalte = 1) {

            // Both the column titles and the row array are passed to the dialog; strAttriNr gets
            // whatever SelektiereObj returns through its out parameter.
            string[] vstrTitelliste_Selektion = new string[2] { "Nr", "Name" };

            return AI_Selektiere.SelektiereObj(out strAttriNr, this.m_vstrAuswahlliste_Selektion, strText, vstrTitelliste_Selektion,
                                               false, 0, iSortSpalte, this);
        }

        /// <summary>
        /// Selektion von HIS-Farben falls mehr als keine Auswahl und KEIN Mapping zur Verfügung stehen
        /// </summary>
        /// <param name="listFarben"></param>
        /// <param name="strFarbNr"></param>
        /// <returns></returns>
        private bool AuswahlFarben(List<string> listFarben, out string strFarbNr){
            // Two fixed rows followed by one row per number in the list, laid out like
            // m_vstrAuswahlliste_Selektion.
            string[,] vstr_Farbauswahl = new string[listFarben.Count + 2, 3];
            string[] vstrTitelliste_Selektion = new string[]{ "Nr", "Name" };
            int iPosition = 0;

            // Jeweils "keine Auswahl" und "KEIN Mapping" zuerst
            vstr_Farbauswahl[iPosition, 0] = "";
            vstr_Farbauswahl[iPosition, 1] = "";
            vstr_Farbauswahl[iPosition, 2] = "keine Auswahl";
            iPosition++;
            vstr_Farbauswahl[iPosition, 0] = "#";
            vstr_Farbauswahl[iPosition, 1] = "#";
            vstr_Farbauswahl[iPosition, 2] = "KEIN Mapping";
            iPosition++;

            foreach (string strFabrNr_real in listFarben) {
                // Each number in the list is parsed, and the colour object is looked up with that
                // value plus one. The row holds what that object returns, not the stored number
                // itself.
                using(var objFarbe = AI_Farbe.getObject(Convert.ToInt32(strFabrNr_real) + 1)) {
                    vstr_Farbauswahl[iPosition, 0] = objFarbe.getNr().ToString();
                    vstr_Farbauswahl[iPosition, 1] = objFarbe.getNr().ToString();
                    vstr_Farbauswahl[iPosition, 2] = objFarbe.getText();
                    iPosition++;
                }
                
            }

            return AI_Selektiere.SelektiereObj(out strFarbNr, vstr_Farbauswahl, "Farben", vstrTitelliste_Selektion,
                 false, 0, 1, this);
        }

        /// <summary>
        /// Auswahl der Ziel-HIS Firma
        /// </summary>
        private void btnAuswahlFirma_Click(object sender, EventArgs e) {

            // The old value is kept so that data is reloaded only if the pick changed the company.
            // If the user cancels or picks the same one, the grid is left as it is.
            string strFirmaOld = this.m_strFirma;

            //Firmenauswahl
            AuswahlFirma();
            //wenn sich die Firma geändert hat, lade Daten neu
            if (strFirmaOld != this.m_strFirma) {
                this.ladeDaten();
                this.ugHAttri2Attri.Visible = true;
                this.btnSpeichern.Visible = true;
            }            
        }

        /// <summary>
        /// Lädt die Firmen, für die in der Mapping-Datenbank Werte vorhanden sind, und lässt eine davon auswählen
        /// </summary>
        private void AuswahlFirma() {
            // Offers only companies that have at least one record in the mapping table; m_strFirma
            // is changed only if the user confirms a choice.
            string firma;

            List<string> liste_firmen = new List<string>();

            // The table is opened under the name of its selection and searched for each known
            // company.
            using(DBDatei OrSetup = new DBDatei(this.m_strDB)) {
                if (OrSetup.isValid() && OrSetup.select(this.m_strDB) == DBCode.__r4success) {

                    // The width of the "FIRMA" field is used to build a zero-padded format. With
                    // width 3, the format becomes "{0:D03}", so company 7 is sought as "007".
                    int length_firma_orSetup = OrSetup.GetStr("FIRMA").Length;
                    string formatStr_firma_orSetup = string.Format("{{0:D0{0}}}", length_firma_orSetup);

                    // finde Firmenlisten aus orFirmen
                    foreach (var firma_obj in AI_Firma.getObjList()) {
                        firma = string.Format(formatStr_firma_orSetup, Convert.ToInt32(firma_obj.getNummer()));
                        // Only a successful seek adds a company, and Contains keeps out duplicate
                        // numbers.
                        if (OrSetup.HISSeek(firma) == DBCode.__r4success) {
                            if (!liste_firmen.Contains(firma))
                                liste_firmen.Add(firma);
                        }
                    }
                }
                OrSetup.close();
            }
            if (liste_firmen.Count > 0) {
                string strFirmaOld = this.m_strFirma;
                // Four columns: the number twice, then name and place. There are three column
                // titles, as in the other lists.
                string[,] vstr_Firmenauswahl = new string[liste_firmen.Count, 4];
                string[] vstrTitelliste_Selektion = new string[3] { "Firma", "Name", "System" };
                int iPosition = 0;

                foreach (string strFirma_real in liste_firmen) {
                    using (var objFirma = AI_Firma.getObject(strFirma_real)) {
                        vstr_Firmenauswahl[iPosition,0] = objFirma.getNummer();
                        vstr_Firmenauswahl[iPosition,1] = objFirma.getNummer();
                        vstr_Firmenauswahl[iPosition,2] = objFirma.getName1();
                        vstr_Firmenauswahl[iPosition, 3] = objFirma.getOrt();
                        iPosition++;
                    }
                }

                // strFirmaOld is used here only as the out argument of the dialog; its value
                // before the call is not read.
                if (AI_Selektiere.SelektiereObj(out strFirmaOld, vstr_Firmenauswahl, "Firmenauswahl", vstrTitelliste_Selektion,
                     false, 0, 1, this)) {
                    this.m_strFirma = strFirmaOld;
                }

            }
            else {
                // With no company found, the method returns at once, so m_strFirma and the label
                // stay as they were.
                MessageBox.Show("Es gibt keine Firmen mit Werten für ein mögliches Mapping!");
                return;
            }

            // Reached after the dialog, whether or not a company was chosen, so the label always
            // shows the current m_strFirma.
            this.setzeFirmenName();
        }

        /// <summary>
        /// Label setzen
        /// </summary>
        private void setzeFirmenName() {
            // Zielfirma auslesen
            if (m_strFirma != "") {

                // A valid company shows as number, trimmed name, a slash and trimmed place. An
                // unknown number is shown in brackets after "UNBEKANNT", so the user can still see
                // which number was set.
                using (AI_Firma objFirma = AI_Firma.getObject(m_strFirma)) {

                    if (objFirma.istGueltig())
                        this.lblFirma.Text = string.Format("{0} {1} / {2}", objFirma.getNummer(), objFirma.getName1().Trim(), objFirma.getOrt().Trim());
                    else
                        this.lblFirma.Text = string.Format("UNBEKANNT ({0})", m_strFirma);
                }
            }
            else
                // bei keiner Firma "- keine Auswahl -"
                this.lblFirma.Text = "- keine Auswahl -";
        }

        /// <summary>
        /// Replaces the grid's rows with all records of the current company. Binding notifications
        /// are held back while the rows are added, so the grid is not redrawn once per row.
        /// </summary>
        private void ladeDaten() {
            // genau ein Attribut wird immer in eine Zeile geschrieben
            udsHAttri2Attri.SuspendBindingNotifications();
            udsHAttri2Attri.Rows.Clear();

            using (DBDatei dbd = new DBDatei(this.m_strDB)) {
                if (dbd.isValid() && dbd.select(this.m_strDB) == DBCode.__r4success) {
                    // The field widths are read from the current record's strings and kept for
                    // later padding. Saving and the colour lookup both use these widths.
                    this.m_iFeldlaenge_HAttriNr  = dbd.GetStr(this.m_strFeldname_HAttriNr).Length;
                    this.m_iFeldlaenge_HAttriName= dbd.GetStr(this.m_strFeldname_HAttriName).Length;
                    this.m_iFeldlaenge_AttriNr   = dbd.GetStr(this.m_strFeldname_AttriNr).Length;
                    // The company is formatted to the width of the "FIRMA" field, as in
                    // AuswahlFirma. With width 3 and m_strFirma "7", the key is "007".
                    string strFirmaFormatiert    = string.Format(string.Format("{{0:D0{0}}}",dbd.GetStr("FIRMA").Length), Convert.ToInt32(this.m_strFirma));

                    dbd.HISSeek(strFirmaFormatiert);
                    // Records are read in key order from the first match for as long as "FIRMA"
                    // equals the key and the end is not reached. "AttriAuswahl" is left unset,
                    // since it only carries the button.
                    while(dbd.GetStr("FIRMA") == strFirmaFormatiert && !dbd.eof()){
                        // HIS-Attribut in übergeordnete Datenquelle schreiben
                        UltraDataRow dr = udsHAttri2Attri.Rows.Add();
                        dr["HAttriNr"]   = dbd.GetTrim(this.m_strFeldname_HAttriNr);
                        dr["HAttriName"] = dbd.GetTrim(this.m_strFeldname_HAttriName);
                        dr["AttriNr"]    = dbd.GetTrim(this.m_strFeldname_AttriNr);

                        dbd.HISSkip();
                    }
                }
                dbd.close();
            }
            // Notifications resume only after the table is closed, and then all columns are sized
            // to the rows now visible.
            udsHAttri2Attri.ResumeBindingNotifications();

            //Anzeige-Breiten anpassen
            foreach (UltraGridBand band in this.ugHAttri2Attri.DisplayLayout.Bands)
                foreach (UltraGridColumn col in band.Columns)
                    col.PerformAutoResize(PerformAutoSizeType.VisibleRows);
        }

        /// <summary>
        /// Alle Mappings in die DB zurückschreiben
        /// </summary>
        private void btnSpeichern_Click(object sender, EventArgs e) {

            // alle Werte im Grid wieder in die DB zurückschreiben
            using(DBDatei dbd = new DBDatei(this.m_strDB)){
                // Each grid row is matched again by its full key, and only the target field is
                // written. Rows whose record is not found or cannot be locked are skipped without
                // any message.
                if (dbd.isValid() && dbd.select(this.m_strDB) == DBCode.__r4success) {
                    // Same company key as in ladeDaten, so the seek finds the same records that
                    // were loaded.
                    string strFirmaFormatiert = string.Format(string.Format("{{0:D0{0}}}", dbd.GetStr("FIRMA").Length), Convert.ToInt32(this.m_strFirma));

                    foreach (UltraDataRow dr in this.udsHAttri2Attri.Rows) {
                        string strHAttriNr = dr["HAttriNr"].ToString();
                        string strHAttriName;
                        // A row with a number is keyed by company and padded number alone. A row
                        // with an empty number adds its upper-cased, trimmed name, padded to the
                        // name width. Example: widths 3 and 5, company 7, number "12" give the key
                        // "007" + "12   ".
                        if (strHAttriNr == string.Empty) { // bei leerer Nr wird der Name benutzt
                            strHAttriName = AI_GlobalFnkt.AI_MakeUpper((string)dr["HAttriName"]).Trim().PadRight(this.m_iFeldlaenge_HAttriName);
                        } else
                            strHAttriName = "";

                        strHAttriNr = strHAttriNr.PadRight(this.m_iFeldlaenge_HAttriNr);
                        string strAttriNr = dr["AttriNr"].ToString();

                        // DB-Attribut updaten
                        if (dbd.HISSeek(strFirmaFormatiert + strHAttriNr + strHAttriName) == DBCode.__r4success && dbd.HISLock()) {
                            dbd.Put(this.m_strFeldname_AttriNr, strAttriNr);
                            dbd.unlock();
                        }
                    }

                }

                dbd.close();
            }                                   
        }
    }
}
