/*
 * Cancels the DZV state of a shipping invoice and redistributes the cancelled goods of its order.
 * DZVstornierePosition checks DZV_STATUS on the VSK_RECH header and cancels the invoice through a
 * second AI_VersandBestellungCS. It then stamps the new status, collects the cancelled VSP_RECH
 * positions (with quantities taken from the Master24 database when that setting is on) and
 * corrects stock, branch transfers and LiveStock entries for each VSP_BEST position. It then
 * passes the same open tables to DZVNeuverteilungIntern, which DZVNeuverteilung also calls after
 * opening the tables itself. That routine gets a new distribution, splits positions served from
 * several sources and books the moves; it reports success only when the redistributed quantity
 * equals the cancelled quantity.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using HisSqlLib;

using TaldeVik;
using MiroRo.Artikel;
using MiroRo.Umlagern;
using MiroRo.Umtausch;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS
        : AI_VersandBestellung
    {
        ///-------------------------------------------------------------
        /// <summary>
        /// Aufrufende Funktion
        /// </summary>
        /// <param name="strRechNr">Rechnungsnummer</param>
        /// <param name="bMitNeuverteilung">true, wenn storniert wird und noch deckjungsfähige Ware zur Verfügung steht, wird eine neue Rechnung erzeugt (normalerweise false bei reiner Stornierung, true bei DZV-Stornierung), default = true</param>
        /// <param name="bDZVStornierung">true, falls DZV-Stornierung aus Retourenabwicklung, sonst false, default = true</param>
        /// <returns>
        /// false, wenn die Rechnung schon storniert war
        /// </returns>
        /// <remarks>
        /// Auftrag 232521
        /// </remarks>
        public bool DZVstornierePosition(string strRechNr, bool bMitNeuverteilung = true, bool bDZVStornierung = true)
        {
            // A null or empty invoice number is rejected before any table is opened, so callers
            // always get an exception rather than false for missing input.
            if (strRechNr == null || strRechNr.Length == 0)
                throw new Exception(DBCode.DBGetText(26, 4, 50));

            // The three Master24 handles live outside the try so the outer finally can close the
            // connection no matter where an exception is thrown, including from deep inside the
            // nested blocks.
            HisServer.Datenbank cDbM24 = null;
            HisServer cSrvM24 = null;
            HisConnection cConM24 = null;
            // ok stays false unless storniereRechnung succeeds; when bMitNeuverteilung is set it
            // is later overwritten with the redistribution result, so the return value can be
            // false even after a completed cancellation.
            bool ok = false;
            try
            {
                using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
                {
                    if (!VSK_RECH.isValid())
                        throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                    // The header row is located through the VSK_RN index; a missing invoice throws
                    // the same message as an invalid table.
                    VSK_RECH.select("VSK_RN");
                    if (VSK_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                        throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                    // pruefen, ob bereits storniert
                    AI_VersandBestellung.DZV_STATUS dzvStatus = (AI_VersandBestellung.DZV_STATUS)VSK_RECH.GetInt("DZV_STATUS");
                    // A header whose DZV status was never set is treated as an error, not as
                    // "already cancelled", so such invoices surface as exceptions to the caller.
                    if (dzvStatus == AI_VersandBestellung.DZV_STATUS.nicht_gesetzt)
                        throw new System.Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                    // The two early returns pair each mode with the status it would itself write:
                    // a DZV cancellation (bDZVStornierung true) writes dzv_nicht_versandt, a plain
                    // cancellation writes dzv_storniert. A status of dzv_storniert with
                    // bDZVStornierung false, or dzv_nicht_versandt with it true, skips the block
                    // below and ends with ok still false.
                    if (dzvStatus == AI_VersandBestellung.DZV_STATUS.dzv_storniert & bDZVStornierung)
                        return false;
                    if (dzvStatus == AI_VersandBestellung.DZV_STATUS.dzv_nicht_versandt && !bDZVStornierung)
                        return false;
                    if (dzvStatus != AI_VersandBestellung.DZV_STATUS.dzv_nicht_versandt &&
                        dzvStatus != AI_VersandBestellung.DZV_STATUS.dzv_storniert)
                    {
                        // A separate order object is loaded by invoice number; it supplies the
                        // order number, sales branch and shop for every later step, and is
                        // disposed only after the redistribution has used it.
                        using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS())
                        {
                            if (!bst.loadWithRechNr(strRechNr))
                                throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                            // Any failure of the invoice cancellation aborts the whole operation
                            // with an exception before the DZV status is touched.
                            ok = bst.storniereRechnung(strRechNr, string.Empty);
                            if (!ok)
                                throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                            // The header row is re-read before locking, because storniereRechnung
                            // ran through a separate object in between and the writes below should
                            // start from the stored state.
                            VSK_RECH.refreshRecord();
                            // If the lock cannot be obtained, the status, date and time are
                            // silently not written, but processing continues.
                            if (VSK_RECH.HISLock())
                            {
                                // The status written is the opposite of what the name suggests at
                                // first: a DZV cancellation records dzv_nicht_versandt, a plain
                                // cancellation records dzv_storniert. These are the same values
                                // the early-return checks above compare against.
                                VSK_RECH.Put("DZV_STATUS", bDZVStornierung ? (int)AI_VersandBestellung.DZV_STATUS.dzv_nicht_versandt : (int)AI_VersandBestellung.DZV_STATUS.dzv_storniert);
                                VSK_RECH.PutDatum("DZV_DATUM");
                                DateTime now = DateTime.Now;
                                // The time is stored as a six-digit string without separators, for
                                // example 14:05:09 becomes "140509".
                                String sZeit = String.Format("{0:HH}{0:mm}{0:ss}", now);
                                VSK_RECH.Put("DZV_ZEIT", sZeit);
                                VSK_RECH.Put("RUESTATUS", String.Empty);
                                VSK_RECH.unlock();
                            }

                            #region falls storniert wird, DZV in zentrales DrareFen übertragen, sonst gehen die Änderungen verloren, da auf Basis des Zentralen die Filialen aktualisiert werden.

                            // Only a plain cancellation is pushed to the central database. If the
                            // connection cannot be opened, the failure is written to the log and
                            // also thrown, and the outer finally disposes whatever was opened.
                            if (!bDZVStornierung)
                            {
                                if (!DZVopenDB(out cDbM24, out cSrvM24, out cConM24))
                                {
                                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 55, strRechNr));
                                    throw new Exception(DBCode.DBGetText(26, 4, 55, strRechNr));
                                }
                                DZVsetzeZentralStorno(strRechNr, ref cConM24);
                            }
                            #endregion
                            // These helpers are created lazily inside the loops and released
                            // together in the finally below, so each is opened at most once per
                            // call.
                            AI_Artikel cArt = null;
                            AI_Umlager cUml = null;
                            DBDatei VSP_RECH = null;
                            DBDatei VSP_BEST = null;
                            DBDatei VSP_BVKA = null;
                            try
                            {
                                VSP_RECH = new DBDatei("VSP_RECH");
                                if (!VSP_RECH.isValid())
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                                VSP_RECH.select("VSP_RNP");
                                if (VSP_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                                // Collects one entry per invoice line carrying
                                // STATUS_RECH_STORNIERT; lines of the invoice in any other state
                                // are ignored for stock correction and redistribution.
                                List<STRUC_DOKUMENT_POS> listDokuInfos = new List<STRUC_DOKUMENT_POS>();
                                // The do-while relies on the seek having landed on the first row
                                // of this invoice in VSP_RNP order and stops at the first row of a
                                // different RECHNR or at end of file.
                                do
                                {
                                    if (VSP_RECH.GetInt("STATUS") == STATUS_RECH_STORNIERT)
                                    {
                                        STRUC_DOKUMENT_POS dokuInfos = new STRUC_DOKUMENT_POS(); // Struktur für Info zu Reservierung
                                        dokuInfos.iPos = VSP_RECH.GetInt("POS");
                                        dokuInfos.strIartNr = VSP_RECH.GetStr("IARTNR");
                                        dokuInfos.iGroePos = VSP_RECH.GetInt("GROEPOS");
                                        dokuInfos.iMenge = VSP_RECH.GetInt("RECH_MENGE");

                                        // With Master24 enabled, the VSP_BVKA rows of the same
                                        // order and position are walked. Each valid exchange
                                        // record whose VK cancellation flag is 1 is set to 2,
                                        // until as many records as the invoiced quantity have been
                                        // handled. For example, with RECH_MENGE 2 and three
                                        // matching records, at most two are changed.
                                        if (AI_Einstellungen.Master24)
                                        {
                                            int iVkMenge = dokuInfos.iMenge;

                                            string strBestNr = bst.getBestNr().Trim();
                                            string strPos = VSP_RECH.GetStr("POS");
                                            if (VSP_BVKA == null)
                                            {
                                                VSP_BVKA = new DBDatei("VSP_BVKA");
                                            }

                                            VSP_BVKA.select("VSP_BVKA");
                                            // The VSP_BVKA key is the trimmed order number
                                            // followed by the position string exactly as read from
                                            // VSP_RECH, so it depends on both fields having the
                                            // same formatting.
                                            if (VSP_BVKA.HISSeek(strBestNr + strPos) == DBCode.__r4success)
                                            {
                                                do
                                                {
                                                    // Rows without an exchange ID do not lower the
                                                    // counter, so they never use up part of the invoiced
                                                    // quantity.
                                                    String strRueckID = VSP_BVKA.GetTrim("RCKID");
                                                    if (strRueckID.Length > 0)
                                                    {
                                                        using (AI_Umtausch umt = new AI_Umtausch(strRueckID))
                                                        {
                                                            if (umt.istGueltig() && umt.getVkStorno() == 1)
                                                            {
                                                                umt.setVkStorno(2, true);
                                                                iVkMenge -= 1;
                                                            }
                                                        }
                                                    }
                                                    VSP_BVKA.HISSkip();
                                                }
                                                while (!VSP_BVKA.eof() && VSP_BVKA.GetStr("BESTNR") == strBestNr && VSP_BVKA.GetStr("POS") == strPos && iVkMenge > 0);
                                            }
                                        }

                                        listDokuInfos.Add(dokuInfos);
                                    }
                                    VSP_RECH.HISSkip();
                                }
                                while (!VSP_RECH.eof() && VSP_RECH.GetStr("RECHNR") == strRechNr);

                                // If no line of the invoice is marked cancelled, the method
                                // returns false after the invoice itself has already been
                                // cancelled; the finally still disposes the tables.
                                if (listDokuInfos.Count == 0) // nichts zu tun
                                    return false;

                                #region von Master24 liefern lassen
                                // For a DZV cancellation under Master24, the open quantity of each
                                // position is replaced by ordered minus delivered as recorded in
                                // Master24. For example, mengesoll 3 and mengeist 1 leave 2 to
                                // redistribute. Positions Master24 does not return keep their
                                // invoice quantity.
                                if (AI_Einstellungen.Master24 && bDZVStornierung)
                                {
                                    try
                                    {
                                        // The connection is opened here only if the
                                        // central-cancellation step above has not already opened
                                        // it.
                                        if (cConM24 == null && !DZVopenDB(out cDbM24, out cSrvM24, out cConM24))
                                        {
                                            DBCode.Write_Prot(DBCode.DBGetText(26, 4, 55, strRechNr));
                                            throw new Exception(DBCode.DBGetText(26, 4, 55, strRechNr));
                                        }

                                        using (HisCommand cmd = new HisCommand(ref cConM24, ""))
                                        {
                                            // alle positionen, die nicht geliefert wurden. Anzahl Ribas - Anzahl Master24   
                                            cmd.CommandText = "SELECT position, mengesoll, mengeist FROM bestellpositionen WHERE bestellung = " +
                                                    "(SELECT id FROM bestellungen WHERE rechnungsnummer = @rechnungsnummer)";
                                            cmd.Parameters.Clear();
                                            // The invoice number is trimmed and passed as a
                                            // parameter, so the subquery matches the order whose
                                            // rechnungsnummer equals it.
                                            cmd.Parameters.Add("@rechnungsnummer", strRechNr.Trim());
                                            HisDataReader cDr = cmd.ExecuteReader();
                                            if (cDr.hasRows)
                                            {
                                                // alle gelieferten positionen raussuchen und nicht mehr loeschen
                                                while (cDr.read())
                                                {
                                                    // The position column is unboxed as a byte, so any
                                                    // other stored type throws. That exception is caught
                                                    // below and only logged, and the quantities already
                                                    // adjusted are kept.
                                                    int iPosNr = Convert.ToInt32((byte)cDr["position"]);
                                                    for (int pcount = 0; pcount < listDokuInfos.Count; pcount++)
                                                    {
                                                        if (iPosNr == listDokuInfos[pcount].iPos)
                                                        {
                                                            int iMengeSoll = cDr.GetInt32("mengesoll");
                                                            int iMengeIst = cDr.GetInt32("mengeist");
                                                            // Assigning through the list indexer changes the
                                                            // entry in place, so the adjusted quantity is the
                                                            // one the VSP_BEST loop below uses.
                                                            listDokuInfos[pcount].iMenge = iMengeSoll - iMengeIst;
                                                            break;
                                                        }
                                                    }
                                                }
                                            }
                                            cDr.close();
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // Errors while reading Master24 are logged and swallowed;
                                        // processing continues with whatever quantities were set
                                        // up to that point.
                                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 60, strRechNr, ex));
                                    }
                                }
                                #endregion

                                VSP_BEST = new DBDatei("VSP_BEST");
                                if (!VSP_BEST.isValid())
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));

                                VSP_BEST.select("VSP_BNP");
                                // The position is zero-padded to the width of the POS field, so
                                // the seek key matches the stored order key. For example, a field
                                // length of 3 builds "{0:D03}", and position 7 becomes "007"
                                // appended to the order number.
                                string sFormat = "{0:D0" + VSP_BEST.GetFeldLen("POS") + "}";
                                foreach (STRUC_DOKUMENT_POS dokuInfosPos in listDokuInfos)
                                {
                                    if (VSP_BEST.HISSeek(bst.getBestNr().Trim() + String.Format(sFormat, dokuInfosPos.iPos)) == DBCode.__r4success)
                                    {
                                        // Without Master24, iMengeVk stays 0 and the whole ordered
                                        // quantity counts as remaining shipping quantity. With
                                        // Master24, the quantity from the step above is split off.
                                        // For example, BEST_MENGE 5 and iMenge 2 give iMengeVk 2
                                        // and iRestMengeVersand 3.
                                        int iMengeVk = 0;
                                        int iRestMengeVersand = VSP_BEST.GetInt("BEST_MENGE");
                                        if (AI_Einstellungen.Master24)
                                        {
                                            iMengeVk = dokuInfosPos.iMenge;
                                            iRestMengeVersand = VSP_BEST.GetInt("BEST_MENGE") - iMengeVk;
                                        }

                                        #region Zentralbestand korrigieren
                                        // Stock is corrected only for the part counted as sold,
                                        // which can be non-zero only when Master24 is enabled.
                                        if (iMengeVk > 0)
                                        {
                                            if (cArt == null)
                                                cArt = new AI_Artikel();
                                            bool bSuccess = cArt.loadWithIArtNr(VSP_BEST.GetStr("IARTNR"));
                                            if (bSuccess)
                                            {
                                                // GROEPOS counts sizes from 1 while the stock array
                                                // starts at 0, so size 1 is index 0. The subtraction
                                                // is clamped at zero: stock 1 minus 2 sold becomes
                                                // 0, and stock 4 minus 1 becomes 3.
                                                int[] iArr = cArt.getBestAll(bst.getVerkFil());
                                                int iPos = VSP_BEST.GetInt("GROEPOS");
                                                if (iArr[iPos - 1] > 0)
                                                {
                                                    if ((iArr[iPos - 1] - iMengeVk) <= 0)
                                                        iArr[iPos - 1] = 0;
                                                    else
                                                        iArr[iPos - 1] -= iMengeVk;
                                                    // The corrected size array is written back for the
                                                    // sales branch, with the shipping branch from
                                                    // VSP_BEST passed as an extra argument.
                                                    cArt.korrigiereBestand(bst.getVerkFil(), iArr, "Automatische Korrektur", VSP_BEST.GetTrim("FILIALE"));
                                                }
                                            }
                                        #endregion

                                            #region Filialbestand korrigieren
                                            if (bSuccess)
                                            {
                                                String strFilVerk = VSP_BEST.GetStr("FILIALE").Trim();
                                                // When the position was shipped from a branch other
                                                // than the sales branch, that branch's stock for
                                                // this size is set to 0 outright instead of being
                                                // reduced by the sold quantity.
                                                if (strFilVerk.Length > 0 && strFilVerk != bst.getVerkFil())
                                                {
                                                    int[] iArr = cArt.getBestAll(strFilVerk);
                                                    int iPos = VSP_BEST.GetInt("GROEPOS");
                                                    if (iArr[iPos - 1] > 0)
                                                    {
                                                        iArr[iPos - 1] = 0;
                                                        cArt.korrigiereBestand(strFilVerk, iArr, "Automatische Korrektur", strFilVerk);
                                                    }
                                                }
                                            }
                                            #endregion
                                        }

                                        // Any quantity not counted as sold triggers a transfer
                                        // booking when the order's sales branch differs from the
                                        // shipping branch stored on the position.
                                        if (iRestMengeVersand > 0)
                                        {
                                            #region Filialumlager korrigieren
                                            if (cUml == null)
                                                cUml = new AI_Umlager();

                                            // The sales branch string must convert to an integer;
                                            // a non-numeric value throws and aborts the whole
                                            // call.
                                            int iVerkFil = Convert.ToInt32(bst.getVerkFil().Trim());
                                            int iVersFil = VSP_BEST.GetInt("FILIALE");
                                            if (iVerkFil > 0 && iVerkFil != iVersFil)
                                            {
                                                // The transfer array holds the remaining quantity
                                                // only at the position's size index. For example,
                                                // GROEPOS 3 and a remainder of 2 give {0, 0, 2, 0,
                                                // …}. The branch arguments come in the opposite
                                                // order from the transfers booked in
                                                // DZVNeuverteilungIntern.
                                                int[] iArr = new int[AI_Einstellungen.MaxGroesse];
                                                for (int i = 0; i < iArr.Length; i++)
                                                {
                                                    if (i == dokuInfosPos.iGroePos - 1)
                                                        iArr[i] = iRestMengeVersand;
                                                    else
                                                        iArr[i] = 0;
                                                }

                                                String strVerschiNr = null;
                                                cUml.erzeugeWarenverschiebung(VSP_BEST.GetStr("IARTNR"), iVerkFil, iVersFil, iArr, AI_Umlager.ArtUmlager, false, out strVerschiNr, true);
                                            }
                                            #endregion
                                        }

                                        // The position is reset to STATUS_BESTPOS_UNDEFINIERT so
                                        // that the redistribution can assign it a new status; if
                                        // the lock fails, the old status remains.
                                        if (VSP_BEST.HISLock())
                                        {
                                            VSP_BEST.Put("STATUS", AI_VersandBestellung.STATUS_BESTPOS_UNDEFINIERT);
                                            VSP_BEST.unlock();
                                        }

                                        // The table is flushed once before any LiveStock entry is
                                        // started, so the entries see the status written above.
                                        // The same three conditions are then checked again one by
                                        // one.
                                        if ((iMengeVk > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, bst.getVerkFil().Trim())) ||
                                            (iRestMengeVersand > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, bst.getVerkFil().Trim())) ||
                                            (iRestMengeVersand > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, VSP_BEST.GetTrim("FILIALE"))))
                                        {
                                            VSP_BEST.flush();
                                        }

                                        // The sales branch may get one entry for the sold quantity
                                        // and another for the remaining quantity, so up to two
                                        // entries can be started for it per position.
                                        if (iMengeVk > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, bst.getVerkFil().Trim()))
                                        {
                                            DBCode.LiveStockStarteEintrag(dokuInfosPos.strIartNr, bst.getVerkFil(), dokuInfosPos.iGroePos, false);
                                        }

                                        if (iRestMengeVersand > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, bst.getVerkFil().Trim()))
                                        {
                                            DBCode.LiveStockStarteEintrag(dokuInfosPos.strIartNr, bst.getVerkFil().Trim(), dokuInfosPos.iGroePos, false);
                                        }

                                        if (iRestMengeVersand > 0 && AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosPos.strIartNr, VSP_BEST.GetTrim("FILIALE")))
                                        {
                                            DBCode.LiveStockStarteEintrag(dokuInfosPos.strIartNr, VSP_BEST.GetTrim("FILIALE"), dokuInfosPos.iGroePos, false);
                                        }
                                    }
                                }
                                // All position changes are flushed, and the order status is
                                // recalculated before the redistribution reads the positions
                                // again.
                                VSP_BEST.flush();
                                bst.aktualisiereBestStatus();
                                // Without redistribution, or when the redistribution does not
                                // place the full cancelled quantity, the order status is set to
                                // STATUS_BEST_NULL, and ok carries that outcome back to the
                                // caller.
                                if (bMitNeuverteilung)
                                {
                                    // The already opened VSK_RECH, VSP_RECH and VSP_BEST handles
                                    // are passed on, so the routine works on the same cursors and
                                    // the redistribution is done without creating a new invoice
                                    // only if the default parameter changes.
                                    ok = DZVNeuverteilungIntern(bst, strRechNr, VSK_RECH, VSP_RECH, VSP_BEST);
                                    if (!ok)
                                        bst.setStatus(STATUS_BEST_NULL);
                                }
                                else
                                {
                                    bst.setStatus(STATUS_BEST_NULL);
                                }
                            }
                            finally
                            {
                                if (cArt != null)
                                    cArt.Dispose();
                                if (cUml != null)
                                    cUml.Dispose();
                                if (VSP_RECH != null)
                                    VSP_RECH.Dispose();
                                if (VSP_BEST != null)
                                    VSP_BEST.Dispose();
                                if (VSP_BVKA != null)
                                    VSP_BVKA.Dispose();
                            }
                        }
                    }
                    // This return is also reached, with ok false, when the DZV status made the
                    // main block skip all work.
                    return ok;
                }
            }
            finally
            {
                // The Master24 connection is closed only if it is still open, then always
                // disposed. This covers normal returns, early returns and exceptions.
                if (cConM24 != null)
                {
                    if (cConM24.State == ConnectionState.Open)
                        cConM24.close();
                    cConM24.Dispose();
                }
            }
        }

        ///-------------------------------------------------------------
        /// <summary>
        /// neue Warenverteilung vornehmen (zur Bearbeitung von DZV-Stornierung, retoure aus Kasse)
        /// </summary>
        /// <param name="strRechNr">Rechnungsnummer</param>
        /// <param name="bNeueRechnungErzeugen">true, falls neue Rechnung erzeugt werden soll, sonst nur neue Verteilung durchführen (default=true)</param> 
        /// <returns>true, wenn vollstaendig neu verteilt wurde</returns>
        /// <remarks>
        /// Auftrag 232521
        /// </remarks>
        public static bool DZVNeuverteilung(string strRechNr, bool bNeueRechnungErzeugen = true)
        {
            // Validation mirrors DZVstornierePosition but uses its own message numbers, so callers
            // can tell which entry point rejected the invoice.
            if (strRechNr == null || strRechNr.Length == 0)
                throw new Exception(DBCode.DBGetText(26, 4, 52));

            using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
            {
                if (!VSK_RECH.isValid())
                    throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));
                VSK_RECH.select("VSK_RN");
                // The header is only checked for existence here; the internal routine receives the
                // positioned handle but reads only the position tables.
                if (VSK_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                    throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));

                using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS())
                {
                    // The order is loaded by invoice number; the order number, sales branch and
                    // shop ID used for redistribution all come from this object.
                    if (!bst.loadWithRechNr(strRechNr))
                        throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));
                    DBDatei VSP_RECH = null;
                    DBDatei VSP_BEST = null;
                    try
                    {
                        VSP_RECH = new DBDatei("VSP_RECH");
                        if (!VSP_RECH.isValid())
                            throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));

                        VSP_RECH.select("VSP_RNP");

                        VSP_BEST = new DBDatei("VSP_BEST");
                        if (!VSP_BEST.isValid())
                            throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));

                        VSP_BEST.select("VSP_BNP");
                        // The routine re-selects the indexes and seeks by itself, so the select
                        // calls here mainly prepare the handles. Its result is true only if the
                        // full cancelled quantity was redistributed.
                        return DZVNeuverteilungIntern(bst, strRechNr, VSK_RECH, VSP_RECH, VSP_BEST, bNeueRechnungErzeugen);
                    }
                    finally
                    {
                        if (VSP_RECH != null)
                            VSP_RECH.Dispose();
                        if (VSP_BEST != null)
                            VSP_BEST.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// Loads the order by its number and returns the list erzeugeRechnungProUmlagerFil builds
        /// for the given position numbers. The order object is disposed on return.
        /// </summary>
        public static List<string> DZVerzeugeRechnungProUmlagerFil(string strBestNr, List<String> listPos)
        {
            // The constructor taking an order number is used here, unlike the loadWithRechNr path
            // of the other entry points.
            using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS(strBestNr))
            {
                return bst.erzeugeRechnungProUmlagerFil(listPos);
            }
        }
        ///-------------------------------------------------------------
        /// <summary>
        /// neue Warenverteilung vornehmen (zur Bearbeitung von DZV-Stornierung, retoure aus Kasse)
        /// </summary>
        /// <param name="best">Bestellung</param>
        /// <param name="strRechNr">Rechnungsnummer</param>
        /// <param name="VSK_RECH">DBDatei-Datei-Object</param>
        /// <param name="VSP_RECH">DBDatei-Datei-Object</param>
        /// <param name="VSP_BEST">DBDatei-Datei-Object</param>
        /// <param name="bNeueRechnungErzeugen">true, falls neue Rechnung erzeugt werden soll, sonst nur neue Verteilung durchführen (default=true)</param> 
        /// <returns>true, wenn vollstaendig neu verteilt wurde</returns>
        protected static bool DZVNeuverteilungIntern(AI_VersandBestellungCS best, string strRechNr, DBDatei VSK_RECH, DBDatei VSP_RECH, DBDatei VSP_BEST, bool bNeueRechnungErzeugen = true)
        {
            // Shared by both public entry points. It expects open VSP_RECH and VSP_BEST handles
            // owned by the caller and disposes only the tables and the shop object it opens
            // itself.
            if (strRechNr == null || strRechNr.Length == 0)
                throw new Exception(DBCode.DBGetText(26, 4, 52));

            AI_DrareFen shop = null; // globaler Shop
            try
            {
                // Any failure to convert the shop ID or to obtain the shop object ends the
                // redistribution with false, without an exception.
                shop = AI_DrareFen.getObject(Convert.ToInt32(best.getIShopID()));

            }
            catch (Exception)
            {
                return false;
            }

            // iMengeAlt sums the cancelled invoice quantities and iMengeNeu the quantities
            // actually booked below. Their equality is the return value, so any skipped, unlocked
            // or unknown-status entry makes the result false.
            int iMengeAlt = 0;
            int iMengeNeu = 0;
            DBDatei VSP_BEPO = null;
            DBDatei VST_BEPO = null;
            DBDatei VSAMAZON_ALT = null;
            DBDatei VSAMAZON_NEU = null;
            try
            {
                // The index is selected again because the handle passed in may have been left on
                // another index or row by the caller.
                VSP_RECH.select("VSP_RNP");
                if (VSP_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                    throw new Exception(DBCode.DBGetText(26, 4, 53, strRechNr));

                List<STRUC_DOKUMENT_POS> listDokuInfos = new List<STRUC_DOKUMENT_POS>();
                do
                {
                    if (VSP_RECH.GetInt("STATUS") == STATUS_RECH_STORNIERT)
                    {
                        STRUC_DOKUMENT_POS dokuInfos = new STRUC_DOKUMENT_POS(); // Struktur für Info zu Reservierung
                        dokuInfos.iPos = VSP_RECH.GetInt("POS");
                        dokuInfos.strIartNr = VSP_RECH.GetStr("IARTNR");
                        dokuInfos.iGroePos = VSP_RECH.GetInt("GROEPOS");
                        dokuInfos.iMenge = VSP_RECH.GetInt("RECH_MENGE");
                        // The quantity is taken from RECH_MENGE of the invoice line. Quantities
                        // adjusted from Master24 in DZVstornierePosition are not carried over,
                        // because the list is rebuilt from the table here.
                        iMengeAlt += dokuInfos.iMenge;
                        listDokuInfos.Add(dokuInfos);
                    }
                    VSP_RECH.HISSkip();
                }
                while (!VSP_RECH.eof() && VSP_RECH.GetStr("RECHNR") == strRechNr);

                // No cancelled lines means nothing to redistribute; false is returned and the
                // finally releases the shop object.
                if (listDokuInfos.Count == 0) // nichts zu tun
                    return false;

                #region neue Verteilung ermiteln

                String strVersandLager = null;
                if (AI_Einstellungen.VersandLager > 0)
                {
                    // The outer format is built first. For example, FilialLen 3 gives "{0:D03}",
                    // and VersandLager 5 then becomes "005". With VersandLager 0 or below, the
                    // shipping store stays null.
                    strVersandLager = String.Format(String.Format("{{0:D0{0}}}", AI_Einstellungen.FilialLen), AI_Einstellungen.VersandLager);
                }

                // The new distribution can contain several entries with the same iPos when one
                // original position is now served from several sources. A null result means no
                // distribution was found and ends with false.
                List<STRUC_DOKUMENT_POS> listDokuInfosNeu = verteileAllePositionen(shop, best.getVerkFil(), strVersandLager, listDokuInfos);
                if (listDokuInfosNeu == null)
                {
                    return false;
                }

                #endregion
                VSP_BEST.select("VSP_BNP");
                String strBestNr = best.getBestNr().Trim();
                String sPosFormat = "{0:D0" + VSP_BEST.GetFeldLen("POS") + "}";

                List<string> listPosUmlager = new List<string>();
                for (int i = 0; i < listDokuInfosNeu.Count; i++)
                {
                    STRUC_DOKUMENT_POS dokuInfosNeu = listDokuInfosNeu[i];
                    // An entry whose position is not found in VSP_BEST is skipped entirely, so its
                    // quantity is not added to iMengeNeu.
                    if (VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, dokuInfosNeu.iPos)) == DBCode.__r4success)
                    {
                        #region ggf. nsub. Pos in VSP_BEST und os. Pos anlegen

                        // Only the second and later of consecutive entries with the same position
                        // are split off. The first keeps the original VSP_BEST row, which depends
                        // on verteileAllePositionen returning split entries next to each other.
                        if (i > 0 && listDokuInfosNeu[i].iPos == listDokuInfosNeu[i - 1].iPos)
                        {
                            bool bPosNeuAngelegt = false;
                            // A second handle on VSP_BEST is used so that the main cursor stays on
                            // the original row, from which all the field values below are copied.
                            using (DBDatei dbf = new DBDatei("VSP_BEST"))
                            {
                                dbf.select("VSP_BNP");
                                // If the original record cannot be reached through the second
                                // handle, the entry is skipped without any booking.
                                if (dbf.go(VSP_BEST.recNo()) != DBCode.__r4success)
                                    continue;

                                dbf.SetAutoAZ(false);
                                // The new position number follows the last position of the order.
                                // For example, with positions 1 to 4 and position 2 split, the
                                // skip loop ends with iPosNeu 5. This assumes the order's rows are
                                // contiguous in position order under VSP_BNP.
                                int iPosNeu = dokuInfosNeu.iPos + 1;
                                dbf.HISSkip();
                                while (!dbf.eof() && dbf.GetStr("BESTNR") == strBestNr)
                                {
                                    iPosNeu = dbf.GetInt("POS") + 1;
                                    dbf.HISSkip();
                                }
                                // A new row is written only if both the append and the lock
                                // succeed. Otherwise bPosNeuAngelegt stays false and the entry is
                                // processed further on the original row the main cursor still
                                // points to.
                                if (dbf.NeuAppend() == DBCode.__r4success && dbf.HISLock())
                                {
                                    bPosNeuAngelegt = true;
                                    dbf.Put("BESTNR", VSP_BEST.GetStr("BESTNR"));
                                    dbf.PutZero("POS", iPosNeu);
                                    dbf.Put("IARTNR", VSP_BEST.GetStr("IARTNR"));
                                    dbf.Put("ARTIKEL_NR", VSP_BEST.GetStr("ARTIKEL_NR"));
                                    dbf.Put("GROESSE", VSP_BEST.GetStr("GROESSE"));
                                    dbf.Put("GROEPOS", VSP_BEST.GetStr("GROEPOS"));
                                    dbf.Put("BEST_MENGE", dokuInfosNeu.iMenge);
                                    dbf.Put("STATUS", dokuInfosNeu.iStatus);
                                    dbf.Put("PREIS", VSP_BEST.GetDouble("PREIS"));
                                    dbf.Put("RED_PREIS", VSP_BEST.GetDouble("RED_PREIS"));
                                    // The discount amount, reason and flag are copied only for
                                    // percentage discounts; otherwise these fields keep whatever
                                    // the new row was initialised with.
                                    bool bProzent = VSP_BEST.GetBool("PROZENT");
                                    if (bProzent)
                                    {
                                        dbf.Put("NACHLASS", VSP_BEST.GetDouble("NACHLASS"));
                                        dbf.Put("NACHGRUND", VSP_BEST.GetInt("NACHGRUND"));
                                        dbf.Put("PROZENT", bProzent);
                                    }
                                    // The line total is recomputed for the split quantity from the
                                    // reduced price. For example, RED_PREIS 19.99 and quantity 2
                                    // give 39.98.
                                    dbf.Put("GESAMT", VSP_BEST.GetDouble("RED_PREIS") * dokuInfosNeu.iMenge);
                                    dbf.Put("PERS_NR", VSP_BEST.GetStr("PERS_NR"));
                                    dbf.Put("MWST", VSP_BEST.GetDouble("MWST"));
                                    dbf.Put("VKHAUSWAER", VSP_BEST.GetDouble("VKHAUSWAER"));
                                    // SchreibeAZ is called explicitly because automatic handling
                                    // was switched off with SetAutoAZ(false) on this handle.
                                    dbf.SchreibeAZ();
                                    dbf.unlock();
                                    dbf.flush();

                                    #region posBemerkung kopieren

                                    if (VST_BEPO == null)
                                    {
                                        VST_BEPO = new DBDatei("VST_BEPO");
                                    }

                                    if (VST_BEPO.isValid())
                                    {
                                        VST_BEPO.select("VST_BEPO");
                                        String sPosFormat2 = "{0:D0" + VST_BEPO.GetFeldLen("POS") + "}";
                                        // The seek still uses the old position, since
                                        // dokuInfosNeu.iPos is only changed further down. Every
                                        // remark row of the original position is appended again
                                        // with the new position number.
                                        if (VST_BEPO.HISSeek(strBestNr + String.Format(sPosFormat2, dokuInfosNeu.iPos)) == DBCode.__r4success) // hat eine posBemerkung
                                        {
                                            if (VSP_BEPO == null)
                                            {
                                                VSP_BEPO = new DBDatei("VST_BEPO");
                                            }

                                            if (VSP_BEPO.isValid())
                                            {
                                                do
                                                {
                                                    // A copy counts only when the append, the lock and
                                                    // the field copy all succeed; failed copies are
                                                    // skipped silently, and the walk continues with the
                                                    // next source row.
                                                    if (VSP_BEPO.NeuAppend() == DBCode.__r4success && VSP_BEPO.HISLock() && VSP_BEPO.copyRecordByField(VST_BEPO) == 1)
                                                    {
                                                        VSP_BEPO.PutZero("POS", iPosNeu);
                                                        VSP_BEPO.SchreibeAZ();
                                                        VSP_BEPO.unlock();
                                                    }
                                                    VST_BEPO.HISSkip();
                                                }
                                                while (!VST_BEPO.eof() && VST_BEPO.GetStr("BESTNR") == strBestNr && VST_BEPO.GetInt("POS") == dokuInfosNeu.iPos);

                                            }
                                        }
                                    }

                                    #endregion

                                    #region AMAZON-Positionszuordnung kopieren

                                    if (VSAMAZON_ALT == null)
                                    {
                                        VSAMAZON_ALT = new DBDatei("VSAMAZON");
                                    }

                                    if (VSAMAZON_ALT.isValid())
                                    {
                                        VSAMAZON_ALT.select("VSAMAZON");

                                        // The order's external mapping rows are scanned for the
                                        // first one with the old position. Only that one is copied
                                        // under the new position; the loop stops right after it,
                                        // or at the first failed append or lock.
                                        if (VSAMAZON_ALT.HISSeek(strBestNr) == DBCode.__r4success)
                                        {
                                            if (VSAMAZON_NEU == null)
                                            {
                                                VSAMAZON_NEU = new DBDatei("VSAMAZON");
                                            }

                                            if (VSAMAZON_NEU.isValid())
                                            {
                                                do
                                                {
                                                    if (VSAMAZON_ALT.GetInt("BESTPOS") == dokuInfosNeu.iPos)
                                                    {
                                                        if (VSAMAZON_NEU.NeuAppend() != DBCode.__r4success || !VSAMAZON_NEU.HISLock())
                                                            break;

                                                        VSAMAZON_NEU.Put("BESTNR", strBestNr);
                                                        VSAMAZON_NEU.PutZero("BESTPOS", iPosNeu);
                                                        VSAMAZON_NEU.Put("FREMDIDTYP", VSAMAZON_ALT.GetTrim("FREMDIDTYP"));
                                                        VSAMAZON_NEU.Put("FREMDID", VSAMAZON_ALT.GetTrim("FREMDID"));
                                                        VSAMAZON_NEU.Put("FREMDIDPOS", VSAMAZON_ALT.GetTrim("FREMDIDPOS"));
                                                        VSAMAZON_NEU.Put("AMAZONPOS", VSAMAZON_ALT.GetTrim("AMAZONPOS"));
                                                        VSAMAZON_NEU.SchreibeAZ();
                                                        VSAMAZON_NEU.unlock();

                                                        break;
                                                    }
                                                    VSAMAZON_ALT.HISSkip();
                                                }
                                                while (!VSAMAZON_ALT.eof() && VSAMAZON_ALT.GetStr("BESTNR") == strBestNr);
                                            }
                                        }
                                    }
                                    #endregion
                                    // Changing the entry in place makes the status, quantity and
                                    // position-number bookings below apply to the new row rather
                                    // than the original one.
                                    dokuInfosNeu.iPos = iPosNeu;    // für spätere Zuordnung neue Position setzen
                                }
                            }
                            // positioniere Cursor wieder auf VSP_BEST/vorhandene Pos
                            if (bPosNeuAngelegt && VSP_BEST.HISSeek(strBestNr + String.Format(sPosFormat, dokuInfosNeu.iPos)) != DBCode.__r4success)
                                continue; // mit nächsten Eintrag weitermachen
                        }
                        #endregion

                        // Only the deliverable and branch-request statuses are booked; entries
                        // with any other status change nothing and therefore make the final
                        // quantity check fail.
                        if (dokuInfosNeu.iStatus == STATUS_BESTPOS_LIEFERBAR)
                        {
                            #region Lieferbar aus Lager
                            // An empty branch means the goods come from the sales branch's own
                            // stock, so no transfer is created, and only the quantity and status
                            // of the position change.
                            if (dokuInfosNeu.strFiliale == null || dokuInfosNeu.strFiliale.Length == 0) // aus Verkaufslager
                            {
                                if (VSP_BEST.HISLock())
                                {
                                    // Positions are recorded for invoice creation only after the
                                    // lock succeeds, and the same condition guards the iMengeNeu
                                    // increase, so both stay consistent.
                                    listPosUmlager.Add(VSP_BEST.GetStr("POS")); // Pos.-Nummer merken, falls Rechnung erzeugt werden sollen
                                    iMengeNeu += dokuInfosNeu.iMenge;
                                    VSP_BEST.Put("BEST_MENGE", dokuInfosNeu.iMenge);
                                    VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                                    VSP_BEST.unlock();

                                    // The flush comes before the LiveStock entry so that the entry
                                    // sees the quantity and status just written.
                                    if (AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosNeu.strIartNr, best.getVerkFil()))
                                    {
                                        VSP_BEST.flush();
                                        DBCode.LiveStockStarteEintrag(dokuInfosNeu.strIartNr, best.getVerkFil(), dokuInfosNeu.iGroePos, false);
                                    }
                                }
                            }
                            else // Filialverteilung von Verkaufsfiliale
                            {
                                using (AI_Umlager cUml = new AI_Umlager())
                                {
                                    // Here the supplying branch comes first and the sales branch
                                    // second, the reverse of the transfer booked in
                                    // DZVstornierePosition; both branch strings must be numeric or
                                    // the conversion throws.
                                    int iFil = Convert.ToInt32(dokuInfosNeu.strFiliale);
                                    int iVerkFil = Convert.ToInt32(best.getVerkFil().Trim());
                                    int[] iArr = new int[AI_Einstellungen.MaxGroesse];
                                    for (int j = 0; j < iArr.Length; j++)
                                    {
                                        if (j == dokuInfosNeu.iGroePos - 1)
                                            iArr[j] = dokuInfosNeu.iMenge;
                                        else
                                            iArr[j] = 0;
                                    }
                                    String strVerschiNr = null;
                                    // The position is updated only if the transfer was created. On
                                    // failure, nothing is written or counted for this entry, which
                                    // makes the overall result false.
                                    if (cUml.erzeugeWarenverschiebung(dokuInfosNeu.strIartNr, iFil, iVerkFil, iArr, AI_Umlager.ArtUmlager, true, out strVerschiNr, true))
                                    {
                                        if (VSP_BEST.HISLock())
                                        {
                                            listPosUmlager.Add(VSP_BEST.GetStr("POS")); // Pos.-Nummer merken, falls Rechnung erzeugt werden sollen
                                            iMengeNeu += dokuInfosNeu.iMenge;
                                            VSP_BEST.Put("BEST_MENGE", dokuInfosNeu.iMenge);
                                            VSP_BEST.Put("FILIALE", dokuInfosNeu.strFiliale);
                                            // The transfer number returned by
                                            // erzeugeWarenverschiebung is stored on the position
                                            // so that the order line can be traced to its
                                            // transfer.
                                            VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                                            VSP_BEST.Put("STATUS", STATUS_BESTPOS_LIEFERBAR);
                                            VSP_BEST.unlock();

                                            if (AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosNeu.strIartNr, best.getVerkFil().Trim()))
                                            {
                                                VSP_BEST.flush();
                                                DBCode.LiveStockStarteEintrag(dokuInfosNeu.strIartNr, best.getVerkFil(), dokuInfosNeu.iGroePos, false);
                                            }
                                        }
                                    }
                                }
                            }
                            #endregion
                        }
                        else if (dokuInfosNeu.iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET)
                        {
                            #region Anforderung aus Distributionsfiliale eintragen
                            using (AI_Umlager cUml = new AI_Umlager())
                            {
                                int iFil = Convert.ToInt32(dokuInfosNeu.strFiliale);
                                int iVerkFil = Convert.ToInt32(best.getVerkFil().Trim());
                                int[] iArr = new int[AI_Einstellungen.MaxGroesse];
                                for (int j = 0; j < iArr.Length; j++)
                                {
                                    if (j == dokuInfosNeu.iGroePos - 1)
                                        iArr[j] = dokuInfosNeu.iMenge;
                                    else
                                        iArr[j] = 0;
                                }
                                String strVerschiNr = null;
                                // The VersandUmlagern setting decides between a direct transfer
                                // (the position becomes deliverable at once) and a request (the
                                // position waits with STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET).
                                // The last argument passes the same setting on.
                                String strArt = AI_Einstellungen.VersandUmlagern ? AI_Umlager.ArtUmlager : AI_Umlager.ArtAnforder;
                                if (cUml.erzeugeWarenverschiebung(dokuInfosNeu.strIartNr, iFil, iVerkFil, iArr, strArt, true, out strVerschiNr, AI_Einstellungen.VersandUmlagern))
                                {
                                    if (VSP_BEST.HISLock())
                                    {
                                        listPosUmlager.Add(VSP_BEST.GetStr("POS")); // Pos.-Nummer merken, falls Rechnung erzeugt werden sollen
                                        iMengeNeu += dokuInfosNeu.iMenge;
                                        VSP_BEST.Put("BEST_MENGE", dokuInfosNeu.iMenge);
                                        VSP_BEST.Put("FILIALE", dokuInfosNeu.strFiliale);
                                        VSP_BEST.Put("VERSCHI_NR", strVerschiNr);
                                        VSP_BEST.Put("STATUS", AI_Einstellungen.VersandUmlagern ?
                                            STATUS_BESTPOS_LIEFERBAR : STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET);
                                        VSP_BEST.unlock();

                                        // A direct transfer books LiveStock for the sales branch
                                        // under VirtuellBestandVersand; a pending request books it
                                        // for the supplying branch under
                                        // VirtuellBestandVersandAnforderung.
                                        if (AI_Einstellungen.VersandUmlagern)
                                        {
                                            if (AI_Einstellungen.VirtuellBestandVersand && DBCode.LiveStockPruefe(dokuInfosNeu.strIartNr, best.getVerkFil().Trim()))
                                            {
                                                VSP_BEST.flush();
                                                DBCode.LiveStockStarteEintrag(dokuInfosNeu.strIartNr, best.getVerkFil().Trim(), dokuInfosNeu.iGroePos, false);
                                            }
                                        }
                                        else
                                        {
                                            if (AI_Einstellungen.VirtuellBestandVersandAnforderung && DBCode.LiveStockPruefe(dokuInfosNeu.strIartNr, dokuInfosNeu.strFiliale))
                                            {
                                                VSP_BEST.flush();
                                                DBCode.LiveStockStarteEintrag(dokuInfosNeu.strIartNr, dokuInfosNeu.strFiliale, dokuInfosNeu.iGroePos, false);
                                            }
                                        }
                                    }
                                }
                            }
                            #endregion
                        }
                    }
                }
                // All changes are flushed before the order status is recalculated, so
                // aktualisiereBestStatus sees the new quantities and states.
                VSP_BEST.flush();

                best.aktualisiereBestStatus();

                // Invoices are created only when requested and at least one position was actually
                // booked; the list may contain new position numbers from split rows.
                if (bNeueRechnungErzeugen && listPosUmlager.Count > 0)
                {
                    best.erzeugeRechnungProUmlagerFil(listPosUmlager);
                }
            }
            finally
            {
                // Only the shop object and the tables opened in this method are disposed; the
                // handles passed in belong to the caller.
                if (shop != null)
                    shop.Dispose();
                if (VSP_BEPO != null)
                    VSP_BEPO.Dispose();
                if (VSAMAZON_NEU != null)
                    VSAMAZON_NEU.Dispose();
                if (VST_BEPO != null)
                    VST_BEPO.Dispose();
                if (VSAMAZON_ALT != null)
                    VSAMAZON_ALT.Dispose();
            }
            // Success means the quantities match, not that every position was placed. For example,
            // 3 cancelled and 2 + 1 booked gives true, while 3 cancelled and 2 booked gives false.
            return iMengeAlt == iMengeNeu;
        }
    }
}
