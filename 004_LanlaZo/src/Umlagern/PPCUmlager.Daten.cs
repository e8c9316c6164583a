using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using MiroRo.Artikel;
using MiroRo.Umlagern;
using TaldeVik;

namespace LanlaZo.Umlagern
{
  /// <summary>
  /// The transfers captured on the handheld. The device leaves them in UMLAGER.TXT of its folder,
  /// one a line: sending branch;receiving branch;internal article number;size position;quantity;
  /// date (yyyyMMdd);time (HHmmss). The import keeps them in PPCINV (FILIALE sends, ANFIL receives,
  /// IARTNR, GROESSE, GROESS_BEZ, MENGE, DATUM, ZEIT; BUCHDAT once booked; stock-take counts are the
  /// records without ANFIL); they are booked as transfers or requests through MiroRo's AI_Umlager.
  /// </summary>
  public partial class PPCUmlager
  {
    public static string s_rfStrDateiPPC = "UMLAGER.TXT";

    /// <summary>
    /// Imports the transfers of the device folder ([LanlaZo] DVZ_PPC of the workstation's global
    /// INI); with bLoeschen the device's file is deleted once they are imported. With FTP chosen
    /// for the device's data (PPCFolderOrFTP) the file is fetched from that FTP server into the
    /// folder PPC/Handheld of the workstation folder and imported from there (-1 as well when the
    /// server is not reached); with bLoeschen the server's file is deleted.
    /// </summary>
    public int importUmlagerdaten(object rfUmlagerMain, bool bLoeschen)
    {
      if (PPCFTP.istGewaehlt(true))
      {
        PPCFTP ftp = new PPCFTP(true);
        string strFTPOrdner = Directory.CreateDirectory(Path.Combine(DBCode.GetARBEITSPLATZ() + "PPC", "Handheld")).FullName;
        foreach (string strDatei in Directory.GetFiles(strFTPOrdner))
          File.Delete(strDatei);
        int iRet = ftp.hole(s_rfStrDateiPPC, strFTPOrdner) ? importUmlagerdaten(rfUmlagerMain, strFTPOrdner, false) : -1;
        if (iRet >= 0 && bLoeschen)
          ftp.loesche(s_rfStrDateiPPC);
        return iRet;
      }
      string strOrdner = MiroRo.MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, PPCInventurMain.s_rfStrKey_PPC_DVZ_PPC, "");
      return importUmlagerdaten(rfUmlagerMain, strOrdner, bLoeschen);
    }

    /// <summary>
    /// Imports the transfers of a folder chosen for it; its file stays.
    /// </summary>
    public int importUmlagerdaten(object rfUmlagerMain, string rfStrOrdner)
    {
      return importUmlagerdaten(rfUmlagerMain, rfStrOrdner, false);
    }

    public int importUmlagerdaten(object rfUmlagerMain, int lWvImport)
    {
      throw new NotImplementedException("PPCUmlager.importUmlagerdaten(object, int)");
    }

