/*
 * Removes records that no longer match a parent record, across four groups of files: transfer
 * movements with their picking lists, complaints, dispositions and batch orders. Each public
 * method walks a child file record by record and seeks the record's key in a parent file it has
 * already opened. When a key part is blank or the seek fails, the method deletes the record,
 * clears a reference or resets a status. Steps run in a fixed order with parents cleaned before
 * their children, so records orphaned by one step are removed by a later step in the same call.
 * The wait form, passed by reference, carries the step caption and progress bar through every
 * step. A changed file is flushed and, in exclusive mode, rebuilt through reindexDatei after its
 * handles are closed.
 */
using MiroRo;
using MiroRo.DrareFen;
using MiroRo.Misc;
using System;
using HISForm.Tools;
using System.Collections.Generic;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Removes transfer records whose parent is missing, in a fixed order. Each step opens the
        /// file being cleaned together with its lookup file, and deletes records whose key is blank
        /// or is not found in the lookup. A changed file is flushed, and it is reindexed only when
        /// bExclusive is true. The method always returns 0.
        /// </summary>
        public static int bereinigeReferenzen_WV(ref AI_WaitForm wait, bool bExclusive)
        {
            // iMax is the fixed total shown as Schritt n/8. The eight steps are the WV_KOPF pass,
            // three dependent files from the list, then WV_ANFOR, RUESTPOS, RUESTKOP and the final
            // WV_KOPF reference pass.
            int iMax = 8;
            // iAkt is incremented at the start of each step, before any file is opened. The
            // counter therefore advances even when that step's open fails and the step is skipped.
            int iAkt = 0;

            // A caller-supplied form is reused as it is. Only a form created here is shown, and
            // only that form is closed and disposed at the end.
            bool bMyWait = wait == null;

            if (bMyWait == true)
                wait = new AI_WaitForm();

            // NoEscape is set because a half-finished pass would leave some files cleaned and
            // others not.
            wait.NoEscape = true;
            // This caption has no step counter yet. Each step below overwrites it with the Schritt
            // n/m form.
            wait.Text = String.Format("Warenverschiebungen bereinigen");
            wait.m_LbText.Text = "";
            // Continuous style makes the bar show its Value directly, and the setRange and stepIt
            // calls in each step drive that value.
            wait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            if (bMyWait == true)
                wait.Show();

            iAkt++;
            wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "WV_KOPF";
            // Value goes back to Minimum before the new range is set, so the bar does not keep
            // showing the previous step's position while the next files open.
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            // Refresh repaints the new caption and file label before the long record walk begins.
            wait.Refresh();

            // bDelete is shared by all steps of this method and is reset to false before each
            // later step. It records that a record qualified for removal, not that the removal
            // actually happened.
            bool bDelete = false;
            // These hold the key fields of the current record. Every step reuses them, and each
            // loop pass overwrites them.
            string sIARTNR;
            string sVERSCHI_NR;
            string sKopfKey;
            string sRUEST_ID;

            // The using blocks dispose both handles even when an open fails and the nested ifs
            // skip the step. The explicit close calls inside run only when all opens and the
            // select succeed.
            using (TaldeVik.DBDatei fWV_KOPF = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fWV_POS = new TaldeVik.DBDatei())
            {
                // Only the file being cleaned gets the third argument, and it is true only in
                // shared mode. The lookup files are opened without it.
                if (fWV_KOPF.OpenDatei("WV_KOPF", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fWV_POS.OpenDatei("WV_POS", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fWV_POS.select("WV_POS") == TaldeVik.DBCode.__r4success)
                        {
                            // The bar range is the raw record count, so records flagged deleted
                            // also count towards it.
                            wait.setRange(0, fWV_KOPF.recCount(), 1);
                            // The file being cleaned is selected without a tag name. The lookup
                            // file was selected by its WV_POS tag before any seek.
                            fWV_KOPF.select();
                            fWV_KOPF.top();
                            // top() can land on a record flagged deleted, so the cursor steps past
                            // it once before the loop. After that, HISSkip does the advancing.
                            if (fWV_KOPF.eof() == false && fWV_KOPF.deleted() == true)
                                fWV_KOPF.HISSkip();

                            // Every path through the loop body reaches the HISSkip at the end, so
                            // each record is visited once and the loop ends only through eof.
                            while (!fWV_KOPF.eof())
                            {
                                // stepIt advances the bar by one for each visited record, using
                                // the step size of 1 given to setRange.
                                wait.stepIt();
                                sIARTNR = fWV_KOPF.GetStr("IARTNR");
                                sVERSCHI_NR = fWV_KOPF.GetStr("VERSCHI_NR");

                                // The key is the two untrimmed fields joined together, matching
                                // the WV_POS index. Trimming them would shift the key. A blank
                                // part counts as an orphan without any seek.
                                if (sIARTNR.Trim() == String.Empty || sVERSCHI_NR.Trim() == String.Empty || fWV_POS.HISSeek(sIARTNR + sVERSCHI_NR) != TaldeVik.DBCode.__r4success)
                                {
                                    // Example: a header with IARTNR '1234' and a blank VERSCHI_NR
                                    // is flagged here without touching WV_POS, because the Trim
                                    // test short-circuits before HISSeek is reached.
                                    bDelete = true;
                                    // bDelete is set even when the lock fails, so flush and
                                    // reindex still run. A record that could not be locked stays
                                    // and is caught on a later run.
                                    if (fWV_KOPF.HISLock() == true)
                                    {
                                        // LoeschSatz runs between HISLock and unlock, so the lock
                                        // covers the deletion itself. The cursor stays on the
                                        // record for the HISSkip below.
                                        fWV_KOPF.LoeschSatz();
                                        fWV_KOPF.unlock();
                                    }
                                }

                                // HISSkip runs for kept and flagged records alike, so the walk
                                // continues from the current position after a LoeschSatz.
                                fWV_KOPF.HISSkip();
                            }
                            // The flush runs only if at least one record was flagged, so untouched
                            // files are not written.
                            if (bDelete == true)
                                fWV_KOPF.flush();
                            // The cleaned file is closed only after its flush, so the deletions
                            // are written before the handle is released.
                            fWV_KOPF.close();
                            fWV_POS.close();

                            // Both handles are closed before reindexing, and shared mode never
                            // reindexes.
                            if (bDelete == true && bExclusive == true)
                                reindexDatei("WV_KOPF", false);
                        }
            }

            // WV_KOPF now acts as the parent. The header pass above runs first, so positions of
            // headers removed there are treated as orphans in this same run.
            using (TaldeVik.DBDatei fWV_TRANS = new TaldeVik.DBDatei())
            {
                // One WV_KOPF handle is opened here and reused as the lookup for every file in the
                // list, instead of being reopened for each file. If the open or the select fails,
                // none of the three list steps runs and iAkt does not advance for them. Example:
                // WV_ANFOR would then show Schritt 2/8 instead of 5/8.
                if (fWV_TRANS.OpenDatei("WV_KOPF", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success
                    && fWV_TRANS.select("WV_KOPF") == TaldeVik.DBCode.__r4success)
                {
                    // Each entry is one progress step and is checked against WV_KOPF by IARTNR
                    // plus VERSCHI_NR.
                    List<string> lDateien = new List<string>();
                    lDateien.Add("WV_POS");
                    lDateien.Add("WV_TRANS");
                    lDateien.Add("RUESTANF");


                    // Each file in the list goes through the same sequence as the WV_KOPF pass:
                    // open, walk, flush, close and optional reindex, with fVK as the cleaned file.
                    foreach (string sDatei in lDateien)
                    {
                        // Example: the header pass leaves iAkt at 1, so the three list files show
                        // steps 2, 3 and 4 of 8.
                        iAkt++;
                        wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);

                        wait.m_LbText.Text = sDatei;
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        wait.Refresh();

                        // The flag is reset per file, so each file is flushed and reindexed only
                        // for its own deletions.
                        bDelete = false;
                        // A new fVK handle is created and disposed for each list entry, so each
                        // file is closed before the next one is opened.
                        using (TaldeVik.DBDatei fVK = new TaldeVik.DBDatei())
                        {
                            // If one list file fails to open, only that file's step is skipped.
                            // The loop moves on to the next name with the counter already
                            // advanced.
                            if (fVK.OpenDatei(sDatei, bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                            {
                                // The range is reset for each file from that file's own record
                                // count, so the bar fills once per file.
                                wait.setRange(0, fVK.recCount(), 1);
                                fVK.select();
                                fVK.top();
                                if (fVK.eof() == false && fVK.deleted() == true)
                                    fVK.HISSkip();

                                while (!fVK.eof())
                                {
                                    wait.stepIt();
                                    // Every list file is read through the same two field names, so
                                    // each of them must carry IARTNR and VERSCHI_NR.
                                    sIARTNR = fVK.GetStr("IARTNR");
                                    sVERSCHI_NR = fVK.GetStr("VERSCHI_NR");

                                    // fWV_TRANS stays positioned on WV_KOPF for the whole loop.
                                    // Only existence matters here, not the cursor position.
                                    if (sIARTNR.Trim() == String.Empty || sVERSCHI_NR.Trim() == String.Empty || fWV_TRANS.HISSeek(sIARTNR + sVERSCHI_NR) != TaldeVik.DBCode.__r4success)
                                    {
                                        bDelete = true;
                                        if (fVK.HISLock() == true)
                                        {
                                            fVK.LoeschSatz();
                                            fVK.unlock();
                                        }
                                    }

                                    fVK.HISSkip();
                                }
                                if (bDelete == true)
                                    fVK.flush();
                                // fVK is closed inside the success branch. A file that failed to
                                // open is left to the dispose of the using block.
                                fVK.close();

                                if (bDelete == true && bExclusive == true)
                                    reindexDatei(sDatei, false);
                            }
                        }
                    }
                }
                // close runs even when the open or select above failed.
                fWV_TRANS.close();
            }

            // This counter advance runs whether or not the list steps ran, so WV_ANFOR shows 5/8
            // only when the WV_KOPF lookup opened.
            iAkt++;
            wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "WV_ANFOR";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // bDelete is reset here because the list loop can leave it true from the last list
            // file, which would force a needless flush of WV_ANFOR.
            bDelete = false;
            using (TaldeVik.DBDatei fWV_ANFOR = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fWV_POS = new TaldeVik.DBDatei())
            {
                // sGroesse is read without trimming and appended as the third key part, after
                // IARTNR and VERSCHI_NR.
                string sGroesse;
                // WV_ANFOR is cleaned against WV_POS, which was itself cleaned against WV_KOPF in
                // the list step above. Requests whose positions were removed there drop out in
                // this step.
                if (fWV_ANFOR.OpenDatei("WV_ANFOR", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fWV_POS.OpenDatei("WV_POS", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fWV_POS.select("WV_POS") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fWV_ANFOR.recCount(), 1);
                            fWV_ANFOR.select();
                            fWV_ANFOR.top();
                            if (fWV_ANFOR.eof() == false && fWV_ANFOR.deleted() == true)
                                fWV_ANFOR.HISSkip();

                            while (!fWV_ANFOR.eof())
                            {
                                wait.stepIt();
                                sIARTNR = fWV_ANFOR.GetStr("IARTNR");
                                sVERSCHI_NR = fWV_ANFOR.GetStr("VERSCHI_NR");
                                // Only IARTNR and VERSCHI_NR are tested for blanks. A blank
                                // GROESSE still goes into the seek as its raw field value.
                                sGroesse = fWV_ANFOR.GetStr("GROESSE");

                                // GROESSE is part of the key here, so a request is kept only if a
                                // position with the same size exists.
                                if (sIARTNR.Trim() == String.Empty || sVERSCHI_NR.Trim() == String.Empty || fWV_POS.HISSeek(sIARTNR + sVERSCHI_NR + sGroesse) != TaldeVik.DBCode.__r4success)
                                {
                                    bDelete = true;
                                    if (fWV_ANFOR.HISLock() == true)
                                    {
                                        fWV_ANFOR.LoeschSatz();
                                        fWV_ANFOR.unlock();
                                    }
                                }
                                fWV_ANFOR.HISSkip();
                            }
                            if (bDelete == true)
                                fWV_ANFOR.flush();
                            fWV_ANFOR.close();
                            fWV_POS.close();

                            if (bDelete == true && bExclusive == true)
                                reindexDatei("WV_ANFOR", false);
                        }
            }

            // Counter advance for the picking positions step, which shows 6/8 when every earlier
            // step ran.
            iAkt++;
            wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "RUESTPOS";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // The reset makes sure RUESTPOS is flushed and reindexed only for records flagged in
            // this step.
            bDelete = false;
            // A picking position is removed if its picking header or its transfer header is
            // missing. Either missing parent is enough.
            using (TaldeVik.DBDatei fRUESTPOS = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fRUESTKOP = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fWV_KOPF = new TaldeVik.DBDatei())
                if (fRUESTPOS.OpenDatei("RUESTPOS", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fRUESTKOP.OpenDatei("RUESTKOP", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fRUESTKOP.select("RUESTKOP") == TaldeVik.DBCode.__r4success)
                            if (fWV_KOPF.OpenDatei("WV_KOPF", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                                if (fWV_KOPF.select("WV_KOPF") == TaldeVik.DBCode.__r4success)
                                {
                                    // All three handles must open, and both lookups must select,
                                    // before the walk starts. A failure in any of them skips the
                                    // whole step and leaves closing to the using blocks.
                                    wait.setRange(0, fRUESTPOS.recCount(), 1);
                                    fRUESTPOS.select();
                                    fRUESTPOS.top();
                                    if (fRUESTPOS.eof() == false && fRUESTPOS.deleted() == true)
                                        fRUESTPOS.HISSkip();

                                    while (!fRUESTPOS.eof())
                                    {
                                        wait.stepIt();
                                        // The position's ID field holds its picking header key,
                                        // which is looked up in RUESTKOP as it is read, without
                                        // trimming.
                                        sRUEST_ID = fRUESTPOS.GetStr("ID");
                                        sIARTNR = fRUESTPOS.GetStr("IARTNR");
                                        sVERSCHI_NR = fRUESTPOS.GetStr("VERSCHI_NR");

                                        // All three key parts must be non-blank before either seek
                                        // runs. The || short-circuit skips the seeks for blank
                                        // keys.
                                        if (sRUEST_ID.Trim() == String.Empty || sIARTNR.Trim() == String.Empty || sVERSCHI_NR.Trim() == String.Empty || 
                                            fRUESTKOP.HISSeek(sRUEST_ID) != TaldeVik.DBCode.__r4success || fWV_KOPF.HISSeek(sIARTNR + sVERSCHI_NR) != TaldeVik.DBCode.__r4success)
                                        {
                                            // Example: a position with ID 'R1' whose picking
                                            // header exists, but whose IARTNR plus VERSCHI_NR has
                                            // no WV_KOPF record, passes the first seek, fails the
                                            // second and is flagged here.
                                            bDelete = true;
                                            if (fRUESTPOS.HISLock() == true)
                                            {
                                                fRUESTPOS.LoeschSatz();
                                                fRUESTPOS.unlock();
                                            }
                                        }
                                        fRUESTPOS.HISSkip();
                                    }
                                    if (bDelete == true)
                                        fRUESTPOS.flush();
                                    // All three handles are closed before RUESTPOS is reindexed,
                                    // so none of them holds the file while it is rebuilt.
                                    fRUESTPOS.close();
                                    fRUESTKOP.close();
                                    fWV_KOPF.close();

                                    if (bDelete == true && bExclusive == true)
                                        reindexDatei("RUESTPOS", false);
                                }

            // Counter advance for the picking headers step, which shows 7/8 when every earlier
            // step ran.
            iAkt++;
            wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "RUESTKOP";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            bDelete = false;
            // This step comes after the position cleanup. Headers whose last positions were just
            // deleted are therefore removed in the same run.
            using (TaldeVik.DBDatei fRUESTKOP = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fRUESTPOS = new TaldeVik.DBDatei())
                if (fRUESTKOP.OpenDatei("RUESTKOP", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fRUESTPOS.OpenDatei("RUESTPOS", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fRUESTPOS.select("RUESTPOS") == TaldeVik.DBCode.__r4success)
                        {
                            // RUESTKOP was a lookup in the previous step and is the cleaned file
                            // here, while RUESTPOS becomes the lookup. The roles swap, so
                            // positions and headers are checked against each other in turn.
                            fRUESTKOP.select();
                            fRUESTKOP.top();
                            if (fRUESTKOP.eof() == false && fRUESTKOP.deleted() == true)
                                fRUESTKOP.HISSkip();

                            while (!fRUESTKOP.eof())
                            {
                                wait.stepIt();
                                // The header reads its key from the ID field, the same field name
                                // the positions use for their header reference in the previous
                                // step.
                                sRUEST_ID = fRUESTKOP.GetStr("ID");

                                // A header with no position at all under its ID is deleted.
                                if (sRUEST_ID.Trim() == String.Empty || fRUESTPOS.HISSeek(sRUEST_ID) != TaldeVik.DBCode.__r4success)
                                {
                                    bDelete = true;
                                    if (fRUESTKOP.HISLock() == true)
                                    {
                                        fRUESTKOP.LoeschSatz();
                                        fRUESTKOP.unlock();
                                    }
                                }
                                fRUESTKOP.HISSkip();
                            }
                            if (bDelete == true)
                                fRUESTKOP.flush();
                            fRUESTKOP.close();
                            fRUESTPOS.close();

                            if (bDelete == true && bExclusive == true)
                                reindexDatei("RUESTKOP", false);
                        }

            // The counter reaches 8 of 8 here when every earlier step ran.
            iAkt++;
            wait.Text = String.Format("Warenverschiebungen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "WV_KOPF";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // Transfer headers are kept here. Only a dangling picking reference is cleared.
            bDelete = false;
            // WV_KOPF is opened again, this time as the cleaned file, after the picking headers
            // step. References to headers removed there are caught in this pass.
            using (TaldeVik.DBDatei fWV_KOPF = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fRUESTKOP = new TaldeVik.DBDatei())
                if (fWV_KOPF.OpenDatei("WV_KOPF", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fRUESTKOP.OpenDatei("RUESTKOP", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fRUESTKOP.select("RUESTKOP") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fWV_KOPF.recCount(), 1);
                            fWV_KOPF.select();
                            fWV_KOPF.top();
                            if (fWV_KOPF.eof() == false && fWV_KOPF.deleted() == true)
                                fWV_KOPF.HISSkip();

                            while (!fWV_KOPF.eof())
                            {
                                wait.stepIt();
                                // RUEST_ID is the header's reference to a picking list. It is read
                                // untrimmed and used directly as the RUESTKOP key.
                                sRUEST_ID = fWV_KOPF.GetStr("RUEST_ID");

                                // A blank RUEST_ID means no picking list and is left alone. Only a
                                // non-blank ID with no RUESTKOP record is blanked.
                                if (sRUEST_ID.Trim() != String.Empty && fRUESTKOP.HISSeek(sRUEST_ID) != TaldeVik.DBCode.__r4success)
                                {
                                    // Here bDelete marks a changed field rather than a deletion,
                                    // but it drives the same flush and reindex logic.
                                    bDelete = true;
                                    if (fWV_KOPF.HISLock() == true)
                                    {
                                        // Put writes an empty string into RUEST_ID while the
                                        // record is locked. The record itself stays and is not
                                        // flagged deleted.
                                        fWV_KOPF.Put("RUEST_ID", "");
                                        fWV_KOPF.unlock();
                                    }
                                }
                                fWV_KOPF.HISSkip();
                            }
                            if (bDelete == true)
                                fWV_KOPF.flush();
                            fWV_KOPF.close();
                            fRUESTKOP.close();

                            // WV_KOPF can be reindexed twice in one call, after the first step and
                            // after this one. Each reindex happens only when its own pass changed
                            // something in exclusive mode.
                            if (bDelete == true && bExclusive == true)
                                reindexDatei("WV_KOPF", false);
                        }

            if (bMyWait == true)
            {
                wait.Close();
                wait.Dispose();
            }

            return 0;
        }

        /// <summary>
        /// Removes complaint records. It first deletes RV_REKLA entries without RV_FIL, then
        /// deletes RV_FIL and RV_PREIS entries without RV_REKLA.
        /// </summary>
        public static int bereinigeReferenzen_Rekla(ref AI_WaitForm wait, bool bExclusive)
        {
            // Three steps: the RV_REKLA pass, then RV_FIL and RV_PREIS from the list below.
            int iMax = 3;
            int iAkt = 0;

            // The wait form is created and shown here only when the caller passed null. A caller's
            // form is used as it is.
            bool bMyWait = wait == null;

            if (bMyWait == true)
                wait = new AI_WaitForm();

            wait.NoEscape = true;
            wait.Text = String.Format("Reklamationen bereinigen");
            wait.m_LbText.Text = "";
            wait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            if (bMyWait == true)
                wait.Show();

            iAkt++;
            wait.Text = String.Format("Reklamationen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "RV_REKLA";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // bDelete is reused across the three steps and reset before each list file, so each
            // flush reflects only that file's hits.
            bool bDelete = false;
            // sREKLAM_NR is the single key shared by all three complaint files.
            string sREKLAM_NR;

            // RV_REKLA is the cleaned file and RV_FIL the lookup here. The roles reverse in the
            // list step that follows, where RV_REKLA becomes the lookup.
            using (TaldeVik.DBDatei fRV_REKLA = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fRV_FIL = new TaldeVik.DBDatei())
            {
                // The nested ifs require the RV_REKLA open, the RV_FIL open and the RV_FIL select
                // to succeed in that order. Otherwise step 1 is skipped and nothing is written.
                if (fRV_REKLA.OpenDatei("RV_REKLA", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fRV_FIL.OpenDatei("RV_FIL", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fRV_FIL.select("RV_FIL") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fRV_REKLA.recCount(), 1);
                            fRV_REKLA.select();
                            fRV_REKLA.top();
                            if (fRV_REKLA.eof() == false && fRV_REKLA.deleted() == true)
                                fRV_REKLA.HISSkip();

                            while (!fRV_REKLA.eof())
                            {
                                wait.stepIt();
                                // The complaint number is used untrimmed as the whole RV_FIL seek
                                // key.
                                sREKLAM_NR = fRV_REKLA.GetStr("REKLAM_NR");

                                // A blank complaint number counts as an orphan without a seek.
                                if (sREKLAM_NR.Trim() == String.Empty || fRV_FIL.HISSeek(sREKLAM_NR) != TaldeVik.DBCode.__r4success)
                                {
                                    // Example: with complaint numbers 'A' and 'B' and only 'A'
                                    // present in RV_FIL, the record for 'A' stays and the record
                                    // for 'B' is flagged here.
                                    bDelete = true;
                                    if (fRV_REKLA.HISLock() == true)
                                    {
                                        fRV_REKLA.LoeschSatz();
                                        fRV_REKLA.unlock();
                                    }
                                }

                                fRV_REKLA.HISSkip();
                            }
                            if (bDelete == true)
                                fRV_REKLA.flush();
                            // RV_REKLA is closed after its flush and RV_FIL after that, both
                            // before the optional reindex.
                            fRV_REKLA.close();
                            fRV_FIL.close();

                            if (bDelete == true && bExclusive == true)
                                reindexDatei("RV_REKLA", false);
                        }
            }

            // The parent pass above runs first. Branch and price records of complaints removed
            // there drop out here as well.
            using (TaldeVik.DBDatei fRV_TMP = new TaldeVik.DBDatei())
            {
                // fRV_TMP holds RV_REKLA open as the lookup for both list files. If it cannot be
                // opened or selected, steps 2 and 3 are skipped and the counter stays at 1.
                if (fRV_TMP.OpenDatei("RV_REKLA", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success
                    && fRV_TMP.select("RV_REKLA") == TaldeVik.DBCode.__r4success)
                {
                    // RV_FIL comes before RV_PREIS. Both are checked against RV_REKLA by REKLAM_NR
                    // alone.
                    List<string> lDateien = new List<string>();
                    lDateien.Add("RV_FIL");
                    lDateien.Add("RV_PREIS");

                    // Each list file follows the same open, walk, flush, close and reindex
                    // sequence as step 1, with fVK as the cleaned file.
                    foreach (string sDatei in lDateien)
                    {
                        iAkt++;
                        wait.Text = String.Format("Reklamationen bereinigen: Schritt {0}/{1}", iAkt, iMax);

                        wait.m_LbText.Text = sDatei;
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        wait.Refresh();

                        // The reset per file keeps RV_PREIS from being flushed because of
                        // deletions made in RV_FIL.
                        bDelete = false;
                        using (TaldeVik.DBDatei fVK = new TaldeVik.DBDatei())
                        {
                            // A list file that fails to open is skipped, and the step counter has
                            // already advanced for it.
                            if (fVK.OpenDatei(sDatei, bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                            {
                                wait.setRange(0, fVK.recCount(), 1);
                                fVK.select();
                                fVK.top();
                                if (fVK.eof() == false && fVK.deleted() == true)
                                    fVK.HISSkip();

                                while (!fVK.eof())
                                {
                                    wait.stepIt();
                                    // Both list files are read through the REKLAM_NR field name,
                                    // so both must carry it.
                                    sREKLAM_NR = fVK.GetStr("REKLAM_NR");

                                    if (sREKLAM_NR.Trim() == String.Empty || fRV_TMP.HISSeek(sREKLAM_NR) != TaldeVik.DBCode.__r4success)
                                    {
                                        bDelete = true;
                                        if (fVK.HISLock() == true)
                                        {
                                            fVK.LoeschSatz();
                                            fVK.unlock();
                                        }
                                    }

                                    fVK.HISSkip();
                                }
                                if (bDelete == true)
                                    fVK.flush();
                                fVK.close();

                                if (bDelete == true && bExclusive == true)
                                    reindexDatei(sDatei, false);
                            }
                        }
                    }
                }
                fRV_TMP.close();
            }
            return 0;
        }

        /// <summary>
        /// Cleans disposition files. Records of the tolerance branch from SumZeiFIL are skipped in
        /// every pass, because they are handled only when branches are deleted.
        /// </summary>
        public static int bereinigeReferenzen_Dispo(ref AI_WaitForm wait, bool bExclusive)
        {
            // The comparison with this value is an exact string compare on the untrimmed FILIALE
            // field.
            String sToleranz = AI_Einstellungen.SumZeiFIL();
            // bDelete is decided fresh for each record outside the tolerance branch. bDataChanged
            // tracks whether the current file needs a flush.
            bool bDelete;
            // Eight steps: ARTBEST, six dependent files from the list, then the VSP_BEST status
            // step.
            int iMax = 8;
            int iAkt = 0;

            bool bMyWait = wait == null;

            if (bMyWait == true)
                wait = new AI_WaitForm();

            wait.NoEscape = true;
            wait.Text = String.Format("Dispositionen bereinigen");
            wait.m_LbText.Text = "";
            wait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            if (bMyWait == true)
                wait.Show();

            iAkt++;
            wait.Text = String.Format("Dispositionen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "ARTBEST";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // bDataChanged plays the role that bDelete has in the other methods. It is set once
            // any record is flagged and drives flush and reindex.
            bool bDataChanged = false;
            // The branch number and the date fields are read untrimmed and joined into the seek
            // keys below.
            string sFilNr;
            string sIARTNR;
            string sJahr;
            string sMonat;
            string sDekade;
            string sVorm;

            // ARTBEST is cleaned first with FIL_VORM as the lookup. Later FIL_VORM is itself
            // cleaned against ARTBEST, so the two files are checked against each other in turn.
            using (TaldeVik.DBDatei fAB = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fFV = new TaldeVik.DBDatei())
                if (fAB.OpenDatei("ARTBEST", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fFV.OpenDatei("FIL_VORM", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fFV.select("FIL_VORM") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fAB.recCount(), 1);
                            fAB.select();
                            fAB.top();
                            if (fAB.eof() == false && fAB.deleted() == true)
                                fAB.HISSkip();

                            while (!fAB.eof())
                            {
                                wait.stepIt();
                                //die Toleranzfilialen werden nur beim Löschen von Filialen berücksichtigt
                                sFilNr = fAB.GetStr("FILIALE");
                                // A record of the tolerance branch skips every check, including
                                // the blank-field test, and goes straight to HISSkip.
                                if (sFilNr != sToleranz)
                                {
                                    // Example of the outcome: when all four key fields are set and
                                    // VORMERK is blank, bDelete stays false and the record is kept
                                    // without any FIL_VORM lookup. Only reservation records are
                                    // checked against FIL_VORM.
                                    bDelete = false;

                                    sIARTNR = fAB.GetStr("IARTNR");
                                    sJahr = fAB.GetStr("JAHR");
                                    sMonat = fAB.GetStr("MONAT");
                                    sDekade = fAB.GetStr("DEKADE");
                                    // VORMERK is read only to test whether it is blank. It is not
                                    // part of any seek key.
                                    sVorm = fAB.GetStr("VORMERK");

                                    // A record missing any date or article part is deleted
                                    // outright.
                                    bDelete = (sIARTNR.Trim() == String.Empty || sJahr.Trim() == String.Empty || sMonat.Trim() == String.Empty || sDekade.Trim() == String.Empty);

                                    //Satz ohne Datum löschen
                                    if (bDelete == false && (sVorm.Trim() != String.Empty))
                                    {
                                        // From here on, a reservation record is doomed unless
                                        // FIL_VORM proves it. The flag is cleared only when a
                                        // matching branch is found below.
                                        bDelete = true;
                                            
                                        //Vormerkungen -> auf jeden Fall suchen, aber bei mehreren Sätzen und angepasster Tolleranz nur löschen wenn alle Sätze gepasst haben
                                        if (fFV.HISSeek(sIARTNR + sFilNr + sJahr + sMonat + MiroRo.Misc.AI_GlobalFnkt.MakeTagToDekade(sDekade)) == TaldeVik.DBCode.__r4success)
                                        {
                                            // A seek hit alone does not save the record. bDelete
                                            // is cleared here only to be recomputed from the scan
                                            // result right after the loop.
                                            bDelete = false;
                                           
                                            // bFilGefunden stops the scan at the first FIL_VORM
                                            // row that names a real branch other than the
                                            // tolerance branch. The scan matches the ARTBEST
                                            // branch against the VOR_Fil field, while the FILIALE
                                            // field of each FIL_VORM row is the branch being
                                            // tested.
                                            bool bFilGefunden = false;
                                            // The seek key converts the decade with
                                            // MakeTagToDekade. The scan then compares the raw
                                            // DEKADE field, and it walks every FIL_VORM row with
                                            // the same article, branch and period.
                                            while (bFilGefunden == false && fFV.eof() == false && fFV.GetStr("IARTNR") == sIARTNR && fFV.GetStr("VOR_Fil") == sFilNr && fFV.GetStr("JAHR") == sJahr && fFV.GetStr("MONAT") == sMonat && fFV.GetStr("DEKADE") == sDekade)
                                            {
                                                // Rows with a blank branch or the tolerance branch
                                                // do not count as a match. If only such rows exist,
                                                // the record is deleted.
                                                bFilGefunden = (fFV.GetTrim("FILIALE") != String.Empty && fFV.GetStr("FILIALE") != sToleranz);
                                                // Example: three matching rows have FILIALE blank,
                                                // then the tolerance branch, then a real branch. The
                                                // first two fail the test and are skipped, and the
                                                // third sets bFilGefunden and ends the loop with the
                                                // cursor on it.
                                                if (bFilGefunden == false)
                                                    fFV.HISSkip();
                                            }
                                            
                                            //Wenn nur Toleranzfilialen gefunden wurden -> löschen
                                            bDelete = !bFilGefunden;
                                        }
                                    }
    
                                    //Satz löschen
                                    if (bDelete == true)
                                    {
                                        // bDataChanged is set even if the lock fails, so flush and
                                        // reindex still happen.
                                        bDataChanged = true;
                                        if (fAB.HISLock() == true)
                                        {
                                            fAB.LoeschSatz();
                                            fAB.unlock();
                                        }
                                    }
                                }

                                // HISSkip runs for every record, including the tolerance branch
                                // records that skipped all checks above.
                                fAB.HISSkip();
                            }
                            if (bDataChanged == true)
                                fAB.flush();
                            fAB.close();
                            fFV.close();

                            if (bDataChanged == true && bExclusive == true)
                                reindexDatei("ARTBEST", false);
                        }

            // ARTBEST now acts as the parent for six dependent files. The ARTBEST pass above runs
            // first, so dependents of records removed there become orphans here.
            using (TaldeVik.DBDatei fAB = new TaldeVik.DBDatei())
            {
                // A single ARTBEST handle serves all six list files. If it fails to open or
                // select, all six steps are skipped and iAkt stays at 1.
                if (fAB.OpenDatei("ARTBEST", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success
                    && fAB.select("ARTBEST") == TaldeVik.DBCode.__r4success)
                {
                    // The six dependent files are processed in this order, with FIL_VORM second.
                    // FIL_VORM was the lookup in the ARTBEST step and is now cleaned itself.
                    List<string> lDateien = new List<string>();
                    lDateien.Add("DISPPREI");
                    lDateien.Add("FIL_VORM");
                    lDateien.Add("BESTFEST");
                    lDateien.Add("BESTELL");
                    lDateien.Add("TERMAEND");
                    lDateien.Add("BESTRESR");

                    foreach (string sDatei in lDateien)
                    {
                        iAkt++;
                        wait.Text = String.Format("Dispositionen bereinigen: Schritt {0}/{1}", iAkt, iMax);

                        wait.m_LbText.Text = sDatei;
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        wait.Refresh();

                        // The reset per dependent file makes each flush and reindex reflect only
                        // that file's own hits.
                        bDataChanged = false;
                        using (TaldeVik.DBDatei fVK = new TaldeVik.DBDatei())
                        {
                            if (fVK.OpenDatei(sDatei, bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                            {
                                wait.setRange(0, fVK.recCount(), 1);
                                fVK.select();
                                fVK.top();
                                if (fVK.eof() == false && fVK.deleted() == true)
                                    fVK.HISSkip();

                                while (!fVK.eof())
                                {
                                    wait.stepIt();
                                    //die Toleranzfilialen werden nur beim Löschen von Filialen berücksichtigt
                                    sFilNr = fVK.GetStr("FILIALE");
                                    // Tolerance branch rows are left untouched in every dependent
                                    // file as well, exactly as in the ARTBEST step.
                                    if (sFilNr != sToleranz)
                                    {
                                        bDelete = false;

                                        sIARTNR = fVK.GetStr("IARTNR");
                                        sJahr = fVK.GetStr("JAHR");
                                        sMonat = fVK.GetStr("MONAT");
                                        sDekade = fVK.GetStr("DEKADE");

                                        // The same four fields must be non-blank in every
                                        // dependent file. A blank one flags the record without any
                                        // seek.
                                        bDelete = (sIARTNR.Trim() == String.Empty || sJahr.Trim() == String.Empty || sMonat.Trim() == String.Empty || sDekade.Trim() == String.Empty);
                                        // The key uses the same layout as the FIL_VORM seek above:
                                        // article, branch, year, month, then the converted decade.
                                        if (bDelete == false)
                                            bDelete = (fAB.HISSeek(sIARTNR + sFilNr + sJahr + sMonat + MiroRo.Misc.AI_GlobalFnkt.MakeTagToDekade(sDekade)) != TaldeVik.DBCode.__r4success);

                                        //Vormerkungen
                                        if (bDelete == false && sDatei == "FIL_VORM")
                                            bDelete = (fAB.GetTrim("VORMERK") == String.Empty);

                                        // Example: a FIL_VORM row whose ARTBEST record exists but
                                        // has a blank VORMERK arrives here with bDelete true. A
                                        // DISPPREI row in the same case is kept, because the
                                        // VORMERK test applies only when sDatei is FIL_VORM.
                                        // VORMERK is read from the ARTBEST record the seek has
                                        // just landed on.
                                        if (bDelete == true)
                                        {
                                            bDataChanged = true;
                                            if (fVK.HISLock() == true)
                                            {
                                                fVK.LoeschSatz();
                                                fVK.unlock();
                                            }
                                        }
                                    }

                                    fVK.HISSkip();
                                }
                                if (bDataChanged == true)
                                    fVK.flush();
                                fVK.close();

                                if (bDataChanged == true && bExclusive == true)
                                    reindexDatei(sDatei, false);
                            }
                        }
                    }
                }
                fAB.close();
            }

            // Counter advance for the final VSP_BEST step. It shows 8 of 8 only when the ARTBEST
            // lookup above opened and all six list steps ran.
            iAkt++;
            wait.Text = String.Format("Dispositionen bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "ARTBEST";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // The reset makes sure VSP_BEST is flushed only for its own status changes.
            bDataChanged = false;
            // Order positions are checked against BESTRESR through its BESTKUND tag, keyed by
            // BESTNR plus POS.
            using (TaldeVik.DBDatei fVSP = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fVSP_BESTPOS = new TaldeVik.DBDatei())
                if (fVSP.OpenDatei("VSP_BEST", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fVSP_BESTPOS.OpenDatei("BESTRESR", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fVSP_BESTPOS.select("BESTKUND") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fVSP.recCount(), 1);
                            fVSP.select();
                            fVSP.top();
                            if (fVSP.eof() == false && fVSP.deleted() == true)
                                fVSP.HISSkip();

                            while (!fVSP.eof())
                            {
                                wait.stepIt();
                                // BESTNR and POS are read untrimmed and joined as the key for the
                                // BESTKUND tag of BESTRESR.
                                string sBESTNR = fVSP.GetStr("BESTNR");
                                string sPOS = fVSP.GetStr("POS");
                                // STATUS is read as an integer and compared with status constants
                                // of AI_VersandBestellung.
                                int iBESTPOS_STATUS = fVSP.GetInt("STATUS");

                                //Abgleich ob der Hostssystatus stimmen kann
                                if ( iBESTPOS_STATUS == AI_VersandBestellung.STATUS_BESTPOS_WARENEINGANG_ERWARTET ||
                                    iBESTPOS_STATUS == AI_VersandBestellung.STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET)
                                {
                                    //existiert diese BESTNR/POS nicht in BESTRESR wird der Status gesetzt
                                    if (fVSP_BESTPOS.HISSeek(sBESTNR + sPOS) != TaldeVik.DBCode.__r4success)
                                    {
                                        // Only positions in one of the two expected states with no
                                        // BESTRESR entry reach this point. A position already in
                                        // the goods-receipt-expected state is rewritten with the
                                        // same value and still counts as a change.
                                        bDataChanged = true;
                                        // If the lock fails, neither the position status nor the
                                        // order's total status changes, although bDataChanged is
                                        // already true.
                                        if (fVSP.HISLock() == true)
                                        {
                                            // Example: an order with two unmatched positions calls
                                            // aktualisiere_BEST_STATUS twice with the same BESTNR,
                                            // once after each position is rewritten and unlocked.
                                            fVSP.Put("STATUS", AI_VersandBestellung.STATUS_BESTPOS_WARENEINGANG_ERWARTET);
                                            fVSP.unlock();
                                            
                                            //Gesamtstatus aktualisieren
                                            AI_VersandBestellung.aktualisiere_BEST_STATUS(sBESTNR);
                                        }
                                    }
                                }
                                fVSP.HISSkip();
                            }
                            if (bDataChanged == true)
                                fVSP.flush();
                            fVSP.close();
                            fVSP_BESTPOS.close();

                            if (bDataChanged == true && bExclusive == true)
                                reindexDatei("VSP_BEST", false);
                        }

            return 0;
        }

        /// <summary>
        /// Deletes SAUF_COM records whose number is blank or not found in SAUFTRAG. It is a single
        /// step.
        /// </summary>
        public static int bereinigeReferenzen_Stapel(ref AI_WaitForm wait, bool bExclusive)
        {
            // A single step, so the caption reads Schritt 1/1.
            int iMax = 1;
            int iAkt = 0;

            bool bMyWait = wait == null;

            if (bMyWait == true)
                wait = new AI_WaitForm();

            wait.NoEscape = true;
            wait.Text = String.Format("Stapelaufträge bereinigen");
            wait.m_LbText.Text = "";
            wait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            if (bMyWait == true)
                wait.Show();

            iAkt++;
            wait.Text = String.Format("Stapelaufträge bereinigen: Schritt {0}/{1}", iAkt, iMax);
            wait.m_LbText.Text = "SAUF_COM";
            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
            wait.Refresh();

            // bDelete marks that at least one SAUF_COM record was flagged, and it drives flush and
            // reindex.
            bool bDelete = false;
            string sSAUF_NR;

            // SAUF_COM is the cleaned file and SAUFTRAG the lookup, selected by its SAUFTRAG tag
            // before any seek.
            using (TaldeVik.DBDatei fSAUF_COM = new TaldeVik.DBDatei())
            using (TaldeVik.DBDatei fSAUF = new TaldeVik.DBDatei())
            {
                // If either open or the select fails, the step is skipped with the counter already
                // at 1 and nothing is written.
                if (fSAUF_COM.OpenDatei("SAUF_COM", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, bExclusive == false) == TaldeVik.DBCode.__r4success)
                    if (fSAUF.OpenDatei("SAUFTRAG", bExclusive == true ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED) == TaldeVik.DBCode.__r4success)
                        if (fSAUF.select("SAUFTRAG") == TaldeVik.DBCode.__r4success)
                        {
                            wait.setRange(0, fSAUF_COM.recCount(), 1);
                            fSAUF_COM.select();
                            fSAUF_COM.top();
                            if (fSAUF_COM.eof() == false && fSAUF_COM.deleted() == true)
                                fSAUF_COM.HISSkip();

                            while (!fSAUF_COM.eof())
                            {
                                wait.stepIt();
                                sSAUF_NR = fSAUF_COM.GetStr("NR");

                                // The lookup uses the untrimmed NR field as the SAUFTRAG key.
                                if (sSAUF_NR.Trim() == String.Empty || fSAUF.HISSeek(sSAUF_NR) != TaldeVik.DBCode.__r4success)
                                {
                                    // Example: with NR values '100' and blank, and only '100'
                                    // present in SAUFTRAG, the first record stays and the second
                                    // is flagged by the blank test without a seek.
                                    bDelete = true;
                                    if (fSAUF_COM.HISLock() == true)
                                    {
                                        fSAUF_COM.LoeschSatz();
                                        fSAUF_COM.unlock();
                                    }
                                }

                                fSAUF_COM.HISSkip();
                            }
                            if (bDelete == true)
                                fSAUF_COM.flush();
                            fSAUF_COM.close();
                            fSAUF.close();

                            if (bDelete == true && bExclusive == true)
                                reindexDatei("SAUF_COM", false);
                        }
            }
            return 0;
        }
    }
}
