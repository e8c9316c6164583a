namespace HisGui.OrderSheet
{
    partial class frmOrderSheetArtikelauswahl
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("IArtNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FabrikArtikelNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ArtikelNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WGNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("WGText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FarbeNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FarbeText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MaterialNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MaterialText", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SaisonNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SaisonText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HerstellerNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HerstellerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Zusatztext");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Grundart");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("IArtNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FabrikArtikelNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ArtikelNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("WGNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("WGText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FarbeNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FarbeText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MaterialNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("MaterialText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SaisonNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SaisonText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn12 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HerstellerNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn13 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HerstellerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn14 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Zusatztext");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn15 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Grundart");
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            this.btnArtikelAuswaehlen = new HISForm.AI_Button();
            this.btnArtikelNeu = new HISForm.AI_Button();
            this.lblAttribFabrikartikelnummer = new HISForm.AI_Label();
            this.lblFabrikartikelnummer = new HISForm.AI_Label();
            this.lblAttribHersteller = new HISForm.AI_Label();
            this.lblHersteller = new HISForm.AI_Label();
            this.lblAttribSaison = new HISForm.AI_Label();
            this.lblSaison = new HISForm.AI_Label();
            this.lblAttribFarbe = new HISForm.AI_Label();
            this.lblFarbe = new HISForm.AI_Label();
            this.lblAttribMaterial = new HISForm.AI_Label();
            this.lblMaterial = new HISForm.AI_Label();
            this.lblAttribWarengruppe = new HISForm.AI_Label();
            this.lblWarengruppe = new HISForm.AI_Label();
            this.lblAttribGrundart = new HISForm.AI_Label();
            this.lblAttribForm = new HISForm.AI_Label();
            this.lblAttribZusatztext = new HISForm.AI_Label();
            this.lblGrundart = new HISForm.AI_Label();
            this.lblForm = new HISForm.AI_Label();
            this.lblZusatztext = new HISForm.AI_Label();
            this.lblAttribWeite = new HISForm.AI_Label();
            this.lblWeite = new HISForm.AI_Label();
            this.ugOrderSheetArtikelAuswahl = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.udsOrderSheetArtikelAuswahl = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.btnAbbruch = new HISForm.AI_Button();
            this.aI_Label1 = new HISForm.AI_Label();
            this.aI_Label2 = new HISForm.AI_Label();
            this.aI_Label3 = new HISForm.AI_Label();
            this.aI_Label4 = new HISForm.AI_Label();
            this.lblDateiname = new HISForm.AI_Label();
            this.aI_Label6 = new HISForm.AI_Label();
            this.lblDataSheetName = new HISForm.AI_Label();
            this.btnHIS = new HISForm.AI_Button();
            ((System.ComponentModel.ISupportInitialize)(this.ugOrderSheetArtikelAuswahl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.udsOrderSheetArtikelAuswahl)).BeginInit();
            this.SuspendLayout();
            // 
            // btnArtikelAuswaehlen
            // 
            this.btnArtikelAuswaehlen.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnArtikelAuswaehlen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnArtikelAuswaehlen.Location = new System.Drawing.Point(801, 570);
            this.btnArtikelAuswaehlen.Name = "btnArtikelAuswaehlen";
            this.btnArtikelAuswaehlen.Size = new System.Drawing.Size(200, 28);
            this.btnArtikelAuswaehlen.TabIndex = 0;
            this.btnArtikelAuswaehlen.Text = "Ausgewählten Artikel benutzen|118, 5, 3";
            this.btnArtikelAuswaehlen.Click += new System.EventHandler(this.btnArtikelAuswaehlen_Click);
            // 
            // btnArtikelNeu
            // 
            this.btnArtikelNeu.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnArtikelNeu.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnArtikelNeu.Location = new System.Drawing.Point(563, 570);
            this.btnArtikelNeu.Name = "btnArtikelNeu";
            this.btnArtikelNeu.Size = new System.Drawing.Size(200, 28);
            this.btnArtikelNeu.TabIndex = 1;
            this.btnArtikelNeu.Text = "Neuen Artikel anlegen|118, 5, 2";
            this.btnArtikelNeu.Click += new System.EventHandler(this.btnArtikelNeu_Click);
            // 
            // lblAttribFabrikartikelnummer
            // 
            this.lblAttribFabrikartikelnummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribFabrikartikelnummer.Location = new System.Drawing.Point(12, 74);
            this.lblAttribFabrikartikelnummer.Name = "lblAttribFabrikartikelnummer";
            this.lblAttribFabrikartikelnummer.Size = new System.Drawing.Size(160, 16);
            this.lblAttribFabrikartikelnummer.TabIndex = 2;
            this.lblAttribFabrikartikelnummer.Text = "Fabrikartikelnummer";
            // 
            // lblFabrikartikelnummer
            // 
            this.lblFabrikartikelnummer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFabrikartikelnummer.Location = new System.Drawing.Point(178, 74);
            this.lblFabrikartikelnummer.Name = "lblFabrikartikelnummer";
            this.lblFabrikartikelnummer.Size = new System.Drawing.Size(160, 16);
            this.lblFabrikartikelnummer.TabIndex = 3;
            this.lblFabrikartikelnummer.Text = "(Fabrikartikelnummer)";
            // 
            // lblAttribHersteller
            // 
            this.lblAttribHersteller.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribHersteller.Location = new System.Drawing.Point(12, 98);
            this.lblAttribHersteller.Name = "lblAttribHersteller";
            this.lblAttribHersteller.Size = new System.Drawing.Size(160, 16);
            this.lblAttribHersteller.TabIndex = 4;
            this.lblAttribHersteller.Text = "Hersteller";
            // 
            // lblHersteller
            // 
            this.lblHersteller.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHersteller.Location = new System.Drawing.Point(178, 98);
            this.lblHersteller.Name = "lblHersteller";
            this.lblHersteller.Size = new System.Drawing.Size(160, 16);
            this.lblHersteller.TabIndex = 5;
            this.lblHersteller.Text = "(Hersteller)";
            // 
            // lblAttribSaison
            // 
            this.lblAttribSaison.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribSaison.Location = new System.Drawing.Point(12, 122);
            this.lblAttribSaison.Name = "lblAttribSaison";
            this.lblAttribSaison.Size = new System.Drawing.Size(160, 16);
            this.lblAttribSaison.TabIndex = 6;
            this.lblAttribSaison.Text = "Saison";
            // 
            // lblSaison
            // 
            this.lblSaison.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSaison.Location = new System.Drawing.Point(178, 122);
            this.lblSaison.Name = "lblSaison";
            this.lblSaison.Size = new System.Drawing.Size(160, 16);
            this.lblSaison.TabIndex = 7;
            this.lblSaison.Text = "(Saison)";
            // 
            // lblAttribFarbe
            // 
            this.lblAttribFarbe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribFarbe.Location = new System.Drawing.Point(344, 98);
            this.lblAttribFarbe.Name = "lblAttribFarbe";
            this.lblAttribFarbe.Size = new System.Drawing.Size(160, 16);
            this.lblAttribFarbe.TabIndex = 8;
            this.lblAttribFarbe.Text = "Farbe";
            // 
            // lblFarbe
            // 
            this.lblFarbe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFarbe.Location = new System.Drawing.Point(510, 98);
            this.lblFarbe.Name = "lblFarbe";
            this.lblFarbe.Size = new System.Drawing.Size(160, 16);
            this.lblFarbe.TabIndex = 8;
            this.lblFarbe.Text = "(Farbe)";
            // 
            // lblAttribMaterial
            // 
            this.lblAttribMaterial.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribMaterial.Location = new System.Drawing.Point(344, 122);
            this.lblAttribMaterial.Name = "lblAttribMaterial";
            this.lblAttribMaterial.Size = new System.Drawing.Size(160, 16);
            this.lblAttribMaterial.TabIndex = 8;
            this.lblAttribMaterial.Text = "Material";
            // 
            // lblMaterial
            // 
            this.lblMaterial.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMaterial.Location = new System.Drawing.Point(510, 122);
            this.lblMaterial.Name = "lblMaterial";
            this.lblMaterial.Size = new System.Drawing.Size(160, 16);
            this.lblMaterial.TabIndex = 8;
            this.lblMaterial.Text = "(Material)";
            // 
            // lblAttribWarengruppe
            // 
            this.lblAttribWarengruppe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribWarengruppe.Location = new System.Drawing.Point(344, 74);
            this.lblAttribWarengruppe.Name = "lblAttribWarengruppe";
            this.lblAttribWarengruppe.Size = new System.Drawing.Size(160, 16);
            this.lblAttribWarengruppe.TabIndex = 8;
            this.lblAttribWarengruppe.Text = "Warengruppe";
            // 
            // lblWarengruppe
            // 
            this.lblWarengruppe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWarengruppe.Location = new System.Drawing.Point(510, 74);
            this.lblWarengruppe.Name = "lblWarengruppe";
            this.lblWarengruppe.Size = new System.Drawing.Size(160, 16);
            this.lblWarengruppe.TabIndex = 8;
            this.lblWarengruppe.Text = "(Warengruppe)";
            // 
            // lblAttribGrundart
            // 
            this.lblAttribGrundart.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribGrundart.Location = new System.Drawing.Point(676, 98);
            this.lblAttribGrundart.Name = "lblAttribGrundart";
            this.lblAttribGrundart.Size = new System.Drawing.Size(160, 16);
            this.lblAttribGrundart.TabIndex = 8;
            this.lblAttribGrundart.Text = "Grundart";
            // 
            // lblAttribForm
            // 
            this.lblAttribForm.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribForm.Location = new System.Drawing.Point(676, 122);
            this.lblAttribForm.Name = "lblAttribForm";
            this.lblAttribForm.Size = new System.Drawing.Size(160, 16);
            this.lblAttribForm.TabIndex = 8;
            this.lblAttribForm.Text = "Form";
            // 
            // lblAttribZusatztext
            // 
            this.lblAttribZusatztext.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribZusatztext.Location = new System.Drawing.Point(676, 74);
            this.lblAttribZusatztext.Name = "lblAttribZusatztext";
            this.lblAttribZusatztext.Size = new System.Drawing.Size(160, 16);
            this.lblAttribZusatztext.TabIndex = 8;
            this.lblAttribZusatztext.Text = "Zusatztext";
            // 
            // lblGrundart
            // 
            this.lblGrundart.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGrundart.Location = new System.Drawing.Point(842, 98);
            this.lblGrundart.Name = "lblGrundart";
            this.lblGrundart.Size = new System.Drawing.Size(160, 16);
            this.lblGrundart.TabIndex = 8;
            this.lblGrundart.Text = "(Modellfamilie)";
            // 
            // lblForm
            // 
            this.lblForm.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblForm.Location = new System.Drawing.Point(842, 122);
            this.lblForm.Name = "lblForm";
            this.lblForm.Size = new System.Drawing.Size(160, 16);
            this.lblForm.TabIndex = 8;
            this.lblForm.Text = "(Form)";
            // 
            // lblZusatztext
            // 
            this.lblZusatztext.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblZusatztext.Location = new System.Drawing.Point(842, 74);
            this.lblZusatztext.Name = "lblZusatztext";
            this.lblZusatztext.Size = new System.Drawing.Size(160, 16);
            this.lblZusatztext.TabIndex = 8;
            this.lblZusatztext.Text = "(Zusatztext)";
            // 
            // lblAttribWeite
            // 
            this.lblAttribWeite.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAttribWeite.Location = new System.Drawing.Point(676, 146);
            this.lblAttribWeite.Name = "lblAttribWeite";
            this.lblAttribWeite.Size = new System.Drawing.Size(160, 16);
            this.lblAttribWeite.TabIndex = 8;
            this.lblAttribWeite.Text = "Weite";
            // 
            // lblWeite
            // 
            this.lblWeite.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWeite.Location = new System.Drawing.Point(842, 146);
            this.lblWeite.Name = "lblWeite";
            this.lblWeite.Size = new System.Drawing.Size(160, 16);
            this.lblWeite.TabIndex = 8;
            this.lblWeite.Text = "(Weite)";
            // 
            // ugOrderSheetArtikelAuswahl
            // 
            this.ugOrderSheetArtikelAuswahl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.ugOrderSheetArtikelAuswahl.DataSource = this.udsOrderSheetArtikelAuswahl;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.VisiblePosition = 14;
            ultraGridColumn1.Hidden = true;
            ultraGridColumn2.Header.VisiblePosition = 0;
            ultraGridColumn3.Header.VisiblePosition = 1;
            ultraGridColumn4.Header.VisiblePosition = 2;
            ultraGridColumn4.Hidden = true;
            ultraGridColumn5.Header.VisiblePosition = 3;
            ultraGridColumn6.Header.VisiblePosition = 4;
            ultraGridColumn6.Hidden = true;
            ultraGridColumn7.Header.VisiblePosition = 5;
            ultraGridColumn8.Header.VisiblePosition = 6;
            ultraGridColumn8.Hidden = true;
            ultraGridColumn9.Header.VisiblePosition = 7;
            ultraGridColumn10.Header.VisiblePosition = 8;
            ultraGridColumn10.Hidden = true;
            ultraGridColumn11.Header.VisiblePosition = 9;
            ultraGridColumn12.Header.VisiblePosition = 10;
            ultraGridColumn12.Hidden = true;
            ultraGridColumn13.Header.VisiblePosition = 11;
            ultraGridColumn14.Header.VisiblePosition = 12;
            ultraGridColumn15.Header.VisiblePosition = 13;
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
            ultraGridColumn15});
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance2.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance2.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance2.BorderColor = System.Drawing.SystemColors.Window;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.GroupByBox.Appearance = appearance2;
            appearance3.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.GroupByBox.BandLabelAppearance = appearance3;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance4.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance4.BackColor2 = System.Drawing.SystemColors.Control;
            appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance4.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.GroupByBox.PromptAppearance = appearance4;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.MaxColScrollRegions = 1;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.MaxRowScrollRegions = 1;
            appearance5.BackColor = System.Drawing.SystemColors.Window;
            appearance5.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.ActiveCellAppearance = appearance5;
            appearance6.BackColor = System.Drawing.SystemColors.Highlight;
            appearance6.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.ActiveRowAppearance = appearance6;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance7.BackColor = System.Drawing.SystemColors.Window;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.CardAreaAppearance = appearance7;
            appearance8.BorderColor = System.Drawing.Color.Silver;
            appearance8.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.CellAppearance = appearance8;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.CellPadding = 0;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance9.BackColor = System.Drawing.SystemColors.Control;
            appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance9.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance9.BorderColor = System.Drawing.SystemColors.Window;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.GroupByRowAppearance = appearance9;
            appearance10.TextHAlignAsString = "Left";
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.HeaderAppearance = appearance10;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance11.BackColor = System.Drawing.SystemColors.Window;
            appearance11.BorderColor = System.Drawing.Color.Silver;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.RowAppearance = appearance11;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
            appearance12.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.Override.TemplateAddRowAppearance = appearance12;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugOrderSheetArtikelAuswahl.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy;
            this.ugOrderSheetArtikelAuswahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ugOrderSheetArtikelAuswahl.Location = new System.Drawing.Point(8, 189);
            this.ugOrderSheetArtikelAuswahl.Name = "ugOrderSheetArtikelAuswahl";
            this.ugOrderSheetArtikelAuswahl.Size = new System.Drawing.Size(996, 375);
            this.ugOrderSheetArtikelAuswahl.TabIndex = 9;
            this.ugOrderSheetArtikelAuswahl.Text = "ultraGrid1";
            // 
            // udsOrderSheetArtikelAuswahl
            // 
            ultraDataColumn1.DefaultValue = "";
            ultraDataColumn2.DefaultValue = "";
            ultraDataColumn3.DefaultValue = "";
            ultraDataColumn4.DefaultValue = "";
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
            this.udsOrderSheetArtikelAuswahl.Band.Columns.AddRange(new object[] {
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
            ultraDataColumn15});
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            appearance13.TextHAlignAsString = "Center";
            appearance13.TextVAlignAsString = "Middle";
            this.btnAbbruch.Appearance = appearance13;
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(8, 570);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(200, 28);
            this.btnAbbruch.TabIndex = 10;
            this.btnAbbruch.Text = "Order überspringen|118, 5, 4";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // aI_Label1
            // 
            this.aI_Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label1.Location = new System.Drawing.Point(12, 10);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(989, 32);
            this.aI_Label1.TabIndex = 2;
            this.aI_Label1.Text = "Es gibt bereits ähnliche Artikel im HIS Artikelstamm. Bitte wählen Sie aus, ob f" +
    "ür diese Bestellung ein neuer Artikel angelegt oder ein bereits vorhandener Art" +
    "ikel benutzt werden soll. |118, 5, 9";
            // 
            // aI_Label2
            // 
            this.aI_Label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label2.Location = new System.Drawing.Point(12, 170);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new System.Drawing.Size(244, 16);
            this.aI_Label2.TabIndex = 6;
            this.aI_Label2.Text = "Passende HIS-Artikel:|118, 5, 6";
            // 
            // aI_Label3
            // 
            this.aI_Label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label3.Location = new System.Drawing.Point(12, 50);
            this.aI_Label3.Name = "aI_Label3";
            this.aI_Label3.Size = new System.Drawing.Size(244, 16);
            this.aI_Label3.TabIndex = 6;
            this.aI_Label3.Text = "Daten aus OrderSheet:|118, 5, 5";
            // 
            // aI_Label4
            // 
            this.aI_Label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label4.Location = new System.Drawing.Point(344, 50);
            this.aI_Label4.Name = "aI_Label4";
            this.aI_Label4.Size = new System.Drawing.Size(160, 16);
            this.aI_Label4.TabIndex = 8;
            this.aI_Label4.Text = "Datei|118, 5, 7";
            // 
            // lblDateiname
            // 
            this.lblDateiname.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDateiname.Location = new System.Drawing.Point(510, 50);
            this.lblDateiname.Name = "lblDateiname";
            this.lblDateiname.Size = new System.Drawing.Size(160, 16);
            this.lblDateiname.TabIndex = 8;
            this.lblDateiname.Text = "(Datei)";
            // 
            // aI_Label6
            // 
            this.aI_Label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label6.Location = new System.Drawing.Point(676, 50);
            this.aI_Label6.Name = "aI_Label6";
            this.aI_Label6.Size = new System.Drawing.Size(160, 16);
            this.aI_Label6.TabIndex = 8;
            this.aI_Label6.Text = "Seite|118, 5, 8";
            // 
            // lblDataSheetName
            // 
            this.lblDataSheetName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDataSheetName.Location = new System.Drawing.Point(842, 50);
            this.lblDataSheetName.Name = "lblDataSheetName";
            this.lblDataSheetName.Size = new System.Drawing.Size(160, 16);
            this.lblDataSheetName.TabIndex = 8;
            this.lblDataSheetName.Text = "(Seite)";
            // 
            // btnHIS
            // 
            this.btnHIS.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnHIS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHIS.Location = new System.Drawing.Point(281, 570);
            this.btnHIS.Name = "btnHIS";
            this.btnHIS.Size = new System.Drawing.Size(200, 28);
            this.btnHIS.TabIndex = 1;
            this.btnHIS.Text = "Artikel im HIS aufrufen|118, 5, 10";
            this.btnHIS.Click += new System.EventHandler(this.btnHIS_Click);
            // 
            // frmOrderSheetArtikelauswahl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 605);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.ugOrderSheetArtikelAuswahl);
            this.Controls.Add(this.lblZusatztext);
            this.Controls.Add(this.lblDataSheetName);
            this.Controls.Add(this.lblDateiname);
            this.Controls.Add(this.lblWarengruppe);
            this.Controls.Add(this.lblWeite);
            this.Controls.Add(this.lblForm);
            this.Controls.Add(this.lblMaterial);
            this.Controls.Add(this.lblGrundart);
            this.Controls.Add(this.lblFarbe);
            this.Controls.Add(this.lblAttribWeite);
            this.Controls.Add(this.lblAttribZusatztext);
            this.Controls.Add(this.aI_Label6);
            this.Controls.Add(this.lblAttribForm);
            this.Controls.Add(this.aI_Label4);
            this.Controls.Add(this.lblAttribWarengruppe);
            this.Controls.Add(this.lblAttribGrundart);
            this.Controls.Add(this.lblAttribMaterial);
            this.Controls.Add(this.lblAttribFarbe);
            this.Controls.Add(this.lblSaison);
            this.Controls.Add(this.aI_Label3);
            this.Controls.Add(this.aI_Label2);
            this.Controls.Add(this.lblAttribSaison);
            this.Controls.Add(this.lblHersteller);
            this.Controls.Add(this.lblAttribHersteller);
            this.Controls.Add(this.lblFabrikartikelnummer);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.lblAttribFabrikartikelnummer);
            this.Controls.Add(this.btnHIS);
            this.Controls.Add(this.btnArtikelNeu);
            this.Controls.Add(this.btnArtikelAuswaehlen);
            this.Name = "frmOrderSheetArtikelauswahl";
            this.Text = "Artikel-Auswahl|118, 5, 1";
            this.Load += new System.EventHandler(this.frmOrderSheetArtikelauswahl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ugOrderSheetArtikelAuswahl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.udsOrderSheetArtikelAuswahl)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private HISForm.AI_Button btnArtikelAuswaehlen;
        private HISForm.AI_Button btnArtikelNeu;
        private HISForm.AI_Label lblAttribFabrikartikelnummer;
        private HISForm.AI_Label lblFabrikartikelnummer;
        private HISForm.AI_Label lblAttribHersteller;
        private HISForm.AI_Label lblHersteller;
        private HISForm.AI_Label lblAttribSaison;
        private HISForm.AI_Label lblSaison;
        private HISForm.AI_Label lblAttribFarbe;
        private HISForm.AI_Label lblFarbe;
        private HISForm.AI_Label lblAttribMaterial;
        private HISForm.AI_Label lblMaterial;
        private HISForm.AI_Label lblAttribWarengruppe;
        private HISForm.AI_Label lblWarengruppe;
        private HISForm.AI_Label lblAttribGrundart;
        private HISForm.AI_Label lblAttribForm;
        private HISForm.AI_Label lblAttribZusatztext;
        private HISForm.AI_Label lblGrundart;
        private HISForm.AI_Label lblForm;
        private HISForm.AI_Label lblZusatztext;
        private HISForm.AI_Label lblAttribWeite;
        private HISForm.AI_Label lblWeite;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugOrderSheetArtikelAuswahl;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsOrderSheetArtikelAuswahl;
        private HISForm.AI_Button btnAbbruch;
        private HISForm.AI_Label aI_Label1;
        private HISForm.AI_Label aI_Label2;
        private HISForm.AI_Label aI_Label3;
        private HISForm.AI_Label aI_Label4;
        private HISForm.AI_Label lblDateiname;
        private HISForm.AI_Label aI_Label6;
        private HISForm.AI_Label lblDataSheetName;
        private HISForm.AI_Button btnHIS;
    }
}