    /// <summary>
    /// Adds the file's transfers to PPCINV and to the data set. Returns their number, -1 when the
    /// folder holds no transfer file, -2 when PPCINV cannot be written, -5 when a line is broken
    /// (wrong number of fields, a branch, article, size or quantity that is no number, a date or
    /// time that is none); then nothing is imported.
    /// </summary>
    private int importUmlagerdaten(object rfUmlagerMain, string rfStrOrdner, bool bLoeschen)
    {
      PPCUmlagerMain rfMain = (PPCUmlagerMain)rfUmlagerMain;
      getDataSet();
      string strDatei = null;
      if (rfStrOrdner != null && rfStrOrdner.Trim().Length > 0 && Directory.Exists(rfStrOrdner.Trim()))
      {
        foreach (string strName in Directory.GetFiles(rfStrOrdner.Trim()))
        {
          if (string.Compare(Path.GetFileName(strName), s_rfStrDateiPPC, true) == 0)
            strDatei = strName;
        }
      }
      if (strDatei == null)
        return -1;
      s_rfStrFileDir = rfStrOrdner.Trim();

      List<string[]> listSaetze = new List<string[]>();
      foreach (string strZeile in File.ReadAllLines(strDatei, Encoding.Default))
      {
        if (strZeile.Trim().Length == 0)
          continue;
        string[] vstrFeld = strZeile.Split(';');
        if (!istSatzGueltig(vstrFeld))
          return -5;
        listSaetze.Add(vstrFeld);
      }

      int iAnzahl = 0;
      using (DBDatei ppcinv = new DBDatei("PPCINV"))
      {
        if (!ppcinv.isValid())
          return -2;
        Dictionary<string, string[]> mapGroessen = new Dictionary<string, string[]>();
        rfMain.ProgressBar.Minimum = 0;
        rfMain.ProgressBar.Maximum = listSaetze.Count;
        rfMain.ProgressBar.Value = 0;
        rfMain.ProgressBar.Step = 1;
        setReadOnly(false);
        try
        {
          foreach (string[] vstrFeld in listSaetze)
          {
            string strIArtNr = vstrFeld[2].Trim();
            int iGrPos = Convert.ToInt32(vstrFeld[3].Trim());
            if (ppcinv.NeuAppend() != DBCode.__r4success)
              return -2;
            ppcinv.PutZero("FILIALE", vstrFeld[0].Trim());
            ppcinv.PutZero("ANFIL", vstrFeld[1].Trim());
            ppcinv.PutZero("IARTNR", strIArtNr);
            ppcinv.Put("GROESSE", iGrPos);
            ppcinv.Put("GROESS_BEZ", getGroesse(mapGroessen, ppcinv.GetStr("IARTNR"), iGrPos));
            ppcinv.Put("MENGE", Convert.ToInt32(vstrFeld[4].Trim()));
            ppcinv.PutDatum("DATUM", DateTime.ParseExact(vstrFeld[5].Trim(), "yyyyMMdd", CultureInfo.InvariantCulture));
            ppcinv.Put("ZEIT", DateTime.ParseExact(vstrFeld[6].Trim(), "HHmmss", CultureInfo.InvariantCulture).ToString("HH:mm:ss"));
            ppcinv.unlock();
            fuegeHinzu(ppcinv);
            iAnzahl++;
            rfMain.ProgressBar.PerformStep();
            rfMain.ProgrssText.Text = iAnzahl + " / " + listSaetze.Count;
            Application.DoEvents();
          }
        }
        finally
        {
          setReadOnly(true);
          m_rfDataSet.AcceptChanges();
        }
        ppcinv.close();
      }
      if (bLoeschen)
        File.Delete(strDatei);
      return iAnzahl;
    }

