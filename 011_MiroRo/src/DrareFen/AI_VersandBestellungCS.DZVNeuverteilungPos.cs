/*
 * Applies a redistribution of order positions to the shipping-order table VSP_BEST, and also
 * confirms and reports DZV shipping. DZVNeuverteilungPos has verteileAllePositionen assign each
 * position to local stock or to a supplying branch. It then writes quantity, branch, transfer
 * number and status back for each position. neuVerteilenPos does the same for a list that is
 * already split, works on a table the caller opened, and returns the position numbers it wrote.
 * When two consecutive entries carry the same position number, both methods first append a
 * sub-position record and copy its VST_BEPO and VSAMAZON rows. DZVbestaetigeVersand confirms an
 * invoice in VSK_RECH, and DZVopenDB opens the connection to the DZV database server.
 */
using System;
using System.Collections.Generic;
using MiroRo.Misc;
using MiroRo.Umlagern;
using HisSqlLib;

namespace MiroRo.DrareFen
{
  public partial class AI_VersandBestellungCS : AI_VersandBestellung
  {
    /// <summary>
    /// Erzeuge Neuverteilung für Positionen
    /// </summary>
    /// <param name="listInPos">Positionen</param>
    /// <param name="listFils">Produzent für Positionen</param>
    /// <returns>true = Erfolg</returns>
    protected new bool DZVNeuverteilungPos(List<STRUC_DOKUMENT_POS> listInPos, List<string> listFils)
    {
      AI_DrareFen cIShop;

      // If getting the shop object throws, the method returns false before any table is touched;
      // otherwise the object is disposed in the finally block.
      try
      {
        // The ID goes through Convert.ToInt32, so a non-numeric value throws here and ends as a
        // false result.
        cIShop = AI_DrareFen.getObject(Convert.ToInt32(getIShopID()));
      }
      catch (Exception)
      { return false; }

      // m_VSP_BEST is a field that is opened on first use and kept open across calls. Unlike the
      // helper tables, it is not disposed in the finally block.
      if (m_VSP_BEST == null)
      { m_VSP_BEST = new TaldeVik.DBDatei("VSP_BEST"); }

      if (!m_VSP_BEST.isValid()) return false;
      // The HISSeek calls below build their key as the order number followed by the zero-padded
      // position.
      m_VSP_BEST.select("VSP_BNP");

      // These helper tables copy extended and marketplace rows to new sub-positions. Each is
      // opened at most once per call, on the first split, is reused for later splits and is
      // disposed in finally.
      TaldeVik.DBDatei VST_BEPO = null;
      TaldeVik.DBDatei VST_BEPO2 = null;
      TaldeVik.DBDatei VSAMAZON = null;
      TaldeVik.DBDatei VSAMAZON2 = null;
      try
      {
        // Datenbasis initialisieren
        String strVersandLager = null;
        // FilialLen sets the padding width. With FilialLen 4 and VersandLager 12, the inner Format
        // yields "{0:D04}" and the outer one "0012". With VersandLager 0 or below, the string
        // stays null.
        if (AI_Einstellungen.VersandLager > 0)
        { strVersandLager = String.Format(String.Format("{{0:D0{0}}}", AI_Einstellungen.FilialLen), AI_Einstellungen.VersandLager); }

        // Datenbasis verteilen
        List<STRUC_DOKUMENT_POS> listPos = AI_VersandBestellung.verteileAllePositionen(cIShop, getVerkFil(), strVersandLager,
          listInPos, listFils);

        // im Fehlerfalle ...
        if (listPos == null)
        { return false; }

        // Kundenbestellungsnummer
        String strBestNr = getBestNr().Trim();

        // Positionsformat holen
        String sPosFormat = String.Format("{{0:D0{0}}}", m_VSP_BEST.GetFeldLen("POS"));

        // Senden der Einträge als DZV-Bestätigungen
        for (Int32 iP = 0; iP < listPos.Count; iP++)
        {
          // Position?
          STRUC_DOKUMENT_POS rP = listPos[iP];
          // The key is the order number plus the position padded to the field length of POS; field
          // length 3 and position 7 give "007". An entry with no matching record is skipped
          // without any update.
          if (m_VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, rP.iPos)) != TaldeVik.DBCode.__r4success)
            continue;

          // Satz bereits berücksichtigt?
          if ((iP > 0) && (listPos[iP].iPos == listPos[iP - 1].iPos))
          {
            // ja, für Subposition neuen Satz einfügen, nachfolgende Sub-Positionen suchen
            Boolean bNewSub = false;
            // A second handle on VSP_BEST scans for the next free position number. This keeps
            // m_VSP_BEST on the original record, which supplies the field values copied below.
            using (TaldeVik.DBDatei T = new TaldeVik.DBDatei("VSP_BEST"))
            {
              // neu positionieren
              T.select("VSP_BNP");
              // If the second handle cannot reach the same record, this list entry is skipped
              // entirely and nothing is written for it.
              if (T.go(m_VSP_BEST.recNo()) != TaldeVik.DBCode.__r4success)
                continue;

              // AZ deaktivieren
              T.SetAutoAZ(false);

              // Positionsnummer der Sub-Position ermitteln
              Int32 iNewPos = rP.iPos + 1;
              // The new number is one more than the last position of this order that follows the
              // current record. With positions 1, 2, 3 and a split of 2, the scan ends on 3 and
              // yields 4; for the last position it stays iPos + 1.
              T.HISSkip();
              // The scan stops at the first record of another order or at the end of the table.
              while ((!T.eof()) && (T.GetStr("BESTNR") == strBestNr))
              {
                iNewPos = T.GetInt("POS") + 1;
                T.HISSkip();
              }

              // neuen Satz anfügen
              if (T.NeuAppend() == TaldeVik.DBCode.__r4success && T.HISLock())
              {
                // With this flag set, the record is sought again after the block, so the quantity
                // and status updates below go to the sub-position, not the original.
                bNewSub = true;
                T.Put("BESTNR", m_VSP_BEST.GetStr("BESTNR"));
                T.PutZero("POS", iNewPos);
                T.Put("IARTNR", m_VSP_BEST.GetStr("IARTNR"));
                T.Put("ARTIKEL_NR", m_VSP_BEST.GetStr("ARTIKEL_NR"));
                T.Put("GROESSE", m_VSP_BEST.GetStr("GROESSE"));
                T.Put("GROEPOS", m_VSP_BEST.GetStr("GROEPOS"));
                // Quantity and status come from the distributed entry; article, size and price
                // fields are copied from the original record.
                T.Put("BEST_MENGE", rP.iMenge);
                T.Put("STATUS", rP.iStatus);
                T.Put("PREIS", m_VSP_BEST.GetDouble("PREIS"));
                T.Put("RED_PREIS", m_VSP_BEST.GetDouble("RED_PREIS"));
                // Discount, discount reason and the percent flag are copied only when the original
                // record has PROZENT set; otherwise the new record keeps its defaults for them.
                Boolean bProz = m_VSP_BEST.GetBool("PROZENT");
                if (bProz)
                {
                  T.Put("NACHLASS", m_VSP_BEST.GetDouble("NACHLASS"));
                  T.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                  T.Put("PROZENT", bProz);
                }
                // The line total is recomputed for the split quantity; RED_PREIS 19.90 and iMenge
                // 2 give 39.80.
                T.Put("GESAMT", m_VSP_BEST.GetDouble("RED_PREIS") * rP.iMenge);
                T.Put("PERS_NR", m_VSP_BEST.GetStr("PERS_NR"));
                T.Put("MWST", m_VSP_BEST.GetDouble("MWST"));
                T.Put("VKHAUSWAER", m_VSP_BEST.GetDouble("VKHAUSWAER"));
                // Automatic AZ was switched off above, so AZ is written once here, after all
                // fields are set.
                T.SchreibeAZ();
                T.unlock();
                // The new position record is flushed before its VST_BEPO and VSAMAZON rows are
                // appended.
                T.flush();

                // ggf. Extended duplizieren
                if (VST_BEPO == null)
                { VST_BEPO = new TaldeVik.DBDatei("VST_BEPO"); }
                if (VST_BEPO.isValid())
                {
                  VST_BEPO.select("VST_BEPO");
                  // VST_BEPO has its own POS field length, so its padding format is built
                  // separately from the one for VSP_BEST.
                  String sPosFormatVST_BEPO = String.Format("{{0:D0{0}}}", VST_BEPO.GetFeldLen("POS"));
                  if (VST_BEPO.HISSeek(strBestNr + String.Format(sPosFormatVST_BEPO, rP.iPos)) == TaldeVik.DBCode.__r4success)
                  {
                    if (VST_BEPO2 == null)
                    { VST_BEPO2 = new TaldeVik.DBDatei("VST_BEPO"); }
                    if (VST_BEPO2.isValid())
                    {
                      // Every VST_BEPO row of the original position is copied to a new row with
                      // the new position number. Reads go through VST_BEPO and appends through
                      // VST_BEPO2, so appending does not move the read cursor. A row whose append,
                      // lock or field copy fails is left out, but the loop goes on.
                      do
                      {
                        if ((VST_BEPO2.NeuAppend() == TaldeVik.DBCode.__r4success)
                          && VST_BEPO2.HISLock()
                          && (VST_BEPO2.copyRecordByField(VST_BEPO) == 1))
                        {
                          VST_BEPO2.PutZero("POS", iNewPos);
                          VST_BEPO2.SchreibeAZ();
                          VST_BEPO2.unlock();
                        }
                        // The skip runs after every row, copied or not. The loop ends at another
                        // order, another position or the end of the table.
                        VST_BEPO.HISSkip();
                      }
                      while ((!VST_BEPO.eof()) && ((VST_BEPO.GetStr("BESTNR") == strBestNr) && (VST_BEPO.GetInt("POS") == rP.iPos)));
                    }
                  }
                }

                // ggf. AMAZON-Info duplizieren
                if (VSAMAZON == null)
                { VSAMAZON = new TaldeVik.DBDatei("VSAMAZON"); }
                if (VSAMAZON.isValid())
                {
                  VSAMAZON.select("VSAMAZON");
                  // VSAMAZON is sought by order number alone and then scanned for the row whose
                  // BESTPOS equals the original position.
                  if (VSAMAZON.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success)
                  {
                    if (VSAMAZON2 == null)
                    { VSAMAZON2 = new TaldeVik.DBDatei("VSAMAZON"); }
                    if (VSAMAZON2.isValid())
                    {
                      do
                      {
                        // Only the first matching row is copied. A finished copy and a failed
                        // append or lock both end the scan through break.
                        if (VSAMAZON.GetInt("BESTPOS") == rP.iPos)
                        {
                          if ((VSAMAZON2.NeuAppend() != TaldeVik.DBCode.__r4success) || !VSAMAZON2.HISLock())
                            break;

                          VSAMAZON2.Put("BESTNR", strBestNr);
                          VSAMAZON2.PutZero("BESTPOS", iNewPos);
                          VSAMAZON2.Put("FREMDIDTYP", VSAMAZON.GetTrim("FREMDIDTYP"));
                          VSAMAZON2.Put("FREMDID", VSAMAZON.GetTrim("FREMDID"));
                          VSAMAZON2.Put("FREMDID2", VSAMAZON.GetTrim("FREMDID2"));
                          VSAMAZON2.Put("FREMDID3", VSAMAZON.GetTrim("FREMDID3"));
                          VSAMAZON2.Put("FREMDIDPOS", VSAMAZON.GetTrim("FREMDIDPOS"));
                          VSAMAZON2.Put("FREMDID2PS", VSAMAZON.GetTrim("FREMDID2PS"));
                          VSAMAZON2.Put("FREMDID3PS", VSAMAZON.GetTrim("FREMDID3PS"));
                          VSAMAZON2.Put("AMAZONPOS", VSAMAZON.GetTrim("AMAZONPOS"));
                          VSAMAZON2.Put("QB_LINEID", VSAMAZON.GetTrim("QB_LINEID"));
                          VSAMAZON2.SchreibeAZ();
                          VSAMAZON2.unlock();
                          break;
                        }
                        VSAMAZON.HISSkip();
                      }
                      while ((!VSAMAZON.eof()) && (VSAMAZON.GetStr("BESTNR") == strBestNr));
                    }
                  }
                }

                // From here on rP carries the sub-position number, which the second seek below
                // uses.
                rP.iPos = iNewPos;
              }
            }

            // Sub-Position neu lesen
            if (bNewSub)
            {
              // If the append or lock failed, bNewSub stays false and m_VSP_BEST is still on the
              // original record, so the update below goes to the original position.
              if (m_VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, rP.iPos)) != TaldeVik.DBCode.__r4success)
                continue;
            }
          }

