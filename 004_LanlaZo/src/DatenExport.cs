namespace LanlaZo
{
  using System;
  using System.Collections.Generic;
  using System.IO;
  using System.Windows.Forms;
  using TaldeVik;

  public partial class DatenExport
  {
    /// <summary>
    /// Builds the master data kopiereDateien puts on the device, in the folder PPC of the
    /// workstation folder: each table as a dBase file without its memo fields (artikel.dat from
    /// ARTIKEL, lieferer.dat from LIEFERER, groessen.dat from GROESSEN, preisgrp.dat from PREISGRP,
    /// filialen.dat from FILIALEN, ean_code.dat from EAN_CODE, bestand.dat from ARTDAT, with
    /// rfStrFiliale only that branch's stock) and beside it the index files of its keys, the key
    /// ascending in the file ending in 1 and descending in the one ending in 2 (articles by IARTNR,
    /// ARTIKEL_NR, factory number LIEF_NR and catalogue number KAT_NR, suppliers by NUMMER, size
    /// runs by GG, price groups by IARTNR+GRUPPE, stock by IARTNR+FILIALE). False, after a message,
    /// when a table cannot be read or a file not written.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public bool erzeugeUpdates(object rfPPCMain, string rfStrFiliale)
    {
      LanlaZoMainForm rfMainForm = (LanlaZoMainForm) rfPPCMain;
      string strDir = DBCode.GetARBEITSPLATZ() + "PPC" + Path.DirectorySeparatorChar;

      try
      {
        Cursor.Current = Cursors.WaitCursor;
        Directory.CreateDirectory(strDir);
        rfMainForm.ProgressBar.Minimum = 0;
        rfMainForm.ProgressBar.Maximum = 7;
        rfMainForm.ProgressBar.Value = 0;
        rfMainForm.ProgressBar.Step = 1;

        m_refstrArtikelDAT = erzeugeDatei("ARTIKEL", strDir + "artikel.dat", null);
        string[] vstrIdx = erzeugeIndex(m_refstrArtikelDAT, "IARTNR", strDir + "iartnr");
        m_refstrIartnr1IDX = vstrIdx[0];
        m_refstrIartnr2IDX = vstrIdx[1];
        vstrIdx = erzeugeIndex(m_refstrArtikelDAT, "ARTIKEL_NR", strDir + "artikel");
        m_refstrArtikel1IDX = vstrIdx[0];
        m_refstrArtikel2IDX = vstrIdx[1];
        vstrIdx = erzeugeIndex(m_refstrArtikelDAT, "LIEF_NR", strDir + "fabart");
        m_refstrFabartnr1IDX = vstrIdx[0];
        m_refstrFabartnr2IDX = vstrIdx[1];
        vstrIdx = erzeugeIndex(m_refstrArtikelDAT, "KAT_NR", strDir + "katnr");
        m_refstrKatnr1IDX = vstrIdx[0];
        m_refstrKatnr2IDX = vstrIdx[1];
        rfMainForm.ProgressBar.PerformStep();

        m_refstrLiefererDAT = erzeugeDatei("LIEFERER", strDir + "lieferer.dat", null);
        vstrIdx = erzeugeIndex(m_refstrLiefererDAT, "NUMMER", strDir + "liefer");
        m_refstrLieferer1IDX = vstrIdx[0];
        m_refstrLieferer2IDX = vstrIdx[1];
        rfMainForm.ProgressBar.PerformStep();

        m_refstrGroessenDAT = erzeugeDatei("GROESSEN", strDir + "groessen.dat", null);
        vstrIdx = erzeugeIndex(m_refstrGroessenDAT, "GG", strDir + "groess", ".ntx");
        m_refstrGroess1NTX = vstrIdx[0];
        m_refstrGroess2NTX = vstrIdx[1];
        rfMainForm.ProgressBar.PerformStep();

        m_refstrPreisgrpDAT = erzeugeDatei("PREISGRP", strDir + "preisgrp.dat", null);
        vstrIdx = erzeugeIndex(m_refstrPreisgrpDAT, "IARTNR+GRUPPE", strDir + "preisg");
        m_refstrPreisg1IDX = vstrIdx[0];
        m_refstrPreisg2IDX = vstrIdx[1];
        rfMainForm.ProgressBar.PerformStep();

        m_refstrFilialenDAT = erzeugeDatei("FILIALEN", strDir + "filialen.dat", null);
        rfMainForm.ProgressBar.PerformStep();
        m_refstrEan_codeDAT = erzeugeDatei("EAN_CODE", strDir + "ean_code.dat", null);
        rfMainForm.ProgressBar.PerformStep();

        m_refstrBestandDAT = erzeugeDatei("ARTDAT", strDir + "bestand.dat", rfStrFiliale);
        vstrIdx = erzeugeIndex(m_refstrBestandDAT, "IARTNR+FILIALE", strDir + "bestand");
        m_refstrBestand1IDX = vstrIdx[0];
        m_refstrBestand2IDX = vstrIdx[1];
        rfMainForm.ProgressBar.PerformStep();
      }
      catch (Exception rfException)
      {
        MessageBox.Show(rfException.Message, "Schwerer Fehler", MessageBoxButtons.OK, MessageBoxIcon.Hand);
        return false;
      }
      finally
      {
        Cursor.Current = Cursors.Default;
      }

      return true;
    }

    /// <summary>
    /// Writes the records of the table (with a branch only those of its FILIALE) into strDatei,
    /// its fields but the memo fields; returns the file.
    /// </summary>
    private static string erzeugeDatei(string strTabelle, string strDatei, string strFiliale)
    {
      using (DBDatei quelle = new DBDatei(strTabelle))
      {
        if (!quelle.isValid())
          throw new IOException(strTabelle + " nicht lesbar");
        List<FIELD4INFONet> listFelder = new List<FIELD4INFONet>();
        for (int i = 1; i <= quelle.numFields(); i++)
        {
          string strTyp;
          string strName = quelle.GetFeldName(i, out strTyp).Trim();
          if (strTyp != "M")
            listFelder.Add(new FIELD4INFONet(strName, strTyp[0], quelle.GetFeldLen(strName), quelle.GetFeldDecimals(strName), 0));
        }
        using (DBDatei ziel = new DBDatei())
        {
          if (ziel.HISCreate(strDatei, listFelder.ToArray(), false) != 0)
            throw new IOException(strDatei + " nicht schreibbar");
          quelle.select();
          for (quelle.HISTop(); !quelle.eof(); quelle.HISSkip())
          {
            if (strFiliale != null && quelle.GetTrim("FILIALE") != strFiliale.Trim())
              continue;
            ziel.appendBlank();
            ziel.copyRecordByField(quelle);
          }
          ziel.close();
        }
        quelle.close();
      }
      return strDatei;
    }

    private static string[] erzeugeIndex(string strDatei, string strAusdruck, string strName)
    {
      return erzeugeIndex(strDatei, strAusdruck, strName, ".idx");
    }

    /// <summary>
    /// The index files strName1 (ascending) and strName2 (descending) of the dBase file over the
    /// key expression.
    /// </summary>
    private static string[] erzeugeIndex(string strDatei, string strAusdruck, string strName, string strEndung)
    {
      string[] vstrIdx = { strName + "1" + strEndung, strName + "2" + strEndung };
      using (DBDatei datei = new DBDatei())
      {
        if (datei.Open(strDatei, DBDatei.EXCLUSIVE) != DBDatei.SUCCESS
            || datei.CreateIndex(vstrIdx[0], strAusdruck) != 0
            || datei.CreateIndex(vstrIdx[1], "DESCEND(" + strAusdruck + ")") != 0)
          throw new IOException(strDatei + " nicht indizierbar");
        datei.close();
      }
      return vstrIdx;
    }
  }
}