    private static bool istSatzGueltig(string[] vstrFeld)
    {
      DateTime dt;
      if (vstrFeld.Length != 7 || vstrFeld[2].Trim().Length == 0)
        return false;
      for (int i = 0; i < 5; i++)
      {
        string strWert = vstrFeld[i].Trim();
        if (strWert.Length == 0 || strWert.Length > 9)
          return false;
        foreach (char c in strWert)
        {
          if (!char.IsDigit(c))
            return false;
        }
      }
      return DateTime.TryParseExact(vstrFeld[5].Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt)
        && DateTime.TryParseExact(vstrFeld[6].Trim(), "HHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt);
    }

    /// <summary>
    /// The size designation of a position in the article's size run ("" for an unknown article
    /// or position).
    /// </summary>
    private static string getGroesse(Dictionary<string, string[]> mapGroessen, string strIArtNr, int iGrPos)
    {
      string[] vstrGroessen;
      if (!mapGroessen.TryGetValue(strIArtNr, out vstrGroessen))
      {
        vstrGroessen = new string[0];
        using (AI_Artikel artikel = new AI_Artikel())
        {
          if (artikel.loadWithIArtNr(strIArtNr))
            vstrGroessen = artikel.getGroeBezAll();
        }
        mapGroessen.Add(strIArtNr, vstrGroessen);
      }
      return (iGrPos >= 1 && iGrPos <= vstrGroessen.Length) ? vstrGroessen[iGrPos - 1] : "";
    }

    /// <summary>
    /// Adds the current PPCINV record to the data set, under the row of its two branches, which
    /// keeps the sums of its records.
    /// </summary>
    private void fuegeHinzu(DBDatei ppcinv)
    {
      string strVon = ppcinv.GetTrim("FILIALE");
      string strAn = ppcinv.GetTrim("ANFIL");
      int iMenge = ppcinv.GetInt("MENGE");
      DateTime dtGebucht = ppcinv.GetDatum("BUCHDAT");
      bool bGebucht = dtGebucht != DateTime.MinValue;
      DataRow rfFiliale = null;
      foreach (DataRow r in m_rfTableFilialen.Rows)
      {
        if ((string)r[m_rfColVonFiliale] == strVon && (string)r[m_rfColAnFiliale] == strAn)
          rfFiliale = r;
      }
      if (rfFiliale == null)
      {
        rfFiliale = m_rfTableFilialen.NewRow();
        rfFiliale[m_rfColVonFiliale] = strVon;
        rfFiliale[m_rfColAnFiliale] = strAn;
        rfFiliale[m_rfColAnzAufnahmen] = 0;
        rfFiliale[m_rfColCheckedAufnahmen] = 0;
        rfFiliale[m_rfColMenge] = 0;
        rfFiliale[m_rfColGebucht] = 0;
        m_rfTableFilialen.Rows.Add(rfFiliale);
      }
      rfFiliale[m_rfColAnzAufnahmen] = (int)rfFiliale[m_rfColAnzAufnahmen] + 1;
      rfFiliale[m_rfColMenge] = (int)rfFiliale[m_rfColMenge] + iMenge;
      if (bGebucht)
        rfFiliale[m_rfColGebucht] = (int)rfFiliale[m_rfColGebucht] + iMenge;

      DataRow rfAufnahme = m_rfTableAufnahme.NewRow();
      rfAufnahme[m_rfColVonFiliale] = strVon;
      rfAufnahme[m_rfColAnFiliale] = strAn;
      rfAufnahme[m_rfColArtikel] = ppcinv.GetTrim("IARTNR");
      rfAufnahme[m_rfColGroesse] = ppcinv.GetTrim("GROESS_BEZ");
      rfAufnahme[m_rfColGrInd] = ppcinv.GetInt("GROESSE").ToString();
      rfAufnahme[m_rfColMenge] = iMenge;
      rfAufnahme[m_rfColDatum] = ppcinv.GetDatum4("DATUM");
      rfAufnahme[m_rfColZeit] = ppcinv.GetTrim("ZEIT");
      rfAufnahme[m_rfColGebucht] = bGebucht ? dtGebucht.ToString("dd.MM.yyyy") : "";
      rfAufnahme[m_rfColRecNo] = ppcinv.recNo();
      m_rfTableAufnahme.Rows.Add(rfAufnahme);
    }

    /// <summary>
    /// Loads all transfers of PPCINV (records with a receiving branch) into the data set; returns
    /// their number, -2 when PPCINV cannot be read.
    /// </summary>
    public int ladeDaten(object rfUmlagerMain)
    {
      PPCUmlagerMain rfMain = (PPCUmlagerMain)rfUmlagerMain;
      int iAnzahl = 0;
      makeDataSet();
      using (DBDatei ppcinv = new DBDatei("PPCINV"))
      {
        if (!ppcinv.isValid())
          return -2;
        ppcinv.select();
        rfMain.ProgressBar.Minimum = 0;
        rfMain.ProgressBar.Maximum = Math.Max(1, ppcinv.recCount());
        rfMain.ProgressBar.Value = 0;
        rfMain.ProgressBar.Step = 1;
        setReadOnly(false);
        try
        {
          for (ppcinv.HISTop(); !ppcinv.eof(); ppcinv.HISSkip())
          {
            rfMain.ProgressBar.PerformStep();
            if (ppcinv.GetTrim("ANFIL").Length == 0)
              continue;
            fuegeHinzu(ppcinv);
            iAnzahl++;
          }
        }
        finally
        {
          setReadOnly(true);
          m_rfDataSet.AcceptChanges();
        }
        ppcinv.close();
      }
      return iAnzahl;
    }

    /// <summary>
    /// The checked transfer rows of the grid that are not booked yet.
    /// </summary>
    private List<UltraGridRow> getMarkierte(UltraGrid rfGrid)
    {
      List<UltraGridRow> listZeilen = new List<UltraGridRow>();
      foreach (UltraGridRow rfRow in rfGrid.Rows)
      {
        if (rfRow.ChildBands == null)
          continue;
        foreach (UltraGridChildBand rfBand in rfRow.ChildBands)
        {
          foreach (UltraGridRow rfKind in rfBand.Rows)
          {
            object oAuswahl = rfKind.Cells[s_rfColAuswahl].Value;
            if (oAuswahl != null && oAuswahl != DBNull.Value && Convert.ToBoolean(oAuswahl)
                && Convert.ToString(rfKind.Cells[m_rfColGebucht].Value).Trim().Length == 0)
              listZeilen.Add(rfKind);
          }
        }
      }
      return listZeilen;
    }

    private ArrayList getImport(List<UltraGridRow> listZeilen)
    {
      ArrayList alImport = new ArrayList();
      foreach (UltraGridRow rfRow in listZeilen)
      {
        AI_Umlager.S_WVImport imp = new AI_Umlager.S_WVImport();
        imp.m_rfStrVonFil = Convert.ToString(rfRow.Cells[m_rfColVonFiliale].Value);
        imp.m_rfStrAnFil = Convert.ToString(rfRow.Cells[m_rfColAnFiliale].Value);
        imp.m_rfStrIartNr = Convert.ToString(rfRow.Cells[m_rfColArtikel].Value);
        imp.m_iGrIdx = Convert.ToInt32(rfRow.Cells[m_rfColGrInd].Value);
        imp.m_iMenge = Convert.ToInt32(rfRow.Cells[m_rfColMenge].Value);
        alImport.Add(imp);
      }
      return alImport;
    }

    /// <summary>
    /// Checks the checked, unbooked transfers as AI_Umlager checks a transfer (branches, article,
    /// size, quantity, the sending branch's stock); faulty rows turn red, the others are shown
    /// as before. Returns the number of faulty rows.
    /// </summary>
    public int pruefeDaten(object rfUmlagerMain, UltraGrid rfGrid)
    {
      PPCUmlagerMain rfMain = (PPCUmlagerMain)rfUmlagerMain;
      List<UltraGridRow> listZeilen = getMarkierte(rfGrid);
      ArrayList alImport = getImport(listZeilen);
      string strFehler;
      int iFehler;
      using (AI_Umlager umlager = new AI_Umlager())
        iFehler = umlager.checkAndCompress(true, alImport, out strFehler);
      for (int i = 0; i < listZeilen.Count; i++)
        listZeilen[i].Appearance.ForeColor = ((AI_Umlager.S_WVImport)alImport[i]).m_bOK ? Color.Empty : Color.Red;
      rfMain.Statustext.Text = listZeilen.Count + " geprüft, " + iFehler + " fehlerhaft";
      if (iFehler > 0)
        MessageBox.Show(rfMain, strFehler, rfMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      return iFehler;
    }

    /// <summary>
    /// Books the checked, unbooked transfers as transfers (bUmlagern) or requests through
    /// AI_Umlager, the transfers with the delivery-note flag and, with bBestaet, waiting for
    /// confirmation; when one is faulty none is booked and the faults are shown. The booked
    /// records get their booking date, or with bLoeschen are deleted with the other checked rows.
    /// Returns the number of records booked, -1 when faults stopped the booking.
    /// </summary>
    public int bucheDaten(object rfUmlagerMain, UltraGrid rfGrid, bool bUmlagern, bool bLiefDruck, bool bBestaet, bool bLoeschen)
    {
      PPCUmlagerMain rfMain = (PPCUmlagerMain)rfUmlagerMain;
      List<UltraGridRow> listZeilen = getMarkierte(rfGrid);
      if (listZeilen.Count == 0)
        return 0;
      ArrayList alImport = getImport(listZeilen);
      SortedList mapImport;
      string strFehler;
      int iFehler;
      using (AI_Umlager umlager = new AI_Umlager())
        iFehler = umlager.importWarenverschieb(alImport, out mapImport, out strFehler, bUmlagern, bLiefDruck, bBestaet);
      if (iFehler != 0)
      {
        MessageBox.Show(rfMain, strFehler, rfMain.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return -1;
      }

      using (DBDatei ppcinv = new DBDatei("PPCINV"))
      {
        setReadOnly(false);
        try
        {
          foreach (UltraGridRow rfRow in listZeilen)
          {
            if (ppcinv.go(Convert.ToInt32(rfRow.Cells[m_rfColRecNo].Value)) == DBCode.__r4success && ppcinv.HISLock())
            {
              ppcinv.PutDatum("BUCHDAT", DateTime.Today);
              ppcinv.unlock();
            }
            rfRow.Cells[m_rfColGebucht].Value = DateTime.Today.ToString("dd.MM.yyyy");
            UltraGridRow rfParent = rfRow.ParentRow;
            rfParent.Cells[m_rfColGebucht].Value = Convert.ToInt32(rfParent.Cells[m_rfColGebucht].Value) + Convert.ToInt32(rfRow.Cells[m_rfColMenge].Value);
          }
        }
        finally
        {
          setReadOnly(true);
          m_rfDataSet.AcceptChanges();
        }
        ppcinv.close();
      }
      if (bLoeschen)
        loescheDaten(rfUmlagerMain, rfGrid);
      return listZeilen.Count;
    }

    /// <summary>
    /// Deletes the checked rows from the grid and their records from PPCINV; returns the number
    /// of records deleted.
    /// </summary>
    public unsafe int loescheDaten(object rfUmlagerMain, UltraGrid rfGrid)
    {
      int lAnzChecked = 0, lAnzAktion = 0;
      using (DBDatei ppcinv = new DBDatei("PPCINV"))
      {
        if (!ppcinv.isValid())
          return 0;
        setReadOnly(false);
        try
        {
          for (int i = 0; i < rfGrid.Rows.Count; i++)
          {
            if (loescheDaten(rfUmlagerMain, ppcinv, &lAnzChecked, &lAnzAktion, rfGrid.Rows[i]))
              i--;
          }
        }
        finally
        {
          setReadOnly(true);
          m_rfDataSet.AcceptChanges();
        }
        ppcinv.close();
      }
      return lAnzAktion;
    }
  }
}
