/*
 * Shows a dialog that asks for a branch number and, unless it is limited to the branch, a shelf
 * value. On load the fields are prefilled from values the caller set on the instance, or else from
 * the values remembered from the last confirmed entry. OK accepts the branch only if it is all
 * digits and names a persistent branch, then checks the shelf with validiereRegal. It then
 * zero-pads the branch, stores both values in instance and static fields, and closes with
 * DialogResult.OK. The "..." button lets the user pick a branch from a selection.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using HISConstant;
using MiroRo.Basisdaten;
using HisGui;
using TaldeVik;
using HISForm;

namespace LanlaZo
{
  /// <summary>
  /// Zusammenfassung für PPCEingabeFil.
  /// </summary>
  public class PPCEingabeFil : HISForm.AI_Form
  {
    private System.Windows.Forms.Label LblFiliale;
    private System.Windows.Forms.Label LblRegal;
    private System.Windows.Forms.TextBox TxtFiliale;
    private System.Windows.Forms.TextBox TxtRegal;
    private System.Windows.Forms.Button BtnOK;
    private System.Windows.Forms.Button BtnAbbrechen;
    private System.Windows.Forms.Button BtnFiliale;
    /// <summary>
    /// The caller may set this before showing the dialog to prefill it; after OK it holds the
    /// zero-padded branch number.
    /// </summary>
    public string m_strFiliale;
    public string m_strRegal;
    /// <summary>
    /// When true, the shelf row is hidden and validiereRegal skips its shelf check.
    /// </summary>
    private bool m_bNurFiliale;


    /// <summary>
    /// Static, so the last confirmed values are shared by all instances and prefill the next dialog
    /// when the caller passes none.
    /// </summary>
    private static string s_strFiliale = null;
    private static string s_strRegal = null;

    /// <summary>
    /// Erforderliche Designervariable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    public PPCEingabeFil(bool bNurFiliale)
    {
      //
      // Erforderlich für Windows Form-Designer-Unterstützung
      //
      InitializeComponent();
      // Runs after InitializeComponent because it overwrites texts of controls created there.
      Translate();
      m_bNurFiliale = bNurFiliale;
      m_strFiliale = null;
      m_strRegal = null;
    }

    public PPCEingabeFil()
    {
      //
      // Erforderlich für Windows Form-Designer-Unterstützung
      //
      InitializeComponent();
      Translate();
      m_bNurFiliale = false;
      m_strFiliale = null;
      m_strRegal = null;
    }



    #region Vom Windows Form-Designer generierter Code
    /// <summary>
    /// Erforderliche Methode für die Designerunterstützung.
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PPCEingabeFil));
			this.LblFiliale = new System.Windows.Forms.Label();
			this.LblRegal = new System.Windows.Forms.Label();
			this.TxtFiliale = new System.Windows.Forms.TextBox();
			this.TxtRegal = new System.Windows.Forms.TextBox();
			this.BtnOK = new System.Windows.Forms.Button();
			this.BtnAbbrechen = new System.Windows.Forms.Button();
			this.BtnFiliale = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// LblFiliale
			// 
			this.LblFiliale.Location = new System.Drawing.Point(33, 35);
			this.LblFiliale.Name = "LblFiliale";
			this.LblFiliale.Size = new System.Drawing.Size(74, 20);
			this.LblFiliale.TabIndex = 0;
			this.LblFiliale.Text = "&Filiale";
			// 
			// LblRegal
			// 
			this.LblRegal.Location = new System.Drawing.Point(33, 83);
			this.LblRegal.Name = "LblRegal";
			this.LblRegal.Size = new System.Drawing.Size(74, 20);
			this.LblRegal.TabIndex = 2;
			this.LblRegal.Text = "&Regal";
			// 
			// TxtFiliale
			// 
			this.TxtFiliale.Location = new System.Drawing.Point(133, 36);
			this.TxtFiliale.MaxLength = 3;
			this.TxtFiliale.Name = "TxtFiliale";
			this.TxtFiliale.Size = new System.Drawing.Size(94, 20);
			this.TxtFiliale.TabIndex = 1;
			// 
			// TxtRegal
			// 
			this.TxtRegal.Location = new System.Drawing.Point(133, 84);
			this.TxtRegal.MaxLength = 6;
			this.TxtRegal.Name = "TxtRegal";
			this.TxtRegal.Size = new System.Drawing.Size(120, 20);
			this.TxtRegal.TabIndex = 3;
			// 
			// BtnOK
			// 
			this.BtnOK.Location = new System.Drawing.Point(65, 139);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.Size = new System.Drawing.Size(72, 40);
			this.BtnOK.TabIndex = 4;
			this.BtnOK.Text = "&OK";
			this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// BtnAbbrechen
			// 
			this.BtnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.BtnAbbrechen.Location = new System.Drawing.Point(138, 139);
			this.BtnAbbrechen.Name = "BtnAbbrechen";
			this.BtnAbbrechen.Size = new System.Drawing.Size(72, 40);
			this.BtnAbbrechen.TabIndex = 5;
			this.BtnAbbrechen.Text = "&Abbrechen";
			// 
			// BtnFiliale
			// 
			this.BtnFiliale.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.BtnFiliale.Location = new System.Drawing.Point(227, 35);
			this.BtnFiliale.Name = "BtnFiliale";
			this.BtnFiliale.Size = new System.Drawing.Size(26, 20);
			this.BtnFiliale.TabIndex = 6;
			this.BtnFiliale.Text = "...";
			this.BtnFiliale.Click += new System.EventHandler(this.BtnFiliale_Click);
			// 
			// PPCEingabeFil
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.BtnAbbrechen;
			this.ClientSize = new System.Drawing.Size(274, 188);
			this.Controls.Add(this.BtnFiliale);
			this.Controls.Add(this.BtnOK);
			this.Controls.Add(this.BtnAbbrechen);
			this.Controls.Add(this.TxtFiliale);
			this.Controls.Add(this.TxtRegal);
			this.Controls.Add(this.LblFiliale);
			this.Controls.Add(this.LblRegal);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(128, 168);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PPCEingabeFil";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Filiale und Regal vorgeben";
			this.Load += new System.EventHandler(this.PPCEingabeFil_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

    }
		#endregion

    private void BtnFiliale_Click(object sender, System.EventArgs e)
    {
      string strFiliale = null;

      strFiliale = string.Copy(TxtFiliale.Text);
      // Only on success does the chosen branch replace the typed text, and focus moves on to the
      // shelf.
      if (AI_Selektiere.SelektiereFiliale(out strFiliale, false,
                                          (int)EnumRechtFiliale.READ, this) == true)
      {
        TxtFiliale.Text = strFiliale;
        TxtRegal.Focus();
      }
    }

    private void PPCEingabeFil_Load(object sender, System.EventArgs e)
    {
      // Replaces the designer limits. The branch length comes from AI_Filiale. The shelf is
      // limited to 4 in either ERP mode, and otherwise to the database length of REGAL in PPCINV.
      TxtFiliale.MaxLength = AI_Filiale.getLenNummer();
      if (PPCInventurMain.s_bHIS_ERP || PPCInventurMain.s_bExport_HIS_ERP)
      {
        TxtRegal.MaxLength = 4;
      }
      else
      {
        TxtRegal.MaxLength = DBCode.DBGetFeldLen("PPCINV", "REGAL");
      }
      // The instance value wins over the remembered static one; if both are null, the field keeps
      // its current text.
      if (m_strFiliale != null)
      {
        TxtFiliale.Text = string.Copy(m_strFiliale);
      }
      else if (s_strFiliale != null)
      {
        TxtFiliale.Text = string.Copy(s_strFiliale);
      }
      // Selecting the prefilled branch lets typing replace it at once.
      TxtFiliale.SelectAll();
      if (m_strRegal != null)
      {         
        TxtRegal.Text = string.Copy(m_strRegal);
      }
      else if (s_strRegal != null)
      {
        TxtRegal.Text = string.Copy(s_strRegal);
      }
      if (m_bNurFiliale == true)
      {
        LblRegal.Hide();
        TxtRegal.Hide();
        // Disabled as well as hidden, so it cannot take focus.
        TxtRegal.Enabled = false;
      }
    }


    private void BtnOK_Click(object sender, System.EventArgs e)
    {
      string strFilNr;
      int i;
      bool bIstNummerischFil = false;

      strFilNr = TxtFiliale.Text.Trim();
      // An empty or all-blank branch falls through to the error message at the end.
      if (strFilNr.Length != 0)
      {
        for (i = 0; i < strFilNr.Length; i++)
        {
          if (Char.IsDigit(strFilNr[i]) == false)
          {
            // Set when a non-digit character is found; any such character rejects the branch.
            bIstNummerischFil = true;
            break;
          }
        }
        // Thanks to short-circuiting, the text is converted only when it is all digits.
        if ((bIstNummerischFil == false) &&
            (AI_Filiale.getObject(Convert.ToInt32(strFilNr)).IstPersistent() == true))
        {
          if (validiereRegal() == false)
          {
            MessageBox.Show(DBCode.DBGetText(101, 4, 2));
            TxtRegal.Focus();
            TxtRegal.SelectAll();
            return;
          }
          // The inner Format builds a pattern such as "{0:D03}" when getLenNummer returns 3, so
          // the input "7" becomes "007".
          string strFiliale = String.Format(String.Format("{{0:D0{0}}}", AI_Filiale.getLenNummer()), Convert.ToInt32(strFilNr));
          m_strFiliale = strFiliale;
          s_strFiliale = strFiliale;
          // Read after validiereRegal, which may have removed leading zeros from the text.
          string strRegal = TxtRegal.Text;
          m_strRegal = strRegal;
          s_strRegal = strRegal;
          DialogResult = DialogResult.OK;
          Close();
          return;
        }
      }
      // Reached for an empty, non-numeric or unknown branch; the dialog stays open.
      MessageBox.Show(DBCode.DBGetText(57));
      TxtFiliale.Focus();
      TxtFiliale.SelectAll();
      return;

    }

    private void Translate()
    {
      this.Text = DBCode.DBGetText(101, 3, 0);
      this.LblFiliale.Text = DBCode.DBGetText(101, 3, 1);
      this.LblRegal.Text = DBCode.DBGetText(101, 3, 2);
      this.BtnOK.Text = DBCode.DBGetText(32, (int)EnumAllg.OK, 100035);
      this.BtnAbbrechen.Text = DBCode.DBGetText(32, (int)EnumAllg.OK, 100036);
    }

    /// <summary>
    /// Only in either ERP mode and with the shelf shown, requires a non-empty, all-digit, non-zero
    /// shelf and rewrites it without leading zeros, e.g. "0012" becomes "12". In every other case
    /// it returns true.
    /// </summary>
    private bool validiereRegal()
    {
      int i;

      if (PPCInventurMain.s_bHIS_ERP || PPCInventurMain.s_bExport_HIS_ERP)
      {
        if (m_bNurFiliale == false)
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
      }
      return (true);
    }
  }
}
