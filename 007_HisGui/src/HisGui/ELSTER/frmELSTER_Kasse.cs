/*
 * Shows and edits the tax-reporting (ELSTER) data of one register, identified by the register
 * number passed to the constructor, in a three-tab Windows Forms dialog. On Load it first works
 * out the default deviating owner firm, then reads the register, its branch, its storage branch,
 * its firm and its deviating firm into read-only info boxes and editable date, reason, hardware
 * and remark fields. Edits made after loading set a dirty flag that enables the save buttons.
 * pruefeEingaben checks the dates and their order, and schreibeDaten copies the form values onto a
 * freshly loaded register object and recomputes the reporting status and hardware display from it.
 * Closing with Retry plus DirectionPrevious lets the caller open the neighbouring register, while
 * static fields carry the window position and the selected tab over to the next instance.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace HisGui.ELSTER
{
    /// <summary>
    /// After it closes, the caller reads DialogResult (OK, Cancel or Retry) together with
    /// DirectionPrevious and DatenSpeicherung to decide what to do next.
    /// </summary>
    public class frmELSTER_Kasse : HISForm.AI_Form
    {
        /// <summary>
        /// Becomes true only as the last step of Load; txtTextBox_TextChanged ignores every change
        /// before that, so filling the text boxes while loading never marks the data as changed.
        /// </summary>
        private bool m_bGeladen;
        /// <summary>
        /// Out value of getInfoTextELSTERDatenAS; true means the register must be reported, and
        /// only then are missing hardware values painted pink and the hint about branch and firm
        /// errors shown.
        /// </summary>
        private bool m_bMeldungJN;
        /// <summary>
        /// True only when reporting is required, a recording-system object came back and the
        /// reasons/error text is non-empty; closing or navigating then asks for confirmation first.
        /// </summary>
        private bool m_bMeldungJ_Fehler;
        /// <summary>
        /// Set by the previous/next buttons just before closing with Retry; read through
        /// DirectionPrevious.
        /// </summary>
        private bool m_bDirectionPrevious;
        /// <summary>
        /// Dirty flag: set by any edit after loading, cleared by a persisting write; it also drives
        /// the Enabled state of both save buttons.
        /// </summary>
        private bool m_bDatenAenderung;
        /// <summary>
        /// Set after a persisting write and never reset, so it stays true even if the dialog is
        /// later closed with Cancel.
        /// </summary>
        private bool m_bDatenSpeicherung;
        /// <summary>
        /// Key for every AI_Kasse.getObject call in this form.
        /// </summary>
        private string m_strKasseNr = "";
        /// <summary>
        /// Filled in leseDaten from the register; read by leseDaten_Filiale, by the closing-date
        /// suggestions and by the storage-branch picker, which rejects this same branch.
        /// </summary>
        private string m_strFilialeNr = "";
        /// <summary>
        /// Changed only by leseDaten and the storage-branch picker; leseDaten_EinlagerungFiliale
        /// reads this field rather than the text box.
        /// </summary>
        private string m_strEinlagerungFilialeNr = "";
        /// <summary>
        /// Stays empty when the register's branch is not valid, and leseDaten_Firma then queries
        /// with an empty firm number.
        /// </summary>
        private string m_strFirmaNr = "";
        /// <summary>
        /// Loaded only when a default deviating firm exists; when non-empty it overrides the own
        /// firm as the filter for the storage-branch picker.
        /// </summary>
        private string m_strELSTER_AbwFirmaNr = "";
        private string m_strAISerienNrKasse = "";
        /// <summary>
        /// ISO yyyyMMdd date; when non-empty it becomes entry "A" in the closing-date suggestion
        /// list.
        /// </summary>
        private string m_strLetzterAbschlussDatumISO = "";
        /// <summary>
        /// ISO yyyyMMdd date of the last transfer, empty when none; becomes entry "D" in the
        /// suggestion list.
        /// </summary>
        private string m_strLetzteUebertragungDatumISO = "";
        /// <summary>
        /// Closing date of the register's branch, converted to ISO so it can be listed with the
        /// other suggestions.
        /// </summary>
        private string m_strFilialeSchliessungsDatumISO = "";
        /// <summary>
        /// Closing date of the storage branch in ISO form; when set it is offered in place of the
        /// branch closing date.
        /// </summary>
        private string m_strEinlagerungFilialeSchliessungsDatumISO = "";
        /// <summary>
        /// A non-empty value makes the deviating-firm controls visible, makes schreibeDaten write
        /// that field, and serves as the start value of the firm picker.
        /// </summary>
        private string m_strAgenturverkaufInhaberFirmaStandard = "";
        /// <summary>
        /// Lookup key into the agency-sale list read during Load.
        /// </summary>
        private string m_strAIKundenKennung = "";
        /// <summary>
        /// Only stores the keys; all data is read in the Load handler.
        /// </summary>
        public frmELSTER_Kasse(string strKasseNr, string strAIKundenKennung)
        {
            this.InitializeComponent();
            this.m_strKasseNr = strKasseNr;
            this.m_strAIKundenKennung = strAIKundenKennung;
        }

        /// <summary>
        /// The order matters: the default deviating firm must be known before leseDaten decides
        /// whether to show and load that field, and leseDaten must run first because it fills the
        /// branch, storage-branch, firm and deviating-firm numbers the other readers use. It also
        /// sets m_bMeldungJN before the branch and firm error texts are written, which the
        /// error-hint handler relies on.
        /// </summary>
        private void frmELSTER_Kasse_Load(object sender, EventArgs e)
        {
            SortedList<string, string> listeAgenturverkaufAIKundenKennung_InhaberFirma = MiroRo.Kasse.Misc.getListeAgenturverkaufAIKundenKennung_InhaberFirma();
            // If the customer identifier is in the agency-sale list, its firm is the default;
            // otherwise the "AbwFirma" value from the "Allgemein" section of the ELSTER ini file
            // is used, and it may be empty.
            if (listeAgenturverkaufAIKundenKennung_InhaberFirma.ContainsKey(this.m_strAIKundenKennung))
            {
                this.m_strAgenturverkaufInhaberFirmaStandard = listeAgenturverkaufAIKundenKennung_InhaberFirma[this.m_strAIKundenKennung];
            }
            else
            {
                this.m_strAgenturverkaufInhaberFirmaStandard = MiroRo.MiroRoNET.GetIni("Allgemein", "AbwFirma", "", MiroRo.ELSTER.Misc.getIniDatei());
            }
            this.leseDaten();
            this.leseDaten_Filiale();
            this.leseDaten_EinlagerungFiliale();
            this.leseDaten_Firma();
            this.leseDaten_AbwFirma();
            // (-1, -1) is the startup value, meaning no earlier instance has stored a position;
            // the designer's CenterParent start position applies then.
            if (frmELSTER_Kasse.s_oLocation.X != -1 || frmELSTER_Kasse.s_oLocation.Y != -1)
            {
                base.Location = frmELSTER_Kasse.s_oLocation;
            }
            // FormClosing keeps a non-zero index only when closing with Retry, so only
            // previous/next navigation reopens the same tab. Selecting the summary tab (index 2)
            // here also fires tabControl1_SelectedIndexChanged, which validates and recomputes the
            // summary from the loaded values.
            if (frmELSTER_Kasse.s_iTabControlSelectedIndex > 0)
            {
                this.tabControl1.SelectedIndex = frmELSTER_Kasse.s_iTabControlSelectedIndex;
                // The caret is moved to the start so the read-only summary is not shown with its
                // text selected.
                this.txtELSTERDaten.SelectionStart = 0;
                this.txtELSTERDaten.SelectionLength = 0;
            }
            
            // The tooltip sits on the captions, not on the date boxes, so it appears when hovering
            // the labels.
            string strTooltipDatum = "Datum im Format TT.MM.JJJJ, z.B. 03.05.2025";
            this.ttDatum.SetToolTip(this.lblLabelAnschaffungDatum, strTooltipDatum);
            this.ttDatum.SetToolTip(this.lblLabelInbetriebnahmeDatum, strTooltipDatum);
            this.ttDatum.SetToolTip(this.lblLabelAusserbetriebnahmeDatum, strTooltipDatum);
            this.ttDatum.SetToolTip(this.lblLabelEinlagerungDatumVon, strTooltipDatum);
            this.ttDatum.SetToolTip(this.lblLabelHardwareHerstellerModellManuell, "Kombination aus Hersteller/Marke und Modell des PCs, z.B. \"Dell Inspiron 1720\".");

            // From here on, text changes count as user edits.
            this.m_bGeladen = true;
        }
        /// <summary>
        /// Stores state in static fields for the next instance of this form.
        /// </summary>
        private void frmELSTER_Kasse_FormClosing(object sender, FormClosingEventArgs e)
        {
            frmELSTER_Kasse.s_oLocation = base.Location;
            // Only a Retry close (previous/next navigation) keeps the current tab; OK and Cancel
            // reset it to the first tab.
            frmELSTER_Kasse.s_iTabControlSelectedIndex = ((base.DialogResult == DialogResult.Retry) ? this.tabControl1.SelectedIndex : 0);
        }
        /// <summary>
        /// Resets the register-derived fields, then reads them from one register object that the
        /// using block disposes. It builds the three info boxes above the tabs, fills the editable
        /// fields and finally computes the reporting status on the same object.
        /// </summary>
        private void leseDaten()
        {
            this.m_strFilialeNr = "";
            this.m_strEinlagerungFilialeNr = "";
            this.m_strFirmaNr = "";
            this.m_strELSTER_AbwFirmaNr = "";
            this.m_strAISerienNrKasse = "";
            this.m_strLetzterAbschlussDatumISO = "";
            this.m_strLetzteUebertragungDatumISO = "";
            using (MiroRo.Basisdaten.AI_Kasse oKasse = MiroRo.Basisdaten.AI_Kasse.getObject(this.m_strKasseNr, true))
            {
                // Appends to the title rather than setting it; leseDaten runs once per instance,
                // from Load.
                this.Text += " " + this.m_strKasseNr;
                string strKasseStammdaten = "";
                // A blank name falls back to a generated one: register "5" with no name shows as
                // "Kasse 5".
                string strKasseName = ((oKasse.getName().Trim() != string.Empty) ? oKasse.getName().Trim() : ("Kasse " + this.m_strKasseNr));
                strKasseStammdaten = strKasseStammdaten + "Kasse: " + oKasse.getNummer().Trim() + " " + strKasseName + "\r\n";
                // The branch number is needed before the branch object below can be looked up.
                this.m_strFilialeNr = oKasse.getFiliale().Trim();
                strKasseStammdaten = strKasseStammdaten + "Filiale: " + this.m_strFilialeNr;
                using (MiroRo.Basisdaten.AI_Filiale oFiliale = MiroRo.Basisdaten.AI_Filiale.getObject(this.m_strFilialeNr, true))
                {
                    // For an invalid branch both its name and the firm number are left out.
                    if (oFiliale.istGueltig())
                    {
                        strKasseStammdaten = strKasseStammdaten + " " + oFiliale.getName1().Trim();
                        this.m_strFirmaNr = oFiliale.getFirma().Trim();
                    }
                }
                strKasseStammdaten += "\r\n";
                this.m_strAISerienNrKasse = oKasse.getAISerienNrKasse().Trim();
                strKasseStammdaten = strKasseStammdaten + "Seriennummer: " + this.m_strAISerienNrKasse + "\r\n";
                // The serial number is shown in brackets after the register number in the title
                // only when it is set.
                if (this.m_strAISerienNrKasse != string.Empty)
                {
                    this.Text = this.Text + " (" + this.m_strAISerienNrKasse + ")";
                }
                strKasseStammdaten = string.Concat(new string[]
                {
                    strKasseStammdaten,
                    "\u00DCbertragungsArt: ",
                    MiroRo.Kasse.Misc.getUebertragungsArtText(oKasse.getUebertragungsArt().Trim(), oKasse.getSonstigeKasseArt(), true)
                });
                // TrimEnd drops the trailing CRLF added after the last line.
                this.txtKasseStammdaten.Text = strKasseStammdaten.TrimEnd();
                string strKasseOptionen = "";
                strKasseOptionen += (oKasse.getAbfragestation() ? "Abfrage-Station (KEINE Verbuchung)\r\n" : "");
                strKasseOptionen += ((oKasse.getAbfragestationFootFit() == "1") ? "Abfragestation (FootFit-Modus) \r\n" : "");
                // Only reason 1 and reason 2 add a bracketed text; any other reason shows just
                // "Inaktiv".
                if (oKasse.getInaktiv())
                {
                    strKasseOptionen += "Inaktiv";
                    int inaktivGrund = oKasse.getInaktivGrund();
                    if (inaktivGrund != 1)
                    {
                        if (inaktivGrund == 2)
                        {
                            strKasseOptionen += " (nicht mehr nicht genutzt)";
                        }
                    }
                    else
                    {
                        strKasseOptionen += " (noch nicht genutzt)";
                    }
                    strKasseOptionen += "\r\n";
                }
                this.txtKasseOptionen.Text = strKasseOptionen.TrimEnd();
                string strSonstInfo = "";
                // The out argument writes the date straight into the field. The info line appears
                // only when the call returns true, but the suggestion list later uses the field
                // whenever it is non-empty.
                if (MiroRo.Kasse.Misc.getLetzterAbschlussDatumISO(this.m_strKasseNr, out this.m_strLetzterAbschlussDatumISO, this.m_strFilialeNr))
                {
                    strSonstInfo = strSonstInfo + "Datum letzter Abschluß: " + MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(this.m_strLetzterAbschlussDatumISO) + "\r\n";
                }
                // Year 1 is DateTime.MinValue, read here as "never transferred"; otherwise the
                // date is kept as yyyyMMdd for the suggestions and shown as dd.MM.yyyy.
                if (oKasse.getLetzteUebertragungDatum().Year > 1)
                {
                    this.m_strLetzteUebertragungDatumISO = oKasse.getLetzteUebertragungDatum().ToString("yyyyMMdd");
                    strSonstInfo = strSonstInfo + "Datum letzte \u00DCbertrag.: " + oKasse.getLetzteUebertragungDatum().ToString("dd.MM.yyyy") + "\r\n";
                }
                this.txtSonstInfo.Text = strSonstInfo.TrimEnd();
                // Dates are stored as ISO strings and shown in the German TT.MM.JJJJ form;
                // schreibeDaten converts them back.
                this.txtAnschaffungDatum.Text = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAnschaffungDatumISO().Trim());
                this.txtInbetriebnahmeDatum.Text = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getInbetriebnahmeDatumISO().Trim());
                this.txtAusserbetriebnahmeDatum.Text = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAusserbetriebnahmeDatumISO().Trim());
                this.txtAusserbetriebnahmeGrund.Text = oKasse.getAusserbetriebnahmeGrund().Trim();
                // The field and the text box are set together; because loading is not finished,
                // the text change does not trigger a re-read, so Load calls
                // leseDaten_EinlagerungFiliale explicitly.
                this.m_strEinlagerungFilialeNr = oKasse.getEinlagerungFiliale().Trim();
                this.txtEinlagerungFiliale.Text = this.m_strEinlagerungFilialeNr;
                this.txtEinlagerungDatumVon.Text = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim());
                // The deviating-firm text box is disabled in the designer, so once shown it can be
                // changed only through the picker button.
                if (this.m_strAgenturverkaufInhaberFirmaStandard != string.Empty)
                {
                    this.lblELSTER_AbwFirma.Visible = true;
                    this.txtELSTER_AbwFirma.Visible = true;
                    this.btnELSTER_AbwFirma.Visible = true;
                    this.m_strELSTER_AbwFirmaNr = oKasse.getELSTER_MeldungAbwFirma().Trim();
                    this.txtELSTER_AbwFirma.Text = this.m_strELSTER_AbwFirmaNr;
                }
                this.txtELSTER_Bemerkung.Text = oKasse.getELSTER_Bemerkungen().Trim();
                // Must run while oKasse is still inside the using block.
                this.setInfoMeldungJN_und_Hardware(oKasse);
            }
        }
        /// <summary>
        /// Asks the ELSTER helper for the summary text, the reporting flag, the reasons/error text
        /// and the recording-system data. It then colours both reason boxes and fills and checks
        /// the hardware labels. It is called from leseDaten and after every schreibeDaten run, so a
        /// preview with unsaved input refreshes everything shown here.
        /// </summary>
        private void setInfoMeldungJN_und_Hardware(MiroRo.Basisdaten.AI_Kasse oKasse)
        {
            MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem = null;
            MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem2 = null;
            string strGruendeFehlerText = "";
            string infoTextELSTERDatenAS = MiroRo.ELSTER.Misc.getInfoTextELSTERDatenAS(oKasse, out oAufzeichnungssystem, out oAufzeichnungssystem2, out this.m_bMeldungJN, out strGruendeFehlerText);
            this.txtELSTERDaten.Text = infoTextELSTERDatenAS.TrimEnd(new char[0]);
            // When not reporting, the text lists why not, in the "not reported" colour; when
            // reporting, both boxes are cleared first and repainted below only if there are
            // errors.
            if (!this.m_bMeldungJN)
            {
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Text = strGruendeFehlerText.TrimEnd();
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungN;
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Text = strGruendeFehlerText.TrimEnd();
            }
            else
            {
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText.BackColor = Control.DefaultBackColor;
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Text = "";
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.BackColor = Control.DefaultBackColor;
                this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Text = "";
            }
            // Reset before recomputing so that an error from an earlier run does not linger when
            // no recording-system object is returned.
            this.m_bMeldungJ_Fehler = false;
            if (oAufzeichnungssystem != null)
            {
                this.txtDatenTSE.Text = oAufzeichnungssystem.getInfoTextTSE().TrimEnd(new char[0]);
                if (this.m_bMeldungJN)
                {
                    // With reporting required, any non-empty text counts as an error: both boxes
                    // switch to the error colour and m_bMeldungJ_Fehler makes closing and
                    // navigation ask first.
                    this.m_bMeldungJ_Fehler = (strGruendeFehlerText != string.Empty);
                    if (this.m_bMeldungJ_Fehler)
                    {
                        this.txtMeldungN_GruendeText_MeldungJ_FehlerText.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_Fehler;
                        this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Text = strGruendeFehlerText;
                        this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.BackColor = MiroRo.ELSTER.Misc.s_Farbe_MeldungJ_Fehler;
                        this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Text = strGruendeFehlerText;
                    }
                }
                // Each of the three system-info values is checked on its own; a failing one clears
                // bSysteminfoOK and is painted pink only when the register must be reported.
                this.lblHardwareHerstellerSysteminfo.Text = oAufzeichnungssystem.HIS_HardwareHerstellerSysteminfo;
                // bSysteminfoOK becomes false as soon as any of the three system-info values is
                // missing or rejected. That is what forces the manual model field to be shown.
                bool bSysteminfoOK = true;
                if (!MiroRo.Kasse.Misc.HardwareInfoOK(this.lblHardwareHerstellerSysteminfo.Text))
                {
                    bSysteminfoOK = false;
                    this.lblHardwareHerstellerSysteminfo.BackColor = (this.m_bMeldungJN ? Color.LightPink : Color.Transparent);
                }
                else
                {
                    this.lblHardwareHerstellerSysteminfo.BackColor = Color.Transparent;
                }
                this.lblHardwareModellSysteminfo.Text = oAufzeichnungssystem.HIS_HardwareModellSysteminfo;
                if (!MiroRo.Kasse.Misc.HardwareInfoOK(this.lblHardwareModellSysteminfo.Text))
                {
                    bSysteminfoOK = false;
                    this.lblHardwareModellSysteminfo.BackColor = (this.m_bMeldungJN ? Color.LightPink : Color.Transparent);
                }
                else
                {
                    this.lblHardwareModellSysteminfo.BackColor = Color.Transparent;
                }
                // Combines manufacturer and model with an empty manual value, so an empty result
                // means system info alone yields no usable model.
                this.lblHardwareHerstellerModellSysteminfo.Text = MiroRo.Kasse.Misc.getHardwareHerstellerModell4Export(this.lblHardwareHerstellerSysteminfo.Text, this.lblHardwareModellSysteminfo.Text, "");
                if (this.lblHardwareHerstellerModellSysteminfo.Text == string.Empty)
                {
                    bSysteminfoOK = false;
                    this.lblHardwareHerstellerModellSysteminfo.BackColor = (this.m_bMeldungJN ? Color.LightPink : Color.Transparent);
                }
                else
                {
                    this.lblHardwareHerstellerModellSysteminfo.BackColor = Color.Transparent;
                }
                this.txtHardwareHerstellerModellManuell.Text = oKasse.getHardwareHerstellerModellManuell().Trim();
                // The manual field is shown when system info is insufficient, or when a manual
                // value is already stored so that it stays editable.
                this.txtHardwareHerstellerModellManuell.Visible = (!bSysteminfoOK || this.txtHardwareHerstellerModellManuell.Text != string.Empty);
                // Has to come after the manual text is set, because the export model is computed
                // from it.
                this.setLabelHardwareHerstellerModellELSTER();
                if (!this.txtHardwareHerstellerModellManuell.Visible)
                {
                    this.lblLabelHardwareHerstellerModellManuell.Visible = false;
                }
                // When system info and the export yield the same non-empty text, the export row is
                // hidden and the system-info row takes its caption, e.g. both "X Y" leaves one row
                // captioned "Modell in Meldung:".
                if (this.lblHardwareHerstellerModellSysteminfo.Text != string.Empty && this.lblHardwareHerstellerModellELSTER.Text != string.Empty && this.lblHardwareHerstellerModellSysteminfo.Text == this.lblHardwareHerstellerModellELSTER.Text)
                {
                    this.lblHardwareHerstellerModellELSTER.Visible = false;
                    this.lblLabelHardwareHerstellerModellELSTER.Visible = false;
                    this.lblLabelHardwareHerstellerModellSysteminfo.Text = this.lblLabelHardwareHerstellerModellELSTER.Text;
                }
            }
            else
            {
                // Without a recording-system object the hardware labels keep their earlier values
                // and only the TSE box is cleared.
                this.txtDatenTSE.Text = "";
            }
            // The copy on the summary tab is shown only when it has text; the copy on the first
            // tab stays visible.
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Visible = (this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Text != string.Empty);
        }
        /// <summary>
        /// Export model as the helper derives it from system-info manufacturer, model and the
        /// manual entry; it runs again on every edit of the manual field, so the preview follows
        /// typing.
        /// </summary>
        private void setLabelHardwareHerstellerModellELSTER()
        {
            this.lblHardwareHerstellerModellELSTER.Text = MiroRo.Kasse.Misc.getHardwareHerstellerModell4Export(this.lblHardwareHerstellerSysteminfo.Text, this.lblHardwareModellSysteminfo.Text, this.txtHardwareHerstellerModellManuell.Text);
            if (this.lblHardwareHerstellerModellELSTER.Text == string.Empty)
            {
                this.lblHardwareHerstellerModellELSTER.BackColor = (this.m_bMeldungJN ? Color.LightPink : Color.Transparent);
                return;
            }
            this.lblHardwareHerstellerModellELSTER.BackColor = Color.Transparent;
        }
        /// <summary>
        /// Builds the branch info and closing date; when check() fails, its error list goes into
        /// the red box, whose TextChanged handler updates the error hint on the first tab.
        /// </summary>
        private void leseDaten_Filiale()
        {
            this.m_strFilialeSchliessungsDatumISO = "";
            this.txtDatenFiliale.Text = "";
            this.txtFehlerTextFiliale.Text = "";
            this.grpFiliale.Text = "Angaben zur Betriebsst\u00e4tte / Filiale " + this.m_strFilialeNr;
            if (this.m_strFilialeNr != string.Empty)
            {
                MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette betriebsstaette = MiroRo.ELSTER.AI_ELSTER_ExportXML.getBetriebsstaette(this.m_strFilialeNr);
                this.txtDatenFiliale.Text = betriebsstaette.getInfoText().Trim();
                // The closing date comes in German form and is stored as ISO for the suggestion
                // list; an empty closing date leaves the field empty.
                this.m_strFilialeSchliessungsDatumISO = ((betriebsstaette.AusserbetriebnahmeBetrieb != string.Empty) ? MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(betriebsstaette.AusserbetriebnahmeBetrieb) : "");
                if (!betriebsstaette.check())
                {
                    this.txtFehlerTextFiliale.Text = betriebsstaette.getHIS_ListeFehlerText(null, null);
                }
            }
        }
        /// <summary>
        /// Same as the branch reader, for the storage branch; the group is hidden when there is
        /// none. It runs again whenever the storage-branch text box changes after loading.
        /// </summary>
        private void leseDaten_EinlagerungFiliale()
        {
            this.m_strEinlagerungFilialeSchliessungsDatumISO = "";
            this.txtDatenEinlagerungFiliale.Text = "";
            this.txtFehlerTextEinlagerungFiliale.Text = "";
            this.grpEinlagerungFiliale.Text = "Angaben zur Einlagerungs-Betriebsst\u00e4tte / -Filiale " + this.m_strEinlagerungFilialeNr;
            // Visibility is set before the early exit, so removing the storage branch hides a
            // group shown earlier.
            this.grpEinlagerungFiliale.Visible = (this.m_strEinlagerungFilialeNr != string.Empty);
            if (this.m_strEinlagerungFilialeNr != string.Empty)
            {
                MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAngabenZuBetriebsstaette betriebsstaette = MiroRo.ELSTER.AI_ELSTER_ExportXML.getBetriebsstaette(this.m_strEinlagerungFilialeNr);
                this.txtDatenEinlagerungFiliale.Text = betriebsstaette.getInfoText().Trim();
                this.m_strEinlagerungFilialeSchliessungsDatumISO = ((betriebsstaette.AusserbetriebnahmeBetrieb != string.Empty) ? MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(betriebsstaette.AusserbetriebnahmeBetrieb) : "");
                if (!betriebsstaette.check())
                {
                    this.txtFehlerTextEinlagerungFiliale.Text = betriebsstaette.getHIS_ListeFehlerText(null, null);
                }
            }
        }
        /// <summary>
        /// Unlike the branch readers, it queries even when the firm number is empty.
        /// </summary>
        private void leseDaten_Firma()
        {
            this.txtDatenFirma.Text = "";
            this.txtFehlerTextFirma.Text = "";
            this.grpFirma.Text = "Allg. Angaben / Firma " + this.m_strFirmaNr;
            MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAllgAngaben oAllgAngaben = MiroRo.ELSTER.AI_ELSTER_ExportXML.getAllgAngaben(this.m_strFirmaNr);
            this.txtDatenFirma.Text = oAllgAngaben.getInfoText().Trim();
            if (!oAllgAngaben.check())
            {
                this.txtFehlerTextFirma.Text = oAllgAngaben.getHIS_ListeFehlerText(null, null);
            }
        }
        /// <summary>
        /// Runs again on every change of the deviating-firm text box after loading; with no
        /// deviating firm the group is hidden and its boxes stay empty.
        /// </summary>
        private void leseDaten_AbwFirma()
        {
            this.txtDatenAbwFirma.Text = "";
            this.txtFehlerTextAbwFirma.Text = "";
            this.grpAbwFirma.Text = "Allg. Angaben / Abw. Firma " + this.m_strELSTER_AbwFirmaNr;
            this.grpAbwFirma.Visible = (this.m_strELSTER_AbwFirmaNr != string.Empty);
            if (this.m_strELSTER_AbwFirmaNr != string.Empty)
            {
                MiroRo.ELSTER.Aufzeichnung146aAufzeichnung146aAllgAngaben oAllgAngaben = MiroRo.ELSTER.AI_ELSTER_ExportXML.getAllgAngaben(this.m_strELSTER_AbwFirmaNr);
                this.txtDatenAbwFirma.Text = oAllgAngaben.getInfoText().Trim();
                if (!oAllgAngaben.check())
                {
                    this.txtFehlerTextAbwFirma.Text = oAllgAngaben.getHIS_ListeFehlerText(null, null);
                }
            }
        }
        /// <summary>
        /// Checks the inputs in a fixed order and stops at the first failure, showing a message,
        /// switching to the first tab and focusing the field concerned. Rules: each date is a valid
        /// TT.MM.JJJJ date; storage branch and storage date come together; storage is not before
        /// purchase or commissioning; decommissioning is not before purchase, commissioning or
        /// storage; a decommissioning reason requires a decommissioning date. Dates are compared as
        /// yyyyMMdd strings, where text order equals date order and equal dates pass.
        /// </summary>
        private bool pruefeEingaben()
        {
            // The format checks come first and normalise each field, so the order comparisons
            // below convert clean German dates.
            if (!this.pruefeEingaben_checkDatumDE(ref this.txtAnschaffungDatum, ref this.lblLabelAnschaffungDatum))
            {
                return false;
            }
            if (!this.pruefeEingaben_checkDatumDE(ref this.txtInbetriebnahmeDatum, ref this.lblLabelInbetriebnahmeDatum))
            {
                return false;
            }
            if (!this.pruefeEingaben_checkDatumDE(ref this.txtAusserbetriebnahmeDatum, ref this.lblLabelAusserbetriebnahmeDatum))
            {
                return false;
            }
            if (!this.pruefeEingaben_checkDatumDE(ref this.txtEinlagerungDatumVon, ref this.lblLabelEinlagerungDatumVon))
            {
                return false;
            }
            // Storage branch without a start date is rejected here, and the reverse case just
            // below.
            if (this.txtEinlagerungFiliale.Text.Trim() != string.Empty && this.txtEinlagerungDatumVon.Text.Trim() == string.Empty)
            {
                MessageBox.Show(string.Concat(new string[]
                {
                    "Eingabe f\u00fcr \"",
                    this.lblLabelEinlagerungDatumVon.Text,
                    "\" fehlt.\r\nWenn das eAs / die Kasse in einer Filiale eingelagert wurde, muss die Filiale und das Datum der Einlagerung angegeben werden!"
                }));
                if (this.tabControl1.SelectedIndex != 0)
                {
                    this.tabControl1.SelectedIndex = 0;
                }
                this.txtEinlagerungDatumVon.Focus();
                return false;
            }
            if (this.txtEinlagerungDatumVon.Text.Trim() != string.Empty)
            {
                if (this.txtEinlagerungFiliale.Text.Trim() == string.Empty)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelEinlagerungFiliale.Text,
                        "\" fehlt.\r\nWenn das eAs / die Kasse in einer Filiale eingelagert wurde, muss die Filiale und das Datum der Einlagerung angegeben werden!"
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.btnEinlagerungFiliale.Focus();
                    return false;
                }
                string strEinlagerungDatumVonISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtEinlagerungDatumVon.Text.Trim());
                // Example: purchase 03.05.2025 gives 20250503 and storage 01.04.2025 gives
                // 20250401; Compare returns a value above zero, so the input is rejected.
                if (this.txtAnschaffungDatum.Text.Trim() != string.Empty && string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtAnschaffungDatum.Text.Trim()), strEinlagerungDatumVonISO) > 0)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelEinlagerungDatumVon.Text,
                        "\" ist ung\u00fcltig.\r\nEinlagerungsdatum muss nach Anschaffungsnahmedatum liegen."
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.txtEinlagerungDatumVon.Focus();
                    return false;
                }
                if (this.txtInbetriebnahmeDatum.Text.Trim() != string.Empty && string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtInbetriebnahmeDatum.Text.Trim()), strEinlagerungDatumVonISO) > 0)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelEinlagerungDatumVon.Text,
                        "\" ist ung\u00fcltig.\r\nEinlagerungsdatum muss nach Inbetriebnahmedatum liegen."
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.txtEinlagerungDatumVon.Focus();
                    return false;
                }
            }
            // Decommissioning is compared against every other date that is filled in; empty ones
            // are skipped.
            if (this.txtAusserbetriebnahmeDatum.Text.Trim() != string.Empty)
            {
                string strAusserbetriebnahmeDatumISO = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtAusserbetriebnahmeDatum.Text.Trim());
                if (this.txtAnschaffungDatum.Text.Trim() != string.Empty && string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtAnschaffungDatum.Text.Trim()), strAusserbetriebnahmeDatumISO) > 0)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelAusserbetriebnahmeDatum.Text,
                        "\" ist ung\u00fcltig.\r\nAu\u00dferbetriebnahmedatum muss nach Anschaffungsnahmedatum liegen."
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.txtAusserbetriebnahmeDatum.Focus();
                    return false;
                }
                if (this.txtInbetriebnahmeDatum.Text.Trim() != string.Empty && string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtInbetriebnahmeDatum.Text.Trim()), strAusserbetriebnahmeDatumISO) > 0)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelAusserbetriebnahmeDatum.Text,
                        "\" ist ung\u00fcltig.\r\nAu\u00dferbetriebnahmedatum muss nach Inbetriebnahmedatum liegen."
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.txtAusserbetriebnahmeDatum.Focus();
                    return false;
                }
                if (this.txtEinlagerungDatumVon.Text.Trim() != string.Empty && string.Compare(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtEinlagerungDatumVon.Text.Trim()), strAusserbetriebnahmeDatumISO) > 0)
                {
                    MessageBox.Show(string.Concat(new string[]
                    {
                        "Eingabe f\u00fcr \"",
                        this.lblLabelAusserbetriebnahmeDatum.Text,
                        "\" ist ung\u00fcltig.\r\nAu\u00dferbetriebnahmedatum muss nach Einlagerungsdatum liegen."
                    }));
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    this.txtAusserbetriebnahmeDatum.Focus();
                    return false;
                }
            }
            // A reason without a date is rejected, but a date without a reason is allowed.
            if (this.txtAusserbetriebnahmeGrund.Text.Trim() != string.Empty && this.txtAusserbetriebnahmeDatum.Text.Trim() == string.Empty)
            {
                MessageBox.Show(string.Concat(new string[]
                {
                    "Eingabe f\u00fcr \"",
                    this.lblLabelAusserbetriebnahmeGrund.Text,
                    "\" ist ung\u00fcltig.\r\nEin Au\u00dferberiebnahmegrund darf nur eingetragen werden, wenn auch ein Au\u00dferbetriebnahmedatum eingetragen ist."
                }));
                if (this.tabControl1.SelectedIndex != 0)
                {
                    this.tabControl1.SelectedIndex = 0;
                }
                this.txtAusserbetriebnahmeGrund.Focus();
                return false;
            }
            return true;
        }
        /// <summary>
        /// An empty box is valid. Otherwise checkDatumDE returns a normalised German date or an
        /// empty string for invalid input, and a normalised value differing from the typed text
        /// replaces it, which fires TextChanged and marks the data as changed. The parameters are
        /// passed by ref, but the method never reassigns them.
        /// </summary>
        private bool pruefeEingaben_checkDatumDE(ref TextBox txtTextBox, ref HISForm.AI_Label lblLabel)
        {
            if (txtTextBox.Text.Trim() != string.Empty)
            {
                string strDatumDE = MiroRo.Misc.AI_GlobaleFunktionenCS.checkDatumDE(txtTextBox.Text.Trim());
                if (strDatumDE == string.Empty)
                {
                    MessageBox.Show("Eingabe f\u00fcr \"" + lblLabel.Text + "\" ist ung\u00fcltig.\r\nBitte geben Sie ein g\u00fcltiges Datum im Format TT.MM.JJJJ ein!");
                    if (this.tabControl1.SelectedIndex != 0)
                    {
                        this.tabControl1.SelectedIndex = 0;
                    }
                    txtTextBox.Focus();
                    return false;
                }
                if (strDatumDE != txtTextBox.Text)
                {
                    txtTextBox.Text = strDatumDE;
                }
            }
            return true;
        }
        /// <summary>
        /// Loads a fresh register object, copies the form values onto it and passes bWrite to each
        /// setter; callers use true to save and false to check or preview. Any exception yields
        /// false, and the finally block always disposes the object.
        /// </summary>
        private bool schreibeDaten(bool bWrite, bool bSetInfoMeldungJN_und_Hardware)
        {
            MiroRo.Basisdaten.AI_Kasse oKasse = null;
            bool result;
            try
            {
                oKasse = MiroRo.Basisdaten.AI_Kasse.getObject(this.m_strKasseNr, true);
                this.schreibeDaten(ref oKasse, bWrite);
                if (bWrite)
                {
                    // Only after a persisting write: the form is no longer dirty, so both save
                    // buttons are disabled until the next edit.
                    this.m_bDatenSpeicherung = true;
                    this.m_bDatenAenderung = false;
                    this.btnUebernehmen.Enabled = this.m_bDatenAenderung;
                    this.btnOK.Enabled = this.m_bDatenAenderung;
                }
                if (bSetInfoMeldungJN_und_Hardware)
                {
                    // Recomputed on the object now holding the form's values, so the status
                    // reflects the input even when nothing was saved.
                    this.setInfoMeldungJN_und_Hardware(oKasse);
                }
                result = true;
            }
            catch
            {
                // btnOK_Click keeps the dialog open on false; the other callers do not look at the
                // result.
                result = false;
            }
            finally
            {
                if (oKasse != null)
                {
                    oKasse.Dispose();
                    oKasse = null;
                }
            }
            return result;
        }
        /// <summary>
        /// Each date goes from German to ISO form before it is set.
        /// </summary>
        private void schreibeDaten(ref MiroRo.Basisdaten.AI_Kasse oKasse, bool bWrite)
        {
            oKasse.setAnschaffungDatumISO(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtAnschaffungDatum.Text.Trim()), bWrite);
            oKasse.setInbetriebnahmeDatumISO(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtInbetriebnahmeDatum.Text.Trim()), bWrite);
            oKasse.setAusserbetriebnahmeDatumISO(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtAusserbetriebnahmeDatum.Text.Trim()), bWrite);
            oKasse.setAusserbetriebnahmeGrund(this.txtAusserbetriebnahmeGrund.Text.Trim(), bWrite);
            oKasse.setEinlagerungFiliale(this.txtEinlagerungFiliale.Text.Trim(), bWrite);
            oKasse.setEinlagerungDatumVonISO(MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2ISO(this.txtEinlagerungDatumVon.Text.Trim()), bWrite);
            oKasse.setHardwareHerstellerModellManuell(this.txtHardwareHerstellerModellManuell.Text.Trim(), bWrite);
            // Written only under the same condition that made the field visible in leseDaten, so a
            // hidden field is never written.
            if (this.m_strAgenturverkaufInhaberFirmaStandard != string.Empty)
            {
                oKasse.setELSTER_MeldungAbwFirma(this.txtELSTER_AbwFirma.Text.Trim(), bWrite);
            }
            oKasse.setELSTER_Bemerkungen(this.txtELSTER_Bemerkung.Text.Trim(), bWrite);
        }
        /// <summary>
        /// Asks before discarding unsaved edits, then runs a non-persisting check so
        /// m_bMeldungJ_Fehler reflects the current input, and asks again if that input still has
        /// errors.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            if (this.m_bDatenAenderung && MessageBox.Show("Es gibt nicht gespeicherte \u00c4nderungen! M\u00f6chten Sie das Fenster trotzdem schlie\u00dfen?\r\n\r\nDie nicht gespeicherten \u00c4nderungen gehen dann verloren!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            this.schreibeDaten(false, true);
            if (this.m_bMeldungJ_Fehler && MessageBox.Show("Es gibt Fehler in den Daten! M\u00f6chten Sie das Fenster ohne Korrektur der Angaben schlie\u00dfen?\r\n\r\nDer XML-Export f\u00fcr ELSTER ist nicht m\u00f6glich, wenn es Fehler in den Daten gibt!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            base.DialogResult = DialogResult.Cancel;
            base.Close();
        }
        /// <summary>
        /// Saves after validation but keeps the dialog open.
        /// </summary>
        private void btnUebernehmen_Click(object sender, EventArgs e)
        {
            if (this.pruefeEingaben())
            {
                this.schreibeDaten(true, true);
            }
        }
        /// <summary>
        /// Validates and refreshes the status from the current input without writing it.
        /// </summary>
        private void btnPruefen_Click(object sender, EventArgs e)
        {
            if (this.pruefeEingaben())
            {
                this.schreibeDaten(false, true);
            }
        }
        /// <summary>
        /// Closes with OK only if validation passes and the write succeeded; remaining errors still
        /// need confirmation.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (this.pruefeEingaben() && this.schreibeDaten(true, true))
            {
                if (this.m_bMeldungJ_Fehler && MessageBox.Show("Es gibt Fehler in den Daten! M\u00f6chten Sie das Fenster ohne Korrektur der Angaben schlie\u00dfen?\r\n\r\nDer XML-Export f\u00fcr ELSTER ist nicht m\u00f6glich, wenn es Fehler in den Daten gibt!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
                {
                    return;
                }
                base.DialogResult = DialogResult.OK;
                base.Close();
            }
        }
        /// <summary>
        /// Same confirmations as Abbrechen; Retry tells the caller to open the previous register,
        /// and FormClosing keeps the current tab for it.
        /// </summary>
        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (this.m_bDatenAenderung && MessageBox.Show("Es gibt nicht gespeicherte \u00c4nderungen! M\u00f6chten Sie trotzdem auf die vorherige Kasse wechseln?\r\n\r\nDie nicht gespeicherten \u00c4nderungen gehen dann verloren!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            this.schreibeDaten(false, true);
            if (this.m_bMeldungJ_Fehler && MessageBox.Show("Es gibt Fehler in den Daten! M\u00f6chten Sie ohne Korrektur der Angaben auf die vorherige Kasse wechseln??\r\n\r\nDer XML-Export f\u00fcr ELSTER ist nicht m\u00f6glich, wenn es Fehler in den Daten gibt!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            this.m_bDirectionPrevious = true;
            base.DialogResult = DialogResult.Retry;
            base.Close();
        }
        /// <summary>
        /// Mirror of btnPrevious_Click with DirectionPrevious set to false.
        /// </summary>
        private void btnNext_Click(object sender, EventArgs e)
        {
            if (this.m_bDatenAenderung && MessageBox.Show("Es gibt nicht gespeicherte \u00c4nderungen! M\u00f6chten Sie trotzdem auf die n\u00e4chste Kasse wechseln?\r\n\r\nDie nicht gespeicherten \u00c4nderungen gehen dann verloren!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            this.schreibeDaten(false, true);
            if (this.m_bMeldungJ_Fehler && MessageBox.Show("Es gibt Fehler in den Daten! M\u00f6chten Sie ohne Korrektur der Angaben auf die n\u00e4chste Kasse wechseln??\r\n\r\nDer XML-Export f\u00fcr ELSTER ist nicht m\u00f6glich, wenn es Fehler in den Daten gibt!", "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
            {
                return;
            }
            this.m_bDirectionPrevious = false;
            base.DialogResult = DialogResult.Retry;
            base.Close();
        }
        /// <summary>
        /// The chosen ISO date is written in German form; the text change marks the data as
        /// changed.
        /// </summary>
        private void btnAusserbetriebnahmeDatumVorschlag_Click(object sender, EventArgs e)
        {
            string strAusserbetriebnahmeDatumISO;
            if (this.AuswahlAusserbetriebnahmeDatumVorschlag(out strAusserbetriebnahmeDatumISO))
            {
                this.txtAusserbetriebnahmeDatum.Text = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strAusserbetriebnahmeDatumISO);
            }
        }
        /// <summary>
        /// Builds up to three candidate closing dates and lets the user pick one; returns false and
        /// an empty date when nothing is available or the pick is cancelled. The storage-branch
        /// closing date "E" takes the place of the branch closing date "F". SortedList orders the
        /// keys ordinally (A, D, E, F), so with last closing 20250430, last transfer 20250502 and
        /// branch closing 20250531 the rows read A 30.04.2025, D 02.05.2025, F 31.05.2025.
        /// </summary>
        private bool AuswahlAusserbetriebnahmeDatumVorschlag(out string strAusserbetriebnahmeDatumISO)
        {
            bool result = false;
            strAusserbetriebnahmeDatumISO = "";
            SortedList<string, string> sortedList = new SortedList<string, string>();
            if (this.m_strEinlagerungFilialeNr != string.Empty && this.m_strEinlagerungFilialeSchliessungsDatumISO != string.Empty)
            {
                sortedList.Add("E", this.m_strEinlagerungFilialeSchliessungsDatumISO);
            }
            if (!sortedList.ContainsKey("E") && this.m_strFilialeNr != string.Empty && this.m_strFilialeSchliessungsDatumISO != string.Empty)
            {
                sortedList.Add("F", this.m_strFilialeSchliessungsDatumISO);
            }
            if (this.m_strLetzteUebertragungDatumISO != string.Empty)
            {
                sortedList.Add("D", this.m_strLetzteUebertragungDatumISO);
            }
            if (this.m_strLetzterAbschlussDatumISO != string.Empty)
            {
                sortedList.Add("A", this.m_strLetzterAbschlussDatumISO);
            }
            if (sortedList.Count > 0)
            {
                // Count - 1 + 1 is just Count rows; the columns are key, German date and
                // description.
                string[,] strAuswahlliste = new string[sortedList.Count - 1 + 1, 3];
                string[] spalte_Headertexte_TXT = new string[]
                {
                    "Datum",
                    "Text"
                };
                int iZeile = -1;
                foreach (KeyValuePair<string, string> current in sortedList)
                {
                    iZeile++;
                    strAuswahlliste[iZeile, 0] = current.Key;
                    strAuswahlliste[iZeile, 1] = MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(current.Value);
                    string key = current.Key;
                    // Maps the one-letter key to its description; an unknown key gets an empty
                    // description.
                    if (key != null)
                    {
                        if (!(key == "F"))
                        {
                            if (!(key == "E"))
                            {
                                if (!(key == "A"))
                                {
                                    if (key == "D")
                                    {
                                        strAuswahlliste[iZeile, 2] = "Datum letzte \u00dcbertragung";
                                    }
                                    else
                                    {
                                        strAuswahlliste[iZeile, 2] = "";
                                    }
                                }
                                else
                                {
                                    strAuswahlliste[iZeile, 2] = "Datum letzter Abschluss";
                                }
                            }
                            else
                            {
                                strAuswahlliste[iZeile, 2] = "Schlie\u00dfungsdatum Einlagerung-Filiale";
                            }
                        }
                        else
                        {
                            strAuswahlliste[iZeile, 2] = "Schlie\u00dfungsdatum Filiale";
                        }
                    }
                    else
                    {
                        strAuswahlliste[iZeile, 2] = "";
                    }
                }
                string strAuswahlKey;
                // The selection returns the key of the chosen row, and that key is looked up again
                // in sortedList to get the ISO date.
                if (AI_Selektiere.SelektiereObj(out strAuswahlKey, strAuswahlliste, "Datum", spalte_Headertexte_TXT, false, 0, 2))
                {
                    strAusserbetriebnahmeDatumISO = sortedList[strAuswahlKey];
                    result = true;
                }
            }
            return result;
        }
        /// <summary>
        /// Meaningful only when the dialog closed with DialogResult.Retry.
        /// </summary>
        public bool DirectionPrevious
        {
            get
            {
                return this.m_bDirectionPrevious;
            }
        }
        /// <summary>
        /// True if any save succeeded while this instance was open, whatever the final
        /// DialogResult.
        /// </summary>
        public bool DatenSpeicherung
        {
            get
            {
                return this.m_bDatenSpeicherung;
            }
        }
        /// <summary>
        /// Shared TextChanged handler of the editable boxes. After loading it marks the form as
        /// changed and then refreshes the display that depends on the changed box: the export
        /// model, the storage-branch info or the deviating-firm info.
        /// </summary>
        private void txtTextBox_TextChanged(object sender, EventArgs e)
        {
            if (this.m_bGeladen)
            {
                this.m_bDatenAenderung = true;
                this.btnUebernehmen.Enabled = this.m_bDatenAenderung;
                this.btnOK.Enabled = this.m_bDatenAenderung;
                string name = ((TextBox)sender).Name;
                if (name == this.txtHardwareHerstellerModellManuell.Name)
                {
                    this.setLabelHardwareHerstellerModellELSTER();
                    return;
                }
                // Works because the picker sets m_strEinlagerungFilialeNr before the text box, so
                // the re-read sees the new number.
                if (name == this.txtEinlagerungFiliale.Name)
                {
                    this.leseDaten_EinlagerungFiliale();
                    return;
                }
                if (name == this.txtELSTER_AbwFirma.Name)
                {
                    this.leseDaten_AbwFirma();
                    return;
                }
            }
        }
        /// <summary>
        /// Starts the branch picker at the current value and filters it by the deviating firm if
        /// set, otherwise by the own firm. Choosing the register's own branch is ignored, and the
        /// field is updated before the text so the TextChanged re-read uses the new number.
        /// </summary>
        private void btnEinlagerungFiliale_Click(object sender, EventArgs e)
        {
            string strEinlagerungFilialeNr = this.txtEinlagerungFiliale.Text;
            if (globaleFunktionen.AuswahlFiliale(ref strEinlagerungFilialeNr, true, (this.m_strELSTER_AbwFirmaNr != string.Empty) ? this.m_strELSTER_AbwFirmaNr : this.m_strFirmaNr) && strEinlagerungFilialeNr != this.m_strFilialeNr)
            {
                this.m_strEinlagerungFilialeNr = strEinlagerungFilialeNr;
                this.txtEinlagerungFiliale.Text = this.m_strEinlagerungFilialeNr;
            }
        }

        /// <summary>
        /// Starts at the current value or the default deviating firm; choosing the register's own
        /// firm is ignored, which keeps "deviating" distinct from the own firm.
        /// </summary>
        private void btnELSTER_AbwFirma_Click(object sender, EventArgs e)
        {
            string strELSTER_AbwFirmaNr = (this.txtELSTER_AbwFirma.Text != string.Empty) ? this.txtELSTER_AbwFirma.Text : this.m_strAgenturverkaufInhaberFirmaStandard;
            if (globaleFunktionen.AuswahlFirma(ref strELSTER_AbwFirmaNr, true) && strELSTER_AbwFirmaNr != this.m_strFirmaNr)
            {
                this.m_strELSTER_AbwFirmaNr = strELSTER_AbwFirmaNr;
                this.txtELSTER_AbwFirma.Text = this.m_strELSTER_AbwFirmaNr;
            }
        }
        /// <summary>
        /// Shared by the four branch/firm error boxes and the reasons box; the hint on the first
        /// tab appears only when reporting is required and any of the four error boxes has text.
        /// </summary>
        private void txtFehlerTextFilialeFirma_TextChanged(object sender, EventArgs e)
        {
            this.lblHinweisFehlerFilialeFirma.Visible = (this.m_bMeldungJN && (this.txtFehlerTextFiliale.Text != string.Empty || this.txtFehlerTextFirma.Text != string.Empty || this.txtFehlerTextEinlagerungFiliale.Text != string.Empty || this.txtFehlerTextAbwFirma.Text != string.Empty));
        }
        /// <summary>
        /// Index 2 is the summary tab: switching to it validates and refreshes the summary from
        /// unsaved input. A failed validation jumps back to the first tab.
        /// </summary>
        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.tabControl1.SelectedIndex == 2 && this.pruefeEingaben())
            {
                this.schreibeDaten(false, true);
            }
        }
        /// <summary>
        /// Disposing the container also releases the tooltips created with it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Builds the three tabs and the buttons and wires the events. The save buttons start
        /// disabled, the storage-branch and deviating-firm boxes are disabled so only the picker
        /// buttons change them, and with ControlBox off the dialog is closed through its buttons.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btnEnde = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tpKasse = new System.Windows.Forms.TabPage();
            this.grpTSE = new System.Windows.Forms.GroupBox();
            this.txtDatenTSE = new System.Windows.Forms.TextBox();
            this.lblHinweisFehlerFilialeFirma = new HISForm.AI_Label();
            this.btnAusserbetriebnahmeDatumVorschlag = new System.Windows.Forms.Button();
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText = new System.Windows.Forms.TextBox();
            this.btnELSTER_AbwFirma = new System.Windows.Forms.Button();
            this.txtELSTER_AbwFirma = new System.Windows.Forms.TextBox();
            this.lblELSTER_AbwFirma = new System.Windows.Forms.Label();
            this.txtELSTER_Bemerkung = new System.Windows.Forms.TextBox();
            this.AI_Label37 = new HISForm.AI_Label();
            this.btnEinlagerungFiliale = new System.Windows.Forms.Button();
            this.grpHardware = new System.Windows.Forms.GroupBox();
            this.lblHardwareHerstellerModellELSTER = new HISForm.AI_Label();
            this.lblLabelHardwareHerstellerModellELSTER = new HISForm.AI_Label();
            this.lblLabelHardwareHerstellerModellManuell = new HISForm.AI_Label();
            this.lblHardwareHerstellerModellSysteminfo = new HISForm.AI_Label();
            this.lblHardwareModellSysteminfo = new HISForm.AI_Label();
            this.lblHardwareHerstellerSysteminfo = new HISForm.AI_Label();
            this.aI_Label2 = new HISForm.AI_Label();
            this.aI_Label1 = new HISForm.AI_Label();
            this.txtHardwareHerstellerModellManuell = new System.Windows.Forms.TextBox();
            this.lblLabelHardwareHerstellerModellSysteminfo = new HISForm.AI_Label();
            this.AI_Label28 = new HISForm.AI_Label();
            this.txtAusserbetriebnahmeGrund = new System.Windows.Forms.TextBox();
            this.lblLabelAusserbetriebnahmeGrund = new HISForm.AI_Label();
            this.txtEinlagerungFiliale = new System.Windows.Forms.TextBox();
            this.lblLabelEinlagerungFiliale = new HISForm.AI_Label();
            this.txtEinlagerungDatumVon = new System.Windows.Forms.TextBox();
            this.lblLabelEinlagerungDatumVon = new HISForm.AI_Label();
            this.txtAusserbetriebnahmeDatum = new System.Windows.Forms.TextBox();
            this.lblLabelAusserbetriebnahmeDatum = new HISForm.AI_Label();
            this.txtInbetriebnahmeDatum = new System.Windows.Forms.TextBox();
            this.lblLabelInbetriebnahmeDatum = new HISForm.AI_Label();
            this.txtAnschaffungDatum = new System.Windows.Forms.TextBox();
            this.lblLabelAnschaffungDatum = new HISForm.AI_Label();
            this.tpFirmenFilialen = new System.Windows.Forms.TabPage();
            this.grpAbwFirma = new System.Windows.Forms.GroupBox();
            this.txtFehlerTextAbwFirma = new System.Windows.Forms.TextBox();
            this.txtDatenAbwFirma = new System.Windows.Forms.TextBox();
            this.grpFirma = new System.Windows.Forms.GroupBox();
            this.txtFehlerTextFirma = new System.Windows.Forms.TextBox();
            this.txtDatenFirma = new System.Windows.Forms.TextBox();
            this.grpEinlagerungFiliale = new System.Windows.Forms.GroupBox();
            this.txtFehlerTextEinlagerungFiliale = new System.Windows.Forms.TextBox();
            this.txtDatenEinlagerungFiliale = new System.Windows.Forms.TextBox();
            this.grpFiliale = new System.Windows.Forms.GroupBox();
            this.txtFehlerTextFiliale = new System.Windows.Forms.TextBox();
            this.txtDatenFiliale = new System.Windows.Forms.TextBox();
            this.tpInfo = new System.Windows.Forms.TabPage();
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2 = new System.Windows.Forms.TextBox();
            this.txtELSTERDaten = new System.Windows.Forms.TextBox();
            this.txtKasseStammdaten = new System.Windows.Forms.TextBox();
            this.txtKasseOptionen = new System.Windows.Forms.TextBox();
            this.txtSonstInfo = new System.Windows.Forms.TextBox();
            this.btnPrevious = new HISForm.AI_Button();
            this.btnNext = new HISForm.AI_Button();
            this.btnUebernehmen = new HISForm.AI_Button();
            this.btnPruefen = new HISForm.AI_Button();
            this.ttDatum = new System.Windows.Forms.ToolTip(this.components);
            this.ttHardwareHerstellerModellManuell = new System.Windows.Forms.ToolTip(this.components);
            this.tabControl1.SuspendLayout();
            this.tpKasse.SuspendLayout();
            this.grpTSE.SuspendLayout();
            this.grpHardware.SuspendLayout();
            this.tpFirmenFilialen.SuspendLayout();
            this.grpAbwFirma.SuspendLayout();
            this.grpFirma.SuspendLayout();
            this.grpEinlagerungFiliale.SuspendLayout();
            this.grpFiliale.SuspendLayout();
            this.tpInfo.SuspendLayout();
            base.SuspendLayout();
            this.btnEnde.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.btnEnde.Location = new Point(17, 729);
            this.btnEnde.Margin = new Padding(5);
            this.btnEnde.Name = "btnEnde";
            this.btnEnde.Size = new Size(267, 69);
            this.btnEnde.TabIndex = 67;
            this.btnEnde.Text = "Ende";
            this.btnOK.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnOK.Enabled = false;
            this.btnOK.Location = new Point(896, 629);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(100, 44);
            this.btnOK.TabIndex = 69;
            this.btnOK.Text = "Übernehmen\r\n+ OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnAbbruch.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.btnAbbruch.Location = new Point(12, 629);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new Size(100, 44);
            this.btnAbbruch.TabIndex = 68;
            this.btnAbbruch.Text = "Abbrechen";
            this.btnAbbruch.Click += new EventHandler(this.btnAbbruch_Click);
            this.tabControl1.Controls.Add(this.tpKasse);
            this.tabControl1.Controls.Add(this.tpFirmenFilialen);
            this.tabControl1.Controls.Add(this.tpInfo);
            this.tabControl1.Location = new Point(18, 112);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new Size(978, 511);
            this.tabControl1.TabIndex = 95;
            this.tabControl1.SelectedIndexChanged += new EventHandler(this.tabControl1_SelectedIndexChanged);
            this.tpKasse.Controls.Add(this.grpTSE);
            this.tpKasse.Controls.Add(this.lblHinweisFehlerFilialeFirma);
            this.tpKasse.Controls.Add(this.btnAusserbetriebnahmeDatumVorschlag);
            this.tpKasse.Controls.Add(this.txtMeldungN_GruendeText_MeldungJ_FehlerText);
            this.tpKasse.Controls.Add(this.btnELSTER_AbwFirma);
            this.tpKasse.Controls.Add(this.txtELSTER_AbwFirma);
            this.tpKasse.Controls.Add(this.lblELSTER_AbwFirma);
            this.tpKasse.Controls.Add(this.txtELSTER_Bemerkung);
            this.tpKasse.Controls.Add(this.AI_Label37);
            this.tpKasse.Controls.Add(this.btnEinlagerungFiliale);
            this.tpKasse.Controls.Add(this.grpHardware);
            this.tpKasse.Controls.Add(this.txtAusserbetriebnahmeGrund);
            this.tpKasse.Controls.Add(this.lblLabelAusserbetriebnahmeGrund);
            this.tpKasse.Controls.Add(this.txtEinlagerungFiliale);
            this.tpKasse.Controls.Add(this.lblLabelEinlagerungFiliale);
            this.tpKasse.Controls.Add(this.txtEinlagerungDatumVon);
            this.tpKasse.Controls.Add(this.lblLabelEinlagerungDatumVon);
            this.tpKasse.Controls.Add(this.txtAusserbetriebnahmeDatum);
            this.tpKasse.Controls.Add(this.lblLabelAusserbetriebnahmeDatum);
            this.tpKasse.Controls.Add(this.txtInbetriebnahmeDatum);
            this.tpKasse.Controls.Add(this.lblLabelInbetriebnahmeDatum);
            this.tpKasse.Controls.Add(this.txtAnschaffungDatum);
            this.tpKasse.Controls.Add(this.lblLabelAnschaffungDatum);
            this.tpKasse.Location = new Point(4, 25);
            this.tpKasse.Name = "tpKasse";
            this.tpKasse.Padding = new Padding(3);
            this.tpKasse.Size = new Size(970, 482);
            this.tpKasse.TabIndex = 0;
            this.tpKasse.Text = "ELSTER-Daten eAs / Kasse";
            this.tpKasse.UseVisualStyleBackColor = true;
            this.grpTSE.Controls.Add(this.txtDatenTSE);
            this.grpTSE.Location = new Point(494, 296);
            this.grpTSE.Name = "grpTSE";
            this.grpTSE.Size = new Size(464, 160);
            this.grpTSE.TabIndex = 117;
            this.grpTSE.TabStop = false;
            this.grpTSE.Text = "TSE-Informationen";
            this.txtDatenTSE.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtDatenTSE.Location = new Point(12, 24);
            this.txtDatenTSE.MaxLength = 15;
            this.txtDatenTSE.Multiline = true;
            this.txtDatenTSE.Name = "txtDatenTSE";
            this.txtDatenTSE.ReadOnly = true;
            this.txtDatenTSE.ScrollBars = ScrollBars.Both;
            this.txtDatenTSE.Size = new Size(440, 120);
            this.txtDatenTSE.TabIndex = 112;
            this.txtDatenTSE.WordWrap = false;
            this.lblHinweisFehlerFilialeFirma.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.lblHinweisFehlerFilialeFirma.ForeColor = Color.Red;
            this.lblHinweisFehlerFilialeFirma.Location = new Point(558, 170);
            this.lblHinweisFehlerFilialeFirma.Name = "lblHinweisFehlerFilialeFirma";
            this.lblHinweisFehlerFilialeFirma.Size = new Size(396, 43);
            this.lblHinweisFehlerFilialeFirma.TabIndex = 116;
            this.lblHinweisFehlerFilialeFirma.Text = "Bitte beachten Sie die Fehler auf der Seite \r\n\"Info Betriebsstätte (Filiale) und Allg. Angaben (Firma)\"!";
            this.lblHinweisFehlerFilialeFirma.Visible = false;
            this.btnAusserbetriebnahmeDatumVorschlag.Location = new Point(278, 95);
            this.btnAusserbetriebnahmeDatumVorschlag.Name = "btnAusserbetriebnahmeDatumVorschlag";
            this.btnAusserbetriebnahmeDatumVorschlag.Size = new Size(140, 24);
            this.btnAusserbetriebnahmeDatumVorschlag.TabIndex = 115;
            this.btnAusserbetriebnahmeDatumVorschlag.Text = "Datum vorschlagen";
            this.btnAusserbetriebnahmeDatumVorschlag.UseVisualStyleBackColor = true;
            this.btnAusserbetriebnahmeDatumVorschlag.Click += new EventHandler(this.btnAusserbetriebnahmeDatumVorschlag_Click);
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.BackColor = SystemColors.Control;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.ForeColor = Color.Black;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Location = new Point(558, 13);
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Multiline = true;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Name = "txtMeldungN_GruendeText_MeldungJ_FehlerText";
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.ReadOnly = true;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.ScrollBars = ScrollBars.Vertical;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.Size = new Size(400, 143);
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.TabIndex = 114;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText.TextChanged += new EventHandler(this.txtFehlerTextFilialeFirma_TextChanged);
            this.btnELSTER_AbwFirma.Location = new Point(243, 256);
            this.btnELSTER_AbwFirma.Name = "btnELSTER_AbwFirma";
            this.btnELSTER_AbwFirma.Size = new Size(28, 23);
            this.btnELSTER_AbwFirma.TabIndex = 113;
            this.btnELSTER_AbwFirma.Text = "...";
            this.btnELSTER_AbwFirma.UseVisualStyleBackColor = true;
            this.btnELSTER_AbwFirma.Visible = false;
            this.btnELSTER_AbwFirma.Click += new EventHandler(this.btnELSTER_AbwFirma_Click);
            this.txtELSTER_AbwFirma.Enabled = false;
            this.txtELSTER_AbwFirma.Location = new Point(189, 256);
            this.txtELSTER_AbwFirma.MaxLength = 2;
            this.txtELSTER_AbwFirma.Name = "txtELSTER_AbwFirma";
            this.txtELSTER_AbwFirma.Size = new Size(48, 22);
            this.txtELSTER_AbwFirma.TabIndex = 111;
            this.txtELSTER_AbwFirma.Visible = false;
            this.txtELSTER_AbwFirma.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblELSTER_AbwFirma.Location = new Point(16, 259);
            this.lblELSTER_AbwFirma.Name = "lblELSTER_AbwFirma";
            this.lblELSTER_AbwFirma.Size = new Size(171, 16);
            this.lblELSTER_AbwFirma.TabIndex = 112;
            this.lblELSTER_AbwFirma.Text = "Abw. Firma für Meldung:";
            this.lblELSTER_AbwFirma.Visible = false;
            this.txtELSTER_Bemerkung.Location = new Point(189, 170);
            this.txtELSTER_Bemerkung.MaxLength = 250;
            this.txtELSTER_Bemerkung.Multiline = true;
            this.txtELSTER_Bemerkung.Name = "txtELSTER_Bemerkung";
            this.txtELSTER_Bemerkung.Size = new Size(360, 80);
            this.txtELSTER_Bemerkung.TabIndex = 4;
            this.txtELSTER_Bemerkung.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.AI_Label37.AutoSize = true;
            this.AI_Label37.Location = new Point(16, 173);
            this.AI_Label37.Name = "AI_Label37";
            this.AI_Label37.Size = new Size(77, 16);
            this.AI_Label37.TabIndex = 109;
            this.AI_Label37.Text = "Bemerkung";
            this.btnEinlagerungFiliale.Location = new Point(235, 64);
            this.btnEinlagerungFiliale.Name = "btnEinlagerungFiliale";
            this.btnEinlagerungFiliale.Size = new Size(28, 23);
            this.btnEinlagerungFiliale.TabIndex = 106;
            this.btnEinlagerungFiliale.Text = "...";
            this.btnEinlagerungFiliale.UseVisualStyleBackColor = true;
            this.btnEinlagerungFiliale.Click += new EventHandler(this.btnEinlagerungFiliale_Click);
            this.grpHardware.Controls.Add(this.lblHardwareHerstellerModellELSTER);
            this.grpHardware.Controls.Add(this.lblLabelHardwareHerstellerModellELSTER);
            this.grpHardware.Controls.Add(this.lblLabelHardwareHerstellerModellManuell);
            this.grpHardware.Controls.Add(this.lblHardwareHerstellerModellSysteminfo);
            this.grpHardware.Controls.Add(this.lblHardwareModellSysteminfo);
            this.grpHardware.Controls.Add(this.lblHardwareHerstellerSysteminfo);
            this.grpHardware.Controls.Add(this.aI_Label2);
            this.grpHardware.Controls.Add(this.aI_Label1);
            this.grpHardware.Controls.Add(this.txtHardwareHerstellerModellManuell);
            this.grpHardware.Controls.Add(this.lblLabelHardwareHerstellerModellSysteminfo);
            this.grpHardware.Controls.Add(this.AI_Label28);
            this.grpHardware.Location = new Point(12, 296);
            this.grpHardware.Name = "grpHardware";
            this.grpHardware.Size = new Size(464, 160);
            this.grpHardware.TabIndex = 103;
            this.grpHardware.TabStop = false;
            this.grpHardware.Text = "Hardware-Informationen";
            this.lblHardwareHerstellerModellELSTER.Location = new Point(164, 128);
            this.lblHardwareHerstellerModellELSTER.Name = "lblHardwareHerstellerModellELSTER";
            this.lblHardwareHerstellerModellELSTER.Size = new Size(280, 16);
            this.lblHardwareHerstellerModellELSTER.TabIndex = 79;
            this.lblHardwareHerstellerModellELSTER.Text = "-";
            this.lblLabelHardwareHerstellerModellELSTER.AutoSize = true;
            this.lblLabelHardwareHerstellerModellELSTER.Location = new Point(12, 128);
            this.lblLabelHardwareHerstellerModellELSTER.Name = "lblLabelHardwareHerstellerModellELSTER";
            this.lblLabelHardwareHerstellerModellELSTER.Size = new Size(120, 16);
            this.lblLabelHardwareHerstellerModellELSTER.TabIndex = 78;
            this.lblLabelHardwareHerstellerModellELSTER.Text = "Modell in Meldung:";
            this.lblLabelHardwareHerstellerModellManuell.AutoSize = true;
            this.lblLabelHardwareHerstellerModellManuell.Location = new Point(12, 99);
            this.lblLabelHardwareHerstellerModellManuell.Name = "lblLabelHardwareHerstellerModellManuell";
            this.lblLabelHardwareHerstellerModellManuell.Size = new Size(138, 16);
            this.lblLabelHardwareHerstellerModellManuell.TabIndex = 77;
            this.lblLabelHardwareHerstellerModellManuell.Text = "Modell man. Eingabe:";
            this.lblHardwareHerstellerModellSysteminfo.Location = new Point(164, 72);
            this.lblHardwareHerstellerModellSysteminfo.Name = "lblHardwareHerstellerModellSysteminfo";
            this.lblHardwareHerstellerModellSysteminfo.Size = new Size(280, 16);
            this.lblHardwareHerstellerModellSysteminfo.TabIndex = 76;
            this.lblHardwareHerstellerModellSysteminfo.Text = "-";
            this.lblHardwareModellSysteminfo.Location = new Point(263, 50);
            this.lblHardwareModellSysteminfo.Name = "lblHardwareModellSysteminfo";
            this.lblHardwareModellSysteminfo.Size = new Size(181, 16);
            this.lblHardwareModellSysteminfo.TabIndex = 75;
            this.lblHardwareModellSysteminfo.Text = "-";
            this.lblHardwareHerstellerSysteminfo.Location = new Point(263, 24);
            this.lblHardwareHerstellerSysteminfo.Name = "lblHardwareHerstellerSysteminfo";
            this.lblHardwareHerstellerSysteminfo.Size = new Size(181, 16);
            this.lblHardwareHerstellerSysteminfo.TabIndex = 74;
            this.lblHardwareHerstellerSysteminfo.Text = "-";
            this.aI_Label2.AutoSize = true;
            this.aI_Label2.Location = new Point(164, 50);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new Size(73, 16);
            this.aI_Label2.TabIndex = 73;
            this.aI_Label2.Text = "PC Modell:";
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new Point(164, 24);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new Size(93, 16);
            this.aI_Label1.TabIndex = 72;
            this.aI_Label1.Text = "PC Hersteller: ";
            this.txtHardwareHerstellerModellManuell.Location = new Point(165, 96);
            this.txtHardwareHerstellerModellManuell.MaxLength = 100;
            this.txtHardwareHerstellerModellManuell.Name = "txtHardwareHerstellerModellManuell";
            this.txtHardwareHerstellerModellManuell.Size = new Size(280, 22);
            this.txtHardwareHerstellerModellManuell.TabIndex = 0;
            this.txtHardwareHerstellerModellManuell.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelHardwareHerstellerModellSysteminfo.AutoSize = true;
            this.lblLabelHardwareHerstellerModellSysteminfo.Location = new Point(12, 72);
            this.lblLabelHardwareHerstellerModellSysteminfo.Name = "lblLabelHardwareHerstellerModellSysteminfo";
            this.lblLabelHardwareHerstellerModellSysteminfo.Size = new Size(146, 16);
            this.lblLabelHardwareHerstellerModellSysteminfo.TabIndex = 68;
            this.lblLabelHardwareHerstellerModellSysteminfo.Text = "Modell aus Systeminfo:";
            this.AI_Label28.AutoSize = true;
            this.AI_Label28.Location = new Point(12, 24);
            this.AI_Label28.Name = "AI_Label28";
            this.AI_Label28.Size = new Size(144, 16);
            this.AI_Label28.TabIndex = 67;
            this.AI_Label28.Text = "Daten aus Systeminfo: ";
            this.txtAusserbetriebnahmeGrund.Location = new Point(189, 124);
            this.txtAusserbetriebnahmeGrund.MaxLength = 100;
            this.txtAusserbetriebnahmeGrund.Multiline = true;
            this.txtAusserbetriebnahmeGrund.Name = "txtAusserbetriebnahmeGrund";
            this.txtAusserbetriebnahmeGrund.Size = new Size(360, 40);
            this.txtAusserbetriebnahmeGrund.TabIndex = 3;
            this.txtAusserbetriebnahmeGrund.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelAusserbetriebnahmeGrund.AutoSize = true;
            this.lblLabelAusserbetriebnahmeGrund.Location = new Point(16, 127);
            this.lblLabelAusserbetriebnahmeGrund.Name = "lblLabelAusserbetriebnahmeGrund";
            this.lblLabelAusserbetriebnahmeGrund.Size = new Size(166, 16);
            this.lblLabelAusserbetriebnahmeGrund.TabIndex = 100;
            this.lblLabelAusserbetriebnahmeGrund.Text = "Grund Außerbetriebnahme";
            this.txtEinlagerungFiliale.BackColor = SystemColors.Window;
            this.txtEinlagerungFiliale.Enabled = false;
            this.txtEinlagerungFiliale.Location = new Point(189, 65);
            this.txtEinlagerungFiliale.MaxLength = 3;
            this.txtEinlagerungFiliale.Name = "txtEinlagerungFiliale";
            this.txtEinlagerungFiliale.Size = new Size(40, 22);
            this.txtEinlagerungFiliale.TabIndex = 97;
            this.txtEinlagerungFiliale.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelEinlagerungFiliale.AutoSize = true;
            this.lblLabelEinlagerungFiliale.Location = new Point(16, 68);
            this.lblLabelEinlagerungFiliale.Name = "lblLabelEinlagerungFiliale";
            this.lblLabelEinlagerungFiliale.Size = new Size(120, 16);
            this.lblLabelEinlagerungFiliale.TabIndex = 98;
            this.lblLabelEinlagerungFiliale.Text = "Lagerung in Filiale ";
            this.txtEinlagerungDatumVon.Location = new Point(407, 65);
            this.txtEinlagerungDatumVon.MaxLength = 10;
            this.txtEinlagerungDatumVon.Name = "txtEinlagerungDatumVon";
            this.txtEinlagerungDatumVon.Size = new Size(72, 22);
            this.txtEinlagerungDatumVon.TabIndex = 95;
            this.txtEinlagerungDatumVon.TextAlign = HorizontalAlignment.Right;
            this.txtEinlagerungDatumVon.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelEinlagerungDatumVon.AutoSize = true;
            this.lblLabelEinlagerungDatumVon.Location = new Point(275, 68);
            this.lblLabelEinlagerungDatumVon.Name = "lblLabelEinlagerungDatumVon";
            this.lblLabelEinlagerungDatumVon.Size = new Size(126, 16);
            this.lblLabelEinlagerungDatumVon.TabIndex = 96;
            this.lblLabelEinlagerungDatumVon.Text = "Lagerung ab Datum";
            this.txtAusserbetriebnahmeDatum.Location = new Point(189, 96);
            this.txtAusserbetriebnahmeDatum.MaxLength = 10;
            this.txtAusserbetriebnahmeDatum.Name = "txtAusserbetriebnahmeDatum";
            this.txtAusserbetriebnahmeDatum.Size = new Size(80, 22);
            this.txtAusserbetriebnahmeDatum.TabIndex = 2;
            this.txtAusserbetriebnahmeDatum.TextAlign = HorizontalAlignment.Right;
            this.txtAusserbetriebnahmeDatum.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelAusserbetriebnahmeDatum.AutoSize = true;
            this.lblLabelAusserbetriebnahmeDatum.Location = new Point(16, 99);
            this.lblLabelAusserbetriebnahmeDatum.Name = "lblLabelAusserbetriebnahmeDatum";
            this.lblLabelAusserbetriebnahmeDatum.Size = new Size(169, 16);
            this.lblLabelAusserbetriebnahmeDatum.TabIndex = 92;
            this.lblLabelAusserbetriebnahmeDatum.Text = "Datum Außerbetriebnahme";
            this.txtInbetriebnahmeDatum.Location = new Point(189, 39);
            this.txtInbetriebnahmeDatum.MaxLength = 10;
            this.txtInbetriebnahmeDatum.Name = "txtInbetriebnahmeDatum";
            this.txtInbetriebnahmeDatum.Size = new Size(80, 22);
            this.txtInbetriebnahmeDatum.TabIndex = 1;
            this.txtInbetriebnahmeDatum.TextAlign = HorizontalAlignment.Right;
            this.txtInbetriebnahmeDatum.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelInbetriebnahmeDatum.AutoSize = true;
            this.lblLabelInbetriebnahmeDatum.Location = new Point(16, 42);
            this.lblLabelInbetriebnahmeDatum.Name = "lblLabelInbetriebnahmeDatum";
            this.lblLabelInbetriebnahmeDatum.Size = new Size(143, 16);
            this.lblLabelInbetriebnahmeDatum.TabIndex = 90;
            this.lblLabelInbetriebnahmeDatum.Text = "Datum Inbetriebnahme";
            this.txtAnschaffungDatum.Location = new Point(189, 13);
            this.txtAnschaffungDatum.MaxLength = 10;
            this.txtAnschaffungDatum.Name = "txtAnschaffungDatum";
            this.txtAnschaffungDatum.Size = new Size(80, 22);
            this.txtAnschaffungDatum.TabIndex = 0;
            this.txtAnschaffungDatum.TextAlign = HorizontalAlignment.Right;
            this.txtAnschaffungDatum.TextChanged += new EventHandler(this.txtTextBox_TextChanged);
            this.lblLabelAnschaffungDatum.AutoSize = true;
            this.lblLabelAnschaffungDatum.Location = new Point(16, 16);
            this.lblLabelAnschaffungDatum.Name = "lblLabelAnschaffungDatum";
            this.lblLabelAnschaffungDatum.Size = new Size(123, 16);
            this.lblLabelAnschaffungDatum.TabIndex = 88;
            this.lblLabelAnschaffungDatum.Text = "Datum Anschaffung";
            this.tpFirmenFilialen.Controls.Add(this.grpAbwFirma);
            this.tpFirmenFilialen.Controls.Add(this.grpFirma);
            this.tpFirmenFilialen.Controls.Add(this.grpEinlagerungFiliale);
            this.tpFirmenFilialen.Controls.Add(this.grpFiliale);
            this.tpFirmenFilialen.ForeColor = SystemColors.ControlText;
            this.tpFirmenFilialen.Location = new Point(4, 25);
            this.tpFirmenFilialen.Name = "tpFirmenFilialen";
            this.tpFirmenFilialen.Padding = new Padding(3);
            this.tpFirmenFilialen.Size = new Size(970, 482);
            this.tpFirmenFilialen.TabIndex = 1;
            this.tpFirmenFilialen.Text = "Info Betriebsstätte (Filiale) und Allg. Angaben (Firma)";
            this.tpFirmenFilialen.UseVisualStyleBackColor = true;
            this.grpAbwFirma.Controls.Add(this.txtFehlerTextAbwFirma);
            this.grpAbwFirma.Controls.Add(this.txtDatenAbwFirma);
            this.grpAbwFirma.Location = new Point(494, 240);
            this.grpAbwFirma.Name = "grpAbwFirma";
            this.grpAbwFirma.Size = new Size(464, 228);
            this.grpAbwFirma.TabIndex = 114;
            this.grpAbwFirma.TabStop = false;
            this.grpAbwFirma.Text = "Allg. Angaben / Abw. Firma";
            this.txtFehlerTextAbwFirma.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtFehlerTextAbwFirma.BackColor = SystemColors.Control;
            this.txtFehlerTextAbwFirma.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtFehlerTextAbwFirma.ForeColor = Color.Red;
            this.txtFehlerTextAbwFirma.Location = new Point(12, 162);
            this.txtFehlerTextAbwFirma.MaxLength = 15;
            this.txtFehlerTextAbwFirma.Multiline = true;
            this.txtFehlerTextAbwFirma.Name = "txtFehlerTextAbwFirma";
            this.txtFehlerTextAbwFirma.ReadOnly = true;
            this.txtFehlerTextAbwFirma.ScrollBars = ScrollBars.Vertical;
            this.txtFehlerTextAbwFirma.Size = new Size(440, 56);
            this.txtFehlerTextAbwFirma.TabIndex = 112;
            this.txtFehlerTextAbwFirma.TextChanged += new EventHandler(this.txtFehlerTextFilialeFirma_TextChanged);
            this.txtDatenAbwFirma.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtDatenAbwFirma.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtDatenAbwFirma.Location = new Point(12, 20);
            this.txtDatenAbwFirma.MaxLength = 15;
            this.txtDatenAbwFirma.Multiline = true;
            this.txtDatenAbwFirma.Name = "txtDatenAbwFirma";
            this.txtDatenAbwFirma.ReadOnly = true;
            this.txtDatenAbwFirma.ScrollBars = ScrollBars.Both;
            this.txtDatenAbwFirma.Size = new Size(440, 136);
            this.txtDatenAbwFirma.TabIndex = 111;
            this.txtDatenAbwFirma.WordWrap = false;
            this.grpFirma.Controls.Add(this.txtFehlerTextFirma);
            this.grpFirma.Controls.Add(this.txtDatenFirma);
            this.grpFirma.Location = new Point(494, 12);
            this.grpFirma.Name = "grpFirma";
            this.grpFirma.Size = new Size(464, 228);
            this.grpFirma.TabIndex = 113;
            this.grpFirma.TabStop = false;
            this.grpFirma.Text = "Allg. Angaben / Firma";
            this.txtFehlerTextFirma.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtFehlerTextFirma.BackColor = SystemColors.Control;
            this.txtFehlerTextFirma.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtFehlerTextFirma.ForeColor = Color.Red;
            this.txtFehlerTextFirma.Location = new Point(12, 162);
            this.txtFehlerTextFirma.MaxLength = 15;
            this.txtFehlerTextFirma.Multiline = true;
            this.txtFehlerTextFirma.Name = "txtFehlerTextFirma";
            this.txtFehlerTextFirma.ReadOnly = true;
            this.txtFehlerTextFirma.ScrollBars = ScrollBars.Vertical;
            this.txtFehlerTextFirma.Size = new Size(440, 56);
            this.txtFehlerTextFirma.TabIndex = 112;
            this.txtFehlerTextFirma.TextChanged += new EventHandler(this.txtFehlerTextFilialeFirma_TextChanged);
            this.txtDatenFirma.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtDatenFirma.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtDatenFirma.Location = new Point(12, 20);
            this.txtDatenFirma.MaxLength = 15;
            this.txtDatenFirma.Multiline = true;
            this.txtDatenFirma.Name = "txtDatenFirma";
            this.txtDatenFirma.ReadOnly = true;
            this.txtDatenFirma.ScrollBars = ScrollBars.Both;
            this.txtDatenFirma.Size = new Size(440, 136);
            this.txtDatenFirma.TabIndex = 111;
            this.txtDatenFirma.WordWrap = false;
            this.grpEinlagerungFiliale.Controls.Add(this.txtFehlerTextEinlagerungFiliale);
            this.grpEinlagerungFiliale.Controls.Add(this.txtDatenEinlagerungFiliale);
            this.grpEinlagerungFiliale.Location = new Point(12, 240);
            this.grpEinlagerungFiliale.Name = "grpEinlagerungFiliale";
            this.grpEinlagerungFiliale.Size = new Size(464, 228);
            this.grpEinlagerungFiliale.TabIndex = 113;
            this.grpEinlagerungFiliale.TabStop = false;
            this.grpEinlagerungFiliale.Text = "Angaben zur  Einlagerungs-Betriebsstätte / -Filiale";
            this.txtFehlerTextEinlagerungFiliale.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtFehlerTextEinlagerungFiliale.BackColor = SystemColors.Control;
            this.txtFehlerTextEinlagerungFiliale.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtFehlerTextEinlagerungFiliale.ForeColor = Color.Red;
            this.txtFehlerTextEinlagerungFiliale.Location = new Point(12, 162);
            this.txtFehlerTextEinlagerungFiliale.MaxLength = 15;
            this.txtFehlerTextEinlagerungFiliale.Multiline = true;
            this.txtFehlerTextEinlagerungFiliale.Name = "txtFehlerTextEinlagerungFiliale";
            this.txtFehlerTextEinlagerungFiliale.ReadOnly = true;
            this.txtFehlerTextEinlagerungFiliale.ScrollBars = ScrollBars.Vertical;
            this.txtFehlerTextEinlagerungFiliale.Size = new Size(440, 56);
            this.txtFehlerTextEinlagerungFiliale.TabIndex = 112;
            this.txtFehlerTextEinlagerungFiliale.TextChanged += new EventHandler(this.txtFehlerTextFilialeFirma_TextChanged);
            this.txtDatenEinlagerungFiliale.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtDatenEinlagerungFiliale.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtDatenEinlagerungFiliale.Location = new Point(12, 20);
            this.txtDatenEinlagerungFiliale.MaxLength = 15;
            this.txtDatenEinlagerungFiliale.Multiline = true;
            this.txtDatenEinlagerungFiliale.Name = "txtDatenEinlagerungFiliale";
            this.txtDatenEinlagerungFiliale.ReadOnly = true;
            this.txtDatenEinlagerungFiliale.ScrollBars = ScrollBars.Both;
            this.txtDatenEinlagerungFiliale.Size = new Size(440, 136);
            this.txtDatenEinlagerungFiliale.TabIndex = 111;
            this.txtDatenEinlagerungFiliale.WordWrap = false;
            this.grpFiliale.Controls.Add(this.txtFehlerTextFiliale);
            this.grpFiliale.Controls.Add(this.txtDatenFiliale);
            this.grpFiliale.Location = new Point(12, 12);
            this.grpFiliale.Name = "grpFiliale";
            this.grpFiliale.Size = new Size(464, 228);
            this.grpFiliale.TabIndex = 105;
            this.grpFiliale.TabStop = false;
            this.grpFiliale.Text = "Angaben zur Betriebsstätte / Filiale";
            this.txtFehlerTextFiliale.BackColor = SystemColors.Control;
            this.txtFehlerTextFiliale.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtFehlerTextFiliale.ForeColor = Color.Red;
            this.txtFehlerTextFiliale.Location = new Point(12, 162);
            this.txtFehlerTextFiliale.MaxLength = 15;
            this.txtFehlerTextFiliale.Multiline = true;
            this.txtFehlerTextFiliale.Name = "txtFehlerTextFiliale";
            this.txtFehlerTextFiliale.ReadOnly = true;
            this.txtFehlerTextFiliale.ScrollBars = ScrollBars.Vertical;
            this.txtFehlerTextFiliale.Size = new Size(440, 56);
            this.txtFehlerTextFiliale.TabIndex = 112;
            this.txtFehlerTextFiliale.TextChanged += new EventHandler(this.txtFehlerTextFilialeFirma_TextChanged);
            this.txtDatenFiliale.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtDatenFiliale.Location = new Point(12, 20);
            this.txtDatenFiliale.MaxLength = 15;
            this.txtDatenFiliale.Multiline = true;
            this.txtDatenFiliale.Name = "txtDatenFiliale";
            this.txtDatenFiliale.ReadOnly = true;
            this.txtDatenFiliale.ScrollBars = ScrollBars.Both;
            this.txtDatenFiliale.Size = new Size(440, 136);
            this.txtDatenFiliale.TabIndex = 111;
            this.txtDatenFiliale.WordWrap = false;
            this.tpInfo.Controls.Add(this.txtMeldungN_GruendeText_MeldungJ_FehlerText2);
            this.tpInfo.Controls.Add(this.txtELSTERDaten);
            this.tpInfo.Location = new Point(4, 25);
            this.tpInfo.Name = "tpInfo";
            this.tpInfo.Size = new Size(970, 482);
            this.tpInfo.TabIndex = 2;
            this.tpInfo.Text = "Info ELSTER-Daten (Zusammenfassung)";
            this.tpInfo.UseVisualStyleBackColor = true;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.BackColor = SystemColors.Control;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.ForeColor = Color.Black;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Location = new Point(542, 12);
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Multiline = true;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Name = "txtMeldungN_GruendeText_MeldungJ_FehlerText2";
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.ReadOnly = true;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.ScrollBars = ScrollBars.Vertical;
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.Size = new Size(400, 136);
            this.txtMeldungN_GruendeText_MeldungJ_FehlerText2.TabIndex = 91;
            this.txtELSTERDaten.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.txtELSTERDaten.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtELSTERDaten.Location = new Point(12, 12);
            this.txtELSTERDaten.MaxLength = 15;
            this.txtELSTERDaten.Multiline = true;
            this.txtELSTERDaten.Name = "txtELSTERDaten";
            this.txtELSTERDaten.ReadOnly = true;
            this.txtELSTERDaten.ScrollBars = ScrollBars.Vertical;
            this.txtELSTERDaten.Size = new Size(950, 456);
            this.txtELSTERDaten.TabIndex = 90;
            this.txtKasseStammdaten.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtKasseStammdaten.Location = new Point(20, 12);
            this.txtKasseStammdaten.MaxLength = 15;
            this.txtKasseStammdaten.Multiline = true;
            this.txtKasseStammdaten.Name = "txtKasseStammdaten";
            this.txtKasseStammdaten.ReadOnly = true;
            this.txtKasseStammdaten.ScrollBars = ScrollBars.Vertical;
            this.txtKasseStammdaten.Size = new Size(320, 88);
            this.txtKasseStammdaten.TabIndex = 112;
            this.txtKasseOptionen.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtKasseOptionen.Location = new Point(346, 12);
            this.txtKasseOptionen.MaxLength = 15;
            this.txtKasseOptionen.Multiline = true;
            this.txtKasseOptionen.Name = "txtKasseOptionen";
            this.txtKasseOptionen.ReadOnly = true;
            this.txtKasseOptionen.ScrollBars = ScrollBars.Vertical;
            this.txtKasseOptionen.Size = new Size(320, 88);
            this.txtKasseOptionen.TabIndex = 113;
            this.txtSonstInfo.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txtSonstInfo.Location = new Point(672, 12);
            this.txtSonstInfo.MaxLength = 15;
            this.txtSonstInfo.Multiline = true;
            this.txtSonstInfo.Name = "txtSonstInfo";
            this.txtSonstInfo.ReadOnly = true;
            this.txtSonstInfo.ScrollBars = ScrollBars.Vertical;
            this.txtSonstInfo.Size = new Size(320, 88);
            this.txtSonstInfo.TabIndex = 114;
            this.btnPrevious.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.btnPrevious.Location = new Point(408, 629);
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Size = new Size(100, 44);
            this.btnPrevious.TabIndex = 115;
            this.btnPrevious.Text = "<-  Zurück";
            this.btnPrevious.Click += new EventHandler(this.btnPrevious_Click);
            this.btnNext.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.btnNext.Location = new Point(516, 629);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new Size(100, 44);
            this.btnNext.TabIndex = 1;
            this.btnNext.Text = "Vor  ->";
            this.btnNext.Click += new EventHandler(this.btnNext_Click);
            this.btnUebernehmen.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnUebernehmen.Enabled = false;
            this.btnUebernehmen.Location = new Point(790, 629);
            this.btnUebernehmen.Name = "btnUebernehmen";
            this.btnUebernehmen.Size = new Size(100, 44);
            this.btnUebernehmen.TabIndex = 0;
            this.btnUebernehmen.Text = "Übernehmen\r\n";
            this.btnUebernehmen.Click += new EventHandler(this.btnUebernehmen_Click);
            this.btnPruefen.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnPruefen.Location = new Point(684, 629);
            this.btnPruefen.Name = "btnPruefen";
            this.btnPruefen.Size = new Size(100, 44);
            this.btnPruefen.TabIndex = 118;
            this.btnPruefen.Text = "Prüfen";
            this.btnPruefen.Click += new EventHandler(this.btnPruefen_Click);
            base.AutoScaleDimensions = new SizeF(8f, 16f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(1008, 681);
            base.ControlBox = false;
            base.Controls.Add(this.btnPruefen);
            base.Controls.Add(this.btnUebernehmen);
            base.Controls.Add(this.btnNext);
            base.Controls.Add(this.btnPrevious);
            base.Controls.Add(this.txtSonstInfo);
            base.Controls.Add(this.txtKasseOptionen);
            base.Controls.Add(this.txtKasseStammdaten);
            base.Controls.Add(this.tabControl1);
            base.Controls.Add(this.btnOK);
            base.Controls.Add(this.btnAbbruch);
            base.Controls.Add(this.btnEnde);
            this.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            base.Margin = new Padding(4);
            base.Name = "frmELSTER_Kasse";
            base.SizeGripStyle = SizeGripStyle.Hide;
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "ELSTER-Daten eAs / Kasse";
            this.FormClosing += new FormClosingEventHandler(this.frmELSTER_Kasse_FormClosing);
            this.Load += new EventHandler(this.frmELSTER_Kasse_Load);
            this.tabControl1.ResumeLayout(false);
            this.tpKasse.ResumeLayout(false);
            this.tpKasse.PerformLayout();
            this.grpTSE.ResumeLayout(false);
            this.grpTSE.PerformLayout();
            this.grpHardware.ResumeLayout(false);
            this.grpHardware.PerformLayout();
            this.tpFirmenFilialen.ResumeLayout(false);
            this.grpAbwFirma.ResumeLayout(false);
            this.grpAbwFirma.PerformLayout();
            this.grpFirma.ResumeLayout(false);
            this.grpFirma.PerformLayout();
            this.grpEinlagerungFiliale.ResumeLayout(false);
            this.grpEinlagerungFiliale.PerformLayout();
            this.grpFiliale.ResumeLayout(false);
            this.grpFiliale.PerformLayout();
            this.tpInfo.ResumeLayout(false);
            this.tpInfo.PerformLayout();
            base.ResumeLayout(false);
            base.PerformLayout();
        }
        /// <summary>
        /// Shared by all instances; (-1, -1) means no position has been stored yet.
        /// </summary>
        private static Point s_oLocation = new Point(-1, -1);
        /// <summary>
        /// Shared by all instances; written on close and restored on Load only when greater than
        /// zero.
        /// </summary>
        private static int s_iTabControlSelectedIndex = 0;
        private IContainer components;
        private HISForm.AI_Button btnEnde;
        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        private TabControl tabControl1;
        private TabPage tpKasse;
        private TabPage tpFirmenFilialen;
        internal TextBox txtELSTER_Bemerkung;
        internal HISForm.AI_Label AI_Label37;
        internal Button btnEinlagerungFiliale;
        internal GroupBox grpHardware;
        internal TextBox txtHardwareHerstellerModellManuell;
        internal HISForm.AI_Label lblLabelHardwareHerstellerModellSysteminfo;
        internal HISForm.AI_Label AI_Label28;
        internal TextBox txtAusserbetriebnahmeGrund;
        internal HISForm.AI_Label lblLabelAusserbetriebnahmeGrund;
        internal TextBox txtEinlagerungFiliale;
        internal HISForm.AI_Label lblLabelEinlagerungFiliale;
        internal TextBox txtEinlagerungDatumVon;
        internal HISForm.AI_Label lblLabelEinlagerungDatumVon;
        internal TextBox txtAusserbetriebnahmeDatum;
        internal HISForm.AI_Label lblLabelAusserbetriebnahmeDatum;
        internal TextBox txtInbetriebnahmeDatum;
        internal HISForm.AI_Label lblLabelInbetriebnahmeDatum;
        internal TextBox txtAnschaffungDatum;
        internal HISForm.AI_Label lblLabelAnschaffungDatum;
        internal GroupBox grpFiliale;
        internal TextBox txtDatenFiliale;
        internal TextBox txtFehlerTextFiliale;
        internal GroupBox grpEinlagerungFiliale;
        internal TextBox txtFehlerTextEinlagerungFiliale;
        internal TextBox txtDatenEinlagerungFiliale;
        internal GroupBox grpFirma;
        internal TextBox txtFehlerTextFirma;
        internal TextBox txtDatenFirma;
        internal GroupBox grpAbwFirma;
        internal TextBox txtFehlerTextAbwFirma;
        internal TextBox txtDatenAbwFirma;
        internal TextBox txtKasseStammdaten;
        internal TextBox txtKasseOptionen;
        internal Button btnELSTER_AbwFirma;
        internal TextBox txtELSTER_AbwFirma;
        internal Label lblELSTER_AbwFirma;
        internal TextBox txtSonstInfo;
        internal HISForm.AI_Label aI_Label1;
        internal HISForm.AI_Label aI_Label2;
        internal HISForm.AI_Label lblHardwareModellSysteminfo;
        internal HISForm.AI_Label lblHardwareHerstellerSysteminfo;
        internal HISForm.AI_Label lblHardwareHerstellerModellSysteminfo;
        internal HISForm.AI_Label lblLabelHardwareHerstellerModellManuell;
        internal HISForm.AI_Label lblLabelHardwareHerstellerModellELSTER;
        internal HISForm.AI_Label lblHardwareHerstellerModellELSTER;
        /// <summary>
        /// Holds the same text and colour as its copy on the summary tab;
        /// setInfoMeldungJN_und_Hardware always sets both together.
        /// </summary>
        internal TextBox txtMeldungN_GruendeText_MeldungJ_FehlerText;
        internal Button btnAusserbetriebnahmeDatumVorschlag;
        private HISForm.AI_Button btnPrevious;
        private HISForm.AI_Button btnNext;
        private HISForm.AI_Button btnUebernehmen;
        internal HISForm.AI_Label lblHinweisFehlerFilialeFirma;
        private GroupBox grpTSE;
        internal TextBox txtDatenTSE;
        private HISForm.AI_Button btnPruefen;
        private ToolTip ttDatum;
        private ToolTip ttHardwareHerstellerModellManuell;
        private TabPage tpInfo;
        internal TextBox txtMeldungN_GruendeText_MeldungJ_FehlerText2;
        internal TextBox txtELSTERDaten;
    }
}
