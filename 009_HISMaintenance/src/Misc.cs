/*
 * Maintenance helpers for DBF tables opened through TaldeVik.DBDatei. One method maps each
 * FILIALEN NUMMER to a MANDANT NUMMER by following the record through FIRMEN. cloneDatei rebuilds
 * a table in three steps: it creates an empty work file AUSW001 with the table's structure, copies
 * the records into it field by field using TaldeVik_getFieldInfoArray and
 * TaldeVik_insertRecord_copyByField, then copies the work file over the original and reindexes it.
 * Each method closes and disposes the tables it opens before returning.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace HISMaintenance
{
    public static class Misc
    {
        /// <summary>
        /// Returns an empty list when any of the three tables is not valid. Otherwise a FILIALEN
        /// record is kept only if four things hold: its NUMMER is non-blank and not yet a key, and
        /// its FIRMA is non-blank and found in FIRMEN. That FIRMEN record's MANDANT must also be
        /// non-blank and found in MANDANT. For a repeated NUMMER the first record wins. Blankness
        /// is tested on trimmed values, but keys and values are stored untrimmed.
        /// </summary>
        public static SortedList<string, string> ladeListeFilialeMandant()
        {
            SortedList<string, string> ret = new SortedList<string, string>();

            TaldeVik.DBDatei dbFiliale = new TaldeVik.DBDatei("FILIALEN");
            if (dbFiliale.isValid()) dbFiliale.select("FILIALEN");
            TaldeVik.DBDatei dbFirmen = new TaldeVik.DBDatei("FIRMEN");
            if (dbFirmen.isValid()) dbFirmen.select("FIRMEN");
            TaldeVik.DBDatei dbMandant = new TaldeVik.DBDatei("MANDANT");
            if (dbMandant.isValid()) dbMandant.select("MANDANT");
            if (dbFiliale.isValid() && dbFirmen.isValid() && dbMandant.isValid())
            {
                dbFiliale.top();
                // A deleted top record is passed over before the loop starts.
                if (dbFiliale.deleted()) dbFiliale.HISSkip();
                while (!dbFiliale.eof())
                {
                    // The && chain short-circuits, so each seek runs only after the previous check
                    // passed. The successful seeks position dbFirmen and dbMandant, which is why
                    // the GetStr reads on the Add line take the matching records.
                    if (dbFiliale.GetTrim("NUMMER") != string.Empty && !ret.ContainsKey(dbFiliale.GetStr("NUMMER")) &&
                        dbFiliale.GetTrim("FIRMA") != string.Empty && dbFirmen.HISSeek(dbFiliale.GetStr("FIRMA")) == TaldeVik.DBCode.__r4success &&
                        dbFirmen.GetTrim("MANDANT") != string.Empty && dbMandant.HISSeek(dbFirmen.GetStr("MANDANT")) == TaldeVik.DBCode.__r4success)
                    {
                        ret.Add(dbFiliale.GetStr("NUMMER"), dbMandant.GetStr("NUMMER"));
                    }

                    dbFiliale.HISSkip();
                }
            }

            // Each table is closed only if it opened, but it is disposed either way.
            if (dbFiliale != null)
            {
                if (dbFiliale.isValid()) dbFiliale.close();
                dbFiliale.Dispose();
            }
            if (dbFirmen != null)
            {
                if (dbFirmen.isValid()) dbFirmen.close();
                dbFirmen.Dispose();
            }
            if (dbMandant != null)
            {
                if (dbMandant.isValid()) dbMandant.close();
                dbMandant.Dispose();
            }

            return ret;
        }
        /// <summary>
        /// Overload for callers with a wait form; it forwards with no ProgressBar.
        /// </summary>
        public static void cloneDatei(string strDatei, string strTempPfad, bool bCopyDeleted, ref HISForm.Tools.AI_WaitForm wait)
        {
            ProgressBar progress = null;
            cloneDatei(strDatei, strTempPfad, bCopyDeleted, ref wait, ref progress);
        }
        /// <summary>
        /// Overload for callers with their own ProgressBar; it forwards with no wait form.
        /// </summary>
        public static void cloneDatei(string strDatei, string strTempPfad, bool bCopyDeleted, ref ProgressBar oProgressBar)
        {
            HISForm.Tools.AI_WaitForm waitForm = null;
            cloneDatei(strDatei, strTempPfad, bCopyDeleted, ref waitForm, ref oProgressBar);
        }
        /// <summary>
        /// strDatei may carry a .DBF suffix in any case; for example "kunden.dbf" becomes "kunden".
        /// When a wait form is given, the ProgressBar is ignored. The original table is replaced
        /// only when both the work file and the original opened; otherwise the method returns and
        /// leaves the original untouched.
        /// </summary>
        private static void cloneDatei(string strDatei, string strTempPfad, bool bCopyDeleted, ref HISForm.Tools.AI_WaitForm wait, ref ProgressBar oProgressBar)
        {
            if (strDatei.ToUpper().EndsWith(".DBF")) strDatei = strDatei.Substring(0, strDatei.Length - 4);
            bool waitFormNotNull = wait != null; // Eigener Fortschrittsdialog
            bool progressBarNotNull = !waitFormNotNull && oProgressBar != null; // Übergebene Progressbar
            if (strTempPfad == string.Empty) strTempPfad = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
            else // Wir nutzen einen temporären Path
            {
                // A given temp path must end with a separator, because the file name is appended
                // directly. Old work files are deleted only in this branch, not in the default
                // temp directory.
                if (System.IO.File.Exists(strTempPfad + @"AUSW001.DBF")) System.IO.File.Delete(strTempPfad + @"AUSW001.DBF");
                if (System.IO.File.Exists(strTempPfad + @"AUSW001.DBT")) System.IO.File.Delete(strTempPfad + @"AUSW001.DBT");
            }

            // Neu erzeugen (Dummy mit exclusive).. und eine normal öffnen...
            using (TaldeVik.DBDatei dummyF = new TaldeVik.DBDatei())
                if (dummyF.HISCreate(strTempPfad + @"AUSW001.DBF", TaldeVik.DBCode.GetDBF() + strDatei, false) == TaldeVik.DBCode.__r4success)
                {
                    if (dummyF.isValid()) dummyF.close();
                    // The work file gets a memo file only when the original has one, copied from
                    // DUMMY.DBT in the DBF directory.
                    if (System.IO.File.Exists(TaldeVik.DBCode.GetDBF() + strDatei + @".DBT"))
                    {
                        System.IO.File.Copy(TaldeVik.DBCode.GetDBF() + @"DUMMY.DBT", strTempPfad + @"AUSW001.DBT", true);
                    }
                }

            // Despite the names, dbSource is the new work file being filled and dbDest is the
            // original table being read.
            TaldeVik.DBDatei dbSource = new TaldeVik.DBDatei(), dbDest = new TaldeVik.DBDatei(strDatei);
            bool bFilled = false;
            if (dbSource.OpenDatei(strTempPfad + @"AUSW001.DBF", TaldeVik.DBDatei.EXCLUSIVE, false, false) == TaldeVik.DBCode.__r4success &&
                dbDest.isValid() && dbDest.select() == TaldeVik.DBCode.__r4success)
            {
                dbSource.SetAutoAZ(false);

                if (waitFormNotNull) // EIgener WaitForm
                {
                    wait.m_LbText.Text = string.Format("Bearbeite Datei: {0}", strDatei.ToUpper());
                    wait.setRange(0, dbDest.recCount(), 1);
                    wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                }
                else if (progressBarNotNull) // ProgressBar vom Caller
                {
                    // Math.Max keeps Maximum at least 1. For an empty table, recCount 0 gives
                    // Maximum 1 and the loop never steps.
                    oProgressBar.Maximum = Math.Max(1, dbDest.recCount());
                    oProgressBar.Value = oProgressBar.Minimum;
                }
                // MemoFELder ist kein Problem

                TaldeVik.FIELD4INFONet[] info = TaldeVik_getFieldInfoArray(ref dbDest);

                dbDest.top();
                while (!dbDest.eof())
                {
                    if (waitFormNotNull) wait.stepIt();
                    else if (progressBarNotNull) oProgressBar.Value++;

                    // Deleted records are copied only when bCopyDeleted is set, so passing false
                    // drops them from the rebuilt table. Progress still counts every record. The
                    // original is passed as QUELLE and the work file as ZIEL.
                    if (bCopyDeleted || !dbDest.deleted())
                        TaldeVik_insertRecord_copyByField(ref dbDest, ref dbSource, info);

                    dbDest.HISSkip();
                }
                // This is set even when no record was copied, so an empty or all-deleted result
                // still overwrites the original.
                bFilled = true;
            }

            if (dbDest != null)
            {
                if (dbDest.isValid()) dbDest.close();
                dbDest.Dispose();
            }
            if (dbSource != null)
            {
                if (dbSource.isValid()) dbSource.close();
                dbSource.Dispose();
            }
            // The copy back runs only after both tables above are closed.
            if (!bFilled) return;

            // The work files overwrite the original DBF and DBT, and then the indexes are rebuilt.
            // Any exception from copying or reindexing is passed on to the caller.
            try
            {
                System.IO.File.Copy(strTempPfad + @"AUSW001.DBF", TaldeVik.DBCode.GetDBF() + strDatei + @".DBF", true);
                if (System.IO.File.Exists(strTempPfad + @"AUSW001.DBT"))
                    System.IO.File.Copy(strTempPfad + @"AUSW001.DBT", TaldeVik.DBCode.GetDBF() + strDatei + @".DBT", true);

                using (TaldeVik.DBDatei reindexer = new TaldeVik.DBDatei(strDatei))
                {
                    // Indexes are rebuilt against the overwritten data. If the table cannot be
                    // reopened here, the indexes stay as they were.
                    if (reindexer.isValid() && reindexer.select() == TaldeVik.DBCode.__r4success)
                    {
                        reindexer.Reindex();
                        reindexer.close();
                    }
                }
            }
            catch (Exception) { throw; }
        }

        /// <summary>
        /// DATEI numbers fields from 1, while the array starts at 0, so field n goes to ret[n-1].
        /// Convert.ToChar throws unless the type string is exactly one character. Convert.ToUInt16
        /// throws for negative values or values above 65535.
        /// </summary>
        public static TaldeVik.FIELD4INFONet[] TaldeVik_getFieldInfoArray(ref TaldeVik.DBDatei DATEI)
        {
            int nFeldCnt = DATEI.numFields();
            string strFeldName, strFeldType;
            int nLen, nDecimals;

            TaldeVik.FIELD4INFONet[] ret = new TaldeVik.FIELD4INFONet[nFeldCnt];
            for (int nC = 1; nC <= nFeldCnt; nC++)
            {
                strFeldName = DATEI.GetFeldName(nC, out strFeldType);
                nLen = DATEI.GetFeldLen(strFeldName);
                nDecimals = DATEI.GetFeldDecimals(strFeldName);

                ret[nC - 1] = new TaldeVik.FIELD4INFONet(strFeldName, Convert.ToChar(strFeldType), Convert.ToUInt16(nLen), Convert.ToUInt16(nDecimals), Convert.ToUInt16(0));
            }

            return ret;
        }

        /// <summary>
        /// Appends an empty record to ZIEL, locks it, then copies each listed field by name from
        /// the current QUELLE record, choosing the getter by field type. Fields of any type other
        /// than C, M, D, L or N stay as appended. Both tables must contain the named fields; in
        /// cloneDatei they match because the work file is created from the original's structure.
        /// </summary>
        public static void TaldeVik_insertRecord_copyByField(ref TaldeVik.DBDatei QUELLE, ref TaldeVik.DBDatei ZIEL, TaldeVik.FIELD4INFONet[] voFieldInfo)
        {
            string fieldname;
            ZIEL.NeuAppend();
            ZIEL.HISLock();

            for (int nC = 0; nC < voFieldInfo.Length; nC++)
            {
                fieldname = voFieldInfo[nC].name;
                switch (voFieldInfo[nC].type)
                {
                    case 'C':
                    case 'M':  ZIEL.Put(fieldname, QUELLE.GetStr(fieldname)); break;
                    case 'D': ZIEL.Put(fieldname, QUELLE.GetDatum4(fieldname)); break;
                    case 'L': ZIEL.Put(fieldname, QUELLE.GetBool(fieldname)); break;
                    case 'N': ZIEL.Put(fieldname, QUELLE.GetDouble(fieldname)); break;
                }
            }
            // The unlock follows all Put calls, so the new record stays locked while it is being
            // filled.
            ZIEL.unlock();
        }
    }
}
