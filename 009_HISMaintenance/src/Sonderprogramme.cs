/*
 * Rebuilds aggregated records in the ARTDAT, ARTBEST and ARTIKEL files, and recalculates turnover
 * fields in ARTDAT from sale and return records, while an AI_WaitForm shows progress.
 * SummensaetzeNeuBerechnen walks ARTDAT and ARTBEST one article group at a time. It adds the
 * per-size fields of the branch records into the central-branch record whose number comes from
 * AI_Einstellungen.SumZeiFIL, deletes blank and duplicate records, and stores a count of branch
 * order records in ARTIKEL. UmsatzfelderArtdatNeuBerechnen zeros one set of turnover fields chosen
 * by type, then books each sale (+1) and return (-1) in a date range through
 * bucheUmsatzfelderArtdat, into both the branch and the central ARTDAT record. Record writes sit
 * between HISLock and unlock, and the files and the wait form are closed and disposed at the end.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;

using HISForm.Tools;
using TaldeVik;
using MiroRo.Misc;

namespace HISMaintenance
{
  public static partial class Sonderprogramme
  {
    /// <summary>
    /// Runs interactively (message boxes, save dialog) over both ARTDAT and ARTBEST, without
    /// checking for duplicate branch records.
    /// </summary>
    public static void SummensaetzeNeuBerechnen()
    {
      SummensaetzeNeuBerechnen(false, true, true);
    }

    /// <summary>
    /// Same as the four-argument overload with bARTDAT_Filialsaetze false, so duplicate branch
    /// records are not logged or deleted.
    /// </summary>
    public static void SummensaetzeNeuBerechnen(bool bAutoModus, bool bARTDAT, bool bARTBEST)
    {
      SummensaetzeNeuBerechnen(bAutoModus, bARTDAT, bARTBEST, false);
    }



    /// <summary>
    /// Sums the per-size fields of every non-central branch record of an article into that
    /// article's central record, first in ARTDAT (BGR/VGR) and then in ARTBEST (BEGR). A central
    /// record is created when branch records exist and deleted when none do. bAutoModus suppresses
    /// every message box and writes the duplicate list to a daily text file. bARTDAT_Filialsaetze
    /// enables deletion and logging of consecutive duplicate ARTDAT branch records; duplicate
    /// central records are always deleted.
    /// </summary>
    public static void SummensaetzeNeuBerechnen(bool bAutoModus, bool bARTDAT, bool bARTBEST, bool bARTDAT_Filialsaetze)
    {
      // Branch number of the central record that receives the totals; all comparisons below are
      // exact string comparisons against it, untrimmed.
      string strFilialeZentrale = AI_Einstellungen.SumZeiFIL();
      string strAktIArtNr;
      string strFilialNr;
      int result;
      // Number of size columns handled per record (BGR1..BGRi, VGR1..VGRi, BEGR1..BEGRi); the 40
      // is replaced by getMaxGroesse before any use.
      int i = 40;
      int iZaehler = 0;
      int iRecNo;
      DBDatei DBARTDAT;
      AI_WaitForm frmWait;

      // Collects "IArtNr,FilialNr" lines, each ending in CRLF, for every deleted duplicate ARTDAT
      // branch record; written out at the end.
      string strDopplungen = "";

      // Total step count shown in the wait form title: ARTDAT adds 1 step and ARTBEST adds 2
      // (reset ARTIKEL, then ARTBEST), so both together give 3.
      if (bARTDAT) iZaehler++;
      if (bARTBEST) iZaehler += 2;

      using (AI_Einstellungen einst = new AI_Einstellungen())
      {
        i = einst.getMaxGroesse();
      }

      frmWait = new AI_WaitForm();
      frmWait.NoEscape = true;
      frmWait.Text = string.Format("Gesamtsummen neu berechnen");
      frmWait.NachfrageAbbrechen = true;
      frmWait.Show();


      // ARTDAT is opened even when only ARTBEST is processed, because the ARTBEST step seeks and
      // appends ARTDAT records and requires it to be valid.
      DBARTDAT = new DBDatei("ARTDAT");
      if (DBARTDAT.isValid())
        DBARTDAT.select("ARTDAT");

      if (bARTDAT)
      {
        if (DBARTDAT.isValid())
        {
          frmWait.Text = string.Format("Gesamtsummen neu berechnen: Schritt {0}/{1}: {2}", 1, iZaehler, "Bestandsdatei");

          frmWait.setRange(0, DBARTDAT.recCount(), 1);
          frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;


          int[] arrSummeBGr = new int[i];
          int[] arrSummeVGr = new int[i];

          // Deletes blank-article records at the start of the file one by one, returning to top
          // after each delete and stepping over a record marked deleted. The loop stops at the
          // first record with an article number; blank-branch records further on are handled
          // inside the main loop.
          DBARTDAT.top();
          if (DBARTDAT.deleted())
            DBARTDAT.HISSkip();
          while ((DBARTDAT.GetTrim("IARTNR") == string.Empty) && (!DBARTDAT.eof()))
          {
            DBARTDAT.HISLock();
            DBARTDAT.LoeschSatz();
            DBARTDAT.unlock();

            DBARTDAT.top();
            if (DBARTDAT.deleted())
              DBARTDAT.HISSkip();
          }

          // Switched off for the whole pass and back on at the end of the ARTDAT step; explicit
          // SchreibeAZ calls follow the writes in between.
          DBARTDAT.SetAutoAZ(false);

          // The outer loop takes one article per turn, and the inner loop consumes the records of
          // that article only while they follow one another in the selected order.
          while (!DBARTDAT.eof())
          {
            strAktIArtNr = DBARTDAT.GetStr("IARTNR");

            frmWait.m_LbText.Text = string.Format("IArtNr: {0}", strAktIArtNr);

            // Per-article size totals are cleared, so each central record receives only the sum of
            // its own branches.
            for (result = 0; result < i; result++)
            {
              arrSummeBGr[result] = 0;
              arrSummeVGr[result] = 0;
            }

            // Set by any non-blank, non-central branch record of the article; it decides whether a
            // central record is written or removed after the group.
            bool bZentraleVorhanden = false;

            while ((DBARTDAT.GetStr("IARTNR") == strAktIArtNr) && (!DBARTDAT.eof()))
            {
              strFilialNr = DBARTDAT.GetStr("FILIALE");

              if (strFilialNr.Trim() != string.Empty)
              {
                // Branch record: each size column is written back through PutGr and then added to
                // the totals. Example with i = 3: branch A has BGR 2,0,1 and branch B has BGR
                // 1,1,0, so the central record gets BGR 3,1,1.
                if (strFilialNr != strFilialeZentrale)
                {
                  bZentraleVorhanden = true;

                  DBARTDAT.HISLock();
                  for (result = 0; result < i; result++)
                  {
                    DBARTDAT.PutGr("BGR" + (result + 1), DBARTDAT.GetInt("BGR" + (result + 1)));
                    DBARTDAT.PutGr("VGR" + (result + 1), DBARTDAT.GetInt("VGR" + (result + 1)));

                    arrSummeBGr[result] += DBARTDAT.GetInt("BGR" + (result + 1));
                    arrSummeVGr[result] += DBARTDAT.GetInt("VGR" + (result + 1));
                  }
                  DBARTDAT.unlock();

                  //Prüfen, ob evtl. Dopplung vorhanden
                  if (bARTDAT_Filialsaetze)
                  {
                    // Duplicate check: from the remembered record number, go there and step once.
                    // If the next record has the same article and branch, it is logged and
                    // deleted, and the check repeats from the same position, so a run of several
                    // duplicates is removed. At the first non-matching record, the cursor returns
                    // to the original record and the loop ends.
                    iRecNo = DBARTDAT.recNo();

                    while (iRecNo > 0)
                    {
                      DBARTDAT.go(iRecNo);
                      DBARTDAT.HISSkip();

                      if ((DBARTDAT.GetStr("IARTNR") == strAktIArtNr) && (DBARTDAT.GetStr("FILIALE") == strFilialNr) && (!DBARTDAT.eof()))
                      {
                        strDopplungen += strAktIArtNr + "," + strFilialNr + "\r\n";

                        DBARTDAT.HISLock();
                        DBARTDAT.LoeschSatz();
                        DBARTDAT.SchreibeAZ();
                        DBARTDAT.unlock();
                      }
                      else
                      {
                        DBARTDAT.go(iRecNo);
                        iRecNo = 0;
                      }
                    }
                  }
                }
                else if (strFilialNr == strFilialeZentrale)
                {
                  // An existing central record is zeroed before summing, so old totals cannot
                  // survive if the record is later deleted or rewritten.
                  DBARTDAT.HISLock();
                  for (result = 0; result < i; result++)
                  {
                    DBARTDAT.PutGr("BGR" + (result + 1), 0);
                    DBARTDAT.PutGr("VGR" + (result + 1), 0);
                  }
                  DBARTDAT.SchreibeAZ();
                  DBARTDAT.unlock();

                  //Prüfen, ob evtl. Dopplung vorhanden
                  iRecNo = DBARTDAT.recNo();

                  while (iRecNo > 0)
                  {
                    DBARTDAT.go(iRecNo);
                    DBARTDAT.HISSkip();

                    if ((DBARTDAT.GetStr("IARTNR") == strAktIArtNr) && (DBARTDAT.GetStr("FILIALE") == strFilialeZentrale) && (!DBARTDAT.eof()))
                    {
                      DBARTDAT.HISLock();
                      DBARTDAT.LoeschSatz();
                      DBARTDAT.SchreibeAZ();
                      DBARTDAT.unlock();
                    }
                    else
                    {
                      DBARTDAT.go(iRecNo);
                      iRecNo = 0;
                    }
                  }
                }
              }
              else
              {
                // Blank-branch record: the record number before it is remembered (0 when the
                // delete hits the start of file). After the delete, the cursor goes back there, or
                // to the start, so that the HISSkip at the end of the loop lands on the record
                // that followed the deleted one.
                DBARTDAT.HISSkip(-1);
                if (DBARTDAT.bof()) iRecNo = 0; else iRecNo = DBARTDAT.recNo();
                DBARTDAT.HISSkip();

                DBARTDAT.HISLock();
                DBARTDAT.LoeschSatz();
                DBARTDAT.SchreibeAZ();
                DBARTDAT.unlock();

                if (iRecNo > 0) DBARTDAT.go(iRecNo); else DBARTDAT.goBof();
              }

              DBARTDAT.HISSkip();
              frmWait.stepIt();
            }

            if (bZentraleVorhanden)
            {
              // The central record is found by seeking the article number joined to the central
              // branch number. If the seek fails, a record is appended and its key fields are set
              // while locked.
              if (DBARTDAT.HISSeek(strAktIArtNr + strFilialeZentrale) != DBCode.__r4success)
              {
                DBARTDAT.NeuAppend();

                DBARTDAT.HISLock();
                DBARTDAT.Put("IARTNR", strAktIArtNr);
                DBARTDAT.Put("FILIALE", strFilialeZentrale);
              }
              else
              {
                DBARTDAT.HISLock();
              }

              // The whole size array is written, so columns with no branch quantity end up as 0
              // rather than keeping old values.
              for (result = 0; result < i; result++)
              {
                DBARTDAT.PutGr("BGR" + (result + 1), arrSummeBGr[result]);
                DBARTDAT.PutGr("VGR" + (result + 1), arrSummeVGr[result]);
              }
              DBARTDAT.SchreibeAZ();
              DBARTDAT.unlock();


              // The seek moved the cursor back to the central record; this skips forward past the
              // rest of the article so the outer loop continues with the next article.
              while ((DBARTDAT.GetStr("IARTNR") == strAktIArtNr) && (!DBARTDAT.eof()))
                DBARTDAT.HISSkip();

            }
            else if (DBARTDAT.HISSeek(strAktIArtNr + strFilialeZentrale) == DBCode.__r4success)
            {
              DBARTDAT.HISSkip();
              if (!DBARTDAT.eof())
                iRecNo = DBARTDAT.recNo();
              else
                iRecNo = Int32.MaxValue;
              DBARTDAT.HISSkip(-1);


              DBARTDAT.HISLock();
              DBARTDAT.LoeschSatz();
              DBARTDAT.SchreibeAZ();
              DBARTDAT.unlock();

              if (iRecNo < Int32.MaxValue)
                DBARTDAT.go(iRecNo);
              else
                DBARTDAT.goEof();
            }
          }

          // The completion message is left to the ARTBEST step when it follows, so an interactive
          // run shows it only once.
          if (!bAutoModus && !bARTBEST)
            MessageBox.Show("Berechnung beendet!", "Gesamtsummen neu berechnen", MessageBoxButtons.OK);
        }
        else
        {
          // ARTDAT could not be opened, so both steps are abandoned, since the ARTBEST step also
          // needs ARTDAT.
          if (!bAutoModus)
            MessageBox.Show("Datenbank \"ARTDAT\" konnte nicht geöffnet werden! Funktion wird abgebrochen!", "FEHLER", MessageBoxButtons.OK);

          frmWait.Close();
          frmWait.Dispose();
          return;
        }


        DBARTDAT.SetAutoAZ(true);
      }


      //--------------------------------------------------------------------



      if (bARTBEST)
      {
        DBDatei DBARTBEST = new DBDatei("ARTBEST");
        if (DBARTBEST.isValid())
          DBARTBEST.select("ARTBEST");

        DBDatei DBARTIKEL = new DBDatei("ARTIKEL");
        if (DBARTIKEL.isValid())
          DBARTIKEL.select("ARTIKEL");



        if (DBARTDAT.isValid() && DBARTBEST.isValid() && DBARTIKEL.isValid())
        {
          // Step 2 sets anz_best to 0 on every ARTIKEL record, so articles without any branch
          // order record end with 0 after step 3.
          frmWait.Text = string.Format("Gesamtsummen neu berechnen: Schritt {0}/{1}: {2}", 2, iZaehler, "Artikel zurücksetzen");

          frmWait.setRange(0, DBARTIKEL.recCount(), 1);
          frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;

          DBARTIKEL.top();
          if (DBARTIKEL.deleted())
            DBARTIKEL.HISSkip();
          while ((DBARTIKEL.GetTrim("IARTNR") == string.Empty) && (!DBARTIKEL.eof()))
          {
            DBARTIKEL.HISLock();
            DBARTIKEL.LoeschSatz();
            DBARTIKEL.unlock();

            DBARTIKEL.top();
            if (DBARTIKEL.deleted())
              DBARTIKEL.HISSkip();
          }

          while (!DBARTIKEL.eof())
          {
            frmWait.m_LbText.Text = string.Format("IArtNr: {0}", DBARTIKEL.GetStr("IARTNR"));

            DBARTIKEL.HISLock();
            DBARTIKEL.Put("anz_best", 0);
            DBARTIKEL.unlock();

            DBARTIKEL.HISSkip();
            frmWait.stepIt();
          }

          frmWait.Text = string.Format("Gesamtsummen neu berechnen: Schritt {0}/{1}: {2}", 3, iZaehler, "Bestelldatei");

          frmWait.setRange(0, DBARTBEST.recCount(), 1);
          frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;


          // Per-article BEGR totals and the earliest order period (JAHR, MONAT, DEKADE) found
          // among the article's branch records.
          int[] arrSummeBEGr = new int[i];

          bool bZentraleVorhanden;

          string strCurDEKADE;
          string strCurMONAT;
          string strCurJAHR;

          DBARTBEST.top();
          if (DBARTBEST.deleted())
            DBARTBEST.HISSkip();
          while ((DBARTBEST.GetTrim("IARTNR") == string.Empty) && (!DBARTBEST.eof()))
          {
            DBARTBEST.HISLock();
            DBARTBEST.LoeschSatz();
            DBARTBEST.unlock();

            DBARTBEST.top();
            if (DBARTBEST.deleted())
              DBARTBEST.HISSkip();
          }

          DBARTBEST.SetAutoAZ(false);

          while (!DBARTBEST.eof())
          {
            strAktIArtNr = DBARTBEST.GetStr("IARTNR");

            frmWait.m_LbText.Text = string.Format("IArtNr: {0}", strAktIArtNr);

            for (result = 0; result < i; result++)
            {
              arrSummeBEGr[result] = 0;
            }

            bZentraleVorhanden = false;

            strCurDEKADE = "";
            strCurMONAT = "";
            strCurJAHR = "";

            // Counts the article's non-blank, non-central branch records in ARTBEST; the count is
            // stored in ARTIKEL.anz_best.
            int iVerkauft = 0;

            while ((DBARTBEST.GetStr("IARTNR") == strAktIArtNr) && (!DBARTBEST.eof()))
            {
              strFilialNr = DBARTBEST.GetStr("FILIALE");


              // A record with a blank branch is not counted, summed or deleted here; unless it is
              // the central record, it is simply stepped over.
              if ((strFilialNr.Trim() != string.Empty) && (strFilialNr != strFilialeZentrale))
              {
                bZentraleVorhanden = true;
                iVerkauft++;

                // Keeps the smallest period by comparing the concatenated JAHR+MONAT+DEKADE
                // strings lexically. Example: "2023"+"03"+"1" gives "2023031", which sorts before
                // "2023042", so the earlier period replaces the later one. The empty start value
                // accepts the first branch record.
                if ((strCurJAHR + strCurMONAT + strCurDEKADE == string.Empty) || (string.Compare(DBARTBEST.GetStr("JAHR") + DBARTBEST.GetStr("MONAT") + DBARTBEST.GetStr("DEKADE"), strCurJAHR + strCurMONAT + strCurDEKADE) < 0 ))
                {
                  strCurDEKADE = DBARTBEST.GetStr("DEKADE");
                  strCurMONAT = DBARTBEST.GetStr("MONAT");
                  strCurJAHR = DBARTBEST.GetStr("JAHR");
                }

                // Each branch that has orders gets an ARTDAT record for the article with only its
                // key fields set. When the branch record is new, a missing central ARTDAT record
                // is created too.
                if (DBARTDAT.HISSeek(strAktIArtNr + strFilialNr) != DBCode.__r4success)
                {
                  DBARTDAT.NeuAppend();

                  DBARTDAT.HISLock();
                  DBARTDAT.Put("IARTNR", strAktIArtNr);
                  DBARTDAT.Put("FILIALE", strFilialNr);
                  DBARTDAT.unlock();

                  if (DBARTDAT.HISSeek(strAktIArtNr + strFilialeZentrale) != DBCode.__r4success)
                  {
                    DBARTDAT.NeuAppend();

                    DBARTDAT.HISLock();
                    DBARTDAT.Put("IARTNR", strAktIArtNr);
                    DBARTDAT.Put("FILIALE", strFilialeZentrale);
                    DBARTDAT.unlock();
                  }
                }

                DBARTBEST.HISLock();
                for (result = 0; result < i; result++)
                {
                  DBARTBEST.PutGr("BEGR" + (result + 1), DBARTBEST.GetInt("BEGR" + (result + 1)));

                  arrSummeBEGr[result] += DBARTBEST.GetInt("BEGR" + (result + 1));
                }
                DBARTBEST.unlock();
              }
              else if (strFilialNr == strFilialeZentrale)
              {
                // Same treatment as in ARTDAT: the central ARTBEST record is zeroed and any
                // directly following duplicate central records are deleted.
                DBARTBEST.HISLock();
                for (result = 0; result < i; result++)
                {
                  DBARTBEST.PutGr("BEGR" + (result + 1), 0);
                }
                DBARTBEST.SchreibeAZ();
                DBARTBEST.unlock();

                //Prüfen, ob evtl. Dopplung vorhanden
                iRecNo = DBARTBEST.recNo();

                while (iRecNo > 0)
                {
                  DBARTBEST.go(iRecNo);
                  DBARTBEST.HISSkip();

                  if ((DBARTBEST.GetStr("IARTNR") == strAktIArtNr) && (DBARTBEST.GetStr("FILIALE") == strFilialeZentrale) && (!DBARTBEST.eof()))
                  {
                    DBARTBEST.HISLock();
                    DBARTBEST.LoeschSatz();
                    DBARTBEST.SchreibeAZ();
                    DBARTBEST.unlock();
                  }
                  else
                  {
                    DBARTBEST.go(iRecNo);
                    iRecNo = 0;
                  }
                }
              }

              DBARTBEST.HISSkip();
              frmWait.stepIt();
            }

            // anz_best is written only when the article exists in ARTIKEL; an ARTBEST article
            // missing there is still summed but not counted anywhere.
            if (DBARTIKEL.HISSeek(strAktIArtNr) == DBCode.__r4success)
            {
              DBARTIKEL.HISLock();
              DBARTIKEL.Put("anz_best", iVerkauft);
              DBARTIKEL.unlock();
            }

            // The central ARTBEST record gets the earliest branch period and the summed BEGR
            // columns, and is appended if missing. Afterwards the cursor skips past the article,
            // as in the ARTDAT step.
            if (bZentraleVorhanden)
            {
              if (DBARTBEST.HISSeek(strAktIArtNr + strFilialeZentrale) != DBCode.__r4success)
              {
                DBARTBEST.NeuAppend();

                DBARTBEST.HISLock();
                DBARTBEST.Put("IARTNR", strAktIArtNr);
                DBARTBEST.Put("FILIALE", strFilialeZentrale);
              }
              else
              {
                DBARTBEST.HISLock();
              }

              DBARTBEST.Put("DEKADE", strCurDEKADE);
              DBARTBEST.Put("MONAT", strCurMONAT);
              DBARTBEST.Put("JAHR", strCurJAHR);

              for (result = 0; result < i; result++)
              {
                DBARTBEST.PutGr("BEGR" + (result + 1), arrSummeBEGr[result]);
              }
              DBARTBEST.SchreibeAZ();
              DBARTBEST.unlock();


              while ((DBARTBEST.GetStr("IARTNR") == strAktIArtNr) && (!DBARTBEST.eof()))
                DBARTBEST.HISSkip();

            }
            else if (DBARTBEST.HISSeek(strAktIArtNr + strFilialeZentrale) == DBCode.__r4success)
            {
              DBARTBEST.HISSkip();
              if (!DBARTBEST.eof())
                iRecNo = DBARTBEST.recNo();
              else
                iRecNo = Int32.MaxValue;
              DBARTBEST.HISSkip(-1);


              DBARTBEST.HISLock();
              DBARTBEST.LoeschSatz();
              DBARTBEST.SchreibeAZ();
              DBARTBEST.unlock();

              if (iRecNo < Int32.MaxValue)
                DBARTBEST.go(iRecNo);
              else
                DBARTBEST.goEof();
            }
          }

          if (!bAutoModus)
            MessageBox.Show("Berechnung beendet!", "Gesamtsummen neu berechnen", MessageBoxButtons.OK);
        }
        else
        {
          // Lists each of ARTDAT, ARTBEST and ARTIKEL that failed to open, one per line, in the
          // error message.
          string strFEHLER = "";

          if (!DBARTDAT.isValid())
            strFEHLER += "ARTDAT\r\n";

          if (!DBARTBEST.isValid())
            strFEHLER += "ARTBEST\r\n";

          if (!DBARTIKEL.isValid())
            strFEHLER += "ARTIKEL\r\n";

          if (!bAutoModus)
            MessageBox.Show("Folgende Datenbanken konnten konnten nicht geöffnet werden! Funktion wird abgebrochen!\r\n" + strFEHLER, "FEHLER", MessageBoxButtons.OK);
        }

        // Only the two files opened in this step are closed here; ARTDAT stays open until the end
        // of the method.
        if (DBARTIKEL != null)
        {
          if (DBARTIKEL.isValid())
            DBARTIKEL.close();
          DBARTIKEL.Dispose();
        }

        if (DBARTBEST != null)
        {
          if (DBARTBEST.isValid())
            DBARTBEST.close();
          DBARTBEST.Dispose();
        }
      }

      // The duplicate report is produced only when ARTDAT was processed with the duplicate check
      // enabled; an empty list produces a "none found" message or line.
      if ((bARTDAT) & (bARTDAT_Filialsaetze))
      {
        if (!bAutoModus)
        {
          if (strDopplungen == string.Empty)
          {
            MessageBox.Show("Keine doppelten Filialsätze gefunden");
          }
          else
          {
            // Interactively, the list goes to a CSV file chosen by the user, with a header line,
            // and an existing file is overwritten; cancelling the dialog writes nothing.
            SaveFileDialog sfdDopplungsListe = new SaveFileDialog();

            sfdDopplungsListe.Filter = "csv Datei (*.csv)|*.csv";

            if (sfdDopplungsListe.ShowDialog() == DialogResult.OK)
            {
              using (StreamWriter sw = new StreamWriter(sfdDopplungsListe.FileName, false))
              {
                sw.WriteLine("IArtNr,FilialNr");
                sw.WriteLine(strDopplungen);

                sw.Flush();
                sw.Close();
              }
            }
          }
        }
        else
        {
          // In automatic mode, the report is appended under GetSCHUH() + "Debug\HISMaintenance",
          // creating both folders if missing. There is one file per day, named HISMaintenance_
          // plus the yyyyMMdd date, and several runs on one day add to the same file.
          string strPfad = DBCode.GetSCHUH() + "Debug";

          if (!Directory.Exists(strPfad))
            Directory.CreateDirectory(strPfad);

          strPfad += "\\HISMaintenance";

          if (!Directory.Exists(strPfad))
            Directory.CreateDirectory(strPfad);

          strPfad += "\\";

          using (System.IO.StreamWriter sw = new System.IO.StreamWriter(strPfad + "\\HISMaintenance_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt", true))
          {
            if (strDopplungen == string.Empty)
            {
              sw.WriteLine("Keine doppelten Filialsätze gefunden");
            }
            else
            {
              sw.WriteLine("IArtNr,FilialNr");
              sw.WriteLine(strDopplungen);
            }
            sw.Flush();
            sw.Close();
          }
        }
      }


      // ARTDAT is closed last because the ARTBEST step reads and writes it.
      if (DBARTDAT != null)
      {
        if (DBARTDAT.isValid())
          DBARTDAT.close();
        DBARTDAT.Dispose();
      }


      frmWait.Close();
      frmWait.Dispose();
    }

    
    /// <summary>
    /// Recalculates one set of ARTDAT turnover fields for the ARTDAT records of the selected
    /// seasons. iTyp selects the fields: 1 month, 2 season, 3 year, 4 total. The fields are zeroed,
    /// then rebuilt from VERKAUF sales and RCKNAHME returns dated from dtDatumVon to dtDatumBis. A
    /// null or empty listSaisonNr means all articles; otherwise only articles found in ARTIKEL with
    /// a SAISON in the list are touched.
    /// </summary>
    public static void UmsatzfelderArtdatNeuBerechnen(int iTyp, DateTime dtDatumVon, DateTime dtDatumBis, List<int> listSaisonNr)
    {
      string strFilialeZentrale = AI_Einstellungen.SumZeiFIL();

      string strIArtNr;
      string strFiliale;
      string strMandant;

      int iID;
      double dVKist, dRabatt, dEK;

      int iAnzahlSchritte = 3;

      string strMeldung, strFeldUmsatzAnzahlRegulaer, strFeldUmsatzAnzahl, strFeldUmsatzVKist, strFeldUmsatzVKsoll, strFeldUmsatzEK;

      // Client handling is used only when both MANDANT.DBF and MANPRGR.DBF exist in the DBF
      // folder. Branches are then mapped to a client, and MANPRGR is tried for purchase prices
      // before PREISGRP.
      bool bMandantenVerwendung = System.IO.File.Exists(DBCode.GetDBF() + "MANDANT.DBF") &&
                                   System.IO.File.Exists(DBCode.GetDBF() + "MANPRGR.DBF");                        

      SortedList<string, string> listFilialeMandant = null;
      if (bMandantenVerwendung)
      {
        listFilialeMandant = Misc.ladeListeFilialeMandant();
      }

      // An empty field name means the field is not kept for that type. Type 4 only updates
      // reg_verk and umsatz; quantity, target and purchase totals stay untouched. An unknown type
      // shows an error and returns before any file is opened.
      switch (iTyp)
      {
        case 1: //Monatsumsatz
          strMeldung = "Monatsumsatz neu berechnen";
          strFeldUmsatzAnzahlRegulaer = "mreg"; //Umsatzfeld für tatsächliche verkaufte Anzahl bei regulärem VK
          strFeldUmsatzAnzahl = "ver_mon"; //Umsatzfeld für tatsächliche verkaufte Anzahl (normaler VK und Reduzierung)
          strFeldUmsatzVKist = "monumsatz";//Umsatzfeld für VK-Ist 
          strFeldUmsatzVKsoll = "msoll"; //Umsatzfeld für VK-Soll
          strFeldUmsatzEK = "mverk_ek";//Umsatzfeld für EK
          break;
        case 2: //Saisonumsatz
          strMeldung = "Saisonumsatz neu berechnen";
          strFeldUmsatzAnzahlRegulaer = "sreg";
          strFeldUmsatzAnzahl = "ver_sais";
          strFeldUmsatzVKist = "sumsatz";
          strFeldUmsatzVKsoll = "ssoll";
          strFeldUmsatzEK = "sverk_ek";
          break;
        case 3: //Jahresumsatz
          strMeldung = "Jahresumsatz neu berechnen";
          strFeldUmsatzAnzahlRegulaer = "jreg";
          strFeldUmsatzAnzahl = "ver_jahr";
          strFeldUmsatzVKist = "jumsatz";
          strFeldUmsatzVKsoll = "jsoll";
          strFeldUmsatzEK = "jverk_ek";
          break;
        case 4: //Gesamtumsatz
          strMeldung = "Gesamtumsatz neu berechnen";
          strFeldUmsatzAnzahlRegulaer = "reg_verk";
          strFeldUmsatzAnzahl = "";
          strFeldUmsatzVKist = "umsatz";
          strFeldUmsatzVKsoll = "";
          strFeldUmsatzEK = "";
          break;
        default:
          MessageBox.Show(string.Format("Ungültiger Typ {0}! Funktion wird abgebrochen!",iTyp), "FEHLER", MessageBoxButtons.OK);
          return;
      }

      AI_WaitForm frmWait = new AI_WaitForm();
      frmWait.NoEscape = true;
      frmWait.Text = strMeldung;
      frmWait.NachfrageAbbrechen = true;
      frmWait.Show();


      DBDatei DBARTIKEL = new DBDatei("ARTIKEL");
      if (DBARTIKEL.isValid())
        DBARTIKEL.select("ARTIKEL");

      DBDatei DBPREISGRP = new DBDatei("PREISGRP");
      if (DBPREISGRP.isValid())
        DBPREISGRP.select("PREISGRP");

      DBDatei DBMANPRGR = null;
      if (bMandantenVerwendung)
      {
        DBMANPRGR = new DBDatei("MANPRGR");
        if (DBMANPRGR.isValid())
          DBMANPRGR.select("MANPRGR");
      }


      DBDatei DBARTDAT = new DBDatei("ARTDAT");
      if (DBARTDAT.isValid())
        DBARTDAT.select("ARTDAT");

      DBDatei DBVERKAUF = new DBDatei("VERKAUF");
      if (DBVERKAUF.isValid())
        DBVERKAUF.select("VERKDAT");
      
      DBDatei DBRUECKNAHME = new DBDatei("RCKNAHME");
      if (DBRUECKNAHME.isValid())
        DBRUECKNAHME.select("RCKDAT");

      bool bDatenbankenGeoeffnet = false;

      // All files must open; MANPRGR is required only with client handling. Otherwise nothing is
      // changed and the error list below names each file that failed.
      if (DBARTIKEL.isValid() && DBPREISGRP.isValid())
      {
        if ((!bMandantenVerwendung) || (DBMANPRGR.isValid()))
        {          
          if (DBARTDAT.isValid() && DBVERKAUF.isValid() && DBRUECKNAHME.isValid())
          {
            bDatenbankenGeoeffnet = true;

            frmWait.Text = string.Format("{3}: Schritt {0}/{1}: {2}", 1, iAnzahlSchritte, "Daten zurücksetzen", strMeldung);

            frmWait.setRange(0, DBARTDAT.recCount(), 1);
            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;

            DBARTDAT.top();
            if (DBARTDAT.deleted())
              DBARTDAT.HISSkip();
            while ((DBARTDAT.GetTrim("IARTNR") == string.Empty) && (!DBARTDAT.eof()))
            {
              DBARTDAT.HISLock();
              DBARTDAT.LoeschSatz();
              DBARTDAT.unlock();

              DBARTDAT.top();
              if (DBARTDAT.deleted())
                DBARTDAT.HISSkip();
            }
           
            while (!DBARTDAT.eof())
            {
              strIArtNr = DBARTDAT.GetStr("IARTNR");
              strFiliale = DBARTDAT.GetStr("FILIALE");

              frmWait.m_LbText.Text = string.Format("IArtNr: {0} / Filiale: {1}", strIArtNr, strFiliale);

              // Zeroing uses the same season filter as the booking steps, so records of articles
              // outside the selected seasons keep their existing totals.
              if ((listSaisonNr == null) || (listSaisonNr.Count == 0) || ((DBARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success) && (listSaisonNr.Contains(DBARTIKEL.GetInt("SAISON")))))
              {
                //Umsätze zurücksetzen
                DBARTDAT.HISLock();
                if (strFeldUmsatzAnzahlRegulaer != string.Empty) DBARTDAT.Put(strFeldUmsatzAnzahlRegulaer, 0);
                if (strFeldUmsatzAnzahl != string.Empty) DBARTDAT.Put(strFeldUmsatzAnzahl, 0);                
                if (strFeldUmsatzVKist != string.Empty) DBARTDAT.Put(strFeldUmsatzVKist, 0);
                if (strFeldUmsatzVKsoll != string.Empty) DBARTDAT.Put(strFeldUmsatzVKsoll, 0);
                if (strFeldUmsatzEK != string.Empty) DBARTDAT.Put(strFeldUmsatzEK, 0);
                DBARTDAT.unlock();
              }

              DBARTDAT.HISSkip();
              frmWait.stepIt();
            }



            frmWait.Text = string.Format("{3}: Schritt {0}/{1}: {2}", 2, iAnzahlSchritte, "Verkäufe buchen", strMeldung);

            frmWait.setRange(0, DBVERKAUF.recCount(), 1);
            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
            // The progress bar is hidden for the booking steps, since only the date range is read
            // and not the whole file; only the label text shows progress.
            frmWait.m_ProgressBar.Visible = false;


            DBVERKAUF.top();
            if (DBVERKAUF.deleted())
              DBVERKAUF.HISSkip();
            while ((DBVERKAUF.GetTrim("IARTNR") == string.Empty) && (!DBVERKAUF.eof()))
            {
              DBVERKAUF.HISLock();
              DBVERKAUF.LoeschSatz();
              DBVERKAUF.unlock();

              DBVERKAUF.top();
              if (DBVERKAUF.deleted())
                DBVERKAUF.HISSkip();
            }

            // Positions in VERKAUF by the start date as a yyyyMMdd key in the VERKDAT order, then
            // reads forward while the record's TAG/MONAT/JAHR date is not after dtDatumBis. The
            // date range is not checked otherwise.
            DBVERKAUF.HISSeek(dtDatumVon.ToString("yyyyMMdd"));

            while ((!DBVERKAUF.eof()) && (new DateTime(DBVERKAUF.GetInt("JAHR"), DBVERKAUF.GetInt("MONAT"), DBVERKAUF.GetInt("TAG")).Date <= dtDatumBis.Date))
            {
              strIArtNr = DBVERKAUF.GetStr("IARTNR");
              strFiliale = DBVERKAUF.GetStr("FILIALE");


              frmWait.m_LbText.Text = string.Format("Datum: {0}.{1}.{2} / IArtNr: {3}", DBVERKAUF.GetStr("TAG"), DBVERKAUF.GetStr("MONAT"), DBVERKAUF.GetStr("JAHR"), strIArtNr);

              if ((bMandantenVerwendung) && (listFilialeMandant.ContainsKey(strFiliale)))
                strMandant = listFilialeMandant[strFiliale];
              else
                strMandant = string.Empty;

              // Records with a blank article number, or one that trims to "000000", are not
              // booked.
              if ((strIArtNr.Trim() != string.Empty) && (strIArtNr.Trim() != "000000"))
              {
                if ((listSaisonNr == null) || (listSaisonNr.Count == 0) || ((DBARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success) && (listSaisonNr.Contains(DBARTIKEL.GetInt("SAISON")))))
                {
                  // Each sale record books a quantity of +1 and adds its price, rebate and
                  // purchase price; the returns step uses -1 with the same values.
                  iID = 1;
                  dVKist = DBVERKAUF.GetDouble("PREIS");
                  dRabatt = DBVERKAUF.GetDouble("RABATT");
                  dEK = DBVERKAUF.GetDouble("EKN");

                  // A missing purchase price (EKN 0) is taken from the client's size bands in
                  // MANPRGR, then from PREISGRP if still 0. Bands are read in order, each
                  // assigning RED_SKONTO, until one has GRBIS at least the sold size. Example:
                  // bands GRBIS 38 price 20 and GRBIS 46 price 25, size 42: 20 is taken, 38 < 42,
                  // then 25 is taken and the loop stops. A size above all bands keeps the last
                  // band's price.
                  if ((bMandantenVerwendung) && (dEK == 0) && (strMandant != string.Empty))
                  {
                    DBMANPRGR.HISSeek(strMandant + strIArtNr);
                    while ((DBMANPRGR.GetStr("IARTNR") == strIArtNr) && (DBMANPRGR.GetStr("MANDANT") == strMandant) && (!DBMANPRGR.eof()))
                    {
                      dEK = DBMANPRGR.GetDouble("RED_SKONTO");

                      if (DBMANPRGR.GetInt("GRBIS") >= DBVERKAUF.GetInt("GROESSE"))
                        break;
                      
                      DBMANPRGR.HISSkip();
                    }
                  }
                  
                  if (dEK == 0)
                  {
                    DBPREISGRP.HISSeek(strIArtNr);
                    while ((DBPREISGRP.GetStr("IARTNR") == strIArtNr) && (!DBPREISGRP.eof()))
                    {
                      dEK = DBPREISGRP.GetDouble("RED_SKONTO");

                      if (DBPREISGRP.GetInt("GRBIS") >= DBVERKAUF.GetInt("GROESSE"))
                        break;
                      
                      DBPREISGRP.HISSkip();
                    }
                  }

                  // Every booking goes both to the selling branch's record and to the central
                  // record, so the central record holds the total over all branches.
                  bucheUmsatzfelderArtdat(ref DBARTDAT, strIArtNr, strFiliale, strFeldUmsatzAnzahlRegulaer, strFeldUmsatzAnzahl, strFeldUmsatzVKist, strFeldUmsatzVKsoll, strFeldUmsatzEK, iID, dVKist, dRabatt, dEK);
                  bucheUmsatzfelderArtdat(ref DBARTDAT, strIArtNr, strFilialeZentrale, strFeldUmsatzAnzahlRegulaer, strFeldUmsatzAnzahl, strFeldUmsatzVKist, strFeldUmsatzVKsoll, strFeldUmsatzEK, iID, dVKist, dRabatt, dEK);
                }                
              }

              DBVERKAUF.HISSkip();
              frmWait.stepIt();
            }


            frmWait.Text = string.Format("{3}: Schritt {0}/{1}: {2}", 3, iAnzahlSchritte, "Rücknahmen buchen", strMeldung);

            // The range value has no visible effect, since the progress bar stays hidden during
            // this step.
            frmWait.setRange(0, DBVERKAUF.recCount(), 1);
            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
            frmWait.m_ProgressBar.Visible = false;

            DBRUECKNAHME.top();
            if (DBRUECKNAHME.deleted())
              DBRUECKNAHME.HISSkip();
            while ((DBRUECKNAHME.GetTrim("IARTNR") == string.Empty) && (!DBRUECKNAHME.eof()))
            {
              DBRUECKNAHME.HISLock();
              DBRUECKNAHME.LoeschSatz();
              DBRUECKNAHME.unlock();

              DBRUECKNAHME.top();
              if (DBRUECKNAHME.deleted())
                DBRUECKNAHME.HISSkip();
            }


            DBRUECKNAHME.HISSeek(dtDatumVon.ToString("yyyyMMdd"));

            while ((!DBRUECKNAHME.eof()) && (new DateTime(DBRUECKNAHME.GetInt("JAHR"), DBRUECKNAHME.GetInt("MONAT"), DBRUECKNAHME.GetInt("TAG")).Date <= dtDatumBis.Date))
            {
              strIArtNr = DBRUECKNAHME.GetStr("IARTNR");
              strFiliale = DBRUECKNAHME.GetStr("FILIALE");

              frmWait.m_LbText.Text = string.Format("Datum: {0}.{1}.{2} / IArtNr: {3}", DBRUECKNAHME.GetStr("TAG"), DBRUECKNAHME.GetStr("MONAT"), DBRUECKNAHME.GetStr("JAHR"), strIArtNr);


              if ((bMandantenVerwendung) && (listFilialeMandant.ContainsKey(strFiliale)))
                strMandant = listFilialeMandant[strFiliale];
              else
                strMandant = string.Empty;

              if ((strIArtNr.Trim() != string.Empty) && (strIArtNr.Trim() != "000000"))
              {
                if ((listSaisonNr == null) || (listSaisonNr.Count == 0) || ((DBARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success) && (listSaisonNr.Contains(DBARTIKEL.GetInt("SAISON")))))
                {
                  // Returns book -1, so quantities and amounts are subtracted from the same branch
                  // and central fields as the sales.
                  iID = -1;

                  dVKist = DBRUECKNAHME.GetDouble("PREIS");
                  dRabatt = DBRUECKNAHME.GetDouble("RABATT");
                  dEK = DBRUECKNAHME.GetDouble("EKN");

                  if ((bMandantenVerwendung) && (dEK == 0) && (strMandant != string.Empty))
                  {
                    DBMANPRGR.HISSeek(strMandant + strIArtNr);
                    while ((DBMANPRGR.GetStr("IARTNR") == strIArtNr) && (DBMANPRGR.GetStr("MANDANT") == strMandant) && (!DBMANPRGR.eof()))
                    {
                      dEK = DBMANPRGR.GetDouble("RED_SKONTO");

                      if (DBMANPRGR.GetInt("GRBIS") >= DBRUECKNAHME.GetInt("GROESSE"))
                        break;
                      
                      DBMANPRGR.HISSkip();
                    }
                  }

                  if (dEK == 0)
                  {
                    DBPREISGRP.HISSeek(strIArtNr);
                    while ((DBPREISGRP.GetStr("IARTNR") == strIArtNr) && (!DBPREISGRP.eof()))
                    {
                      dEK = DBPREISGRP.GetDouble("RED_SKONTO");                      

                      if (DBPREISGRP.GetInt("GRBIS") >= DBRUECKNAHME.GetInt("GROESSE"))
                        break;
                      
                      DBPREISGRP.HISSkip();
                    }
                  }


                  bucheUmsatzfelderArtdat(ref DBARTDAT, strIArtNr, strFiliale, strFeldUmsatzAnzahlRegulaer, strFeldUmsatzAnzahl, strFeldUmsatzVKist, strFeldUmsatzVKsoll, strFeldUmsatzEK, iID, dVKist, dRabatt, dEK);
                  bucheUmsatzfelderArtdat(ref DBARTDAT, strIArtNr, strFilialeZentrale, strFeldUmsatzAnzahlRegulaer, strFeldUmsatzAnzahl, strFeldUmsatzVKist, strFeldUmsatzVKsoll, strFeldUmsatzEK, iID, dVKist, dRabatt, dEK);                  
                }                
              }

              DBRUECKNAHME.HISSkip();
              frmWait.stepIt();
            }
          }
        }
      }

      // Shown in every case, even in non-interactive callers, since this method has no automatic
      // mode.
      if (!bDatenbankenGeoeffnet)
      {
        string strFehler = "";

        if (!DBARTIKEL.isValid())
          strFehler += "ARTIKEL\r\n";

        if (!DBPREISGRP.isValid())
          strFehler += "PREISGRP\r\n";

        if ((bMandantenVerwendung) && (!DBMANPRGR.isValid()))
          strFehler += "MANPRGR\r\n";

        if (!DBARTDAT.isValid())
          strFehler += "ARTDAT\r\n";

        if (!DBVERKAUF.isValid())
          strFehler += "VERKAUF\r\n";

        if (!DBRUECKNAHME.isValid())
          strFehler += "RCKNAHME\r\n";


        MessageBox.Show("Folgende Datenbanken konnten konnten nicht geöffnet werden! Funktion wird abgebrochen!\r\n" + strFehler, "FEHLER", MessageBoxButtons.OK);
      }

      if (DBARTIKEL != null)
      {
        if (DBARTIKEL.isValid())
          DBARTIKEL.close();
        DBARTIKEL.Dispose();
      }

      if (DBPREISGRP != null)
      {
        if (DBPREISGRP.isValid())
          DBPREISGRP.close();
        DBPREISGRP.Dispose();
      }

      // MANPRGR is null when client handling is off, which the null check covers.
      if (DBMANPRGR != null)
      {
        if (DBMANPRGR.isValid())
          DBMANPRGR.close();
        DBMANPRGR.Dispose();
      }

      if (DBARTDAT != null)
      {
        if (DBARTDAT.isValid())
          DBARTDAT.close();
        DBARTDAT.Dispose();
      }

      if (DBVERKAUF != null)
      {
        if (DBVERKAUF.isValid())
          DBVERKAUF.close();
        DBVERKAUF.Dispose();
      }

      if (DBRUECKNAHME != null)
      {
        if (DBRUECKNAHME.isValid())
          DBRUECKNAHME.close();
        DBRUECKNAHME.Dispose();
      }

      
      frmWait.Close();
      frmWait.Dispose();
    }

    /// <summary>
    /// Books one sale or return into an ARTDAT record found by article number joined with branch
    /// number, appending the record with its key fields if missing. iAnzahl is +1 or -1 and scales
    /// every amount. Each amount is rounded to one decimal after every booking. Example with
    /// iAnzahl 1, dVKist 79.90 and dRabatt 10.00: VK-ist grows by 79.9 and VK-soll by 89.9, while
    /// the regular quantity is not counted because the rebate is not 0.
    /// </summary>
    private static void bucheUmsatzfelderArtdat(ref DBDatei ARTDAT,
                                                string strIArtNr, string strFiliale,
                                                string strFeldUmsatzAnzahlRegulaer,
                                                string strFeldUmsatzAnzahl,
                                                string strFeldUmsatzVKist, string strFeldUmsatzVKsoll,
                                                string strFeldUmsatzEK,
                                                int iAnzahl, double dVKist, double dRabatt, double dEK)
    {
      if (ARTDAT.HISSeek(strIArtNr + strFiliale) != DBCode.__r4success)
      {
        ARTDAT.NeuAppend();
        
        ARTDAT.HISLock();
        ARTDAT.Put("IARTNR", strIArtNr);
        ARTDAT.Put("FILIALE", strFiliale);
        // The new record's key fields are flushed before the totals are added, and the lock taken
        // here stays held until the unlock at the end.
        ARTDAT.flush();
      }
      else
      {
        ARTDAT.HISLock();        
      }

      // The regular-price quantity counts only bookings without rebate; the total quantity counts
      // all.
      if ((strFeldUmsatzAnzahlRegulaer != string.Empty) && (dRabatt == 0))
        ARTDAT.AddWert(strFeldUmsatzAnzahlRegulaer, iAnzahl);      

      if (strFeldUmsatzAnzahl != string.Empty)
        ARTDAT.AddWert(strFeldUmsatzAnzahl, iAnzahl);                

      if (strFeldUmsatzVKist != string.Empty)
        ARTDAT.Put(strFeldUmsatzVKist, Math.Round(ARTDAT.GetDouble(strFeldUmsatzVKist) + iAnzahl * dVKist, 1));

      // The target value adds the rebate back to the price actually charged, giving the price
      // before rebate.
      if (strFeldUmsatzVKsoll != string.Empty)
        ARTDAT.Put(strFeldUmsatzVKsoll, Math.Round(ARTDAT.GetDouble(strFeldUmsatzVKsoll) + iAnzahl * (dVKist + dRabatt), 1));

      if (strFeldUmsatzEK != string.Empty)
        ARTDAT.Put(strFeldUmsatzEK, Math.Round(ARTDAT.GetDouble(strFeldUmsatzEK) + iAnzahl * dEK,1));

      ARTDAT.unlock();
    }


    /// <summary>
    /// Checks a single field and deletes rather than only checking; delegates to the array
    /// overload.
    /// </summary>
    public static int loescheLeereDatensaetze(string strDatei, string strFeld)
    {
      return loescheLeereDatensaetze(strDatei, new string[] { strFeld }, false);
    }

    /// <summary>
    /// Wraps the single field in a one-element array; bNurPruefen is passed on unchanged.
    /// </summary>
    public static int loescheLeereDatensaetze(string strDatei, string strFeld, bool bNurPruefen)
    {
      return loescheLeereDatensaetze(strDatei, new string[] { strFeld }, bNurPruefen);
    }

    /// <summary>
    /// Same as the array overload with bNurPruefen false; the returned count comes from that
    /// overload.
    /// </summary>
    public static int loescheLeereDatensaetze(string strDatei, string[] vstrFeld)
    {
      return loescheLeereDatensaetze(strDatei, vstrFeld, false);
    }


  }
}
