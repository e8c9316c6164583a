namespace HisGui.BackOffice
{
    partial class frmBackOfficeSettings_Edit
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
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabVerkaeufe = new System.Windows.Forms.TabPage();
            this.chkVK_FehlerhafteReklamationenBuchen = new HISForm.AI_CheckBox();
            this.aI_Label14 = new HISForm.AI_Label();
            this.nudVK_RedGrundGratisartikel = new System.Windows.Forms.NumericUpDown();
            this.nudVK_FehlerBuchen = new System.Windows.Forms.NumericUpDown();
            this.chkVK_VerkaufZuRuecknahmeSuchen = new HISForm.AI_CheckBox();
            this.chkVK_FehlerhafteRuecknahmenBuchen = new HISForm.AI_CheckBox();
            this.txtVK_IArtNrFuerArtikelUnbekannt = new System.Windows.Forms.TextBox();
            this.lblVK_RedGrundGratisartikel = new HISForm.AI_Label();
            this.lblVK_IArtNrFuerArtikelUnbekannt = new HISForm.AI_Label();
            this.label1 = new HISForm.AI_Label();
            this.chkVK_MonatsabschlussBeachten = new HISForm.AI_CheckBox();
            this.chkVK_FalscheGroesseAufKleinsteBuchen = new HISForm.AI_CheckBox();
            this.chkVK_BestandskorrekturBeiFehlbestand = new HISForm.AI_CheckBox();
            this.chkVK_WVBeiUmsatzAlternativFil = new HISForm.AI_CheckBox();
            this.chkVK_FehlerhafteVerkaeufeBuchen = new HISForm.AI_CheckBox();
            this.chkVK_PraemieVonKasse = new HISForm.AI_CheckBox();
            this.tabWareneingang = new System.Windows.Forms.TabPage();
            this.cbWE_ModusUeberlieferung = new System.Windows.Forms.ComboBox();
            this.AI_Label27 = new HISForm.AI_Label();
            this.chkWE_NurSaisonAendern = new HISForm.AI_CheckBox();
            this.chkWE_DispopreisArtikelUebernehmen = new HISForm.AI_CheckBox();
            this.chkWE_MitDispo = new HISForm.AI_CheckBox();
            this.aI_Label11 = new HISForm.AI_Label();
            this.aI_Label12 = new HISForm.AI_Label();
            this.aI_Label10 = new HISForm.AI_Label();
            this.nudWE_TageUeberschreitungLT = new System.Windows.Forms.NumericUpDown();
            this.aI_Label7 = new HISForm.AI_Label();
            this.nudWE_TageBuchen = new System.Windows.Forms.NumericUpDown();
            this.aI_Label6 = new HISForm.AI_Label();
            this.nudWE_FehlerBuchen = new System.Windows.Forms.NumericUpDown();
            this.aI_Label1 = new HISForm.AI_Label();
            this.chkWE_MonatsabschlussBeachten = new HISForm.AI_CheckBox();
            this.tabWarenverschiebung = new System.Windows.Forms.TabPage();
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnMandantenSettingsOK = new HISForm.AI_Button();
            this.nudWV_AutoErlAnfMitAusgangTage = new System.Windows.Forms.NumericUpDown();
            this.nudWV_AutoErlAnfOhneAusgangTage = new System.Windows.Forms.NumericUpDown();
            this.cbWV_AutoErlAnfMitAusgangDatum = new System.Windows.Forms.ComboBox();
            this.aI_Label4 = new HISForm.AI_Label();
            this.aI_Label5 = new HISForm.AI_Label();
            this.aI_Label3 = new HISForm.AI_Label();
            this.cbMandant = new System.Windows.Forms.ComboBox();
            this.nudWV_TageBuchen = new System.Windows.Forms.NumericUpDown();
            this.nudWV_FehlerBuchen = new System.Windows.Forms.NumericUpDown();
            this.aI_Label13 = new HISForm.AI_Label();
            this.aI_Label9 = new HISForm.AI_Label();
            this.aI_Label8 = new HISForm.AI_Label();
            this.aI_Label2 = new HISForm.AI_Label();
            this.chkWV_MonatsabschlussBeachten = new HISForm.AI_CheckBox();
            this.Label34 = new HISForm.AI_Label();
            this.radWV_BestandAusAlternativFilialen_2 = new HISForm.AI_RadioButton();
            this.radWV_BestandAusAlternativFilialen_1 = new HISForm.AI_RadioButton();
            this.radWV_BestandAusAlternativFilialen_0 = new HISForm.AI_RadioButton();
            this.chkWV_UmlagerungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.Label35 = new HISForm.AI_Label();
            this.tabAllgemein = new System.Windows.Forms.TabPage();
            this.nudAllgemein_MonatGeschaeftsjahresbeginn = new System.Windows.Forms.NumericUpDown();
            this.label2 = new HISForm.AI_Label();
            this.chkAllgemein_GeschaeftsjahrPlusEins = new HISForm.AI_CheckBox();
            this.btnAbbruch = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.tabControl1.SuspendLayout();
            this.tabVerkaeufe.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudVK_RedGrundGratisartikel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudVK_FehlerBuchen)).BeginInit();
            this.tabWareneingang.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_TageUeberschreitungLT)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_TageBuchen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_FehlerBuchen)).BeginInit();
            this.tabWarenverschiebung.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_AutoErlAnfMitAusgangTage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_AutoErlAnfOhneAusgangTage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_TageBuchen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_FehlerBuchen)).BeginInit();
            this.tabAllgemein.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudAllgemein_MonatGeschaeftsjahresbeginn)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabVerkaeufe);
            this.tabControl1.Controls.Add(this.tabWareneingang);
            this.tabControl1.Controls.Add(this.tabWarenverschiebung);
            this.tabControl1.Controls.Add(this.tabAllgemein);
            this.tabControl1.Location = new System.Drawing.Point(12, 12);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(541, 405);
            this.tabControl1.TabIndex = 0;
            // 
            // tabVerkaeufe
            // 
            this.tabVerkaeufe.Controls.Add(this.chkVK_FehlerhafteReklamationenBuchen);
            this.tabVerkaeufe.Controls.Add(this.aI_Label14);
            this.tabVerkaeufe.Controls.Add(this.nudVK_RedGrundGratisartikel);
            this.tabVerkaeufe.Controls.Add(this.nudVK_FehlerBuchen);
            this.tabVerkaeufe.Controls.Add(this.chkVK_VerkaufZuRuecknahmeSuchen);
            this.tabVerkaeufe.Controls.Add(this.chkVK_FehlerhafteRuecknahmenBuchen);
            this.tabVerkaeufe.Controls.Add(this.txtVK_IArtNrFuerArtikelUnbekannt);
            this.tabVerkaeufe.Controls.Add(this.lblVK_RedGrundGratisartikel);
            this.tabVerkaeufe.Controls.Add(this.lblVK_IArtNrFuerArtikelUnbekannt);
            this.tabVerkaeufe.Controls.Add(this.label1);
            this.tabVerkaeufe.Controls.Add(this.chkVK_MonatsabschlussBeachten);
            this.tabVerkaeufe.Controls.Add(this.chkVK_FalscheGroesseAufKleinsteBuchen);
            this.tabVerkaeufe.Controls.Add(this.chkVK_BestandskorrekturBeiFehlbestand);
            this.tabVerkaeufe.Controls.Add(this.chkVK_WVBeiUmsatzAlternativFil);
            this.tabVerkaeufe.Controls.Add(this.chkVK_FehlerhafteVerkaeufeBuchen);
            this.tabVerkaeufe.Controls.Add(this.chkVK_PraemieVonKasse);
            this.tabVerkaeufe.Location = new System.Drawing.Point(4, 22);
            this.tabVerkaeufe.Name = "tabVerkaeufe";
            this.tabVerkaeufe.Padding = new System.Windows.Forms.Padding(3);
            this.tabVerkaeufe.Size = new System.Drawing.Size(533, 379);
            this.tabVerkaeufe.TabIndex = 0;
            this.tabVerkaeufe.Text = "Verkäufe / Rücknahmen|117, 3, 1";
            this.tabVerkaeufe.UseVisualStyleBackColor = true;
            // 
            // chkVK_FehlerhafteReklamationenBuchen
            // 
            this.chkVK_FehlerhafteReklamationenBuchen.Location = new System.Drawing.Point(36, 88);
            this.chkVK_FehlerhafteReklamationenBuchen.Name = "chkVK_FehlerhafteReklamationenBuchen";
            this.chkVK_FehlerhafteReklamationenBuchen.Size = new System.Drawing.Size(495, 20);
            this.chkVK_FehlerhafteReklamationenBuchen.TabIndex = 94;
            this.chkVK_FehlerhafteReklamationenBuchen.Text = "Reklamationen trotz fehlendem Verkauf verbuchen|117, 3, 32";
            // 
            // aI_Label14
            // 
            this.aI_Label14.Location = new System.Drawing.Point(373, 256);
            this.aI_Label14.Name = "aI_Label14";
            this.aI_Label14.Size = new System.Drawing.Size(164, 20);
            this.aI_Label14.TabIndex = 93;
            this.aI_Label14.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nudVK_RedGrundGratisartikel
            // 
            this.nudVK_RedGrundGratisartikel.Location = new System.Drawing.Point(295, 280);
            this.nudVK_RedGrundGratisartikel.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudVK_RedGrundGratisartikel.Name = "nudVK_RedGrundGratisartikel";
            this.nudVK_RedGrundGratisartikel.Size = new System.Drawing.Size(72, 20);
            this.nudVK_RedGrundGratisartikel.TabIndex = 88;
            this.nudVK_RedGrundGratisartikel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudVK_RedGrundGratisartikel.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // nudVK_FehlerBuchen
            // 
            this.nudVK_FehlerBuchen.Location = new System.Drawing.Point(295, 256);
            this.nudVK_FehlerBuchen.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudVK_FehlerBuchen.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudVK_FehlerBuchen.Name = "nudVK_FehlerBuchen";
            this.nudVK_FehlerBuchen.Size = new System.Drawing.Size(72, 20);
            this.nudVK_FehlerBuchen.TabIndex = 88;
            this.nudVK_FehlerBuchen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudVK_FehlerBuchen.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // chkVK_VerkaufZuRuecknahmeSuchen
            // 
            this.chkVK_VerkaufZuRuecknahmeSuchen.Location = new System.Drawing.Point(16, 40);
            this.chkVK_VerkaufZuRuecknahmeSuchen.Name = "chkVK_VerkaufZuRuecknahmeSuchen";
            this.chkVK_VerkaufZuRuecknahmeSuchen.Size = new System.Drawing.Size(510, 20);
            this.chkVK_VerkaufZuRuecknahmeSuchen.TabIndex = 87;
            this.chkVK_VerkaufZuRuecknahmeSuchen.Text = "Verkauf zu Rücknahme suchen|117, 3, 6";
            // 
            // chkVK_FehlerhafteRuecknahmenBuchen
            // 
            this.chkVK_FehlerhafteRuecknahmenBuchen.Location = new System.Drawing.Point(36, 64);
            this.chkVK_FehlerhafteRuecknahmenBuchen.Name = "chkVK_FehlerhafteRuecknahmenBuchen";
            this.chkVK_FehlerhafteRuecknahmenBuchen.Size = new System.Drawing.Size(495, 20);
            this.chkVK_FehlerhafteRuecknahmenBuchen.TabIndex = 87;
            this.chkVK_FehlerhafteRuecknahmenBuchen.Text = "Rücknahmen trotz fehlendem Verkauf verbuchen|117, 3, 5";
            // 
            // txtVK_IArtNrFuerArtikelUnbekannt
            // 
            this.txtVK_IArtNrFuerArtikelUnbekannt.Location = new System.Drawing.Point(388, 208);
            this.txtVK_IArtNrFuerArtikelUnbekannt.MaxLength = 6;
            this.txtVK_IArtNrFuerArtikelUnbekannt.Name = "txtVK_IArtNrFuerArtikelUnbekannt";
            this.txtVK_IArtNrFuerArtikelUnbekannt.Size = new System.Drawing.Size(72, 20);
            this.txtVK_IArtNrFuerArtikelUnbekannt.TabIndex = 86;
            // 
            // lblVK_RedGrundGratisartikel
            // 
            this.lblVK_RedGrundGratisartikel.Location = new System.Drawing.Point(16, 280);
            this.lblVK_RedGrundGratisartikel.Name = "lblVK_RedGrundGratisartikel";
            this.lblVK_RedGrundGratisartikel.Size = new System.Drawing.Size(276, 20);
            this.lblVK_RedGrundGratisartikel.TabIndex = 85;
            this.lblVK_RedGrundGratisartikel.Text = "Reduziergrund für Gratisartikel|117, 3, 23";
            this.lblVK_RedGrundGratisartikel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblVK_IArtNrFuerArtikelUnbekannt
            // 
            this.lblVK_IArtNrFuerArtikelUnbekannt.Location = new System.Drawing.Point(16, 208);
            this.lblVK_IArtNrFuerArtikelUnbekannt.Name = "lblVK_IArtNrFuerArtikelUnbekannt";
            this.lblVK_IArtNrFuerArtikelUnbekannt.Size = new System.Drawing.Size(369, 20);
            this.lblVK_IArtNrFuerArtikelUnbekannt.TabIndex = 85;
            this.lblVK_IArtNrFuerArtikelUnbekannt.Text = "Verkäufe zu unbekannten Artikeln auf folgende IdentNr buchen|117, 3, 17";
            this.lblVK_IArtNrFuerArtikelUnbekannt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 256);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(276, 20);
            this.label1.TabIndex = 85;
            this.label1.Text = "Max Anzahl Buchungsversuche|117, 3, 12";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkVK_MonatsabschlussBeachten
            // 
            this.chkVK_MonatsabschlussBeachten.Location = new System.Drawing.Point(16, 232);
            this.chkVK_MonatsabschlussBeachten.Name = "chkVK_MonatsabschlussBeachten";
            this.chkVK_MonatsabschlussBeachten.Size = new System.Drawing.Size(510, 20);
            this.chkVK_MonatsabschlussBeachten.TabIndex = 82;
            this.chkVK_MonatsabschlussBeachten.Text = "Monatsabschluss beachten|117, 3, 13";
            // 
            // chkVK_FalscheGroesseAufKleinsteBuchen
            // 
            this.chkVK_FalscheGroesseAufKleinsteBuchen.Location = new System.Drawing.Point(16, 184);
            this.chkVK_FalscheGroesseAufKleinsteBuchen.Name = "chkVK_FalscheGroesseAufKleinsteBuchen";
            this.chkVK_FalscheGroesseAufKleinsteBuchen.Size = new System.Drawing.Size(510, 20);
            this.chkVK_FalscheGroesseAufKleinsteBuchen.TabIndex = 80;
            this.chkVK_FalscheGroesseAufKleinsteBuchen.Text = "Bei falscher Größenangabe Verkauf auf kleinste Größe buchen||117, 3, 14";
            // 
            // chkVK_BestandskorrekturBeiFehlbestand
            // 
            this.chkVK_BestandskorrekturBeiFehlbestand.Location = new System.Drawing.Point(16, 160);
            this.chkVK_BestandskorrekturBeiFehlbestand.Name = "chkVK_BestandskorrekturBeiFehlbestand";
            this.chkVK_BestandskorrekturBeiFehlbestand.Size = new System.Drawing.Size(510, 20);
            this.chkVK_BestandskorrekturBeiFehlbestand.TabIndex = 80;
            this.chkVK_BestandskorrekturBeiFehlbestand.Text = "Bei Fehlbestand Verkauf in anderer Größe mit Bestand buchen|117, 3, 9";
            // 
            // chkVK_WVBeiUmsatzAlternativFil
            // 
            this.chkVK_WVBeiUmsatzAlternativFil.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkVK_WVBeiUmsatzAlternativFil.Location = new System.Drawing.Point(16, 136);
            this.chkVK_WVBeiUmsatzAlternativFil.Name = "chkVK_WVBeiUmsatzAlternativFil";
            this.chkVK_WVBeiUmsatzAlternativFil.Size = new System.Drawing.Size(510, 20);
            this.chkVK_WVBeiUmsatzAlternativFil.TabIndex = 79;
            this.chkVK_WVBeiUmsatzAlternativFil.Text = "Warenverschiebung bei Umsatz Alternativfiliale|117, 3, 8";
            // 
            // chkVK_FehlerhafteVerkaeufeBuchen
            // 
            this.chkVK_FehlerhafteVerkaeufeBuchen.Location = new System.Drawing.Point(16, 16);
            this.chkVK_FehlerhafteVerkaeufeBuchen.Name = "chkVK_FehlerhafteVerkaeufeBuchen";
            this.chkVK_FehlerhafteVerkaeufeBuchen.Size = new System.Drawing.Size(510, 20);
            this.chkVK_FehlerhafteVerkaeufeBuchen.TabIndex = 77;
            this.chkVK_FehlerhafteVerkaeufeBuchen.Text = "Verkäufe trotz Fehlbestand verbuchen|117, 3, 4";
            // 
            // chkVK_PraemieVonKasse
            // 
            this.chkVK_PraemieVonKasse.Location = new System.Drawing.Point(16, 112);
            this.chkVK_PraemieVonKasse.Name = "chkVK_PraemieVonKasse";
            this.chkVK_PraemieVonKasse.Size = new System.Drawing.Size(510, 20);
            this.chkVK_PraemieVonKasse.TabIndex = 76;
            this.chkVK_PraemieVonKasse.Text = "Prämie von Kasse verwenden|117, 3, 7";
            // 
            // tabWareneingang
            // 
            this.tabWareneingang.Controls.Add(this.cbWE_ModusUeberlieferung);
            this.tabWareneingang.Controls.Add(this.AI_Label27);
            this.tabWareneingang.Controls.Add(this.chkWE_NurSaisonAendern);
            this.tabWareneingang.Controls.Add(this.chkWE_DispopreisArtikelUebernehmen);
            this.tabWareneingang.Controls.Add(this.chkWE_MitDispo);
            this.tabWareneingang.Controls.Add(this.aI_Label11);
            this.tabWareneingang.Controls.Add(this.aI_Label12);
            this.tabWareneingang.Controls.Add(this.aI_Label10);
            this.tabWareneingang.Controls.Add(this.nudWE_TageUeberschreitungLT);
            this.tabWareneingang.Controls.Add(this.aI_Label7);
            this.tabWareneingang.Controls.Add(this.nudWE_TageBuchen);
            this.tabWareneingang.Controls.Add(this.aI_Label6);
            this.tabWareneingang.Controls.Add(this.nudWE_FehlerBuchen);
            this.tabWareneingang.Controls.Add(this.aI_Label1);
            this.tabWareneingang.Controls.Add(this.chkWE_MonatsabschlussBeachten);
            this.tabWareneingang.Location = new System.Drawing.Point(4, 22);
            this.tabWareneingang.Name = "tabWareneingang";
            this.tabWareneingang.Padding = new System.Windows.Forms.Padding(3);
            this.tabWareneingang.Size = new System.Drawing.Size(533, 379);
            this.tabWareneingang.TabIndex = 1;
            this.tabWareneingang.Text = "Wareneingang|117, 3, 2";
            this.tabWareneingang.UseVisualStyleBackColor = true;
            // 
            // cbWE_ModusUeberlieferung
            // 
            this.cbWE_ModusUeberlieferung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbWE_ModusUeberlieferung.FormattingEnabled = true;
            this.cbWE_ModusUeberlieferung.Location = new System.Drawing.Point(295, 196);
            this.cbWE_ModusUeberlieferung.Name = "cbWE_ModusUeberlieferung";
            this.cbWE_ModusUeberlieferung.Size = new System.Drawing.Size(169, 21);
            this.cbWE_ModusUeberlieferung.TabIndex = 120;
            // 
            // AI_Label27
            // 
            this.AI_Label27.AutoSize = true;
            this.AI_Label27.Location = new System.Drawing.Point(16, 196);
            this.AI_Label27.Name = "AI_Label27";
            this.AI_Label27.Size = new System.Drawing.Size(172, 13);
            this.AI_Label27.TabIndex = 119;
            this.AI_Label27.Text = "Modus bei Überlieferung|117, 3, 56";
            this.AI_Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkWE_NurSaisonAendern
            // 
            this.chkWE_NurSaisonAendern.AutoSize = true;
            this.chkWE_NurSaisonAendern.Location = new System.Drawing.Point(16, 170);
            this.chkWE_NurSaisonAendern.Name = "chkWE_NurSaisonAendern";
            this.chkWE_NurSaisonAendern.Size = new System.Drawing.Size(210, 17);
            this.chkWE_NurSaisonAendern.TabIndex = 118;
            this.chkWE_NurSaisonAendern.Text = "Nur Saisonkennziffer ändern|117, 3, 55";
            // 
            // chkWE_DispopreisArtikelUebernehmen
            // 
            this.chkWE_DispopreisArtikelUebernehmen.AutoSize = true;
            this.chkWE_DispopreisArtikelUebernehmen.Location = new System.Drawing.Point(16, 144);
            this.chkWE_DispopreisArtikelUebernehmen.Name = "chkWE_DispopreisArtikelUebernehmen";
            this.chkWE_DispopreisArtikelUebernehmen.Size = new System.Drawing.Size(237, 17);
            this.chkWE_DispopreisArtikelUebernehmen.TabIndex = 117;
            this.chkWE_DispopreisArtikelUebernehmen.Text = "Dispopreis beim Artikel hinterlegen|117, 3, 54";
            // 
            // chkWE_MitDispo
            // 
            this.chkWE_MitDispo.AutoSize = true;
            this.chkWE_MitDispo.Location = new System.Drawing.Point(16, 118);
            this.chkWE_MitDispo.Name = "chkWE_MitDispo";
            this.chkWE_MitDispo.Size = new System.Drawing.Size(217, 17);
            this.chkWE_MitDispo.TabIndex = 116;
            this.chkWE_MitDispo.Text = "Dispositionen berücksichtigen|117, 3, 53";
            // 
            // aI_Label11
            // 
            this.aI_Label11.Location = new System.Drawing.Point(373, 92);
            this.aI_Label11.Name = "aI_Label11";
            this.aI_Label11.Size = new System.Drawing.Size(164, 20);
            this.aI_Label11.TabIndex = 93;
            this.aI_Label11.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label12
            // 
            this.aI_Label12.Location = new System.Drawing.Point(373, 40);
            this.aI_Label12.Name = "aI_Label12";
            this.aI_Label12.Size = new System.Drawing.Size(164, 20);
            this.aI_Label12.TabIndex = 92;
            this.aI_Label12.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label10
            // 
            this.aI_Label10.Location = new System.Drawing.Point(373, 66);
            this.aI_Label10.Name = "aI_Label10";
            this.aI_Label10.Size = new System.Drawing.Size(164, 20);
            this.aI_Label10.TabIndex = 92;
            this.aI_Label10.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nudWE_TageUeberschreitungLT
            // 
            this.nudWE_TageUeberschreitungLT.Location = new System.Drawing.Point(295, 92);
            this.nudWE_TageUeberschreitungLT.Maximum = new decimal(new int[] {
            180,
            0,
            0,
            0});
            this.nudWE_TageUeberschreitungLT.Name = "nudWE_TageUeberschreitungLT";
            this.nudWE_TageUeberschreitungLT.Size = new System.Drawing.Size(72, 20);
            this.nudWE_TageUeberschreitungLT.TabIndex = 91;
            this.nudWE_TageUeberschreitungLT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWE_TageUeberschreitungLT.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // aI_Label7
            // 
            this.aI_Label7.Location = new System.Drawing.Point(16, 92);
            this.aI_Label7.Name = "aI_Label7";
            this.aI_Label7.Size = new System.Drawing.Size(299, 20);
            this.aI_Label7.TabIndex = 90;
            this.aI_Label7.Text = "Max Überschreitung des Liefertermins einer Dispo (Tage)|117, 3, 30";
            this.aI_Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nudWE_TageBuchen
            // 
            this.nudWE_TageBuchen.Location = new System.Drawing.Point(295, 66);
            this.nudWE_TageBuchen.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWE_TageBuchen.Name = "nudWE_TageBuchen";
            this.nudWE_TageBuchen.Size = new System.Drawing.Size(72, 20);
            this.nudWE_TageBuchen.TabIndex = 91;
            this.nudWE_TageBuchen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWE_TageBuchen.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // aI_Label6
            // 
            this.aI_Label6.Location = new System.Drawing.Point(16, 66);
            this.aI_Label6.Name = "aI_Label6";
            this.aI_Label6.Size = new System.Drawing.Size(276, 20);
            this.aI_Label6.TabIndex = 90;
            this.aI_Label6.Text = "Max x Tage alte WE verbuchen|117, 3, 28";
            this.aI_Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nudWE_FehlerBuchen
            // 
            this.nudWE_FehlerBuchen.Location = new System.Drawing.Point(295, 40);
            this.nudWE_FehlerBuchen.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWE_FehlerBuchen.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudWE_FehlerBuchen.Name = "nudWE_FehlerBuchen";
            this.nudWE_FehlerBuchen.Size = new System.Drawing.Size(72, 20);
            this.nudWE_FehlerBuchen.TabIndex = 91;
            this.nudWE_FehlerBuchen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWE_FehlerBuchen.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // aI_Label1
            // 
            this.aI_Label1.Location = new System.Drawing.Point(16, 40);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(276, 20);
            this.aI_Label1.TabIndex = 90;
            this.aI_Label1.Text = "Max Anzahl Buchungsversuche|117, 3, 12";
            this.aI_Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkWE_MonatsabschlussBeachten
            // 
            this.chkWE_MonatsabschlussBeachten.Location = new System.Drawing.Point(16, 16);
            this.chkWE_MonatsabschlussBeachten.Name = "chkWE_MonatsabschlussBeachten";
            this.chkWE_MonatsabschlussBeachten.Size = new System.Drawing.Size(510, 20);
            this.chkWE_MonatsabschlussBeachten.TabIndex = 89;
            this.chkWE_MonatsabschlussBeachten.Text = "Monatsabschluss beachten|117, 3, 13";
            // 
            // tabWarenverschiebung
            // 
            this.tabWarenverschiebung.Controls.Add(this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen);
            this.tabWarenverschiebung.Controls.Add(this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen);
            this.tabWarenverschiebung.Controls.Add(this.groupBox1);
            this.tabWarenverschiebung.Controls.Add(this.nudWV_TageBuchen);
            this.tabWarenverschiebung.Controls.Add(this.nudWV_FehlerBuchen);
            this.tabWarenverschiebung.Controls.Add(this.aI_Label13);
            this.tabWarenverschiebung.Controls.Add(this.aI_Label9);
            this.tabWarenverschiebung.Controls.Add(this.aI_Label8);
            this.tabWarenverschiebung.Controls.Add(this.aI_Label2);
            this.tabWarenverschiebung.Controls.Add(this.chkWV_MonatsabschlussBeachten);
            this.tabWarenverschiebung.Controls.Add(this.Label34);
            this.tabWarenverschiebung.Controls.Add(this.radWV_BestandAusAlternativFilialen_2);
            this.tabWarenverschiebung.Controls.Add(this.radWV_BestandAusAlternativFilialen_1);
            this.tabWarenverschiebung.Controls.Add(this.radWV_BestandAusAlternativFilialen_0);
            this.tabWarenverschiebung.Controls.Add(this.chkWV_UmlagerungOhneBestandBuchen);
            this.tabWarenverschiebung.Controls.Add(this.Label35);
            this.tabWarenverschiebung.Location = new System.Drawing.Point(4, 22);
            this.tabWarenverschiebung.Name = "tabWarenverschiebung";
            this.tabWarenverschiebung.Size = new System.Drawing.Size(533, 379);
            this.tabWarenverschiebung.TabIndex = 2;
            this.tabWarenverschiebung.Text = "Warenverschiebung|117, 3, 3";
            this.tabWarenverschiebung.UseVisualStyleBackColor = true;
            // 
            // chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen
            // 
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Location = new System.Drawing.Point(16, 140);
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Name = "chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen";
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Size = new System.Drawing.Size(510, 20);
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.TabIndex = 94;
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Text = "Bestätigung Warenannahme zu Umlagerung trotz fehlendem Bestand komplett verbuchen|117, 3, 52";
            // 
            // chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen
            // 
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Location = new System.Drawing.Point(15, 116);
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Name = "chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen";
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Size = new System.Drawing.Size(510, 20);
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.TabIndex = 94;
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Text = "Bestätigung Warenannahme zu Anforderung trotz fehlendem Bestand komplett verbuchen" +
    "|117, 3, 51";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnMandantenSettingsOK);
            this.groupBox1.Controls.Add(this.nudWV_AutoErlAnfMitAusgangTage);
            this.groupBox1.Controls.Add(this.nudWV_AutoErlAnfOhneAusgangTage);
            this.groupBox1.Controls.Add(this.cbWV_AutoErlAnfMitAusgangDatum);
            this.groupBox1.Controls.Add(this.aI_Label4);
            this.groupBox1.Controls.Add(this.aI_Label5);
            this.groupBox1.Controls.Add(this.aI_Label3);
            this.groupBox1.Controls.Add(this.cbMandant);
            this.groupBox1.Location = new System.Drawing.Point(16, 255);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(510, 120);
            this.groupBox1.TabIndex = 93;
            this.groupBox1.TabStop = false;
            // 
            // btnMandantenSettingsOK
            // 
            this.btnMandantenSettingsOK.Location = new System.Drawing.Point(420, 92);
            this.btnMandantenSettingsOK.Name = "btnMandantenSettingsOK";
            this.btnMandantenSettingsOK.Size = new System.Drawing.Size(80, 23);
            this.btnMandantenSettingsOK.TabIndex = 94;
            this.btnMandantenSettingsOK.Text = "Übernehmen|32, 1, 100037";
            this.btnMandantenSettingsOK.Click += new System.EventHandler(this.btnMandantenSettingsOK_Click);
            // 
            // nudWV_AutoErlAnfMitAusgangTage
            // 
            this.nudWV_AutoErlAnfMitAusgangTage.Location = new System.Drawing.Point(317, 66);
            this.nudWV_AutoErlAnfMitAusgangTage.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWV_AutoErlAnfMitAusgangTage.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudWV_AutoErlAnfMitAusgangTage.Name = "nudWV_AutoErlAnfMitAusgangTage";
            this.nudWV_AutoErlAnfMitAusgangTage.Size = new System.Drawing.Size(50, 20);
            this.nudWV_AutoErlAnfMitAusgangTage.TabIndex = 92;
            this.nudWV_AutoErlAnfMitAusgangTage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWV_AutoErlAnfMitAusgangTage.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // nudWV_AutoErlAnfOhneAusgangTage
            // 
            this.nudWV_AutoErlAnfOhneAusgangTage.Location = new System.Drawing.Point(373, 42);
            this.nudWV_AutoErlAnfOhneAusgangTage.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWV_AutoErlAnfOhneAusgangTage.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudWV_AutoErlAnfOhneAusgangTage.Name = "nudWV_AutoErlAnfOhneAusgangTage";
            this.nudWV_AutoErlAnfOhneAusgangTage.Size = new System.Drawing.Size(56, 20);
            this.nudWV_AutoErlAnfOhneAusgangTage.TabIndex = 91;
            this.nudWV_AutoErlAnfOhneAusgangTage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWV_AutoErlAnfOhneAusgangTage.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // cbWV_AutoErlAnfMitAusgangDatum
            // 
            this.cbWV_AutoErlAnfMitAusgangDatum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbWV_AutoErlAnfMitAusgangDatum.Enabled = false;
            this.cbWV_AutoErlAnfMitAusgangDatum.FormattingEnabled = true;
            this.cbWV_AutoErlAnfMitAusgangDatum.Location = new System.Drawing.Point(373, 65);
            this.cbWV_AutoErlAnfMitAusgangDatum.Name = "cbWV_AutoErlAnfMitAusgangDatum";
            this.cbWV_AutoErlAnfMitAusgangDatum.Size = new System.Drawing.Size(128, 21);
            this.cbWV_AutoErlAnfMitAusgangDatum.TabIndex = 89;
            // 
            // aI_Label4
            // 
            this.aI_Label4.AutoSize = true;
            this.aI_Label4.Location = new System.Drawing.Point(12, 68);
            this.aI_Label4.Name = "aI_Label4";
            this.aI_Label4.Size = new System.Drawing.Size(352, 13);
            this.aI_Label4.TabIndex = 87;
            this.aI_Label4.Text = "Anforderungen mit Ausgang erledigen nach x Tagen ab Datum|117, 3, 27";
            this.aI_Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label5
            // 
            this.aI_Label5.AutoSize = true;
            this.aI_Label5.Location = new System.Drawing.Point(12, 20);
            this.aI_Label5.Name = "aI_Label5";
            this.aI_Label5.Size = new System.Drawing.Size(99, 13);
            this.aI_Label5.TabIndex = 87;
            this.aI_Label5.Text = "Mandant|117, 3, 25";
            this.aI_Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label3
            // 
            this.aI_Label3.AutoSize = true;
            this.aI_Label3.Location = new System.Drawing.Point(12, 44);
            this.aI_Label3.Name = "aI_Label3";
            this.aI_Label3.Size = new System.Drawing.Size(413, 13);
            this.aI_Label3.TabIndex = 87;
            this.aI_Label3.Text = "Anforderungen ohne Ausgang erledigen nach x Tagen ab Erfassungsdatum|117, 3, 26";
            this.aI_Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbMandant
            // 
            this.cbMandant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbMandant.FormattingEnabled = true;
            this.cbMandant.Location = new System.Drawing.Point(117, 17);
            this.cbMandant.Name = "cbMandant";
            this.cbMandant.Size = new System.Drawing.Size(73, 21);
            this.cbMandant.TabIndex = 0;
            this.cbMandant.SelectedIndexChanged += new System.EventHandler(this.cbMandant_SelectedIndexChanged);
            // 
            // nudWV_TageBuchen
            // 
            this.nudWV_TageBuchen.Location = new System.Drawing.Point(295, 68);
            this.nudWV_TageBuchen.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWV_TageBuchen.Name = "nudWV_TageBuchen";
            this.nudWV_TageBuchen.Size = new System.Drawing.Size(72, 20);
            this.nudWV_TageBuchen.TabIndex = 91;
            this.nudWV_TageBuchen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWV_TageBuchen.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // nudWV_FehlerBuchen
            // 
            this.nudWV_FehlerBuchen.Location = new System.Drawing.Point(295, 40);
            this.nudWV_FehlerBuchen.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.nudWV_FehlerBuchen.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudWV_FehlerBuchen.Name = "nudWV_FehlerBuchen";
            this.nudWV_FehlerBuchen.Size = new System.Drawing.Size(72, 20);
            this.nudWV_FehlerBuchen.TabIndex = 91;
            this.nudWV_FehlerBuchen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudWV_FehlerBuchen.Value = new decimal(new int[] {
            30,
            0,
            0,
            0});
            // 
            // aI_Label13
            // 
            this.aI_Label13.Location = new System.Drawing.Point(373, 40);
            this.aI_Label13.Name = "aI_Label13";
            this.aI_Label13.Size = new System.Drawing.Size(164, 20);
            this.aI_Label13.TabIndex = 90;
            this.aI_Label13.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label9
            // 
            this.aI_Label9.Location = new System.Drawing.Point(373, 68);
            this.aI_Label9.Name = "aI_Label9";
            this.aI_Label9.Size = new System.Drawing.Size(164, 20);
            this.aI_Label9.TabIndex = 90;
            this.aI_Label9.Text = "(0 = keine Einschränkung)|117, 3, 31";
            this.aI_Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label8
            // 
            this.aI_Label8.Location = new System.Drawing.Point(12, 68);
            this.aI_Label8.Name = "aI_Label8";
            this.aI_Label8.Size = new System.Drawing.Size(276, 20);
            this.aI_Label8.TabIndex = 90;
            this.aI_Label8.Text = "Max x Tage alte WV verbuchen|117, 3, 29";
            this.aI_Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label2
            // 
            this.aI_Label2.Location = new System.Drawing.Point(12, 40);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new System.Drawing.Size(276, 20);
            this.aI_Label2.TabIndex = 90;
            this.aI_Label2.Text = "Max Anzahl Buchungsversuche|117, 3, 12";
            this.aI_Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkWV_MonatsabschlussBeachten
            // 
            this.chkWV_MonatsabschlussBeachten.Location = new System.Drawing.Point(16, 16);
            this.chkWV_MonatsabschlussBeachten.Name = "chkWV_MonatsabschlussBeachten";
            this.chkWV_MonatsabschlussBeachten.Size = new System.Drawing.Size(510, 20);
            this.chkWV_MonatsabschlussBeachten.TabIndex = 89;
            this.chkWV_MonatsabschlussBeachten.Text = "Monatsabschluss beachten|117, 3, 13";
            // 
            // Label34
            // 
            this.Label34.AutoSize = true;
            this.Label34.Location = new System.Drawing.Point(12, 164);
            this.Label34.Name = "Label34";
            this.Label34.Size = new System.Drawing.Size(384, 13);
            this.Label34.TabIndex = 74;
            this.Label34.Text = "Bei fehlendem Bestand in Von-Filiale den Bestand in Alternativ-Filialen|117, 3, 1" +
    "9";
            this.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // radWV_BestandAusAlternativFilialen_2
            // 
            this.radWV_BestandAusAlternativFilialen_2.AutoSize = true;
            this.radWV_BestandAusAlternativFilialen_2.Location = new System.Drawing.Point(36, 212);
            this.radWV_BestandAusAlternativFilialen_2.Name = "radWV_BestandAusAlternativFilialen_2";
            this.radWV_BestandAusAlternativFilialen_2.Size = new System.Drawing.Size(212, 17);
            this.radWV_BestandAusAlternativFilialen_2.TabIndex = 72;
            this.radWV_BestandAusAlternativFilialen_2.Text = "in die Von-Filiale berschieben|117, 3, 22";
            // 
            // radWV_BestandAusAlternativFilialen_1
            // 
            this.radWV_BestandAusAlternativFilialen_1.AutoSize = true;
            this.radWV_BestandAusAlternativFilialen_1.Location = new System.Drawing.Point(36, 196);
            this.radWV_BestandAusAlternativFilialen_1.Name = "radWV_BestandAusAlternativFilialen_1";
            this.radWV_BestandAusAlternativFilialen_1.Size = new System.Drawing.Size(235, 17);
            this.radWV_BestandAusAlternativFilialen_1.TabIndex = 71;
            this.radWV_BestandAusAlternativFilialen_1.Text = "direkt in die An-Filiale verschieben|117, 3, 21";
            // 
            // radWV_BestandAusAlternativFilialen_0
            // 
            this.radWV_BestandAusAlternativFilialen_0.AutoSize = true;
            this.radWV_BestandAusAlternativFilialen_0.Location = new System.Drawing.Point(36, 180);
            this.radWV_BestandAusAlternativFilialen_0.Name = "radWV_BestandAusAlternativFilialen_0";
            this.radWV_BestandAusAlternativFilialen_0.Size = new System.Drawing.Size(176, 17);
            this.radWV_BestandAusAlternativFilialen_0.TabIndex = 70;
            this.radWV_BestandAusAlternativFilialen_0.Text = "nicht berücksichtigen|117, 3, 20";
            // 
            // chkWV_UmlagerungOhneBestandBuchen
            // 
            this.chkWV_UmlagerungOhneBestandBuchen.Location = new System.Drawing.Point(16, 92);
            this.chkWV_UmlagerungOhneBestandBuchen.Name = "chkWV_UmlagerungOhneBestandBuchen";
            this.chkWV_UmlagerungOhneBestandBuchen.Size = new System.Drawing.Size(510, 20);
            this.chkWV_UmlagerungOhneBestandBuchen.TabIndex = 69;
            this.chkWV_UmlagerungOhneBestandBuchen.Text = "Umlagerungen trotz fehlendem Bestand komplett verbuchen|117, 3, 18";
            // 
            // Label35
            // 
            this.Label35.AutoSize = true;
            this.Label35.Location = new System.Drawing.Point(32, 232);
            this.Label35.Name = "Label35";
            this.Label35.Size = new System.Drawing.Size(410, 13);
            this.Label35.TabIndex = 73;
            this.Label35.Text = "(Gilt nur für Modus \"Umlagerung\" und Warenverschiebung in Von-Filiale !!!)|117, 3" +
    ", 16";
            this.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabAllgemein
            // 
            this.tabAllgemein.Controls.Add(this.nudAllgemein_MonatGeschaeftsjahresbeginn);
            this.tabAllgemein.Controls.Add(this.label2);
            this.tabAllgemein.Controls.Add(this.chkAllgemein_GeschaeftsjahrPlusEins);
            this.tabAllgemein.Location = new System.Drawing.Point(4, 22);
            this.tabAllgemein.Name = "tabAllgemein";
            this.tabAllgemein.Size = new System.Drawing.Size(533, 379);
            this.tabAllgemein.TabIndex = 3;
            this.tabAllgemein.Text = "Allgemein|117, 3, 24";
            this.tabAllgemein.UseVisualStyleBackColor = true;
            // 
            // nudAllgemein_MonatGeschaeftsjahresbeginn
            // 
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Location = new System.Drawing.Point(275, 16);
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Maximum = new decimal(new int[] {
            12,
            0,
            0,
            0});
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Name = "nudAllgemein_MonatGeschaeftsjahresbeginn";
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Size = new System.Drawing.Size(72, 20);
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.TabIndex = 91;
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 14);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(258, 20);
            this.label2.TabIndex = 90;
            this.label2.Text = "Monat Geschäftsjahresbeginn|117, 3, 10";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkAllgemein_GeschaeftsjahrPlusEins
            // 
            this.chkAllgemein_GeschaeftsjahrPlusEins.Location = new System.Drawing.Point(8, 37);
            this.chkAllgemein_GeschaeftsjahrPlusEins.Name = "chkAllgemein_GeschaeftsjahrPlusEins";
            this.chkAllgemein_GeschaeftsjahrPlusEins.Size = new System.Drawing.Size(492, 20);
            this.chkAllgemein_GeschaeftsjahrPlusEins.TabIndex = 89;
            this.chkAllgemein_GeschaeftsjahrPlusEins.Text = "Im Jahr %1 beginnt Geschäftsjahr %2|117, 3, 11";
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Location = new System.Drawing.Point(12, 424);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
            this.btnAbbruch.TabIndex = 1;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(474, 424);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK|32,1,100035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // frmBackOfficeSettings_Edit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(565, 459);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.tabControl1);
            this.Name = "frmBackOfficeSettings_Edit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Buchungseinstellungen|117, 3, 15";
            this.Load += new System.EventHandler(this.frmBackOfficeSettings_Edit_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabVerkaeufe.ResumeLayout(false);
            this.tabVerkaeufe.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudVK_RedGrundGratisartikel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudVK_FehlerBuchen)).EndInit();
            this.tabWareneingang.ResumeLayout(false);
            this.tabWareneingang.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_TageUeberschreitungLT)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_TageBuchen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWE_FehlerBuchen)).EndInit();
            this.tabWarenverschiebung.ResumeLayout(false);
            this.tabWarenverschiebung.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_AutoErlAnfMitAusgangTage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_AutoErlAnfOhneAusgangTage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_TageBuchen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudWV_FehlerBuchen)).EndInit();
            this.tabAllgemein.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nudAllgemein_MonatGeschaeftsjahresbeginn)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabVerkaeufe;
        internal HISForm.AI_CheckBox chkVK_FehlerhafteRuecknahmenBuchen;
        internal HISForm.AI_Label label1;
        internal HISForm.AI_CheckBox chkVK_MonatsabschlussBeachten;
        internal HISForm.AI_CheckBox chkVK_BestandskorrekturBeiFehlbestand;
        internal HISForm.AI_CheckBox chkVK_WVBeiUmsatzAlternativFil;
        internal HISForm.AI_CheckBox chkVK_FehlerhafteVerkaeufeBuchen;
        internal HISForm.AI_CheckBox chkVK_PraemieVonKasse;
        private System.Windows.Forms.TabPage tabWareneingang;
        private System.Windows.Forms.TabPage tabWarenverschiebung;
        internal HISForm.AI_CheckBox chkVK_VerkaufZuRuecknahmeSuchen;
        internal HISForm.AI_CheckBox chkVK_FalscheGroesseAufKleinsteBuchen;
        internal System.Windows.Forms.TextBox txtVK_IArtNrFuerArtikelUnbekannt;
        internal HISForm.AI_Label lblVK_IArtNrFuerArtikelUnbekannt;
        internal HISForm.AI_Label Label34;
        internal HISForm.AI_RadioButton radWV_BestandAusAlternativFilialen_2;
        internal HISForm.AI_RadioButton radWV_BestandAusAlternativFilialen_1;
        internal HISForm.AI_RadioButton radWV_BestandAusAlternativFilialen_0;
        internal HISForm.AI_CheckBox chkWV_UmlagerungOhneBestandBuchen;
        internal HISForm.AI_Label Label35;
        private System.Windows.Forms.NumericUpDown nudVK_FehlerBuchen;
        private System.Windows.Forms.NumericUpDown nudVK_RedGrundGratisartikel;
        internal HISForm.AI_Label lblVK_RedGrundGratisartikel;
        private HISForm.AI_Button btnAbbruch;
        private HISForm.AI_Button btnOK;
        private System.Windows.Forms.NumericUpDown nudWE_FehlerBuchen;
        internal HISForm.AI_Label aI_Label1;
        internal HISForm.AI_CheckBox chkWE_MonatsabschlussBeachten;
        private System.Windows.Forms.NumericUpDown nudWV_FehlerBuchen;
        internal HISForm.AI_Label aI_Label2;
        internal HISForm.AI_CheckBox chkWV_MonatsabschlussBeachten;
        private System.Windows.Forms.TabPage tabAllgemein;
        private System.Windows.Forms.NumericUpDown nudAllgemein_MonatGeschaeftsjahresbeginn;
        internal HISForm.AI_Label label2;
        internal HISForm.AI_CheckBox chkAllgemein_GeschaeftsjahrPlusEins;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.NumericUpDown nudWV_AutoErlAnfMitAusgangTage;
        private System.Windows.Forms.NumericUpDown nudWV_AutoErlAnfOhneAusgangTage;
        private System.Windows.Forms.ComboBox cbWV_AutoErlAnfMitAusgangDatum;
        internal HISForm.AI_Label aI_Label4;
        internal HISForm.AI_Label aI_Label3;
        private System.Windows.Forms.ComboBox cbMandant;
        internal HISForm.AI_Label aI_Label5;
        private HISForm.AI_Button btnMandantenSettingsOK;
        private System.Windows.Forms.NumericUpDown nudWE_TageBuchen;
        internal HISForm.AI_Label aI_Label6;
        private System.Windows.Forms.NumericUpDown nudWE_TageUeberschreitungLT;
        internal HISForm.AI_Label aI_Label7;
        private System.Windows.Forms.NumericUpDown nudWV_TageBuchen;
        internal HISForm.AI_Label aI_Label8;
        internal HISForm.AI_Label aI_Label9;
        internal HISForm.AI_Label aI_Label11;
        internal HISForm.AI_Label aI_Label10;
        internal HISForm.AI_Label aI_Label14;
        internal HISForm.AI_Label aI_Label12;
        internal HISForm.AI_Label aI_Label13;
        internal HISForm.AI_CheckBox chkVK_FehlerhafteReklamationenBuchen;
        internal HISForm.AI_CheckBox chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen;
        internal HISForm.AI_CheckBox chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen;
        internal System.Windows.Forms.ComboBox cbWE_ModusUeberlieferung;
        internal HISForm.AI_Label AI_Label27;
        internal HISForm.AI_CheckBox chkWE_NurSaisonAendern;
        internal HISForm.AI_CheckBox chkWE_DispopreisArtikelUebernehmen;
        internal HISForm.AI_CheckBox chkWE_MitDispo;
    }
}
