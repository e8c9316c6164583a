/*
 * Shows a dialog that asks only for a shelf value. On load it is prefilled from m_strRegal set by
 * the caller, or else from the static value kept from the last OK. OK checks the value in either
 * ERP mode. On failure it shows a message and keeps the dialog open. The text is then stored in
 * both the instance and the static field.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using HISConstant;
using TaldeVik;
using HISForm;

namespace LanlaZo
{
  /// <summary>
  /// Zusammenfassung für PPCEingabeRegal.
  /// </summary>
  public class PPCEingabeRegal : AI_Form
  {
    private System.Windows.Forms.Button BtnOK;
    private System.Windows.Forms.Button BtnAbbrechen;
    private System.Windows.Forms.TextBox TxtRegal;
    private System.Windows.Forms.Label LblRegal;
    public string m_strRegal;

    /// <summary>
    /// Shared by all instances, so the last entered shelf prefills later dialogs.
    /// </summary>
    private static string s_strRegal = null;
    /// <summary>
    /// Erforderliche Designervariable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    public PPCEingabeRegal()
    {
      //
      // Erforderlich für Windows Form-Designer-Unterstützung
      //
      InitializeComponent();
      // Database texts set here replace the designer's default captions.
      Text = DBCode.DBGetText(101, 4, 0);
      BtnOK.Text = DBCode.DBGetText(32, (int)EnumAllg.OK, 100035);
      BtnAbbrechen.Text = DBCode.DBGetText(32, (int)EnumAllg.OK, 100036);
      LblRegal.Text = DBCode.DBGetText(101, 4, 1);
      m_strRegal = null;
    }


    #region Vom Windows Form-Designer generierter Code
    /// <summary>
    /// Erforderliche Methode für die Designerunterstützung.
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PPCEingabeRegal));
			this.BtnOK = new System.Windows.Forms.Button();
			this.BtnAbbrechen = new System.Windows.Forms.Button();
			this.TxtRegal = new System.Windows.Forms.TextBox();
			this.LblRegal = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// BtnOK
			// 
			this.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.BtnOK.Location = new System.Drawing.Point(73, 76);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.Size = new System.Drawing.Size(73, 40);
			this.BtnOK.TabIndex = 2;
			this.BtnOK.Text = "&OK";
			this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// BtnAbbrechen
			// 
			this.BtnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.BtnAbbrechen.Location = new System.Drawing.Point(147, 76);
			this.BtnAbbrechen.Name = "BtnAbbrechen";
			this.BtnAbbrechen.Size = new System.Drawing.Size(71, 40);
			this.BtnAbbrechen.TabIndex = 3;
			this.BtnAbbrechen.Text = "&Abbrechen";
			// 
			// TxtRegal
			// 
			this.TxtRegal.Location = new System.Drawing.Point(142, 21);
			this.TxtRegal.MaxLength = 6;
			this.TxtRegal.Name = "TxtRegal";
			this.TxtRegal.Size = new System.Drawing.Size(87, 20);
			this.TxtRegal.TabIndex = 1;
			// 
			// LblRegal
			// 
			this.LblRegal.Location = new System.Drawing.Point(62, 21);
			this.LblRegal.Name = "LblRegal";
			this.LblRegal.Size = new System.Drawing.Size(74, 20);
			this.LblRegal.TabIndex = 0;
			this.LblRegal.Text = "&Regal";
			// 
			// PPCEingabeRegal
			// 
			this.AcceptButtonAI = this.BtnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.BtnAbbrechen;
			this.ClientSize = new System.Drawing.Size(290, 146);
			this.Controls.Add(this.BtnOK);
			this.Controls.Add(this.BtnAbbrechen);
			this.Controls.Add(this.TxtRegal);
			this.Controls.Add(this.LblRegal);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PPCEingabeRegal";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Regal vorgeben";
			this.Load += new System.EventHandler(this.PPCEingabeRegal_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

    }
		#endregion

    /// <summary>
    /// The shelf is limited to 4 characters in either ERP mode, and otherwise to the database
    /// length of REGAL in PPCINV.
    /// </summary>
    private void PPCEingabeRegal_Load(object sender, System.EventArgs e)
    {
      if (PPCInventurMain.s_bHIS_ERP || PPCInventurMain.s_bExport_HIS_ERP)
      {
        TxtRegal.MaxLength = 4;
      }
      else
      {
        TxtRegal.MaxLength = DBCode.DBGetFeldLen("PPCINV", "REGAL");
      }
      if (m_strRegal != null)
      {
        TxtRegal.Text = string.Copy(m_strRegal);
      }
      else if (s_strRegal != null)
      {
        TxtRegal.Text = string.Copy(s_strRegal);
      }

    }

    private void BtnOK_Click(object sender, System.EventArgs e)
    {
      string strTmp;

      if (validiereRegal() == false)
      {
        MessageBox.Show(DBCode.DBGetText(101, 4, 2));
        TxtRegal.Focus();
        TxtRegal.SelectAll();
        // BtnOK carries DialogResult.OK from the designer; resetting to None here keeps the dialog
        // open.
        DialogResult = DialogResult.None;
      }
      // Stores the current text, normalized by validiereRegal when the check passed, for the
      // caller and for the next dialog.
      m_strRegal = strTmp = TxtRegal.Text;
      s_strRegal = strTmp;
    }

    /// <summary>
    /// In either ERP mode, requires a non-empty, all-digit, non-zero value and strips leading
    /// zeros, e.g. "007" becomes "7"; in other modes it always returns true.
    /// </summary>
    private bool validiereRegal()
    {
      int i;

      if (PPCInventurMain.s_bHIS_ERP || PPCInventurMain.s_bExport_HIS_ERP)
      {
        string strRegal = TxtRegal.Text.Trim();
        if (strRegal.Length > 0)
        {
          for (i = 0; i < strRegal.Length; i++)
          {
            if (Char.IsDigit(strRegal[i]) == false)
            {
              return (false);
            }
          }
          int iRegal = Int32.Parse(strRegal);
          if (iRegal == 0)
          {
            return (false);
          }
          TxtRegal.Text = iRegal.ToString();
        }
        else
        {
          return (false);
        }
      }
      return (true);
    }

  }
}
