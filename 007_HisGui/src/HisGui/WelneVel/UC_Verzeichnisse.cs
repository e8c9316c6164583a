/*
 * Shows and edits one folder setting kept in netz.ini under section Verzeichnisse, key Dateien.
 * The constructor fills the text box from the file, the "..." button picks a folder in a dialog,
 * and speichern checks the trimmed text before writing it back.
 */
using System;
using System.IO;
using System.Windows.Forms;

using HisSqlLib;

namespace HisGui.WelneVel
{
    /// <summary>
    /// The "Verzeichnisse" panel of frmEinstellungen: the data folder of netz.ini in the program's
    /// folder (section Verzeichnisse, key Dateien, where HisConnection finds the dBase files).
    /// </summary>
    public class UC_Verzeichnisse : UserControl
    {
        private HISForm.AI_Label lblDateien;
        private TextBox txtDateien;
        private HISForm.AI_Button btnDateien;

        public UC_Verzeichnisse()
        {
            InitializeComponent();
            txtDateien.Text = new IniFile(netzIni())["Verzeichnisse"]["Dateien"];
        }

        private static string netzIni()
        {
            // The file is looked up in the current working directory at each call, so a change of
            // that directory between loading and saving makes them use different files.
            return Path.Combine(Directory.GetCurrentDirectory(), "netz.ini");
        }

        /// <summary>
        /// Writes the folder to netz.ini; false (and nothing written) when the folder does not exist.
        /// </summary>
        public bool speichern()
        {
            string strDateien = txtDateien.Text.Trim();
            // An empty text skips the check and is saved as an empty value; backslashes become the
            // platform separator only for the existence check, while the text is saved as typed.
            if (strDateien != "" && !Directory.Exists(strDateien.Replace('\\', Path.DirectorySeparatorChar)))
            {
                MessageBox.Show("Verzeichnis " + strDateien + " existiert nicht.");
                return false;
            }
            new IniFile(netzIni())["Verzeichnisse"]["Dateien"] = strDateien;
            return true;
        }

        private void btnDateien_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dlg = new FolderBrowserDialog())
            {
                dlg.SelectedPath = txtDateien.Text;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    txtDateien.Text = dlg.SelectedPath;
            }
        }

        private void InitializeComponent()
        {
            this.lblDateien = new HISForm.AI_Label();
            this.txtDateien = new TextBox();
            this.btnDateien = new HISForm.AI_Button();
            this.SuspendLayout();
            this.lblDateien.Location = new System.Drawing.Point(16, 24);
            this.lblDateien.Name = "lblDateien";
            this.lblDateien.Size = new System.Drawing.Size(120, 22);
            this.lblDateien.Text = "Dateien";
            this.txtDateien.Location = new System.Drawing.Point(140, 22);
            this.txtDateien.Name = "txtDateien";
            this.txtDateien.Size = new System.Drawing.Size(360, 22);
            this.txtDateien.TabIndex = 0;
            this.btnDateien.Location = new System.Drawing.Point(508, 21);
            this.btnDateien.Name = "btnDateien";
            this.btnDateien.Size = new System.Drawing.Size(32, 24);
            this.btnDateien.TabIndex = 1;
            this.btnDateien.Text = "...";
            this.btnDateien.Click += new EventHandler(this.btnDateien_Click);
            this.Controls.Add(this.lblDateien);
            this.Controls.Add(this.txtDateien);
            this.Controls.Add(this.btnDateien);
            this.Name = "UC_Verzeichnisse";
            this.Size = new System.Drawing.Size(560, 80);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
