/*
 * Edits the mobile app settings on a three-tab form: global display settings, settings for each
 * licensed AppID, image-import options and the licence count. On load, old debug files are deleted
 * and ladeEinstellungen builds a sorted list of settings objects keyed by AppID, with key 0
 * holding the global values and keys 1..Anzahl one per licensed app, then pushes them into the
 * controls. Save handlers copy control values back into list entries and call schreibeIni; the
 * global and licence saves then rerun ladeEinstellungen to rebuild the list and the controls.
 * Licence and image-import editing are two-click toggles kept in bool fields: the first click
 * unlocks the controls and hides Ende, the second saves. The QR-code handler first saves the
 * selected app, then reads connection data from a connector ini file and writes a QR-code file
 * into a folder the user picks.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using HISForm;
using HisUsr;
using TaldeVik;
using MiroRo;
using MiroRo.MobileApp;

namespace HisGui.MobileApp
{
    public partial class frmMobileApp_Einstellungen : AI_Form
    {
        #region Variablen

        /// <summary>
        /// Settings per AppID; key 0 is the global entry and keys 1..Anzahl are the licensed apps,
        /// so Anzahl 3 gives four entries, keyed 0 to 3. The handlers index it with the number
        /// parsed from cbAppId.Text, so every value listed in cbAppId must exist as a key here.
        /// </summary>
        SortedList<int, AI_MobileApp_AppSettings> m_slistAppIdMobileApp_AppSettings = new SortedList<int,AI_MobileApp_AppSettings>();
        /// <summary>
        /// Path of the module's ini file; the QR-code handler uses it to remember the last chosen
        /// output folder under section QRCode, key Verzeichnis.
        /// </summary>
        string m_strIniDatei;
        /// <summary>
        /// Licence settings whose Anzahl sets how many AppIDs exist; it is replaced each time
        /// ladeEinstellungen runs.
        /// </summary>
        AI_MobileApp_LizenzSettings m_oMobileApp_LizenzSettings;
        /// <summary>
        /// True while the licence tab is in edit mode, between the first (password-checked) click
        /// and the saving click of btnLizenz_EinstellungenBearbeiten.
        /// </summary>
        bool m_bLizenzEinstellungenBearbeiten;
        /// <summary>
        /// Image-import settings (pool path and mode), recreated by ladeEinstellungen and written
        /// back by the image-import edit button.
        /// </summary>
        AI_MobileApp_BilderuploadSettings m_oMobileApp_BilderuploadSettings;
        /// <summary>
        /// True while the image-import controls are unlocked for editing; it is toggled only by
        /// btnBildimport_EinstellungenBearbeiten_Click.
        /// </summary>
        bool m_bBildimportEinstellungenBearbeiten;

        #endregion Variablen

        #region Konstruktoren und Destruktoren

        /// <summary>
        /// The designer must build the controls first, because the fields set here and the load
        /// handler both work on those controls.
        /// </summary>
        public frmMobileApp_Einstellungen()
        {
            InitializeComponent();

            // The ini path is stored once here and used later only when the QR-code folder is read
            // or remembered.
            m_strIniDatei = AI_MobileApp.getIniDatei();
        }

        #endregion Konstruktoren und Destruktoren

        #region Ereignismethoden

        /// <summary>
        /// Behandelt das Click-Ereignis des Ende-Buttons.
        /// </summary>
        /// <param name="sender"><see cref="System.Object"/>, welches das Ereignis ausgelöst hat.</param>
        /// <param name="e"><see cref="System.EventArgs"/>-Objekt, das die Ereignisdaten enthält.</param>
        private void btnEnde_Click(object sender, EventArgs e)
        {
            Close();
        }

        #endregion Ereignismethoden
        
        /// <summary>
        /// Runs once when the form loads: it translates the plain WinForms texts, removes old debug
        /// files from the debug file's folder and then fills every control through
        /// ladeEinstellungen.
        /// </summary>
        private void frmMobileApp_Einstellungen_Load(object sender, EventArgs e)
        {
            translateNonAIControls();
            //alle Debug-Dateien, die älter als 30 Tage sind löschen
            string strDebugDatei = AI_MobileApp.getDebugDatei();
            // Every file in the folder of the debug file is checked, not just files that look like
            // debug files; a file with no usable date in its path is kept.
            string[] strDateien = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(strDebugDatei));
            foreach (string strDatei in strDateien)
            {
                //Datum aus Namen entnehmen:
                string strDatum = "";
                // Takes the eight characters after the first underscore of the full path. The
                // length check makes sure they exist: with the underscore at index 10, the path
                // must have at least 19 characters.
                if (strDatei.Contains("_") && strDatei.Length >= strDatei.IndexOf("_") + 9)
                    strDatum = strDatei.Substring(strDatei.IndexOf("_") + 1, 8);
                // Both values are yyyyMMdd strings of equal length, so the ordinal string
                // comparison below sorts them in date order; any name date before the cut-off 30
                // days back counts as old.
                string strAltesDatum = DateTime.Now.AddDays(-30d).ToString("yyyyMMdd");
                // A failed delete, for example of a file that is locked, is swallowed so that
                // cleanup can never stop the form from loading.
                if (strDatum != "" && string.Compare(strDatum, strAltesDatum) < 0)
                    try { System.IO.File.Delete(strDatei); }
                    catch { }
            }

            // Loading happens after cleanup and translation, so the settings are pushed into
            // controls whose texts are already final.
            ladeEinstellungen();
        }
        
        #region weitere Methoden

        /// <summary>
        /// Übersetzt die Benutzeroberfläche in die eigestellte Sprache falls es sich nicht um ein AI-Control
        /// handelt (z.B. GroupBox), da diese bereits beim Laden des Moduls übersetzt wurden.
        /// </summary>
        private void translateNonAIControls()
        {
            // The designer texts carry a "|"-separated number triple that matches these DBGetText
            // arguments; these lines swap them for the looked-up text, because these control types
            // are not handled by the AI-control translation.
            gbEinstellungen_Global.Text = DBCode.DBGetText(121, 4, 5);
            gbEinstellungen_AppId.Text = DBCode.DBGetText(121, 4, 11);
            tpBildimport.Text = DBCode.DBGetText(121, 4, 3);
            // The import group box keeps no caption; the tab page title above already names it.
            gbEinstellungen_Import.Text = "";
            tpLizenzEinstellungen.Text = DBCode.DBGetText(121, 4, 4);
        }

        /// <summary>
        /// Rebuilds all state from the settings classes and refreshes every control. It is called
        /// on load and after a global or licence save, so any unsaved per-app edits shown in the
        /// form are replaced, and the app group goes back to AppID 1.
        /// </summary>
        private void ladeEinstellungen()
        {
            //Lizenzeinstellungen einlesen:
            m_oMobileApp_LizenzSettings = new AI_MobileApp_LizenzSettings();

            //Einstellungen-Objekt für jede AppID einlesen:
            m_slistAppIdMobileApp_AppSettings.Clear();
            // The loop runs from 0 to Anzahl inclusive, so the global entry 0 exists even when
            // Anzahl is 0; Anzahl 2 creates entries 0, 1 and 2.
            for (int i = 0; i <= m_oMobileApp_LizenzSettings.Anzahl; i++)
                m_slistAppIdMobileApp_AppSettings.Add(i, new AI_MobileApp_AppSettings(i));

            //Lizenzeinstellungen anzeigen:
            nudLizenz_Anzahl.Value = m_oMobileApp_LizenzSettings.Anzahl;
            // The licence edit button is shown only when the current user's id equals
            // int.MaxValue; for any other user the licence count stays read-only.
            btnLizenz_EinstellungenBearbeiten.Visible = ((USR_User)USR_HisMandant.Exemplar()).GetId() == int.MaxValue;

            //Globale Umsatz-Anzeigeeinstellungen:
            chkUmsatzVergleichszeitraumHIS.Checked = m_slistAppIdMobileApp_AppSettings[0].UmsatzVergleichszeitraumHIS;
            // Setting SelectedIndex raises cbUmsatzFilialanzeige_SelectedIndexChanged, which fills
            // the group box the same way as the branch below. This cast relies on the enum values
            // matching the combo item order, with ALLE at index 0.
            cbUmsatzFilialanzeige.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialanzeige;
            // With ALLE no branch group applies, so the group text is cleared and locked; for
            // whitelist or blacklist it shows the stored group and can be edited.
            if (m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialanzeige == AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
            {
                txtUmsatzFilialgruppe.Text = "";
                txtUmsatzFilialgruppe.Enabled = false;
            }
            else
            {
                txtUmsatzFilialgruppe.Text = m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialgruppe;
                txtUmsatzFilialgruppe.Enabled = true;
            }
            // The enum value is used directly as the item index, so it must lie within the six
            // listed name formats, 0 to 5.
            cbUmsatzFilialName.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialName;

            //Globale Artikel-Anzeigeeinstellungen:
            cbArtikelFilialanzeige.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialanzeige;
            // This uses the same ALLE rule as the sales display, applied to the article display's
            // branch group.
            if (m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialanzeige == AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
            {
                txtArtikelFilialgruppe.Text = "";
                txtArtikelFilialgruppe.Enabled = false;
            }
            else
            {
                txtArtikelFilialgruppe.Text = m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialgruppe;
                txtArtikelFilialgruppe.Enabled = true;
            }
            cbArtikelFilialName.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialName;
            // Valid enum values match the three model-family items, 0 to 2, in the same order.
            cbArtikelVerwandtschaftenModellfamilie.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[0].ArtikelVerwandtschaftenModellfamilie;
            chkArtikelVerwandtschaftenMitBild.Checked = m_slistAppIdMobileApp_AppSettings[0].ArtikelVerwandtschaftenMitBild;

            //App-spezifische Einstellungen:
            if (m_oMobileApp_LizenzSettings.Anzahl == 0)
            {
                // Without licences there are no AppIDs to edit, so the app group is hidden and the
                // licence tab is brought to the front.
                gbEinstellungen_AppId.Visible = false;
                //Einstellungen Lizenz-Schlüssel werden angezeigt:
                TabControl1.SelectedTab = tpLizenzEinstellungen;
            }
            else
            {
                gbEinstellungen_AppId.Visible = true;
                // Items are rebuilt on each load, so a lowered licence count removes the extra
                // AppIDs from the list.
                cbAppId.Items.Clear();
                for (int i = 1; i <= m_oMobileApp_LizenzSettings.Anzahl; i++)
                    cbAppId.Items.Add(Convert.ToString(i));    
                // AppID 1 is always shown first after a load, because it exists whenever Anzahl is
                // at least 1.
                setzeEinstellungen_AppId(1);
            }

            //Import-Einstellungen:
            m_oMobileApp_BilderuploadSettings = new AI_MobileApp_BilderuploadSettings();
            // The import settings are read fresh on each load; the controls stay disabled until
            // the image-import edit button unlocks them.
            txtBildimport_Bildpool.Text = m_oMobileApp_BilderuploadSettings.Bildpool;
            // Each stored mode selects one radio button; any value other than the first two modes
            // falls to the third button.
            switch (m_oMobileApp_BilderuploadSettings.Modus)
            {
                case AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_DURCH_APPBILD_ERSETZEN:
                    radBildimport_Modus_0.Checked = true;
                    break;
                case AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_IN_BILDPOOL:
                    radBildimport_Modus_1.Checked = true;
                    break;
                default:
                    radBildimport_Modus_2.Checked = true;
                    break;
            }
        }

        /// <summary>
        /// Pushes one AppID's stored settings into the app group. The order matters because several
        /// of these assignments raise change events that read cbAppId.Text.
        /// </summary>
        private void setzeEinstellungen_AppId(int iAppId)
        {
            // With a DropDownList combo, setting Text selects the matching item, so
            // cbAppId_SelectedIndexChanged can run again here. It must come first because the
            // filter handlers parse cbAppId.Text to find the entry.
            cbAppId.Text = Convert.ToString(iAppId);
            txtNotiz_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].Notiz;
            chkUmsatzEinstellungenGlobal_AppId.Checked = m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzEinstellungenGlobal;
            // A change of index here runs cbUmsatzFilialanzeige_AppId_SelectedIndexChanged, which
            // may clear or enable the group box; the next line then sets the stored text.
            cbUmsatzFilialanzeige_AppId.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialanzeige;
            txtUmsatzFilialgruppe_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe;
            chkArtikelEinstellungenGlobal_AppId.Checked = m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelEinstellungenGlobal;
            cbArtikelFilialanzeige_AppId.SelectedIndex = (int)m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialanzeige;
            txtArtikelFilialgruppe_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe;
            // User and device are only displayed here; the per-app save never writes them back.
            txtUser_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].User;
            txtPassword_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].Password;
            txtDevice_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].Device;
            // Releasing a licence only makes sense when a device is bound to the AppID, so the
            // button is disabled when Device is empty.
            btnLizenzFreigabe_AppId.Enabled = m_slistAppIdMobileApp_AppSettings[iAppId].Device != string.Empty;
        }

        #endregion weitere Methoden

        #region Globale Einstellungen Events

        /// <summary>
        /// Index 0 (all branches) clears and locks the group box; any other index restores the
        /// saved global group, not the text the user typed earlier.
        /// </summary>
        private void cbUmsatzFilialanzeige_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cbUmsatzFilialanzeige.SelectedIndex == 0)
            {
                txtUmsatzFilialgruppe.Text = "";
                txtUmsatzFilialgruppe.Enabled = false;
            }
            else
            {
                txtUmsatzFilialgruppe.Text = m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialgruppe;
                txtUmsatzFilialgruppe.Enabled = true;
            }
        }

        /// <summary>
        /// This is the same rule as the sales filter, applied to the global article branch group.
        /// </summary>
        private void cbArtikelFilialanzeige_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cbArtikelFilialanzeige.SelectedIndex == 0)
            {
                txtArtikelFilialgruppe.Text = "";
                txtArtikelFilialgruppe.Enabled = false;
            }
            else
            {
                txtArtikelFilialgruppe.Text = m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialgruppe;
                txtArtikelFilialgruppe.Enabled = true;
            }
        }

        /// <summary>
        /// Copies the global controls into entry 0 and writes only that entry. Per-app entries are
        /// not written here, even those that use the global values.
        /// </summary>
        private void btnEinstellungenSpeichern_Click(object sender, EventArgs e)
        {
            //Globale Umsatzanzeige ändern (AppID=0):
            m_slistAppIdMobileApp_AppSettings[0].UmsatzVergleichszeitraumHIS = chkUmsatzVergleichszeitraumHIS.Checked;
            // A group is stored only for whitelist or blacklist; with ALLE it is saved as an empty
            // string, so a stale group never stays behind.
            m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbUmsatzFilialanzeige.SelectedIndex;
            if (m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialgruppe = txtUmsatzFilialgruppe.Text.Trim();
            else
                m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialgruppe = "";
            m_slistAppIdMobileApp_AppSettings[0].UmsatzFilialName = (AI_MobileApp_AppSettings.EMobileApp_FilialName)cbUmsatzFilialName.SelectedIndex;
            //Globale Artikelanzeige ändern (AppID=0):
            m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbArtikelFilialanzeige.SelectedIndex;
            if (m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialgruppe = txtArtikelFilialgruppe.Text.Trim();
            else
                m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialgruppe = "";
            m_slistAppIdMobileApp_AppSettings[0].ArtikelFilialName = (AI_MobileApp_AppSettings.EMobileApp_FilialName)cbArtikelFilialName.SelectedIndex;
            m_slistAppIdMobileApp_AppSettings[0].ArtikelVerwandtschaftenModellfamilie = (AI_MobileApp_AppSettings.EMobileApp_VerwandtschaftenModellfamilie)cbArtikelVerwandtschaftenModellfamilie.SelectedIndex;
            m_slistAppIdMobileApp_AppSettings[0].ArtikelVerwandtschaftenMitBild = chkArtikelVerwandtschaftenMitBild.Checked;
            //Einstellungen in INI schreiben:
            m_slistAppIdMobileApp_AppSettings[0].schreibeIni();
            // After the write, ladeEinstellungen rebuilds the list and the controls, so the form
            // shows what was stored.
            ladeEinstellungen();
        }

        #endregion Globale Einstellungen Events

        #region Einstellungen AppId Events

        /// <summary>
        /// The text of the selected item is the AppID, because items are added as "1".."Anzahl".
        /// </summary>
        private void cbAppId_SelectedIndexChanged(object sender, EventArgs e)
        {
            setzeEinstellungen_AppId(Convert.ToInt32(cbAppId.Text));
        }

        /// <summary>
        /// A checked global box means this app follows entry 0, so its own sales filter controls
        /// are locked.
        /// </summary>
        private void chkUmsatzEinstellungenGlobal_AppId_CheckedChanged(object sender, EventArgs e)
        {
            // Locking the combo here does not clear the values already shown; on save they are
            // ignored while the box is checked.
            cbUmsatzFilialanzeige_AppId.Enabled = !chkUmsatzEinstellungenGlobal_AppId.Checked;
            txtUmsatzFilialgruppe_AppId.Enabled = !chkUmsatzEinstellungenGlobal_AppId.Checked;
        }

        /// <summary>
        /// Index 0 clears and locks the app's group box; otherwise the group stored for the current
        /// AppID is shown, not any text typed earlier.
        /// </summary>
        private void cbUmsatzFilialanzeige_AppId_SelectedIndexChanged(object sender, EventArgs e)
        {
            int iAppId = Convert.ToInt32(cbAppId.Text);
            if (cbUmsatzFilialanzeige_AppId.SelectedIndex == 0)
            {
                txtUmsatzFilialgruppe_AppId.Text = "";
                txtUmsatzFilialgruppe_AppId.Enabled = false;
            }
            else
            {
                txtUmsatzFilialgruppe_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe;
                txtUmsatzFilialgruppe_AppId.Enabled = true;
            }
        }

        /// <summary>
        /// This mirrors the sales checkbox for the article filter of the selected app.
        /// </summary>
        private void chkArtikelEinstellungenGlobal_AppId_CheckedChanged(object sender, EventArgs e)
        {
            cbArtikelFilialanzeige_AppId.Enabled = !chkArtikelEinstellungenGlobal_AppId.Checked;
            txtArtikelFilialgruppe_AppId.Enabled = !chkArtikelEinstellungenGlobal_AppId.Checked;
        }

        /// <summary>
        /// This mirrors the sales handler for the article branch group of the selected app.
        /// </summary>
        private void cbArtikelFilialanzeige_AppId_SelectedIndexChanged(object sender, EventArgs e)
        {
            int iAppId = Convert.ToInt32(cbAppId.Text);
            if (cbArtikelFilialanzeige_AppId.SelectedIndex == 0)
            {
                txtArtikelFilialgruppe_AppId.Text = "";
                txtArtikelFilialgruppe_AppId.Enabled = false;
            }
            else
            {
                txtArtikelFilialgruppe_AppId.Text = m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe;
                txtArtikelFilialgruppe_AppId.Enabled = true;
            }
        }

        /// <summary>
        /// Writes the app group into the entry of the AppID shown in cbAppId; device and user are
        /// left unchanged.
        /// </summary>
        private void btnEinstellungenSpeichern_AppId_Click(object sender, EventArgs e)
        {
            int iAppId = Convert.ToInt32(cbAppId.Text);
            m_slistAppIdMobileApp_AppSettings[iAppId].Notiz = txtNotiz_AppId.Text.Trim();
            m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzEinstellungenGlobal = chkUmsatzEinstellungenGlobal_AppId.Checked;
            // With the global box checked, the app receives a copy of the global combo and group
            // values as they now stand in the form, even if they are not yet saved to entry 0.
            if (chkUmsatzEinstellungenGlobal_AppId.Checked)
            {
                m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbUmsatzFilialanzeige.SelectedIndex;
                if (m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                    m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe = txtUmsatzFilialgruppe.Text.Trim();
                else
                    m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe = "";
            }
            else
            {
                m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbUmsatzFilialanzeige_AppId.SelectedIndex;
                if (m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                    m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe = txtUmsatzFilialgruppe_AppId.Text.Trim();
                else
                    m_slistAppIdMobileApp_AppSettings[iAppId].UmsatzFilialgruppe = "";
            }
            // The article block follows the same pattern: global values are copied when the box is
            // checked, otherwise the app's own controls are used.
            m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelEinstellungenGlobal = chkArtikelEinstellungenGlobal_AppId.Checked;
            if (chkArtikelEinstellungenGlobal_AppId.Checked)
            {
                m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbArtikelFilialanzeige.SelectedIndex;
                if (m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                    m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe = txtArtikelFilialgruppe.Text.Trim();
                else
                    m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe = "";
            }
            else
            {
                m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialanzeige = (AI_MobileApp_AppSettings.EMobileApp_Filialanzeige)cbArtikelFilialanzeige_AppId.SelectedIndex;
                if (m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.ALLE)
                    m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe = txtArtikelFilialgruppe_AppId.Text.Trim();
                else
                    m_slistAppIdMobileApp_AppSettings[iAppId].ArtikelFilialgruppe = "";
            }
            // The password is stored trimmed, so leading or trailing spaces typed into the box are
            // dropped.
            m_slistAppIdMobileApp_AppSettings[iAppId].Password = txtPassword_AppId.Text.Trim();
            // Only this AppID's entry is written; the form is not reloaded afterwards.
            m_slistAppIdMobileApp_AppSettings[iAppId].schreibeIni();
        }

        #endregion Einstellungen AppId Events

        #region Lizenz Einstellungen

        /// <summary>
        /// Two-click toggle. The first click requires SysPass_4 and unlocks the count; the second
        /// click saves it, clears AppIDs that are no longer licensed and reloads the form.
        /// </summary>
        private void btnLizenz_EinstellungenBearbeiten_Click(object sender, EventArgs e)
        {
            if (m_bLizenzEinstellungenBearbeiten)
            {
                // The old count is kept so a change can be detected and the removed AppIDs can be
                // found.
                int iAnzahlAlt = m_oMobileApp_LizenzSettings.Anzahl;
                //alle Settings speichern:
                m_oMobileApp_LizenzSettings.Anzahl = (int)nudLizenz_Anzahl.Value;
                // The new count is written before the extra entries are cleared.
                m_oMobileApp_LizenzSettings.schreibeIni();
                //Wenn die Anzahl der freigeschalteten Apps verändert wurde:
                if (m_oMobileApp_LizenzSettings.Anzahl != iAnzahlAlt)
                {
                    // This notice is shown for any change of the count, whether it goes up or
                    // down.
                    MessageBox.Show("Die Änderung der Lizenzen muss an die Buchhaltung gemeldet werden!");
                    //Bei Löschung der AppIds muss in den überflüssigen Zeilen alles gelöscht werden:
                    if (m_oMobileApp_LizenzSettings.Anzahl < iAnzahlAlt)
                    {
                        // Lowering the count from 5 to 2 clears entries 3, 4 and 5. This must run
                        // before ladeEinstellungen, which rebuilds the list only up to the new
                        // count, so those entries could no longer be reached afterwards.
                        for (int i = m_oMobileApp_LizenzSettings.Anzahl + 1; i <= iAnzahlAlt; i++)
                        {
                            // Each removed entry is reset and written, and its device binding is
                            // written as well.
                            m_slistAppIdMobileApp_AppSettings[i].reset();
                            m_slistAppIdMobileApp_AppSettings[i].schreibeIni();
                            if (i > 0)
                                m_slistAppIdMobileApp_AppSettings[i].schreibeIni_Device();
                        }
                    }

                }
                // The reload rebuilds the list and cbAppId for the new count before the visibility
                // lines below use Anzahl.
                ladeEinstellungen();
                // The button caption goes back to its normal text once saving is done.
                btnLizenz_EinstellungenBearbeiten.Text = DBCode.DBGetText(121, 4, 16);

                //Wenn die Lizenzen gelöscht wurden, gibt es auch keine App-Einstellungen mehr:
                if (m_oMobileApp_LizenzSettings.Anzahl == 0 && iAnzahlAlt != 0)
                    this.Close();
            }
            else
            {
                // Entering edit mode requires SysPass_4; if it fails, the method returns before
                // the toggle, so nothing is unlocked.
                if (HisUsr.HisPasswordForm.SysPass_4())
                    btnLizenz_EinstellungenBearbeiten.Text = DBCode.DBGetText(121, 4, 17);
                else
                    return;
            }
            // In edit mode the global group, the app group and Ende are hidden, so the user can
            // leave only through the saving click.
            m_bLizenzEinstellungenBearbeiten = !m_bLizenzEinstellungenBearbeiten;
            nudLizenz_Anzahl.Enabled = m_bLizenzEinstellungenBearbeiten;
            gbEinstellungen_Global.Visible = !m_bLizenzEinstellungenBearbeiten;
            // The app group comes back only if licences remain, matching the rule in
            // ladeEinstellungen.
            gbEinstellungen_AppId.Visible = !m_bLizenzEinstellungenBearbeiten && m_oMobileApp_LizenzSettings.Anzahl != 0;
            btnEnde.Visible = !m_bLizenzEinstellungenBearbeiten;
        }

        #endregion Lizenz Einstellungen

        #region AppID Einstellungen

        private int Kalenderwoche(DateTime dtDatum)
        {
            System.Globalization.DateTimeFormatInfo oDtfi = System.Globalization.DateTimeFormatInfo.CurrentInfo;
            return oDtfi.Calendar.GetWeekOfYear(dtDatum, oDtfi.CalendarWeekRule, oDtfi.FirstDayOfWeek);
        }

        /// <summary>
        /// Requires SysPass_2, then shows the password box text as it is now, which may be an
        /// unsaved edit.
        /// </summary>
        private void btnPasswortAnzeige_AppId_Click(object sender, EventArgs e)
        {
            if (HisUsr.HisPasswordForm.SysPass_2())
                MessageBox.Show(txtPassword_AppId.Text.Trim());
        }

        /// <summary>
        /// Requires SysPass_4, then clears the device bound to the selected AppID, both in the form
        /// and in storage.
        /// </summary>
        private void btnLizenzFreigabe_AppId_Click(object sender, EventArgs e)
        {
            if (HisUsr.HisPasswordForm.SysPass_4())
            {
                int iAppId = Convert.ToInt32(cbAppId.Text);
                
                txtDevice_AppId.Text = "";
                m_slistAppIdMobileApp_AppSettings[iAppId].Device = "";
                // Only the device part is written, so other unsaved edits in the app group are not
                // stored by this button.
                m_slistAppIdMobileApp_AppSettings[iAppId].schreibeIni_Device();
                // The button stays disabled until setzeEinstellungen_AppId loads an AppID that has
                // a device again.
                btnLizenzFreigabe_AppId.Enabled = false;
            }
        }

        #endregion AppID Einstellungen

        #region QR-Code

        /// <summary>
        /// The app group is saved first, so the QR code is built from the same values that are
        /// stored.
        /// </summary>
        private void btnQRCode_AppId_Click(object sender, EventArgs e)
        {
            //automatisch alles Speichern:
            btnEinstellungenSpeichern_AppId_Click(btnEinstellungenSpeichern_AppId, new EventArgs());

            // The AppID is read after the save, from the selection the save just used.
            int iAppId = Convert.ToInt32(cbAppId.Text);
            //HisCloudConnectorWin*.ini-Datei in %User%-Ordner raussuchen:
            string[] strDateien = System.IO.Directory.GetFiles(DBCode.GetUSER(), "HisCloudConnectorWin*.ini");
            string pfad;
            DialogResult diaResult;
            // With no connector ini the QR code cannot be built; with exactly one, that file is
            // used without asking.
            if (strDateien.Length == 0)
            {
                MessageBox.Show("Es wurde keine Konfigurationsdatei (.ini-Datei) für das Programm \"HisCloudConnectorWin\" gefunden.\r\nQR-Code kann nicht erstellt werden!");
                return;
            }
            else if (strDateien.Length > 1)
            {
                MessageBox.Show("Es wurdem mehrere mögliche Konfigurationsdateien (.ini-Datei) für das Programm \"HisCloudConnectorWin\" gefunden.\r\nBitte wählen Sie im nächsten Dialog die .ini-Datei aus, aus der die Verbindungsdaten in den QR-Code übernommen werden sollen!");
                // The current directory is saved because the file dialog can change it; it is
                // restored right after the dialog.
                pfad = System.Environment.CurrentDirectory;
                OpenFileDialog fDia = new OpenFileDialog();
                fDia.InitialDirectory = DBCode.GetUSER();
                fDia.Filter = "ini-Datei (*.ini)|HisCloudConnectorWin*.ini";
                fDia.CheckFileExists = true;
                diaResult = fDia.ShowDialog();
                System.Environment.CurrentDirectory = pfad;
                //Dateinamen in Großbuchstaben umwandeln (bei Windows unwichtig, aber^wegen IndexOf-Methode):
                for (int i = 0; i < strDateien.Length; i++)
                    strDateien[i] = strDateien[i].ToUpper();
                // The chosen file is accepted only if it is one of the files found. Both sides are
                // upper-cased, so the check ignores case; the chosen path then replaces the first
                // array slot, which is read below.
                if (diaResult == DialogResult.OK && fDia.FileName != string.Empty)
                {
                    //Gewählte .ini-Datei muss in der Liste der gefundenen .ini-Dateien sein:
                    if (Array.IndexOf<string>(strDateien, fDia.FileName.ToUpper()) > -1)
                        strDateien[0] = fDia.FileName;
                    else
                    {
                        MessageBox.Show("Die gewählte Konfigurationsdatei (.ini-Datei) ist ungültig.\r\nQR-Code kann nicht erstellt werden!");
                        return;
                    }
                }
                else
                    return;
            }
            //Connection-Daten aus .ini-Datei auslesen:
            string strConnection_SysId = MiroRo.MiroRoNET.GetIni("Connection", "sysid", "", strDateien[0]);
            // The key is stored encrypted and decrypted only when present; both sysid and the
            // decrypted key must be non-empty to go on.
            string strConnection_SysKey_Crypt = MiroRo.MiroRoNET.GetIni("Connection", "syskey_crypt", string.Empty, strDateien[0]);
            string strConnection_SysKey = "";
            if (strConnection_SysKey_Crypt != string.Empty)
                strConnection_SysKey = MiroRo.QuaneNex.Entschluesselung(strConnection_SysKey_Crypt, HisCloudLib.Basis.Misc.CryptoKey);
            if (strConnection_SysId == string.Empty || strConnection_SysKey == string.Empty)
            {
                MessageBox.Show("Es konnten keine Verbindungsdaten aus der Konfigurationsdatei (.ini-Datei) für das Programm \"HisCloudConnectorWin\" ermittelt werden.\r\nQR-Code kann nicht erstellt werden!");
                return;
            }
            //Verzeichnis wählen in die die QR-Code-Datei abgelegt werden soll:
            MessageBox.Show("Bitte wählen Sie das Verzeichnis, indem die QR-Code-Datei erzeugt werden soll.");
            // The last used output folder is read from the module ini and offered as the start
            // folder only if it still exists.
            string strQRCODE_Verzeichnis = MiroRo.MiroRoNET.GetIni("QRCode", "Verzeichnis", "", m_strIniDatei);
            //wichtig, bei FolderBrowserDialog wird das aktuelle Verzeichnis geändert:
            pfad = System.Environment.CurrentDirectory;
            FolderBrowserDialog fDia2 = new FolderBrowserDialog();
            //Verzeichnis nur vorgeben, wenn das Verzeichnis existiert:
            if (strQRCODE_Verzeichnis != string.Empty && System.IO.Directory.Exists(strQRCODE_Verzeichnis))
                fDia2.SelectedPath = strQRCODE_Verzeichnis;
            diaResult = fDia2.ShowDialog();
            // The current directory is restored whatever the user picked, before the result is
            // checked.
            System.Environment.CurrentDirectory = pfad;
            // A cancelled dialog or a missing folder ends the method quietly, with nothing
            // remembered and nothing written.
            if (diaResult == DialogResult.OK && System.IO.Directory.Exists(fDia2.SelectedPath))
            {
                strQRCODE_Verzeichnis = fDia2.SelectedPath;
                //gewähltes Verzeichnis merken:
                MiroRo.MiroRoNET.SetIni(strQRCODE_Verzeichnis, "QRCode", "Verzeichnis", m_strIniDatei);
                // The selected app's entry builds the QR file from the connection data and returns
                // its path, which is shown to the user.
                string strDatei_QRCode = m_slistAppIdMobileApp_AppSettings[iAppId].createQRCode(strConnection_SysId, strConnection_SysKey, strQRCODE_Verzeichnis);
                MessageBox.Show(string.Format("Der QR-Code wurde in folgender Datei gespeichert:\r\n{0}", strDatei_QRCode));
            }
        }

        #endregion QR-Code (AppId)

        #region Bild-Import Einstellungen

        /// <summary>
        /// Two-click toggle for the import settings. The first click only unlocks the controls; the
        /// second checks the pool path, saves it and locks them again.
        /// </summary>
        private void btnBildimport_EinstellungenBearbeiten_Click(object sender, EventArgs e)
        {
            if (m_bBildimportEinstellungenBearbeiten)
            {
                // An empty path or a folder that does not exist returns before the toggle, so the
                // form stays in edit mode with the focus on the path box.
                if (txtBildimport_Bildpool.Text.Trim() == string.Empty)
                {
                    MessageBox.Show("Bitte geben Sie einen Pfad für den Bildpool ein!");
                    txtBildimport_Bildpool.Focus();
                    return;
                }
                if (!System.IO.Directory.Exists(txtBildimport_Bildpool.Text.Trim()))
                {
                    MessageBox.Show("Verzeichnis " + txtBildimport_Bildpool.Text.Trim() + " existiert nicht. Bitte geben Sie einen Pfad für den Bildpool ein!");
                    txtBildimport_Bildpool.Focus();
                    return;
                }
                //Alles speichern:
                m_oMobileApp_BilderuploadSettings.Bildpool = txtBildimport_Bildpool.Text.Trim();
                // Each radio button maps to one mode; when neither of the first two is checked,
                // the third mode is saved.
                if (radBildimport_Modus_0.Checked)
                    m_oMobileApp_BilderuploadSettings.Modus = AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_DURCH_APPBILD_ERSETZEN;
                else if (radBildimport_Modus_1.Checked)
                    m_oMobileApp_BilderuploadSettings.Modus = AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_IN_BILDPOOL;
                else
                    m_oMobileApp_BilderuploadSettings.Modus = AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN;
                m_oMobileApp_BilderuploadSettings.schreibeIni();
                btnBildimport_EinstellungenBearbeiten.Text = DBCode.DBGetText(121, 4, 16);
            }
            else
                btnBildimport_EinstellungenBearbeiten.Text = DBCode.DBGetText(121, 4, 17);
            // The flag flips after a save or an unlock, and every import control and Ende follow
            // it.
            m_bBildimportEinstellungenBearbeiten = !m_bBildimportEinstellungenBearbeiten;
            txtBildimport_Bildpool.Enabled = m_bBildimportEinstellungenBearbeiten;
            btnBildimport_Bildpool.Enabled = m_bBildimportEinstellungenBearbeiten;
            radBildimport_Modus_0.Enabled = m_bBildimportEinstellungenBearbeiten;
            radBildimport_Modus_1.Enabled = m_bBildimportEinstellungenBearbeiten;
            radBildimport_Modus_2.Enabled = m_bBildimportEinstellungenBearbeiten;
            btnEnde.Visible = !m_bBildimportEinstellungenBearbeiten;
        }

        /// <summary>
        /// Lets the user pick the pool folder; the text box changes only on OK with a folder that
        /// exists.
        /// </summary>
        private void btnBildimport_Bildpool_Click(object sender, EventArgs e)
        {
            //wichtig, bei FolderBrowserDialog wird das aktuelle Verzeichnis geändert:
            string pfad = System.Environment.CurrentDirectory;
            FolderBrowserDialog fDia2 = new FolderBrowserDialog();
            fDia2.ShowNewFolderButton = true;
            if (fDia2.ShowDialog() == DialogResult.OK && System.IO.Directory.Exists(fDia2.SelectedPath))
                txtBildimport_Bildpool.Text = fDia2.SelectedPath;
            // The current directory is restored after the dialog, whatever the result.
            System.Environment.CurrentDirectory = pfad;
        }

        #endregion Bild-Import Einstellungen
    }
}
