namespace HisGui.WelneVel {
    partial class UC_CustProps_DefColls {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing) {
            if(disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_ID = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ID");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_NAME = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("NAME");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_PLURAL = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PLURAL");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_DATATYPE = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("DATATYPE");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_LAENGE = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LAENGE");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_SHOWVAL2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SHOWVAL2");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn it_sclr_stamm_TRANSLATE = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("TRANSLATE");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand uG_logon_tmp_sprachen_Display_Layout_Band0 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NAME");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PLURAL");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("DATATYPE");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LAENGE");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SHOWVAL2");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("TRANSLATE");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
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
            this.udsDefColls = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.ugDefColls = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbNeu = new System.Windows.Forms.ToolStripButton();
            this.tsbBearbeiten = new System.Windows.Forms.ToolStripButton();
            this.tsbLoeschen = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbStandardSet = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.udsDefColls)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugDefColls)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // udsDefColls
            // 
            it_sclr_stamm_ID.DefaultValue = "";
            it_sclr_stamm_NAME.DefaultValue = "";
            it_sclr_stamm_PLURAL.DefaultValue = "";
            it_sclr_stamm_DATATYPE.DefaultValue = "";
            it_sclr_stamm_LAENGE.DataType = typeof(ushort);
            it_sclr_stamm_LAENGE.DefaultValue = ((ushort)(0));
            it_sclr_stamm_SHOWVAL2.DataType = typeof(bool);
            it_sclr_stamm_SHOWVAL2.DefaultValue = false;
            it_sclr_stamm_TRANSLATE.DataType = typeof(bool);
            it_sclr_stamm_TRANSLATE.DefaultValue = false;
            this.udsDefColls.Band.Columns.AddRange(new object[] {
            it_sclr_stamm_ID,
            it_sclr_stamm_NAME,
            it_sclr_stamm_PLURAL,
            it_sclr_stamm_DATATYPE,
            it_sclr_stamm_LAENGE,
            it_sclr_stamm_SHOWVAL2,
            it_sclr_stamm_TRANSLATE});
            // 
            // ugDefColls
            // 
            this.ugDefColls.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ugDefColls.DataSource = this.udsDefColls;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugDefColls.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn2.Header.VisiblePosition = 1;
            ultraGridColumn3.Header.VisiblePosition = 2;
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn9.Header.VisiblePosition = 4;
            ultraGridColumn10.Header.VisiblePosition = 5;
            ultraGridColumn15.Header.VisiblePosition = 6;
            ultraGridColumn15.Hidden = true;
            uG_logon_tmp_sprachen_Display_Layout_Band0.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn15});
            this.ugDefColls.DisplayLayout.BandsSerializer.Add(uG_logon_tmp_sprachen_Display_Layout_Band0);
            this.ugDefColls.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugDefColls.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance4.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.ForwardDiagonal;
            appearance4.BorderColor = System.Drawing.SystemColors.Window;
            this.ugDefColls.DisplayLayout.GroupByBox.Appearance = appearance4;
            appearance6.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugDefColls.DisplayLayout.GroupByBox.BandLabelAppearance = appearance6;
            this.ugDefColls.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugDefColls.DisplayLayout.GroupByBox.Hidden = true;
            appearance7.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance7.BackColor2 = System.Drawing.SystemColors.Control;
            appearance7.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance7.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugDefColls.DisplayLayout.GroupByBox.PromptAppearance = appearance7;
            this.ugDefColls.DisplayLayout.MaxColScrollRegions = 1;
            this.ugDefColls.DisplayLayout.MaxRowScrollRegions = 1;
            appearance8.BackColor = System.Drawing.SystemColors.Window;
            appearance8.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugDefColls.DisplayLayout.Override.ActiveCellAppearance = appearance8;
            appearance9.BackColor = System.Drawing.SystemColors.Highlight;
            appearance9.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugDefColls.DisplayLayout.Override.ActiveRowAppearance = appearance9;
            this.ugDefColls.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
            this.ugDefColls.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugDefColls.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugDefColls.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugDefColls.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance10.BackColor = System.Drawing.SystemColors.Window;
            this.ugDefColls.DisplayLayout.Override.CardAreaAppearance = appearance10;
            appearance11.BorderColor = System.Drawing.Color.Silver;
            appearance11.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugDefColls.DisplayLayout.Override.CellAppearance = appearance11;
            this.ugDefColls.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugDefColls.DisplayLayout.Override.CellPadding = 0;
            this.ugDefColls.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance12.BackColor = System.Drawing.SystemColors.Control;
            appearance12.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance12.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance12.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance12.BorderColor = System.Drawing.SystemColors.Window;
            this.ugDefColls.DisplayLayout.Override.GroupByRowAppearance = appearance12;
            appearance13.TextHAlignAsString = "Left";
            this.ugDefColls.DisplayLayout.Override.HeaderAppearance = appearance13;
            this.ugDefColls.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugDefColls.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance14.BackColor = System.Drawing.SystemColors.Window;
            appearance14.BorderColor = System.Drawing.Color.Silver;
            this.ugDefColls.DisplayLayout.Override.RowAppearance = appearance14;
            this.ugDefColls.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this.ugDefColls.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugDefColls.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugDefColls.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
            appearance15.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugDefColls.DisplayLayout.Override.TemplateAddRowAppearance = appearance15;
            this.ugDefColls.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugDefColls.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugDefColls.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugDefColls.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugDefColls.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ugDefColls.Location = new System.Drawing.Point(8, 58);
            this.ugDefColls.Name = "ugDefColls";
            this.ugDefColls.Size = new System.Drawing.Size(704, 507);
            this.ugDefColls.TabIndex = 1;
            this.ugDefColls.Text = "ultraGrid1";
            this.ugDefColls.DoubleClickCell += new Infragistics.Win.UltraWinGrid.DoubleClickCellEventHandler(this.ugDefColls_DoubleClickCell);
            // 
            // toolStrip1
            // 
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbNeu,
            this.tsbBearbeiten,
            this.tsbLoeschen,
            this.toolStripSeparator1,
            this.tsbStandardSet});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(720, 39);
            this.toolStrip1.TabIndex = 2;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsbNeu
            // 
            this.tsbNeu.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tsbNeu.Image = global::HisGui.Properties.Resources._077_AddFile_48x48_72;
            this.tsbNeu.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbNeu.Name = "tsbNeu";
            this.tsbNeu.Size = new System.Drawing.Size(119, 36);
            this.tsbNeu.Text = "Neu|2, 66, 33";
            this.tsbNeu.Click += new System.EventHandler(this.tsbNeu_Click);
            // 
            // tsbBearbeiten
            // 
            this.tsbBearbeiten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tsbBearbeiten.Image = global::HisGui.Properties.Resources._126_Edit_48x48_72;
            this.tsbBearbeiten.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbBearbeiten.Name = "tsbBearbeiten";
            this.tsbBearbeiten.Size = new System.Drawing.Size(160, 36);
            this.tsbBearbeiten.Text = "Bearbeiten|2, 66, 34";
            this.tsbBearbeiten.Click += new System.EventHandler(this.tsbBearbeiten_Click);
            // 
            // tsbLoeschen
            // 
            this.tsbLoeschen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tsbLoeschen.Image = global::HisGui.Properties.Resources.delete;
            this.tsbLoeschen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbLoeschen.Name = "tsbLoeschen";
            this.tsbLoeschen.Size = new System.Drawing.Size(145, 36);
            this.tsbLoeschen.Text = "Löschen|2, 66, 35";
            this.tsbLoeschen.Click += new System.EventHandler(this.tsbLoeschen_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 39);
            // 
            // tsbStandardSet
            // 
            this.tsbStandardSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbStandardSet.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tsbStandardSet.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbStandardSet.Name = "tsbStandardSet";
            this.tsbStandardSet.Size = new System.Drawing.Size(157, 36);
            this.tsbStandardSet.Text = "Standard-Set hinzufügen";
            // 
            // UC_CustProps_DefColls
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.ugDefColls);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "UC_CustProps_DefColls";
            this.Size = new System.Drawing.Size(720, 600);
            this.Load += new System.EventHandler(this.UC_CustProps_DefColls_Load);
            ((System.ComponentModel.ISupportInitialize)(this.udsDefColls)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugDefColls)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsDefColls;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugDefColls;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbNeu;
        private System.Windows.Forms.ToolStripButton tsbBearbeiten;
        private System.Windows.Forms.ToolStripButton tsbLoeschen;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton tsbStandardSet;
    }
}
