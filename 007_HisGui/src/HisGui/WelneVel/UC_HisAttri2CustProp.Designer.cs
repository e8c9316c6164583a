namespace HisGui.WelneVel
{
    partial class UC_HisAttri2CustProp
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("NrHis");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikel");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikelShop");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikelShopAktiv");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NrHis");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Name");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikel");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikelShop");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikelShopAktiv");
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
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            this.btnSpeichern = new HISForm.AI_Button();
            this.btnAnzahlArtikel = new HISForm.AI_Button();
            this.udsHisAttri2CustProp = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.ugHisAttri2CustProp = new Infragistics.Win.UltraWinGrid.UltraGrid();
            ((System.ComponentModel.ISupportInitialize)(this.udsHisAttri2CustProp)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugHisAttri2CustProp)).BeginInit();
            this.SuspendLayout();
            // 
            // btnSpeichern
            // 
            this.btnSpeichern.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSpeichern.Enabled = false;
            this.btnSpeichern.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSpeichern.Location = new System.Drawing.Point(562, 568);
            this.btnSpeichern.Name = "btnSpeichern";
            this.btnSpeichern.Size = new System.Drawing.Size(142, 23);
            this.btnSpeichern.TabIndex = 39;
            this.btnSpeichern.Text = "Änderungen speichern";
            this.btnSpeichern.Visible = false;
            this.btnSpeichern.Click += new System.EventHandler(this.btnSpeichern_Click);
            // 
            // btnAnzahlArtikel
            // 
            this.btnAnzahlArtikel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAnzahlArtikel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAnzahlArtikel.Location = new System.Drawing.Point(552, 3);
            this.btnAnzahlArtikel.Name = "btnAnzahlArtikel";
            this.btnAnzahlArtikel.Size = new System.Drawing.Size(152, 23);
            this.btnAnzahlArtikel.TabIndex = 38;
            this.btnAnzahlArtikel.Text = "Anzahl Artikel anzeigen";
            this.btnAnzahlArtikel.Click += new System.EventHandler(this.btnAnzahlArtikel_Click);
            // 
            // udsHisAttri2CustProp
            // 
            ultraDataColumn1.DefaultValue = "";
            ultraDataColumn2.DefaultValue = "";
            ultraDataColumn3.DefaultValue = "";
            ultraDataColumn4.DataType = typeof(int);
            ultraDataColumn4.DefaultValue = 0;
            ultraDataColumn5.DataType = typeof(int);
            ultraDataColumn5.DefaultValue = 0;
            ultraDataColumn6.DataType = typeof(int);
            ultraDataColumn6.DefaultValue = 0;
            this.udsHisAttri2CustProp.Band.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4,
            ultraDataColumn5,
            ultraDataColumn6});
            // 
            // ugHisAttri2CustProp
            // 
            this.ugHisAttri2CustProp.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ugHisAttri2CustProp.DataMember = "Band 0";
            this.ugHisAttri2CustProp.DataSource = this.udsHisAttri2CustProp;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugHisAttri2CustProp.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.Fixed = true;
            ultraGridColumn1.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn2.Header.VisiblePosition = 2;
            ultraGridColumn2.Hidden = true;
            ultraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            ultraGridColumn3.Header.Fixed = true;
            ultraGridColumn3.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button;
            ultraGridColumn3.Header.VisiblePosition = 1;
            ultraGridColumn4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly;
            appearance2.TextHAlignAsString = "Center";
            ultraGridColumn4.CellAppearance = appearance2;
            ultraGridColumn4.Format = "######";
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn4.Hidden = true;
            ultraGridColumn5.Format = "######";
            ultraGridColumn5.Header.VisiblePosition = 4;
            ultraGridColumn5.Hidden = true;
            ultraGridColumn6.Format = "######";
            ultraGridColumn6.Header.VisiblePosition = 5;
            ultraGridColumn6.Hidden = true;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6});
            this.ugHisAttri2CustProp.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugHisAttri2CustProp.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisAttri2CustProp.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance3.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance3.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance3.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2CustProp.DisplayLayout.GroupByBox.Appearance = appearance3;
            appearance4.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisAttri2CustProp.DisplayLayout.GroupByBox.BandLabelAppearance = appearance4;
            this.ugHisAttri2CustProp.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisAttri2CustProp.DisplayLayout.GroupByBox.Hidden = true;
            appearance5.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance5.BackColor2 = System.Drawing.SystemColors.Control;
            appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Elliptical;
            appearance5.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisAttri2CustProp.DisplayLayout.GroupByBox.PromptAppearance = appearance5;
            this.ugHisAttri2CustProp.DisplayLayout.MaxColScrollRegions = 1;
            this.ugHisAttri2CustProp.DisplayLayout.MaxRowScrollRegions = 1;
            appearance6.BackColor = System.Drawing.SystemColors.Window;
            appearance6.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugHisAttri2CustProp.DisplayLayout.Override.ActiveCellAppearance = appearance6;
            appearance7.BackColor = System.Drawing.SystemColors.Highlight;
            appearance7.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugHisAttri2CustProp.DisplayLayout.Override.ActiveRowAppearance = appearance7;
            this.ugHisAttri2CustProp.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugHisAttri2CustProp.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True;
            this.ugHisAttri2CustProp.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugHisAttri2CustProp.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance8.BackColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2CustProp.DisplayLayout.Override.CardAreaAppearance = appearance8;
            appearance9.BorderColor = System.Drawing.Color.Silver;
            appearance9.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugHisAttri2CustProp.DisplayLayout.Override.CellAppearance = appearance9;
            this.ugHisAttri2CustProp.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this.ugHisAttri2CustProp.DisplayLayout.Override.CellPadding = 0;
            appearance10.BackColor = System.Drawing.SystemColors.Control;
            appearance10.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance10.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Elliptical;
            appearance10.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2CustProp.DisplayLayout.Override.GroupByRowAppearance = appearance10;
            appearance11.TextHAlignAsString = "Left";
            this.ugHisAttri2CustProp.DisplayLayout.Override.HeaderAppearance = appearance11;
            this.ugHisAttri2CustProp.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugHisAttri2CustProp.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance12.BackColor = System.Drawing.SystemColors.Window;
            appearance12.BorderColor = System.Drawing.Color.Silver;
            this.ugHisAttri2CustProp.DisplayLayout.Override.RowAppearance = appearance12;
            this.ugHisAttri2CustProp.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            appearance13.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugHisAttri2CustProp.DisplayLayout.Override.TemplateAddRowAppearance = appearance13;
            this.ugHisAttri2CustProp.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugHisAttri2CustProp.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugHisAttri2CustProp.DisplayLayout.UseFixedHeaders = true;
            this.ugHisAttri2CustProp.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ugHisAttri2CustProp.Location = new System.Drawing.Point(8, 32);
            this.ugHisAttri2CustProp.Name = "ugHisAttri2CustProp";
            this.ugHisAttri2CustProp.Size = new System.Drawing.Size(696, 527);
            this.ugHisAttri2CustProp.TabIndex = 34;
            this.ugHisAttri2CustProp.Text = "ultraGrid1";
            this.ugHisAttri2CustProp.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugHisAttri2CustProp_InitializeLayout);
            this.ugHisAttri2CustProp.ClickCellButton += new Infragistics.Win.UltraWinGrid.CellEventHandler(this.ugHisAttri2CustProp_ClickCellButton);
            this.ugHisAttri2CustProp.DoubleClickCell += new Infragistics.Win.UltraWinGrid.DoubleClickCellEventHandler(this.ugHisAttri2CustProp_DoubleClickCell);
            // 
            // UC_HisAttri2CustProp
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.btnSpeichern);
            this.Controls.Add(this.btnAnzahlArtikel);
            this.Controls.Add(this.ugHisAttri2CustProp);
            this.Name = "UC_HisAttri2CustProp";
            this.Size = new System.Drawing.Size(720, 600);
            this.Load += new System.EventHandler(this.UC_HisAttri2CustProp_Load);
            ((System.ComponentModel.ISupportInitialize)(this.udsHisAttri2CustProp)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugHisAttri2CustProp)).EndInit();
            this.ResumeLayout(false);
        }

        private HISForm.AI_Button btnSpeichern;
        private HISForm.AI_Button btnAnzahlArtikel;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsHisAttri2CustProp;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugHisAttri2CustProp;
    }
}
