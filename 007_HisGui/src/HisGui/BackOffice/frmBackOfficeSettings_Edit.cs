/*
 * Edits the back-office booking settings held in an AI_BackOfficeSettings object. On Load, each
 * tab's controls are filled from that object. OK copies every control back, calls schreibeINI and
 * closes with DialogResult.OK; Cancel closes without writing. The per-Mandant settings for
 * automatically completing requests take their own path: choosing a Mandant in cbMandant loads its
 * three values, and the Übernehmen button stores them through the settings' setters. The
 * Salamander flag, read once on Load, decides whether three sales settings are shown and whether
 * OK saves them.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.BackOffice;
using MiroRo.Misc;
using HisUsr;
using HISForm;

namespace HisGui.BackOffice
{
    public partial class frmBackOfficeSettings_Edit : AI_Form
    {
        /// <summary>
        /// Set by one of the public constructors, so Load and the button handlers can assume it is
        /// non-null; every change made on this form is written into this instance.
        /// </summary>
        private AI_BackOfficeSettings m_BackOfficeSettings;
        /// <summary>
        /// Read once in Load and reused in btnOK_Click, so the three Salamander-only sales values
        /// are neither shown nor overwritten when it is false.
        /// </summary>
        private bool m_bSalamander;

        /// <summary>
        /// Only builds the controls; both public constructors chain here so InitializeComponent has
        /// run before the settings are assigned.
        /// </summary>
        private frmBackOfficeSettings_Edit()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Reads the INI right away so Load finds filled values to copy into the controls.
        /// </summary>
        public frmBackOfficeSettings_Edit(string BackOfficeSettingsINI): this()
        {
            this.m_BackOfficeSettings = new AI_BackOfficeSettings(BackOfficeSettingsINI);
            this.m_BackOfficeSettings.leseINI();
        }

        /// <summary>
        /// Uses the caller's instance as it is, without calling leseINI, so the caller must have
        /// loaded it beforehand.
        /// </summary>
        public frmBackOfficeSettings_Edit(ref AI_BackOfficeSettings BackOfficeSettings): this()
        {
            this.m_BackOfficeSettings = BackOfficeSettings;
        }

        private void frmBackOfficeSettings_Edit_Load(object sender, EventArgs e)
        {
            // Must run before the Überlieferung loop below, because it is what fills
            // cbWE_ModusUeberlieferung; without it the loop finds no items and the combo stays
            // empty.
            this.translateNonAIControls();

            using (var Einstellungen = new AI_Einstellungen())
            {
                this.m_bSalamander = Einstellungen.getSalamander();
            }

            // NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum..Maximum, so
            // a stored month of 0 or 13 fails here against the designer range 1..12.
            this.nudAllgemein_MonatGeschaeftsjahresbeginn.Value = this.m_BackOfficeSettings.MonatGeschaeftsjahresbeginn;
            this.chkAllgemein_GeschaeftsjahrPlusEins.Checked = this.m_BackOfficeSettings.GeschaeftsjahrPlusEins;

            this.chkVK_FehlerhafteVerkaeufeBuchen.Checked = this.m_BackOfficeSettings.VK_FehlerhafteVerkaeufeBuchen;
            this.chkVK_VerkaufZuRuecknahmeSuchen.Checked = this.m_BackOfficeSettings.VK_VerkaufZuRuecknahmeSuchen;
            this.chkVK_FehlerhafteRuecknahmenBuchen.Checked = this.m_BackOfficeSettings.VK_FehlerhafteRuecknahmenBuchen;
            this.chkVK_FehlerhafteReklamationenBuchen.Checked = this.m_BackOfficeSettings.VK_FehlerhafteReklamationenBuchen;
            this.chkVK_PraemieVonKasse.Checked = this.m_BackOfficeSettings.VK_PraemieVonKasse;
            this.chkVK_WVBeiUmsatzAlternativFil.Checked = this.m_BackOfficeSettings.VK_WVBeiUmsatzAlternativFil;
            this.chkVK_BestandskorrekturBeiFehlbestand.Checked = this.m_BackOfficeSettings.VK_BestandskorrekturBeiFehlbestand;
            this.chkVK_MonatsabschlussBeachten.Checked = this.m_BackOfficeSettings.VK_MonatsabschlussBeachten;
            // Designer range is 1..99, so a stored 0 would throw here, unlike the day fields
            // below, which allow 0.
            this.nudVK_FehlerBuchen.Value = this.m_BackOfficeSettings.VK_FehlerBuchen;

            if (this.m_bSalamander)
            {
                // In the else branch the hidden controls keep their designer defaults, which
                // btnOK_Click then ignores.
                this.chkVK_FalscheGroesseAufKleinsteBuchen.Checked = this.m_BackOfficeSettings.VK_FalscheGroesseAufKleinsteBuchen;
                this.txtVK_IArtNrFuerArtikelUnbekannt.Text = this.m_BackOfficeSettings.VK_IArtNrFuerArtikelUnbekannt;
                this.nudVK_RedGrundGratisartikel.Value = this.m_BackOfficeSettings.VK_RedGrundGratisartikel;
            }
            else
            {
                this.chkVK_FalscheGroesseAufKleinsteBuchen.Visible = false;
                this.txtVK_IArtNrFuerArtikelUnbekannt.Visible = false;
                this.lblVK_IArtNrFuerArtikelUnbekannt.Visible = false;
                this.nudVK_RedGrundGratisartikel.Visible = false;
                this.lblVK_RedGrundGratisartikel.Visible = false;
            }

            this.chkWE_MonatsabschlussBeachten.Checked = this.m_BackOfficeSettings.WE_MonatsabschlussBeachten;
            this.nudWE_FehlerBuchen.Value = this.m_BackOfficeSettings.WE_FehlerBuchen;
            this.nudWE_TageBuchen.Value = this.m_BackOfficeSettings.WE_TageBuchen;
            this.chkWE_MitDispo.Checked = this.m_BackOfficeSettings.WE_MitDispo;
            this.chkWE_DispopreisArtikelUebernehmen.Checked = this.m_BackOfficeSettings.WE_DispopreisArtikelUebernehmen;
            this.chkWE_NurSaisonAendern.Checked = this.m_BackOfficeSettings.WE_NurSaisonAendern;

            // Selects the first item whose text begins with the mode as two digits, e.g. mode 3
            // gives "03". If none matches, Text stays empty and btnOK_Click leaves the mode
            // unchanged.
            foreach (string ItemText in cbWE_ModusUeberlieferung.Items)
            {
                if (ItemText.StartsWith(string.Format("{0:D02}", (int)m_BackOfficeSettings.WE_ModusUeberlieferung)))
                {
                    cbWE_ModusUeberlieferung.Text = ItemText;
                    break;
                }
            }

            // Range 0..180 here, wider than the 0..99 of the other day fields.
            this.nudWE_TageUeberschreitungLT.Value = this.m_BackOfficeSettings.WE_TageUeberschreitungLT;

            this.chkWV_MonatsabschlussBeachten.Checked = this.m_BackOfficeSettings.WV_MonatsabschlussBeachten;
            this.nudWV_FehlerBuchen.Value = this.m_BackOfficeSettings.WV_FehlerBuchen;
            this.nudWV_TageBuchen.Value = this.m_BackOfficeSettings.WV_TageBuchen;
            this.chkWV_UmlagerungOhneBestandBuchen.Checked = this.m_BackOfficeSettings.WV_UmlagerungOhneBestandBuchen;
            this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Checked = this.m_BackOfficeSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen;
            this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked = this.m_BackOfficeSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen;

            // Any value other than the two named modes, including NichtBeruecksichtigen, checks
            // the first radio button; btnOK_Click maps back the same way.
            switch (this.m_BackOfficeSettings.WV_BestandAusAlternativFilialen)
            {
                case AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.DirektInAnFilialeVerschieben:
                    this.radWV_BestandAusAlternativFilialen_1.Checked = true;
                    break;
                case AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.InVonFilialeVerschieben:
                    this.radWV_BestandAusAlternativFilialen_2.Checked = true;
                    break;
                default:
                    this.radWV_BestandAusAlternativFilialen_0.Checked = true;
                    break;
            }


            // WV-AutoErlAnf alle Mandanten des Users + Hauptmandant
            string HauptMandant = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).getMandant();
            // The main Mandant goes in first, and the Contains check keeps it from appearing twice
            // if it is also returned as an additional Mandant.
            this.cbMandant.Items.Add(HauptMandant);
            var Mandanten = ((USR_User)USR_HisMandant.Exemplar()).getZusatzMandanten();
            foreach (string ZusatzMandant in Mandanten)
            {
                if (!this.cbMandant.Items.Contains(ZusatzMandant))
                {
                    this.cbMandant.Items.Add(ZusatzMandant);
                }
            }
            // Setting Text on a DropDownList selects the item and raises SelectedIndexChanged,
            // which loads the main Mandant's day counts. The date combo is still empty at that
            // moment, so its selection is made by the loop below instead.
            this.cbMandant.Text = HauptMandant;

            foreach (AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus mitAusgangDatum in Enum.GetValues(typeof(AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus)))
            {
                // Items read "number - enum name"; btnMandantenSettingsOK_Click parses back the
                // part before the first space.
                string sDatumItem = string.Format("{0} - {1}", (int)mitAusgangDatum, Enum.GetName(typeof(AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus), mitAusgangDatum));
                this.cbWV_AutoErlAnfMitAusgangDatum.Items.Add(sDatumItem);
                // Preselects the main Mandant's date mode, since the handler fired above could not
                // find it in the then-empty list.
                if (mitAusgangDatum == this.m_BackOfficeSettings.getWV_AutoErlAnfMitAusgangDatum(HauptMandant))
                {
                    this.cbWV_AutoErlAnfMitAusgangDatum.Text = sDatumItem;
                }
            }

        }

        /// <summary>
        /// Tab pages are looked up by their Name, and their captions are replaced with texts
        /// fetched by numeric keys from DBCode.
        /// </summary>
        private void translateNonAIControls()
        {
            this.tabControl1.TabPages["tabAllgemein"].Text = DBCode.DBGetText(117, 3, 24);
            this.tabControl1.TabPages["tabVerkaeufe"].Text = DBCode.DBGetText(117, 3, 1);
            this.tabControl1.TabPages["tabWareneingang"].Text = DBCode.DBGetText(117, 3, 2);
            this.tabControl1.TabPages["tabWarenverschiebung"].Text = DBCode.DBGetText(117, 3, 3);

            // Load and btnOK_Click both read the first two characters of these texts as the mode
            // number, so the items are expected to begin with a two-digit number.
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 19));
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 20));
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 21));
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 22));
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 23));
            cbWE_ModusUeberlieferung.Items.Add(DBCode.DBGetText(2, 24, 24));
        }

        /// <summary>
        /// Copies every tab's controls back into the settings, then persists them with one
        /// schreibeINI call before closing.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Allgemein
            this.m_BackOfficeSettings.MonatGeschaeftsjahresbeginn = Convert.ToInt32(this.nudAllgemein_MonatGeschaeftsjahresbeginn.Value);
            this.m_BackOfficeSettings.GeschaeftsjahrPlusEins = this.chkAllgemein_GeschaeftsjahrPlusEins.Checked;

            // Verkauf
            this.m_BackOfficeSettings.VK_FehlerhafteVerkaeufeBuchen = this.chkVK_FehlerhafteVerkaeufeBuchen.Checked;
            this.m_BackOfficeSettings.VK_VerkaufZuRuecknahmeSuchen = this.chkVK_VerkaufZuRuecknahmeSuchen.Checked;
            this.m_BackOfficeSettings.VK_FehlerhafteRuecknahmenBuchen = this.chkVK_FehlerhafteRuecknahmenBuchen.Checked;
            this.m_BackOfficeSettings.VK_FehlerhafteReklamationenBuchen = this.chkVK_FehlerhafteReklamationenBuchen.Checked;
            this.m_BackOfficeSettings.VK_PraemieVonKasse = this.chkVK_PraemieVonKasse.Checked;
            this.m_BackOfficeSettings.VK_WVBeiUmsatzAlternativFil = this.chkVK_WVBeiUmsatzAlternativFil.Checked;
            this.m_BackOfficeSettings.VK_BestandskorrekturBeiFehlbestand = this.chkVK_BestandskorrekturBeiFehlbestand.Checked;
            this.m_BackOfficeSettings.VK_MonatsabschlussBeachten = this.chkVK_MonatsabschlussBeachten.Checked;
            // The NumericUpDowns hold whole numbers, so Convert.ToInt32 loses nothing here.
            this.m_BackOfficeSettings.VK_FehlerBuchen = Convert.ToInt32(this.nudVK_FehlerBuchen.Value);

            // Skipped without Salamander, so the stored values from the INI survive unchanged.
            if (this.m_bSalamander)
            {
                this.m_BackOfficeSettings.VK_FalscheGroesseAufKleinsteBuchen = this.chkVK_FalscheGroesseAufKleinsteBuchen.Checked;
                this.m_BackOfficeSettings.VK_IArtNrFuerArtikelUnbekannt = this.txtVK_IArtNrFuerArtikelUnbekannt.Text;
                this.m_BackOfficeSettings.VK_RedGrundGratisartikel = Convert.ToInt32(this.nudVK_RedGrundGratisartikel.Value);
            }

            // Wareneingang
            this.m_BackOfficeSettings.WE_MonatsabschlussBeachten = this.chkWE_MonatsabschlussBeachten.Checked;
            this.m_BackOfficeSettings.WE_FehlerBuchen = Convert.ToInt32(this.nudWE_FehlerBuchen.Value);
            this.m_BackOfficeSettings.WE_TageBuchen = Convert.ToInt32(this.nudWE_TageBuchen.Value);
            this.m_BackOfficeSettings.WE_MitDispo = this.chkWE_MitDispo.Checked;
            this.m_BackOfficeSettings.WE_DispopreisArtikelUebernehmen = this.chkWE_DispopreisArtikelUebernehmen.Checked;
            this.m_BackOfficeSettings.WE_NurSaisonAendern = this.chkWE_NurSaisonAendern.Checked;
            // The length check skips the case where no item was preselected or chosen; e.g. "03…"
            // parses to 3. If the first two characters are not digits, Convert.ToInt32 throws
            // FormatException.
            if (this.cbWE_ModusUeberlieferung.Text.Length >= 2)
                this.m_BackOfficeSettings.WE_ModusUeberlieferung = (AI_BackOfficeSettings.WE_ModusUeberlieferungModus)Convert.ToInt32(this.cbWE_ModusUeberlieferung.Text.Substring(0, 2));
            this.m_BackOfficeSettings.WE_TageUeberschreitungLT = Convert.ToInt32(this.nudWE_TageUeberschreitungLT.Value);

            // Warenverschiebung
            this.m_BackOfficeSettings.WV_MonatsabschlussBeachten = this.chkWV_MonatsabschlussBeachten.Checked;
            this.m_BackOfficeSettings.WV_FehlerBuchen = Convert.ToInt32(this.nudWV_FehlerBuchen.Value);
            this.m_BackOfficeSettings.WV_TageBuchen = Convert.ToInt32(this.nudWV_TageBuchen.Value);
            this.m_BackOfficeSettings.WV_UmlagerungOhneBestandBuchen = this.chkWV_UmlagerungOhneBestandBuchen.Checked;
            this.m_BackOfficeSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = this.chkWV_BestaetigungAnnahmeAnforderungOhneBestandBuchen.Checked;
            this.m_BackOfficeSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = this.chkWV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked;

            // Inverse of the switch in Load; with no button checked the mode falls back to
            // NichtBeruecksichtigen.
            if (this.radWV_BestandAusAlternativFilialen_1.Checked)
                m_BackOfficeSettings.WV_BestandAusAlternativFilialen = AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.DirektInAnFilialeVerschieben;
            else if (this.radWV_BestandAusAlternativFilialen_2.Checked)
                m_BackOfficeSettings.WV_BestandAusAlternativFilialen = AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.InVonFilialeVerschieben;
            else
                m_BackOfficeSettings.WV_BestandAusAlternativFilialen = AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.NichtBeruecksichtigen;

            // Runs only after all assignments, so the INI receives the complete edited state in
            // one write.
            this.m_BackOfficeSettings.schreibeINI();
            this.DialogResult = DialogResult.OK;

            this.Close();
        }

        /// <summary>
        /// Writes nothing, but values already stored through the Übernehmen button remain in the
        /// settings object.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void cbMandant_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Loads the three auto-completion values of the newly chosen Mandant; a day count
            // outside 1..99 throws in the NumericUpDown.
            string sSelectedMandant = this.cbMandant.Text;
            this.nudWV_AutoErlAnfOhneAusgangTage.Value = this.m_BackOfficeSettings.getWV_AutoErlAnfOhneAusgangTage(sSelectedMandant);
            this.nudWV_AutoErlAnfMitAusgangTage.Value = this.m_BackOfficeSettings.getWV_AutoErlAnfMitAusgangTage(sSelectedMandant);

            // Despite its name, this holds the Mandant's date mode as an int.
            var selectedMandanten = (int)this.m_BackOfficeSettings.getWV_AutoErlAnfMitAusgangDatum(sSelectedMandant);
            string haeThisItem;
            for (var iCount = 0; iCount < cbWV_AutoErlAnfMitAusgangDatum.Items.Count; iCount++)
            {
                haeThisItem = cbWV_AutoErlAnfMitAusgangDatum.Items[iCount].ToString();
                // The " - " suffix keeps mode 1 from matching an item such as "10 - …". If no item
                // matches, the previous selection stays.
                if (haeThisItem.StartsWith(string.Format("{0} - ", selectedMandanten)))
                {
                    cbWV_AutoErlAnfMitAusgangDatum.Text = haeThisItem;
                    return;
                }
            }

        }

        /// <summary>
        /// Stores the chosen Mandant's values only in the settings object; nothing is written to
        /// the INI here.
        /// </summary>
        private void btnMandantenSettingsOK_Click(object sender, EventArgs e)
        {
            string sSelectedMandant = this.cbMandant.Text.ToString();
            this.m_BackOfficeSettings.setWV_AutoErlAnfOhneAusgangTage(sSelectedMandant, Convert.ToInt32(this.nudWV_AutoErlAnfOhneAusgangTage.Value));
            this.m_BackOfficeSettings.setWV_AutoErlAnfMitAusgangTage(sSelectedMandant, Convert.ToInt32(this.nudWV_AutoErlAnfMitAusgangTage.Value));
            // Takes the number before the first space, e.g. "2 - Name" gives 2. This relies on an
            // item being selected, since IndexOf returns -1 for empty text.
            this.m_BackOfficeSettings.setWV_AutoErlAnfMitAusgangDatum(sSelectedMandant, (AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus)Convert.ToInt32(this.cbWV_AutoErlAnfMitAusgangDatum.Text.Substring(0, this.cbWV_AutoErlAnfMitAusgangDatum.Text.IndexOf(" "))));
        }
    }
}
