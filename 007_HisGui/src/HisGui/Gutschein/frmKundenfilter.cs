/*
 * Edits a customer filter object passed in by the caller: a customer-number range, a set of
 * Merkmale and a set of Merker. Load reads the MERKMAL and KMERKER tables into sorted lists of key
 * and text, sizes the number editors, and restores earlier selections into the list boxes through
 * AuswahlListe. The Auswahl buttons reopen AuswahlListe with a picker dialog. OK validates the
 * controls and writes them back into the same filter object. List box entries are "key text"
 * strings, and getAuswahlListeBox recovers each key as its fixed-width prefix.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace HisGui.Gutschein
{
  public partial class frmKundenfilter : HISForm.AI_Form
  {
    /// <summary>
    /// Written only in btnOK_Click, so cancelling or closing the form leaves the caller's filter
    /// unchanged.
    /// </summary>
    private MiroRo.Gutschein_KundenFilter m_oGutschein_KundenFilter;
    private int m_iLenKundNr = MiroRo.Misc.AI_Einstellungen.LenKundenNr;
    /// <summary>
    /// Keys are record numbers left-padded with spaces to m_iLenMerkmalNr, so every key has the
    /// same width for prefix extraction.
    /// </summary>
    private SortedList<string, string> m_slistMerkmale = new SortedList<string, string>();
    /// <summary>
    /// Replaced in Load by the digit count of the record count, e.g. 250 records gives 3.
    /// </summary>
    private int m_iLenMerkmalNr = 3;
    private SortedList<string, string> m_slistMerker = new SortedList<string, string>();
    private int m_iLenMerkerID = 4;
    private int m_iBenutzerNr;
    /// <summary>
    /// Rebuilt in Load from the ID field length, e.g. 6 gives "{0:D06}", so integer IDs format to
    /// the same zero-padded keys.
    /// </summary>
    private string m_strFormatMerkerID = "{0:D04}";
    public frmKundenfilter(ref MiroRo.Gutschein_KundenFilter oGutschein_KundenFilter)
    {
      InitializeComponent();
      this.m_oGutschein_KundenFilter = oGutschein_KundenFilter;
    }

    private void frmKundenfilter_Load(System.Object sender, System.EventArgs e)
    {
      m_iBenutzerNr = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId();
      // int.MaxValue from GetId is mapped to user 0 for the BENUTZER comparison below.
      if (m_iBenutzerNr == int.MaxValue)
      {
        m_iBenutzerNr = 0;
      }

      using (TaldeVik.DBDatei tblMERKMAL = new TaldeVik.DBDatei("MERKMAL"))
      {
        if (tblMERKMAL.isValid())
        {
          m_iLenMerkmalNr = tblMERKMAL.recCount().ToString().Length;
          tblMERKMAL.top();
          while (!tblMERKMAL.eof())
          {
            if (!tblMERKMAL.deleted())
            {
              if (tblMERKMAL.GetTrim("TEXT") != string.Empty)
              {
                // Deleted records and records with blank TEXT are skipped; the key is the padded
                // record number, e.g. record 7 with width 3 becomes "  7".
                m_slistMerkmale.Add(tblMERKMAL.recNo().ToString().PadLeft(m_iLenMerkmalNr), tblMERKMAL.GetTrim("TEXT"));
              }
            }
            tblMERKMAL.skip();
          }
          tblMERKMAL.close();
        }
      }

      using (TaldeVik.DBDatei tblKMerker = new TaldeVik.DBDatei("KMERKER"))
      {
        if ((tblKMerker.isValid()))
        {
          // After seeking to the filter's Mandant, the loop reads only the consecutive records
          // whose MANDANT matches and stops at the first different one.
          if (tblKMerker.select("KMERKUSE") == TaldeVik.DBCode.__r4success)
          {
            m_iLenMerkerID = tblKMerker.GetStr("ID").Length;
            m_strFormatMerkerID = "{0:D0" + m_iLenMerkerID + "}";
            tblKMerker.HISSeek(m_oGutschein_KundenFilter.Mandant);
            while (tblKMerker.GetStr("MANDANT") == m_oGutschein_KundenFilter.Mandant && !tblKMerker.eof())
            {
              if (!tblKMerker.deleted())
              {
                // The first record wins for a duplicate ID; only named Merker with no owner or
                // owned by the current user are listed, shown as "Name (ANZ_KUNDEN)".
                if (tblKMerker.GetTrim("ID") != string.Empty && !m_slistMerker.ContainsKey(tblKMerker.GetStr("ID")))
                {
                  if (tblKMerker.GetTrim("NAME") != string.Empty)
                  {
                    if (tblKMerker.GetTrim("BENUTZER") == string.Empty || tblKMerker.GetInt("BENUTZER")==m_iBenutzerNr)
                    {
                      m_slistMerker.Add(tblKMerker.GetStr("ID"), string.Format("{0} ({1})", tblKMerker.GetTrim("NAME"), tblKMerker.GetInt("ANZ_KUNDEN")));
                    }
                  }
                }
              }
              tblKMerker.HISSkip();
            }
            tblKMerker.close();
          }
        }
      }

      // Editors are sized to the configured customer-number length, e.g. 5 gives mask "nnnnn" and
      // maximum 99999; the defaults 1 and maximum cover every number.
      uneKundenNrVon.MaskInput = new string('n', m_iLenKundNr);
      uneKundenNrVon.MinValue = 1;
      uneKundenNrVon.MaxValue = System.Convert.ToInt32(new string('9', m_iLenKundNr));
      uneKundenNrVon.Value = uneKundenNrVon.MinValue;
      uneKundenNrBis.MaskInput = new string('n', m_iLenKundNr);
      uneKundenNrBis.MinValue = 1;
      uneKundenNrBis.MaxValue = System.Convert.ToInt32(new string('9', m_iLenKundNr));
      uneKundenNrBis.Value = uneKundenNrBis.MaxValue;
      chkKundenNr.Checked = m_oGutschein_KundenFilter.KundenNr;
      if (m_oGutschein_KundenFilter.KundenNr)
      {
        // A stored value the editor rejects leaves that editor, and any later one, at the defaults
        // set above.
        try
        {
          uneKundenNrVon.Value = m_oGutschein_KundenFilter.KundenNrVon;
          uneKundenNrBis.Value = m_oGutschein_KundenFilter.KundenNrBis;
        }
        catch
        {
        }
      }

      if (m_oGutschein_KundenFilter.Merkmale)
      {
        // Stored Merkmal numbers no longer in the table are dropped, and the array is shrunk to
        // the number kept.
        int i = 0;
        string[] strAuswahl = new string[m_oGutschein_KundenFilter.MerkmaleOK.Count];
        for (int iIndex = 0; iIndex < m_oGutschein_KundenFilter.MerkmaleOK.Count; iIndex++)
        {
          if ((m_slistMerkmale.ContainsKey(m_oGutschein_KundenFilter.MerkmaleOK[iIndex].ToString().PadLeft(m_iLenMerkmalNr))))
          {
            strAuswahl[i] = m_oGutschein_KundenFilter.MerkmaleOK[iIndex].ToString().PadLeft(m_iLenMerkmalNr);
            i = i + 1;
          }
        }
        if (i < m_oGutschein_KundenFilter.MerkmaleOK.Count)
        {
          Array.Resize(ref strAuswahl, i);
        }
        // With bShowDialog false this only fills the list box from the kept keys.
        AuswahlListe("", ref strAuswahl, ref m_slistMerkmale, ref lbMerkmale, false);
      }
      // The box is checked only if at least one stored entry survived, even when the filter had
      // Merkmale set.
      chkMerkmale.Checked = (lbMerkmale.Items.Count > 0);
      if (m_oGutschein_KundenFilter.Merker)
      {
        int i = 0;
        string[] strAuswahl = new string[m_oGutschein_KundenFilter.MerkerOK.Count];
        for (int iIndex = 0; iIndex < m_oGutschein_KundenFilter.MerkerOK.Count; iIndex++)
        {
          // Stored integer IDs are formatted with m_strFormatMerkerID so they match the
          // zero-padded table keys.
          if ((m_slistMerker.ContainsKey(string.Format(m_strFormatMerkerID, m_oGutschein_KundenFilter.MerkerOK[iIndex]))))
          {
            strAuswahl[i] = string.Format(m_strFormatMerkerID, m_oGutschein_KundenFilter.MerkerOK[iIndex]);
            i = i + 1;
          }
        }
        if (i < m_oGutschein_KundenFilter.MerkerOK.Count)
        {
          Array.Resize(ref strAuswahl, i);
        }
        AuswahlListe("", ref strAuswahl, ref m_slistMerker, ref lbMerker, false);
      }
      chkMerker.Checked = (lbMerker.Items.Count > 0);
    }

    private void btnOK_Click(object sender, System.EventArgs e)
    {
      // Any failed check returns with the dialog still open: a reversed range, or a checked list
      // with no entries.
      if (chkKundenNr.Checked && (int)uneKundenNrBis.Value < (int)uneKundenNrVon.Value)
      {
        return;
      }
      if (chkMerkmale.Checked && (lbMerkmale.Items.Count == 0))
      {
        return;
      }
      if (chkMerker.Checked && (lbMerker.Items.Count == 0))
      {
        return;
      }
      m_oGutschein_KundenFilter.KundenNr = chkKundenNr.Checked;
      if (chkKundenNr.Checked)
      {
        m_oGutschein_KundenFilter.KundenNrVon = (int)uneKundenNrVon.Value;
        m_oGutschein_KundenFilter.KundenNrBis = (int)uneKundenNrBis.Value;
      }
      else
      {
        // An unchecked range is stored as the full editor range.
        m_oGutschein_KundenFilter.KundenNrVon = (int)uneKundenNrVon.MinValue;
        m_oGutschein_KundenFilter.KundenNrBis = (int)uneKundenNrBis.MaxValue;
      }
      m_oGutschein_KundenFilter.Merkmale = (chkMerkmale.Checked);
      m_oGutschein_KundenFilter.MerkmaleOK.Clear();
      if (chkMerkmale.Checked)
      {
        int iTemp = 0;
        foreach (string strAuswahl in getAuswahlListeBox(ref lbMerkmale, m_iLenMerkmalNr))
        {
          // Trim removes the padding spaces from Merkmal keys before parsing.
          if (int.TryParse(strAuswahl.Trim(), out iTemp))
          {
            m_oGutschein_KundenFilter.MerkmaleOK.Add(iTemp);
          }
        }
      }
      m_oGutschein_KundenFilter.Merker = (chkMerker.Checked);
      m_oGutschein_KundenFilter.MerkerOK.Clear();
      if (chkMerker.Checked)
      {
        foreach (string strAuswahl in getAuswahlListeBox(ref lbMerker, m_iLenMerkerID))
        {
          int iTemp = 0;
          if (int.TryParse(strAuswahl.Trim(), out iTemp))
          {
            m_oGutschein_KundenFilter.MerkerOK.Add(iTemp);
          }
        }
      }
      // DialogResult must be set before Close so the caller sees OK.
      base.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.Close();
    }

    private void btnAbbruch_Click(object sender, System.EventArgs e)
    {
      base.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.Close();
    }

    /// <summary>
    /// Returns false and leaves the list box untouched when slistAuswahlliste is empty. Otherwise
    /// the list box is rebuilt from vstrAuswahl, keeping only keys present in the list. With
    /// bShowDialog, vstrAuswahl comes from the picker and the result is the picker's return value;
    /// without it, the result is true.
    /// </summary>
    public bool AuswahlListe(string strText, ref string[] vstrAuswahl, ref SortedList<string, string> slistAuswahlliste, ref ListBox lbListBox, bool bShowDialog)
    {
      bool bOK = false;

      if (slistAuswahlliste.Count > 0)
      {
        if (bShowDialog)
        {
          // One row per list entry, with three columns: the running row index, the key and the
          // text.
          string[,] strRohdaten = new string[slistAuswahlliste.Count - 1 + 1, 3];
          string[] strColTitel = new string[] { "Nummer", "Text" };
          int iTemp = -1;
          foreach (KeyValuePair<string, string> kvParam in slistAuswahlliste)
          {
            iTemp += 1;
            strRohdaten[iTemp, 0] = iTemp.ToString();
            strRohdaten[iTemp, 1] = kvParam.Key;
            strRohdaten[iTemp, 2] = kvParam.Value;
          }

          if (AI_Selektiere.SelektiereObj(out vstrAuswahl, strRohdaten, strText, strColTitel, true, 1, 1, null))
          {
            bOK = true;
          }
        }
        else
        {
          bOK = true;
        }

        lbListBox.Items.Clear();

        foreach (string astrTemp in vstrAuswahl)
        {
          if (slistAuswahlliste.ContainsKey(astrTemp))
          {
            lbListBox.Items.Add(string.Format("{0} {1}", astrTemp, slistAuswahlliste[astrTemp]));
          }
        }
      }
      return bOK;
    }

    private void btnMerkmaleAuswahl_Click(object sender, System.EventArgs e)
    {
      string[] strAuswahl = getAuswahlListeBox(ref lbMerkmale, m_iLenMerkmalNr);
      AuswahlListe("Auswahl Merkmale", ref strAuswahl, ref m_slistMerkmale, ref lbMerkmale, true);
    }

    private void btnMerkerAuswahl_Click(object sender, System.EventArgs e)
    {
      string[] strAuswahl = getAuswahlListeBox(ref lbMerker, m_iLenMerkerID);
      AuswahlListe("Auswahl Merker", ref strAuswahl, ref m_slistMerker, ref lbMerker, true);
    }

    /// <summary>
    /// Takes the first iLenAuswahl characters of each entry, e.g. "  7 Rot" with width 3 gives "
    /// 7". Entries no longer than the width are skipped, which leaves trailing slots of the array
    /// unfilled.
    /// </summary>
    private string[] getAuswahlListeBox(ref ListBox lbListBox, int iLenAuswahl)
    {
      string[] strAuswahl = new string[lbListBox.Items.Count];
      int iTemp = -1;
      foreach (string astrTemp in lbListBox.Items)
      {
        if (astrTemp.Length > iLenAuswahl)
        {
          iTemp += 1;
          strAuswahl[iTemp] = astrTemp.Substring(0, iLenAuswahl);
        }
      }
      return strAuswahl;
    }

    private void chkKundenNr_CheckedChanged(object sender, System.EventArgs e)
    {
      // Also runs when Load changes the checkbox, so restored filters enable their controls.
      uneKundenNrVon.Enabled = chkKundenNr.Checked;
      uneKundenNrBis.Enabled = chkKundenNr.Checked;
    }

    private void chkMerkmale_CheckedChanged(object sender, System.EventArgs e)
    {
      lbMerkmale.Enabled = chkMerkmale.Checked;
      btnMerkmaleAuswahl.Enabled = chkMerkmale.Checked;
    }

    private void chkMerker_CheckedChanged(object sender, System.EventArgs e)
    {
      lbMerker.Enabled = chkMerker.Checked;
      btnMerkerAuswahl.Enabled = chkMerker.Checked;
    }
  }
}