          // Three cases follow: deliverable from local stock, deliverable through a transfer from
          // another branch, and expected from a branch request. Any other status is written as
          // undefined.
          if (rP.iStatus == STATUS_BESTPOS_LIEFERBAR)
          {
            if (rP.strFiliale == null || rP.strFiliale.Length == 0)
            {
              // If the lock fails, the position stays unchanged and neither the DZV step nor the
              // stock step runs for it.
              if (m_VSP_BEST.HISLock())
              {
                // lokal lagernd verteilt
                m_VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                m_VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                m_VSP_BEST.unlock();

                // The record is flushed before DZVinitPos and the live-stock entry run.
                m_VSP_BEST.flush();

                // ggf. DZV-Zahlungshinweis
                if (AI_VersandParam.DZV.Modus > 0
                  && AI_VersandParam.DZV.Modus != AI_VersandParam.DZV.ModusTypRechnung
                  && !cIShop.getVSNoDZV())
                {
                  // mit Tabelle starten
                  try
                  { DZVinitPos(m_VSP_BEST.GetTrim("POS")); }
                  catch (Exception)
                  {/* Fehler bereits in Prot geschrieben*/ }
                }

                // ggf. Bestand vorbelegen
                if (AI_Einstellungen.VirtuellBestandVersand
                  && TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, getVerkFil()))
                { TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, getVerkFil(), rP.iGroePos); }
              }
            }
            else
            {
              // A transfer from the supplying branch to the sales branch is created first; the
              // position is written only if that succeeds.
              using (AI_Umlager cU = new AI_Umlager())
              {
                // Both branch numbers go through Convert.ToInt32, so a non-numeric branch throws
                // and ends the whole call through finally.
                Int32 sFils = Convert.ToInt32(rP.strFiliale);
                Int32 rFil = Convert.ToInt32(getVerkFil().Trim());
                // There is one slot per size, and only the position's size gets the quantity.
                // MaxGroesse 10, iGroePos 3 and iMenge 2 put 2 at index 2 and 0 everywhere else.
                // An iGroePos outside 1..MaxGroesse leaves every slot at zero.
                Int32[] iaMenge = new Int32[AI_Einstellungen.MaxGroesse];
                for (Int32 i = 0; i < iaMenge.Length; i++)
                { iaMenge[i] = (i == rP.iGroePos - 1) ? rP.iMenge : 0; }
                String strVerschiNr = null;
                // In this case the kind is fixed to ArtUmlager with the last flag true. In the
                // request case below, both depend on VersandUmlagern.
                if (cU.erzeugeWarenverschiebung(rP.strIartNr, sFils, rFil,
                  iaMenge, AI_Umlager.ArtUmlager, true, out strVerschiNr, true))
                {
                  if (m_VSP_BEST.HISLock())
                  {
                    m_VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                    m_VSP_BEST.Put("FILIALE", rP.strFiliale);
                    // VERSCHI_NR stores the number of the transfer just created, which links the
                    // position to it.
                    m_VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                    m_VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                    m_VSP_BEST.unlock();

                    m_VSP_BEST.flush();

                    // ggf. DZV-Zahlungshinweis
                    if (AI_VersandParam.DZV.Modus > 0
                      && AI_VersandParam.DZV.Modus != AI_VersandParam.DZV.ModusTypRechnung
                      && !cIShop.getVSNoDZV())
                    {
                      // mit Tabelle starten
                      try
                      { DZVinitPos(m_VSP_BEST.GetTrim("POS")); }
                      catch (Exception)
                      {/* Fehler bereits in Prot geschrieben*/ }
                    }

                    // ggf. Bestand vorbelegen
                    if (AI_Einstellungen.VirtuellBestandVersand)
                    {
                      // Stock is pre-booked at both the sales branch and the supplying branch,
                      // each only when LiveStockPruefe allows it for that branch.
                      if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, getVerkFil().Trim()))
                      { TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, getVerkFil(), rP.iGroePos); }

                      if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, rP.strFiliale))
                      { TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, rP.strFiliale, rP.iGroePos); }
                    }
                  }
                }
              }
            }
          }
          else if (rP.iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET)
          {
            using (AI_Umlager cU = new AI_Umlager())
            {
              Int32 sFils = Convert.ToInt32(rP.strFiliale);
              Int32 rFil = Convert.ToInt32(getVerkFil().Trim());
              Int32[] iaMenge = new Int32[AI_Einstellungen.MaxGroesse];
              for (Int32 i = 0; i < iaMenge.Length; i++)
              { iaMenge[i] = (i == rP.iGroePos - 1) ? rP.iMenge : 0; }
              String strVerschiNr = null;

              // With VersandUmlagern set, a direct transfer is created and the position becomes
              // deliverable. Without it, a branch request is created and the position keeps the
              // expected status.
              String strArtAnforder = (AI_Einstellungen.VersandUmlagern)
                ? AI_Umlager.ArtUmlager
                : AI_Umlager.ArtAnforder;

              if (cU.erzeugeWarenverschiebung(rP.strIartNr, sFils, rFil,
                iaMenge, strArtAnforder, true, out strVerschiNr, AI_Einstellungen.VersandUmlagern))
              {
                if (m_VSP_BEST.HISLock())
                {
                  m_VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                  m_VSP_BEST.Put("FILIALE", rP.strFiliale);
                  m_VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                  m_VSP_BEST.Put("STATUS", (AI_Einstellungen.VersandUmlagern)
                    ? STATUS_BESTPOS_LIEFERBAR
                    : STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET);
                  m_VSP_BEST.unlock();

                  m_VSP_BEST.flush();

                  // ggf. DZV-Zahlungshinweis
                  if (AI_VersandParam.DZV.Modus > 0
                    && AI_VersandParam.DZV.Modus != AI_VersandParam.DZV.ModusTypRechnung
                    && !cIShop.getVSNoDZV())
                  {
                    // mit Tabelle starten
                    try
                    { DZVinitPos(m_VSP_BEST.GetTrim("POS")); }
                    catch (Exception)
                    {/* Fehler bereits in Prot geschrieben*/ }
                  }

                  // ggf. Bestand vorbelegen
                  if (AI_Einstellungen.VirtuellBestandVersand)
                  {
                    // The sales-branch entry is made only for a direct transfer; the supplying
                    // branch is checked in both cases.
                    if (AI_Einstellungen.VersandUmlagern)
                    {
                      if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, getVerkFil().Trim()))
                      { TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, getVerkFil(), rP.iGroePos); }
                    }
                    if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, rP.strFiliale))
                    { TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, rP.strFiliale, rP.iGroePos); }
                  }
                }
              }
            }
          }
          else
          {
            // Any other status sets the position to undefined with the distributed quantity, and
            // no DZV step runs.
            if (m_VSP_BEST.HISLock())
            {
              m_VSP_BEST.Put("BEST_MENGE", rP.iMenge);
              m_VSP_BEST.Put("STATUS", STATUS_BESTPOS_UNDEFINIERT);
              m_VSP_BEST.unlock();

              if (AI_Einstellungen.VirtuellBestandVersand)
              {
                if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, rP.strFiliale))
                {
                  // The flush happens here only when a live-stock entry follows; the flush after
                  // the loop covers the other case.
                  m_VSP_BEST.flush();
                  TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, rP.strFiliale, rP.iGroePos);
                }
              }
            }
          }
        }

        // Flush
        m_VSP_BEST.flush();
        // Called once, after the final flush, so it reads every position update of this call.
        aktualisiereBestStatus();

        // Returns true even when single entries were skipped because a seek, lock or transfer
        // failed.
        return true;
      }
      finally
      {
        // Only objects created in this call are disposed; m_VSP_BEST stays open.
        if (cIShop != null)
        { cIShop.Dispose(); }
        if (VST_BEPO != null)
        { VST_BEPO.Dispose(); }
        if (VST_BEPO2 != null)
        { VST_BEPO2.Dispose(); }
        if (VSAMAZON2 != null)
        { VSAMAZON2.Dispose(); }
        if (VSAMAZON != null)
        { VSAMAZON.Dispose(); }
      }
    }

    /// <summary>
    /// verteilt neue nachträgliche Position
    /// </summary>
    /// <param name="best">Bestellungsobjekt</param>
    /// <param name="vNewPos">zu verteilende Positionen</param>
    /// <param name="VSP_BEST">offene Datendatei Positionen</param>
    /// <returns>verteilte Positionsnummern</returns>
    public static List<String> neuVerteilenPos(AI_VersandBestellungCS best, List<STRUC_DOKUMENT_POS> vNewPos, TaldeVik.DBDatei VSP_BEST)
    {
      Int32 iMengeVerteilt = 0;
      // Collects the POS value, read untrimmed from the record, of each position that was actually
      // updated.
      List<String> ps = new List<String>();

      TaldeVik.DBDatei VST_BEPO = null;
      TaldeVik.DBDatei VST_BEPO2 = null;
      TaldeVik.DBDatei VSAMAZON = null;
      TaldeVik.DBDatei VSAMAZON2 = null;
      try
      {
        // The caller owns VSP_BEST and keeps it open. This method only switches its index, writes
        // and flushes, and does not dispose it.
        VSP_BEST.select("VSP_BNP");

        // Kundenbestellungsnummer
        String strBestNr = best.getBestNr().Trim();

        // Positionsformat holen
        String sPosFormat = String.Format("{{0:D0{0}}}", VSP_BEST.GetFeldLen("POS"));

        // Senden der gelisteten Einträge als DZV-Bestätigungen
        for (Int32 iP = 0; iP < vNewPos.Count; iP++)
        {
          // gewünschte Position holen?
          STRUC_DOKUMENT_POS rP = vNewPos[iP];
          // The key is built as in DZVNeuverteilungPos: order number plus position padded to the
          // POS field length. An entry with no record is skipped.
          if (VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, rP.iPos)) != TaldeVik.DBCode.__r4success)
            continue;

          // Satz bereits berücksichtigt?
          if ((iP > 0) && (vNewPos[iP].iPos == vNewPos[iP - 1].iPos))
          {
            // ja, für Subposition neuen Satz einfügen, nachfolgende Sub-Positionen suchen
            Boolean bNewSub = false;
            // Sub-positions are handled as in DZVNeuverteilungPos, with the table passed in as the
            // source record. A second handle scans for the next free number so that VSP_BEST keeps
            // its place.
            using (TaldeVik.DBDatei T = new TaldeVik.DBDatei("VSP_BEST"))
            {
              // neu positionieren
              T.select("VSP_BNP");
              if (T.go(VSP_BEST.recNo()) != TaldeVik.DBCode.__r4success)
                continue;

              // AZ deaktivieren
              T.SetAutoAZ(false);

              // Positionsnummer der Sub-Position ermitteln
              Int32 iNewPos = rP.iPos + 1;
              T.HISSkip();
              while ((!T.eof()) && (T.GetStr("BESTNR") == strBestNr))
              {
                iNewPos = T.GetInt("POS") + 1;
                T.HISSkip();
              }

              // neuen Satz anfügen
              if (T.NeuAppend() == TaldeVik.DBCode.__r4success && T.HISLock())
              {
                // Once this is set, VSP_BEST is sought again at the new number after the block.
                bNewSub = true;
                T.Put("BESTNR", VSP_BEST.GetStr("BESTNR"));
                T.PutZero("POS", iNewPos);
                T.Put("IARTNR", VSP_BEST.GetStr("IARTNR"));
                T.Put("ARTIKEL_NR", VSP_BEST.GetStr("ARTIKEL_NR"));
                T.Put("GROESSE", VSP_BEST.GetStr("GROESSE"));
                T.Put("GROEPOS", VSP_BEST.GetStr("GROEPOS"));
                T.Put("BEST_MENGE", rP.iMenge);
                T.Put("STATUS", rP.iStatus);
                T.Put("PREIS", VSP_BEST.GetDouble("PREIS"));
                T.Put("RED_PREIS", VSP_BEST.GetDouble("RED_PREIS"));
                Boolean bProz = VSP_BEST.GetBool("PROZENT");
                if (bProz)
                {
                  T.Put("NACHLASS", VSP_BEST.GetDouble("NACHLASS"));
                  T.Put("NACHGRUND", VSP_BEST.GetInt("NACHGRUND"));
                  T.Put("PROZENT", bProz);
                }
                T.Put("GESAMT", VSP_BEST.GetDouble("RED_PREIS") * rP.iMenge);
                T.Put("PERS_NR", VSP_BEST.GetStr("PERS_NR"));
                T.Put("MWST", VSP_BEST.GetDouble("MWST"));
                T.Put("VKHAUSWAER", VSP_BEST.GetDouble("VKHAUSWAER"));
                T.SchreibeAZ();
                T.unlock();
                T.flush();

                // ggf. Extended duplizieren
                if (VST_BEPO == null)
                { VST_BEPO = new TaldeVik.DBDatei("VST_BEPO"); }
                if (VST_BEPO.isValid())
                {
                  VST_BEPO.select("VST_BEPO");
                  String sPosFormatVST_BEPO = String.Format("{{0:D0{0}}}", VST_BEPO.GetFeldLen("POS"));
                  if (VST_BEPO.HISSeek(strBestNr + String.Format(sPosFormatVST_BEPO, rP.iPos)) == TaldeVik.DBCode.__r4success)
                  {
                    if (VST_BEPO2 == null)
                    { VST_BEPO2 = new TaldeVik.DBDatei("VST_BEPO"); }
                    if (VST_BEPO2.isValid())
                    {
                      do
                      {
                        if ((VST_BEPO2.NeuAppend() == TaldeVik.DBCode.__r4success)
                          && VST_BEPO2.HISLock()
                          && (VST_BEPO2.copyRecordByField(VST_BEPO) == 1))
                        {
                          VST_BEPO2.PutZero("POS", iNewPos);
                          VST_BEPO2.SchreibeAZ();
                          VST_BEPO2.unlock();
                        }
                        VST_BEPO.HISSkip();
                      }
                      while ((!VST_BEPO.eof()) && ((VST_BEPO.GetStr("BESTNR") == strBestNr) && (VST_BEPO.GetInt("POS") == rP.iPos)));
                    }
                  }
                }

                // ggf. AMAZON-Info duplizieren
                if (VSAMAZON == null)
                { VSAMAZON = new TaldeVik.DBDatei("VSAMAZON"); }
                if (VSAMAZON.isValid())
                {
                  VSAMAZON.select("VSAMAZON");
                  if (VSAMAZON.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success)
                  {
                    if (VSAMAZON2 == null)
                    { VSAMAZON2 = new TaldeVik.DBDatei("VSAMAZON"); }
                    if (VSAMAZON2.isValid())
                    {
                      do
                      {
                        if (VSAMAZON.GetInt("BESTPOS") == rP.iPos)
                        {
                          if ((VSAMAZON2.NeuAppend() != TaldeVik.DBCode.__r4success) || !VSAMAZON2.HISLock())
                            break;

                          // This copy carries fewer identifier fields than the one in
                          // DZVNeuverteilungPos: FREMDID2, FREMDID3, their position fields and
                          // QB_LINEID are not set.
                          VSAMAZON2.Put("BESTNR", strBestNr);
                          VSAMAZON2.PutZero("BESTPOS", iNewPos);
                          VSAMAZON2.Put("FREMDIDTYP", VSAMAZON.GetTrim("FREMDIDTYP"));
                          VSAMAZON2.Put("FREMDID", VSAMAZON.GetTrim("FREMDID"));
                          VSAMAZON2.Put("FREMDIDPOS", VSAMAZON.GetTrim("FREMDIDPOS"));
                          VSAMAZON2.Put("AMAZONPOS", VSAMAZON.GetTrim("AMAZONPOS"));
                          VSAMAZON2.SchreibeAZ();
                          VSAMAZON2.unlock();
                          break;
                        }
                        VSAMAZON.HISSkip();
                      }
                      while ((!VSAMAZON.eof()) && (VSAMAZON.GetStr("BESTNR") == strBestNr));
                    }
                  }
                }

                // neu als SubPos anhängen
                rP.iPos = iNewPos;
              }
            }

            // Sub-Position neu lesen
            if (bNewSub)
            {
              // If this seek fails, the entry is skipped and not added to the result.
              if (VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, rP.iPos)) != TaldeVik.DBCode.__r4success)
                continue;
            }
          }

          // Only the deliverable and branch-request cases are handled. Entries with any other
          // status stay unchanged and are not added to the result.
          if (rP.iStatus == STATUS_BESTPOS_LIEFERBAR)
          {
            if (rP.strFiliale == null || rP.strFiliale.Length == 0)
            {
              // No DZV payment note is started in this method, and the record is flushed only
              // before a live-stock entry.
              if (VSP_BEST.HISLock())
              {
                // lokal lagernd verteilt
                ps.Add(VSP_BEST.GetStr("POS"));
                iMengeVerteilt += rP.iMenge;
                VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                VSP_BEST.unlock();

                // ggf. Bestand vorbelegen
                if (AI_Einstellungen.VirtuellBestandVersand
                  && TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, best.getVerkFil()))
                {
                  VSP_BEST.flush();
                  TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, best.getVerkFil(), rP.iGroePos);
                }
              }
            }
            else
            {
              using (AI_Umlager d = new AI_Umlager())
              {
                Int32 sFils = Convert.ToInt32(rP.strFiliale);
                Int32 rFil = Convert.ToInt32(best.getVerkFil().Trim());
                Int32[] iaMenge = new Int32[AI_Einstellungen.MaxGroesse];
                for (Int32 i = 0; i < iaMenge.Length; i++)
                { iaMenge[i] = (i == rP.iGroePos - 1) ? rP.iMenge : 0; }
                String strVerschiNr = null;
                // The position is written and listed only if the transfer from the supplying
                // branch to the sales branch succeeds.
                if (d.erzeugeWarenverschiebung(rP.strIartNr, sFils, rFil,
                  iaMenge, AI_Umlager.ArtUmlager, true, out strVerschiNr, true))
                {
                  if (VSP_BEST.HISLock())
                  {
                    ps.Add(VSP_BEST.GetStr("POS"));
                    iMengeVerteilt += rP.iMenge;
                    VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                    VSP_BEST.Put("FILIALE", rP.strFiliale);
                    VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                    VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                    VSP_BEST.unlock();

                    // ggf. Bestand vorbelegen
                    if (AI_Einstellungen.VirtuellBestandVersand
                      && TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, best.getVerkFil().Trim()))
                    {
                      VSP_BEST.flush();
                      TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, best.getVerkFil(), rP.iGroePos);
                    }
                  }
                }
              }
            }
          }
          else if (rP.iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET)
          {
            using (AI_Umlager d = new AI_Umlager())
            {
              Int32 sFils = Convert.ToInt32(rP.strFiliale);
              Int32 rFil = Convert.ToInt32(best.getVerkFil().Trim());
              Int32[] iaMenge = new Int32[AI_Einstellungen.MaxGroesse];
              for (Int32 i = 0; i < iaMenge.Length; i++)
              { iaMenge[i] = (i == rP.iGroePos - 1) ? rP.iMenge : 0; }
              String strVerschiNr = null;

              // With VersandUmlagern set, a direct transfer makes the position deliverable;
              // otherwise a request is created and the expected status stays.
              String strArtAnforder = (AI_Einstellungen.VersandUmlagern)
                ? AI_Umlager.ArtUmlager
                : AI_Umlager.ArtAnforder;

              if (d.erzeugeWarenverschiebung(rP.strIartNr, sFils, rFil,
                iaMenge, strArtAnforder, true, out strVerschiNr, AI_Einstellungen.VersandUmlagern))
              {
                if (VSP_BEST.HISLock())
                {
                  ps.Add(VSP_BEST.GetStr("POS"));
                  iMengeVerteilt += rP.iMenge;
                  VSP_BEST.Put("BEST_MENGE", rP.iMenge);
                  VSP_BEST.Put("FILIALE", rP.strFiliale);
                  VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                  VSP_BEST.Put("STATUS", (AI_Einstellungen.VersandUmlagern)
                    ? STATUS_BESTPOS_LIEFERBAR
                    : STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET);
                  VSP_BEST.unlock();

                  // ggf. Bestand vorbelegen
                  if (AI_Einstellungen.VersandUmlagern)
                  {
                    // With a direct transfer, stock is pre-booked at the sales branch. With a
                    // request, it is pre-booked at the supplying branch, and only if
                    // VirtuellBestandVersandAnforderung is set.
                    if (AI_Einstellungen.VirtuellBestandVersand
                      && TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, best.getVerkFil().Trim()))
                    {
                      VSP_BEST.flush();
                      TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, best.getVerkFil().Trim(), rP.iGroePos);
                    }
                  }
                  else if (AI_Einstellungen.VirtuellBestandVersandAnforderung)
                  {
                    if (TaldeVik.DBCode.LiveStockPruefe(rP.strIartNr, rP.strFiliale))
                    {
                      VSP_BEST.flush();
                      TaldeVik.DBCode.LiveStockStarteEintrag(rP.strIartNr, rP.strFiliale, rP.iGroePos);
                    }
                  }
                }
              }
            }
          }
        }

        // This flush covers positions that had no live-stock entry and so were not flushed in the
        // loop.
        VSP_BEST.flush();

        // The list is empty if no position could be updated.
        return ps;
      }
      finally
      {
        if (VST_BEPO != null)
        { VST_BEPO.Dispose(); }
        if (VST_BEPO2 != null)
        { VST_BEPO2.Dispose(); }
        if (VSAMAZON2 != null)
        { VSAMAZON2.Dispose(); }
        if (VSAMAZON != null)
        { VSAMAZON.Dispose(); }
      }
    }

    /// <summary>
    /// Setze DZV-Status auf Bestätigt
    /// </summary>
    /// <param name="strRechNr">Rechnung</param>
    /// <returns>true = Erfolg</returns>
    public static new Boolean DZVbestaetigeVersand(String strRechNr)
    {
      // Every failure up to the status check throws the same message text from DBGetText(26, 4,
      // 49).
      if (strRechNr == null || strRechNr.Length == 0)
      { throw new Exception(TaldeVik.DBCode.DBGetText(26, 4, 49)); }

      using (TaldeVik.DBDatei R = new TaldeVik.DBDatei("VSK_RECH"))
      {
        if (!R.isValid())
          throw new Exception(TaldeVik.DBCode.DBGetText(26, 4, 49));
        R.select("VSK_RN");
        if (R.HISSeek(strRechNr) != TaldeVik.DBCode.__r4success)
          throw new Exception(TaldeVik.DBCode.DBGetText(26, 4, 49));

        Int32 iStatus = R.GetInt("DZV_STATUS");
        // A DZV status of 0 is rejected with the same exception.
        if (iStatus == 0)
          throw new Exception(TaldeVik.DBCode.DBGetText(26, 4, 49));

        // Only a status of 3 or below is changed. A higher status or a failed lock leaves the
        // record as it is, and the method still returns true.
        if ((iStatus <= 3) && R.HISLock())
        {
          R.Put("DZV_STATUS", 8);
          R.PutDatum("DZV_DATUM");
          DateTime dtNow = DateTime.Now;
          // The time is stored as six digits without separators; 14:05:09 gives "140509".
          String strZeit = String.Format("{0:HH}{0:mm}{0:ss}", dtNow);
          R.Put("DZV_ZEIT", strZeit);
          // RUESTATUS is cleared along with the status change.
          R.Put("RUESTATUS", String.Empty);
          R.unlock();

          // The shipped status message is sent here only when dorraTor is off.
          if (!AI_Einstellungen.dorraTor)
          { AI_VersandBestellung.sendeStatusMeldungShipped(StatusTrigger_DZV_Versendet, strRechNr, true); }
        }
      }

      // Returns true whenever no exception was thrown, whether or not the record changed.
      return true;
    }

    /// <summary>
    /// Öffne DZV-DB
    /// </summary>
    /// <param name="db">HISDatenbank</param>
    /// <param name="myDBServer">TALDEVIKServer</param>
    /// <param name="myConnection">HISConnection</param>
    /// <returns>Status</returns>
    protected new static Boolean DZVopenDB(out HisSqlLib.HisServer.Datenbank db,
      out HisSqlLib.HisServer myDBServer, out HisSqlLib.HisConnection myConnection)
    {
      // Only the server name comes from the DZV settings; the database name and the two string
      // arguments of HisServer are empty.
      db = new HisSqlLib.HisServer.Datenbank();
      db.dbServer = AI_VersandParam.DZV.DBServer;
      db.dbName = String.Empty;
      myDBServer = new HisSqlLib.HisServer(db, String.Empty, String.Empty);
      // The out parameters hand the database description, the server object and the connection to
      // the caller.
      myConnection = new HisSqlLib.HisConnection(myDBServer, false);

      // Open connection
      Boolean bR = myConnection.open();
      if (!bR)
      {
        Exception E = (Exception)myConnection.lastException;
        String strM = String.Empty;
        // The message is the exception text, plus the trimmed inner exception text on a new line
        // when that is non-empty.
        if (E.Message != null)
        {
          strM = E.Message;
          if (E.InnerException != null && E.InnerException.Message != null && E.InnerException.Message.Trim().Length > 0)
          { strM += "\n" + E.InnerException.Message.Trim(); }
        }
        // The same text is written to the protocol and then thrown, so it is logged even if the
        // caller catches the exception.
        TaldeVik.DBCode.Write_Prot(TaldeVik.DBCode.DBGetText(26, 4, 59, strM));
        throw new Exception(TaldeVik.DBCode.DBGetText(26, 4, 59, strM));
      }

      // bR is true at this point, since a failed open has already thrown.
      return bR;
    }

  }

}
