namespace LanlaZo.Inventur
{
  using System;
  using System.Collections;
  using TaldeVik;
  using MiroRo.Artikel;
  using MiroRo.Misc;

  public partial class PPCInventur
  {
    /// <summary>
    /// Books one count of the stock-take m_rfInventur: iMenge pieces of size position iGrPos of the
    /// article counted in branch strFil on shelf strRegal. The count passes the checks of
    /// pruefeAufnahme (branch in the stock-take's filter, article in it, the branch not yet
    /// reconciled); it is kept in PPCINV (ID the stock-take, FILIALE, REGAL, IARTNR,
    /// ARTIKELNR, GROESSE, GROESS_BEZ, MENGE, DATUM, ZEIT, PERSONAL, BUCHDAT the day it is booked)
    /// and added to the branch's counted stock of the article. False with the reason in
    /// rfStrFehler when a check fails or a table cannot be written.
    /// </summary>
    public bool erfasseAufnahme(string strFil, string strRegal, string strIArtNr, int iGrPos, int iMenge, ref string rfStrFehler)
    {
      if (rfStrFehler == null)
        rfStrFehler = string.Empty;
      if (!pruefeAufnahme(strFil, strIArtNr, ref rfStrFehler))
        return false;

      string strArtikelNr = string.Empty, strGroesse = string.Empty;
      using (AI_Artikel artikel = new AI_Artikel())
      {
        if (artikel.loadWithIArtNr(strIArtNr))
        {
          strArtikelNr = artikel.getArtikel_Nr().Trim();
          string[] vstrGroessen = artikel.getGroeBezAll();
          if (iGrPos >= 1 && iGrPos <= vstrGroessen.Length)
            strGroesse = vstrGroessen[iGrPos - 1];
        }
      }

      using (DBDatei ppcinv = new DBDatei("PPCINV"))
      {
        if (!ppcinv.isValid() || ppcinv.NeuAppend() != DBCode.__r4success)
        {
          rfStrFehler = "PPCINV nicht beschreibbar";
          return false;
        }
        ppcinv.PutZero("ID", m_rfInventur.getId().ToString());
        ppcinv.Put("FILIALE", strFil);
        ppcinv.Put("REGAL", strRegal ?? string.Empty);
        ppcinv.Put("IARTNR", strIArtNr);
        ppcinv.Put("ARTIKELNR", strArtikelNr);
        ppcinv.Put("GROESSE", iGrPos);
        ppcinv.Put("GROESS_BEZ", strGroesse);
        ppcinv.Put("MENGE", iMenge);
        ppcinv.PutDatum("DATUM", DateTime.Today);
        ppcinv.Put("ZEIT", DateTime.Now.ToString("HH:mm:ss"));
        ppcinv.Put("PERSONAL", ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPersNr());
        ppcinv.PutDatum("BUCHDAT", DateTime.Today);
        ppcinv.unlock();
        ppcinv.close();
      }

      SortedList listAufnahmen = m_rfInventur.getAufnahmen(strIArtNr);
      int[] viAnz = (int[])listAufnahmen[strFil];
      if (viAnz == null)
      {
        viAnz = new int[AI_Einstellungen.MaxGroesse];
        listAufnahmen.Add(strFil, viAnz);
      }
      viAnz[iGrPos - 1] += iMenge;
      if (!m_rfInventur.setAufnahmen(strIArtNr, listAufnahmen))
      {
        rfStrFehler = "WINVAUFN nicht beschreibbar";
        return false;
      }
      return true;
    }
  }
}
