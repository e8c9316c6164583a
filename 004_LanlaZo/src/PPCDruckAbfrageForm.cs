/*
 * Dialog that asks how checked transfers are booked. The three choices are copied into the public
 * fields only when OK is clicked, so after Cancel they stay false, as the constructor set them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LanlaZo
{
  /// <summary>
  /// Asks how the checked transfers are booked: with delivery notes printed, as transfers waiting
  /// for the receiving branch's confirmation (transfers only: a request always waits until it is
  /// received), and whether the booked records are deleted from the import afterwards. The choice
  /// is read from m_bLiefDruck, m_bBestaet and m_bLoeschen after OK.
  /// </summary>
  public class PPCDruckAbfrageForm : HISForm.AI_Form
  {
    public bool m_bLiefDruck;
    public bool m_bBestaet;
    public bool m_bLoeschen;

    private CheckBox m_ChkLiefDruck;
    private CheckBox m_ChkBestaet;
    private CheckBox m_ChkLoeschen;
    private Button m_BtnOK;
    private Button m_BtnAbbrechen;

    public PPCDruckAbfrageForm(bool bUmlagern)
    {
      InitializeComponent();
      m_bLiefDruck = false;
      m_bBestaet = false;
      m_bLoeschen = false;
      Text = bUmlagern ? "Umlagern" : "Anfordern";
      // A request cannot wait for confirmation, so the box is disabled for it.
      m_ChkBestaet.Enabled = bUmlagern;
    }

    private void InitializeComponent()
    {
      m_ChkLiefDruck = new CheckBox();
      m_ChkBestaet = new CheckBox();
      m_ChkLoeschen = new CheckBox();
      m_BtnOK = new Button();
      m_BtnAbbrechen = new Button();
      SuspendLayout();
      m_ChkLiefDruck.Location = new Point(24, 20);
      m_ChkLiefDruck.Name = "m_ChkLiefDruck";
      m_ChkLiefDruck.Size = new Size(260, 24);
      m_ChkLiefDruck.TabIndex = 0;
      m_ChkLiefDruck.Text = "&Lieferscheine drucken";
      m_ChkBestaet.Location = new Point(24, 50);
      m_ChkBestaet.Name = "m_ChkBestaet";
      m_ChkBestaet.Size = new Size(260, 24);
      m_ChkBestaet.TabIndex = 1;
      m_ChkBestaet.Text = "mit &Bestätigung der Empfängerfiliale";
      m_ChkLoeschen.Location = new Point(24, 80);
      m_ChkLoeschen.Name = "m_ChkLoeschen";
      m_ChkLoeschen.Size = new Size(260, 24);
      m_ChkLoeschen.TabIndex = 2;
      m_ChkLoeschen.Text = "gebuchte Daten &löschen";
      m_BtnOK.DialogResult = DialogResult.OK;
      m_BtnOK.Location = new Point(64, 124);
      m_BtnOK.Name = "m_BtnOK";
      m_BtnOK.Size = new Size(80, 40);
      m_BtnOK.TabIndex = 3;
      m_BtnOK.Text = "&OK";
      m_BtnOK.Click += new EventHandler(BtnOK_Click);
      m_BtnAbbrechen.DialogResult = DialogResult.Cancel;
      m_BtnAbbrechen.Location = new Point(144, 124);
      m_BtnAbbrechen.Name = "m_BtnAbbrechen";
      m_BtnAbbrechen.Size = new Size(80, 40);
      m_BtnAbbrechen.TabIndex = 4;
      m_BtnAbbrechen.Text = "&Abbrechen";
      AcceptButton = m_BtnOK;
      CancelButton = m_BtnAbbrechen;
      ClientSize = new Size(300, 180);
      Controls.Add(m_ChkLiefDruck);
      Controls.Add(m_ChkBestaet);
      Controls.Add(m_ChkLoeschen);
      Controls.Add(m_BtnOK);
      Controls.Add(m_BtnAbbrechen);
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MaximizeBox = false;
      MinimizeBox = false;
      Name = "PPCDruckAbfrageForm";
      ShowInTaskbar = false;
      StartPosition = FormStartPosition.CenterParent;
      ResumeLayout(false);
    }

    private void BtnOK_Click(object sender, EventArgs e)
    {
      m_bLiefDruck = m_ChkLiefDruck.Checked;
      // Through the Enabled test, m_bBestaet can be true only for transfers.
      m_bBestaet = m_ChkBestaet.Enabled && m_ChkBestaet.Checked;
      m_bLoeschen = m_ChkLoeschen.Checked;
    }
  }
}
