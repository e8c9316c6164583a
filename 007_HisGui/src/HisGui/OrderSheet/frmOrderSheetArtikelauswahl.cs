/*
 * Shows order-sheet data next to a grid of existing articles, so the user can pick one, create a
 * new article, or skip the order. The caller passes candidate article numbers to the constructor
 * and fills the OS* properties, which write straight into the display labels. On Load the labels
 * and grid headers get their texts, each candidate that loads through AI_Artikel becomes one grid
 * row, and the columns are then sized to fit. Each exit button closes the form with its own
 * DialogResult: Yes for the chosen article, whose number IArtNr then returns, No for a new
 * article, and Cancel for skip. btnHIS opens the active article in an external program and leaves
 * the form open.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using TaldeVik;
using MiroRo.Artikel;

namespace HisGui.OrderSheet
{
    public partial class frmOrderSheetArtikelauswahl : HISForm.AI_Form
    {
        #region Attribute
        /// <summary>
        /// Number of the chosen article. It is set only in btnArtikelAuswaehlen_Click, so it is
        /// meaningful only after the dialog returns DialogResult.Yes; otherwise it stays empty.
        /// </summary>
        private string m_strIArtNr = string.Empty;

        /// <summary>
        /// Candidate article numbers. They are read only in the Load handler, so the list must be
        /// complete before the form is shown; the reference is stored, not a copy.
        /// </summary>
        private System.Collections.Generic.List<string> m_listIArtNrListe;
        #endregion
        #region Methods
        /// <summary>
        /// A null or empty list is accepted and simply leaves the grid empty.
        /// </summary>
        public frmOrderSheetArtikelauswahl(System.Collections.Generic.List<string> listIArtNr)
        {
            InitializeComponent();

            m_listIArtNrListe = listIArtNr;
        }

        private void frmOrderSheetArtikelauswahl_Load(object sender, EventArgs e)
        {
            // Replaces the designer placeholder captions with the attribute names from the article
            // and base-data classes, so both the labels and the grid headers below use the same
            // wording.
            lblAttribFabrikartikelnummer.Text = AI_Artikel.AttribTextFabArtNr;
            lblAttribHersteller.Text = MiroRo.Basisdaten.AI_Lieferant.AttribTextHersteller;
            lblAttribSaison.Text = MiroRo.Basisdaten.AI_Saison.AttribText;
            lblAttribWarengruppe.Text = MiroRo.Basisdaten.AI_Warengruppe.AttribText;
            lblAttribFarbe.Text = MiroRo.Basisdaten.AI_Farbe.AttribText;
            lblAttribMaterial.Text = MiroRo.Basisdaten.AI_Material.AttribText;
            lblAttribZusatztext.Text = AI_Artikel.AttribTextZusatz;
            lblAttribGrundart.Text = AI_Artikel.AttribTextGrundart;
            lblAttribForm.Text = MiroRo.Basisdaten.AI_Form.AttribText;
            lblAttribWeite.Text = MiroRo.Basisdaten.AI_Weite.AttribText;

            // The column keys must match those defined in InitializeComponent for both the grid
            // band and the data source.
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["FabrikArtikelNr"].Header.Caption = AI_Artikel.AttribTextFabArtNr;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["ArtikelNr"].Header.Caption = DBCode.DBGetText(32, 1, 3106);
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["WGText"].Header.Caption = MiroRo.Basisdaten.AI_Warengruppe.AttribText;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["FarbeText"].Header.Caption = MiroRo.Basisdaten.AI_Farbe.AttribText;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["MaterialText"].Header.Caption = MiroRo.Basisdaten.AI_Material.AttribText;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["SaisonText"].Header.Caption = MiroRo.Basisdaten.AI_Saison.AttribText;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["HerstellerText"].Header.Caption = MiroRo.Basisdaten.AI_Lieferant.AttribTextHersteller;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["Zusatztext"].Header.Caption = AI_Artikel.AttribTextZusatz;
            ugOrderSheetArtikelAuswahl.DisplayLayout.Bands[0].Columns["Grundart"].Header.Caption = AI_Artikel.AttribTextGrundart;

            if (m_listIArtNrListe != null && m_listIArtNrListe.Count > 0)
            {
                // One AI_Artikel instance is reused for every number and disposed once the loop
                // ends.
                using (AI_Artikel clsArtikel = new AI_Artikel())
                {
                    foreach (string iArtNr in m_listIArtNrListe)
                    {
                        // A number whose load fails is skipped without notice, so the grid can
                        // hold fewer rows than the list has entries.
                        if (clsArtikel.loadWithIArtNr(iArtNr))
                        {
                            UltraDataRow row = udsOrderSheetArtikelAuswahl.Rows.Add();

                            // IArtNr and the *Nr columns are hidden in the grid layout; the
                            // handlers read the IArtNr cell to identify the selected article.
                            row["IArtNr"] = clsArtikel.getIArtNr();
                            row["FabrikArtikelNr"] = clsArtikel.getLiefNr().TrimEnd();
                            row["ArtikelNr"] = clsArtikel.getArtikel_Nr().TrimEnd();
                            row["WGNr"] = clsArtikel.getWarGrp().TrimEnd();
                            // Display texts join the code and its trimmed description; for example
                            // group "12" with description "Shoes   " gives "12 Shoes". FarbeText
                            // and MaterialText also append a third text after " - ".
                            row["WGText"] = string.Format("{0} {1}", clsArtikel.getWarGrp().TrimEnd(), clsArtikel.getWarGrpBez().TrimEnd());
                            row["FarbeNr"] = clsArtikel.getFarbe();
                            row["FarbeText"] = string.Format("{0} {1} - {2}", clsArtikel.getFarbe(), clsArtikel.getFarbeBez().TrimEnd(), clsArtikel.getFarbTxt().TrimEnd());
                            row["MaterialNr"] = clsArtikel.getMaterial();
                            row["MaterialText"] = string.Format("{0} {1} - {2}", clsArtikel.getMaterial(), clsArtikel.getMaterialBez().TrimEnd(), clsArtikel.getMaterialTxt().TrimEnd());
                            row["SaisonNr"] = clsArtikel.getSaison();
                            row["SaisonText"] = string.Format("{0} {1}", clsArtikel.getSaison(), clsArtikel.getSaisonBez().TrimEnd());
                            row["HerstellerNr"] = clsArtikel.getLieferant().TrimEnd();
                            row["HerstellerText"] = string.Format("{0} {1}", clsArtikel.getLieferant().TrimEnd(), clsArtikel.getLieferantBez().TrimEnd());
                            row["Zusatztext"] = clsArtikel.getZusText().TrimEnd();
                            row["Grundart"] = clsArtikel.getGrundArt().TrimEnd();
                        }
                    }
                }
            }

            // Sizing runs after all rows are added, so the widths fit the loaded content and not
            // just the headers.
            foreach (UltraGridBand band in ugOrderSheetArtikelAuswahl.DisplayLayout.Bands)
            {
                foreach (UltraGridColumn column in band.Columns)
                {
                    column.PerformAutoResize();
                }
            }
        }

        private void translateNonAIControls()
        {
        }
        #endregion
        #region Properties
        /// <summary>
        /// Pass-through to the label text. If the caller never sets it, the getter returns the
        /// designer placeholder, such as "(Datei)".
        /// </summary>
        public string OSDateiname
        {
            get { return lblDateiname.Text; }
            set { lblDateiname.Text = value; }
        }

        public string OSDataSheetName
        {
            get { return lblDataSheetName.Text; }
            set { lblDataSheetName.Text = value; }
        }

        public string OSFabrikartikelNr
        {
            get { return lblFabrikartikelnummer.Text; }
            set { lblFabrikartikelnummer.Text = value; }
        }

        public string OSHersteller
        {
            get { return lblHersteller.Text; }
            set { lblHersteller.Text = value; }
        }

        public string OSSaison
        {
            get { return lblSaison.Text; }
            set { lblSaison.Text = value; }
        }

        public string OSWarengruppe
        {
            get { return lblWarengruppe.Text; }
            set { lblWarengruppe.Text = value; }
        }

        public string OSFarbe
        {
            get { return lblFarbe.Text; }
            set { lblFarbe.Text = value; }
        }

        public string OSMaterial
        {
            get { return lblMaterial.Text; }
            set { lblMaterial.Text = value; }
        }

        public string OSZusatztext
        {
            get { return lblZusatztext.Text; }
            set { lblZusatztext.Text = value; }
        }

        public string OSGrundart
        {
            get { return lblGrundart.Text; }
            set { lblGrundart.Text = value; }
        }

        public string OSForm
        {
            get { return lblForm.Text; }
            set { lblForm.Text = value; }
        }

        public string OSWeite
        {
            get { return lblWeite.Text; }
            set { lblWeite.Text = value; }
        }

        /// <summary>
        /// Read-only. It is empty unless the user confirmed a row, so check for DialogResult.Yes
        /// before using it.
        /// </summary>
        public string IArtNr
        {
            get { return m_strIArtNr; }
        }
        #endregion
        #region Handler
        /// <summary>
        /// DialogResult.No tells the caller that a new article should be created instead of reusing
        /// one.
        /// </summary>
        private void btnArtikelNeu_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.No;
            Close();
        }

        private void btnHIS_Click(object sender, EventArgs e)
        {
            // Without an active row the button does nothing.
            if (ugOrderSheetArtikelAuswahl.ActiveRow == null)
                return;

            // string.Format turns a null cell value into an empty string, so the empty check below
            // also covers cells with no value.
            string strIArtNr = string.Format("{0}", ugOrderSheetArtikelAuswahl.ActiveRow.Cells["IArtNr"].Value);

            if (strIArtNr != string.Empty)
            {
                // The path is plain concatenation with no separator inserted, so the directory
                // from DBCode.GetSCHUH must already end with one. The program receives "/I"
                // followed by the article number.
                string strExe = string.Format("{0}{1}", DBCode.GetSCHUH(), "QuabeTra.exe");
                string strArg = string.Format("/I {0}", strIArtNr);

                ProcessStartInfo psiADM = new ProcessStartInfo(strExe)
                {
                    UseShellExecute = true,
                    Verb = "open",
                    Arguments = strArg,
                    WorkingDirectory = DBCode.GetSCHUH()
                };

                System.Diagnostics.Process.Start(psiADM);
            }
        }

        private void btnArtikelAuswaehlen_Click(object sender, EventArgs e)
        {
            // Clicking with no active row leaves the dialog open and IArtNr empty.
            if (ugOrderSheetArtikelAuswahl.ActiveRow != null)
            {
                m_strIArtNr = ugOrderSheetArtikelAuswahl.ActiveRow.Cells["IArtNr"].Value.ToString();

                DialogResult = DialogResult.Yes;
                Close();
            }
        }

        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            // DialogResult.Cancel is what the caller sees when the user skips this order.
            DialogResult = DialogResult.Cancel;
            Close();
        }
        #endregion
    }
}
