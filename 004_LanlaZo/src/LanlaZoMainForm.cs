/*
 * Starts the handheld exchange program and runs its main window. Main checks for netz.mem in the
 * current directory, takes the user number from /USER=, logs that user on and reads the stock-take
 * settings before the window opens. The window is a fixed column of buttons built by Knopf, with
 * the device folder shown at the top and a status label and progress bar below; DatenExport also
 * drives the progress bar. The device folder is read from the workstation's global INI each time
 * it is needed, so a folder just picked shows up at once.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using HisGui;
using HisUsr;
using LanlaZo.Inventur;
using MiroRo.Inventur;
using TaldeVik;

namespace LanlaZo
{
  /// <summary>
  /// The start of the handheld exchange: LanlaZo /USER=n from the folder that holds netz.mem logs
  /// user n on and opens this window. Its buttons choose the device's folder, put the master data
  /// on the device (DatenExport), take counts of a stock-take (branch and shelf, article and size,
  /// quantity, booked through PPCInventur), edit where master data come from and counts go to in
  /// the ERP mode (PPCFolderOrFTP), and open the transfers imported from the device
  /// (PPCUmlagerMain). Exit code 0, -1 without netz.mem, -3 when the user cannot be logged on.
  /// </summary>
  public class LanlaZoMainForm : HISForm.AI_Form
  {
    public ProgressBar ProgressBar;
    private Label m_LblGeraet;
    private Label m_LblStatus;
    private Button m_BtnGeraet;
    private Button m_BtnStammdaten;
    private Button m_BtnInventur;
    private Button m_BtnImportStammdaten;
    private Button m_BtnExportAufnahmen;
    private Button m_BtnUmlagern;
    private Button m_BtnSchliessen;

    [STAThread]
    public static int Main(string[] args)
    {
      // Relative path: netz.mem is looked for in the current directory, not beside the executable.
      if (!File.Exists("netz.mem"))
      {
        Console.Error.WriteLine("netz.mem fehlt im Startverzeichnis " + Environment.CurrentDirectory);
        return -1;
      }
      int iBenutzer = -1;
      foreach (string strArg in args)
      {
        // The prefix test ignores case and the last /USER= wins. For example, /user=12 gives 12,
        // while /USER=x gives -1.
        if (strArg.ToUpper().StartsWith("/USER="))
          iBenutzer = int.TryParse(strArg.Substring(6), out int i) ? i : -1;
      }
      if (!USR_HisMandant.Exemplar().Init(iBenutzer))
      {
        Console.Error.WriteLine("Benutzer " + iBenutzer + " kann nicht angemeldet werden (BENUTZER in " + DBCode.GetDBF() + ")");
        return -3;
      }
      PPCInventurMain.leseEinstellungen();
      Application.EnableVisualStyles();
      Application.SetCompatibleTextRenderingDefault(false);
      Application.Run(new LanlaZoMainForm());
      return 0;
    }

    public LanlaZoMainForm()
    {
      InitializeComponent();
      zeigeGeraet();
    }

    private static Button Knopf(string strText, int iZeile, EventHandler rfClick)
    {
      Button rfButton = new Button();
      // Rows are 46 pixels apart from y=56, so row 6 (Schließen) spans 332 to 370, just above the
      // status label at 380.
      rfButton.Location = new Point(24, 56 + iZeile * 46);
      rfButton.Size = new Size(360, 38);
      // Tab order follows the rows, starting at 1.
      rfButton.TabIndex = iZeile + 1;
      rfButton.Text = strText;
      rfButton.Click += rfClick;
      return rfButton;
    }

    /// <summary>
    /// The status label and progress bar sit below the seven button rows, and Escape closes the
    /// window through CancelButton.
    /// </summary>
    private void InitializeComponent()
    {
      m_LblGeraet = new Label();
      m_LblStatus = new Label();
      ProgressBar = new ProgressBar();
      m_BtnGeraet = Knopf("&Verzeichnis des Handhelds ...", 0, new EventHandler(BtnGeraet_Click));
      m_BtnStammdaten = Knopf("&Stammdaten an das Handheld übertragen", 1, new EventHandler(BtnStammdaten_Click));
      m_BtnInventur = Knopf("&Inventur: Aufnahmen erfassen", 2, new EventHandler(BtnInventur_Click));
      m_BtnImportStammdaten = Knopf("Stammdaten &laden aus Verzeichnis oder FTP ...", 3, new EventHandler(BtnImportStammdaten_Click));
      m_BtnExportAufnahmen = Knopf("&Aufnahmen speichern in Verzeichnis oder FTP ...", 4, new EventHandler(BtnExportAufnahmen_Click));
      m_BtnUmlagern = Knopf("&Warenverschiebungen vom Handheld", 5, new EventHandler(BtnUmlagern_Click));
      m_BtnSchliessen = Knopf("S&chließen", 6, new EventHandler(BtnSchliessen_Click));
      m_BtnSchliessen.DialogResult = DialogResult.Cancel;
      SuspendLayout();
      m_LblGeraet.BorderStyle = BorderStyle.Fixed3D;
      m_LblGeraet.Location = new Point(24, 16);
      m_LblGeraet.Name = "m_LblGeraet";
      m_LblGeraet.Size = new Size(360, 28);
      m_LblGeraet.TextAlign = ContentAlignment.MiddleLeft;
      m_LblStatus.Location = new Point(24, 380);
      m_LblStatus.Name = "m_LblStatus";
      m_LblStatus.Size = new Size(360, 22);
      ProgressBar.Location = new Point(24, 406);
      ProgressBar.Name = "ProgressBar";
      ProgressBar.Size = new Size(360, 18);
      m_BtnGeraet.Name = "m_BtnGeraet";
      m_BtnStammdaten.Name = "m_BtnStammdaten";
      m_BtnInventur.Name = "m_BtnInventur";
      m_BtnImportStammdaten.Name = "m_BtnImportStammdaten";
      m_BtnExportAufnahmen.Name = "m_BtnExportAufnahmen";
      m_BtnUmlagern.Name = "m_BtnUmlagern";
      m_BtnSchliessen.Name = "m_BtnSchliessen";
      CancelButton = m_BtnSchliessen;
      ClientSize = new Size(408, 440);
      Controls.AddRange(new Control[] { m_LblGeraet, m_BtnGeraet, m_BtnStammdaten, m_BtnInventur, m_BtnImportStammdaten,
        m_BtnExportAufnahmen, m_BtnUmlagern, m_BtnSchliessen, m_LblStatus, ProgressBar });
      FormBorderStyle = FormBorderStyle.FixedSingle;
      MaximizeBox = false;
      Name = "LanlaZoMainForm";
      StartPosition = FormStartPosition.CenterScreen;
      Text = "LanlaZo - Datenaustausch mit dem Handheld";
      ResumeLayout(false);
    }

    /// <summary>
    /// Read from the INI on every access; empty when no folder was chosen.
    /// </summary>
    private string Geraet => MiroRo.MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, PPCInventurMain.s_rfStrKey_PPC_DVZ_PPC, "");

    private void zeigeGeraet()
    {
      m_LblGeraet.Text = Geraet.Length > 0 ? Geraet : "(kein Verzeichnis des Handhelds gewählt)";
    }

    private void BtnGeraet_Click(object sender, EventArgs e)
    {
      // The label is refreshed even when the dialog is cancelled, which leaves the stored folder
      // unchanged.
      Module1.MyFolderBrowserDialog(this, "Verzeichnis des Handhelds", true, PPCInventurMain.s_rfStrKey_PPC_DVZ_PPC);
      zeigeGeraet();
    }

    /// <summary>
    /// The master data to the device's folder, or with FTP chosen for them (PPCFolderOrFTP) from
    /// the folder PPC/Stammdaten of the workstation folder to that FTP server.
    /// </summary>
    private void BtnStammdaten_Click(object sender, EventArgs e)
    {
      // The FTP choice for master data decides the target. Without FTP a device folder is required
      // and is asked for if none is stored.
      PPCFTP ftp = PPCFTP.istGewaehlt(false) ? new PPCFTP(false) : null;
      if (ftp == null && Geraet.Length == 0 && !Module1.MyFolderBrowserDialog(this, "Verzeichnis des Handhelds", true, PPCInventurMain.s_rfStrKey_PPC_DVZ_PPC))
        return;
      zeigeGeraet();
      // With FTP the files are built into PPC/Stammdaten of the workstation folder, which is
      // created if missing, and sent from there.
      string strZiel = ftp == null ? Geraet : Directory.CreateDirectory(Path.Combine(DBCode.GetARBEITSPLATZ() + "PPC", "Stammdaten")).FullName;
      using (DatenExport export = new DatenExport())
      {
        m_LblStatus.Text = "Stammdaten werden erzeugt ...";
        // Each step runs only if the one before succeeded. With FTP, every file then in the folder
        // is sent.
        if (export.erzeugeUpdates(this) && export.kopiereDateien(this, strZiel) && (ftp == null || ftp.sende(Directory.GetFiles(strZiel))))
          m_LblStatus.Text = "Stammdaten übertragen nach " + (ftp == null ? Geraet : ftp.Server);
        else
          m_LblStatus.Text = "Stammdaten nicht übertragen";
      }
    }

    /// <summary>
    /// The stock-take to count for: the only one, or the one chosen from WINVENT.
    /// </summary>
    private AI_Inventur waehleInventur()
    {
      AI_Inventur[] vInventuren = AI_Inventur.getInventurenListe();
      // No stock-take gives a message and null, so the caller stops.
      if (vInventuren.Length == 0)
      {
        MessageBox.Show(this, "Es ist keine Inventur angelegt.", Text);
        return null;
      }
      if (vInventuren.Length == 1)
        return vInventuren[0];
      // Builds rows of id and trimmed name for the pick list. The choice comes back as id text and
      // is matched against getId again, giving null if nothing matches.
      string[,] vstrAuswahl = new string[vInventuren.Length, 2];
      for (int i = 0; i < vInventuren.Length; i++)
      {
        vstrAuswahl[i, 0] = vInventuren[i].getId().ToString();
        vstrAuswahl[i, 1] = vInventuren[i].getName().Trim();
      }
      string strId;
      if (!AI_Selektiere.SelektiereObj(out strId, vstrAuswahl, "Inventur", new[] { "Nr.", "Name" }, false, 0, 1, this))
        return null;
      return Array.Find(vInventuren, i => i.getId().ToString() == strId);
    }

    private void BtnInventur_Click(object sender, EventArgs e)
    {
      AI_Inventur inventur = waehleInventur();
      if (inventur == null)
        return;
      int iAnzahl = 0;
      // The stock-take is disposed when counting ends, also when the branch dialog is cancelled.
      using (inventur)
      using (PPCInventur ppcInventur = new PPCInventur())
      {
        ppcInventur.m_rfInventur = inventur;
        string strFil, strRegal;
        // Branch and shelf are asked once and hold for every count in this session.
        using (PPCEingabeFil dlgFil = new PPCEingabeFil(false))
        {
          if (dlgFil.ShowDialog(this) != DialogResult.OK)
            return;
          strFil = dlgFil.m_strFiliale;
          strRegal = dlgFil.m_strRegal;
        }
        while (true)
        {
          string strIArtNr;
          int iGrPos, iMenge;
          using (PPCInventurArtikelNr dlgArtikel = new PPCInventurArtikelNr())
          {
            // Cancelling the article dialog ends counting.
            if (dlgArtikel.ShowDialog(this) != DialogResult.OK)
              break;
            strIArtNr = dlgArtikel.m_strIArtNr;
            iGrPos = dlgArtikel.m_iGrPos;
          }
          using (PPCInventurMenge dlgMenge = new PPCInventurMenge())
          {
            // Cancelling the quantity skips this article without booking and asks for the next
            // one.
            if (dlgMenge.ShowDialog(this) != DialogResult.OK)
              continue;
            iMenge = Convert.ToInt32(dlgMenge.m_NumMenge.Value);
          }
          string strFehler = string.Empty;
          // Only successful bookings raise iAnzahl. A failed booking shows the text from
          // erfasseAufnahme, and the loop goes on.
          if (ppcInventur.erfasseAufnahme(strFil, strRegal, strIArtNr, iGrPos, iMenge, ref strFehler))
            m_LblStatus.Text = ++iAnzahl + " Aufnahmen in Filiale " + strFil + ", Regal " + strRegal;
          else
            MessageBox.Show(this, strFehler, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
      }
    }

    private void zeigeFolderOrFTP(bool bExport)
    {
      using (PPCFolderOrFTP dlg = new PPCFolderOrFTP())
      {
        dlg.m_bExport = bExport;
        // The dialog is shown again each time it closes with Retry. bExport false edits the
        // master-data source, and true edits the count target.
        while (dlg.ShowDialog(this) == DialogResult.Retry)
        {
        }
      }
    }

    private void BtnImportStammdaten_Click(object sender, EventArgs e)
    {
      zeigeFolderOrFTP(false);
    }

    private void BtnExportAufnahmen_Click(object sender, EventArgs e)
    {
      zeigeFolderOrFTP(true);
    }

    private void BtnUmlagern_Click(object sender, EventArgs e)
    {
      using (PPCUmlagerMain dlg = new PPCUmlagerMain())
        dlg.ShowDialog(this);
    }

    private void BtnSchliessen_Click(object sender, EventArgs e)
    {
      Close();
    }
  }
}
