/*
 * Maintenance routines that rewrite DBF tables from a text script, shuffle customer data, rebuild
 * user records, compute branch sales shares and purge dated records. Messedaten reads
 * Messedaten.txt line by line. It passes INI edits to MiroRo.MiroRoNET.SetIni and whole-file
 * commands to the string overload of Messedaten_aendereDatei. Runs of column commands for the same
 * table go to the list overload, which walks every record once. When a matching .DBT file exists,
 * both overloads then call Messedaten_CloneDatei, which rebuilds the table through a temporary
 * AUSW001 file and copies it back. The long routines each show an AI_WaitForm and update its label
 * and progress bar as they go; helpers receive that form by ref.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;

using MiroRo.Drucken;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        #region Messedaten
        /// <summary>
        /// Script format: lines starting with # are ignored. A line with four ';' fields is an INI
        /// change: a path under the GetUSER directory and three values passed to SetIni. A line
        /// with three fields is table;column;command for a DBF table. An empty column makes the
        /// third field a whole-file command. Column lines that follow each other for the same table
        /// are collected and applied together in one pass over that table.
        /// </summary>
        public static void Messedaten()
        {
            // The script is looked up by its relative name, so in the process's current directory;
            // without it only a message is shown and nothing is changed.
            if (File.Exists("Messedaten.txt"))
            {
                string strLine, strTmpDatei, strBefehl, strDatei, strquelle;
                List<string[]> listBefehle;

                StreamReader sr = new StreamReader("Messedaten.txt", System.Text.Encoding.Default);
                try
                {
                    // Splitting on both \r and \n with RemoveEmptyEntries handles CRLF, LF and CR
                    // line ends alike and drops blank lines, so only non-empty lines reach the
                    // field parsing below.
                    string[] strLines = sr.ReadToEnd().Split(new string[] { "\r", "\n" }, StringSplitOptions.RemoveEmptyEntries);
                    sr.Close();

                    strTmpDatei = "";
                    strBefehl = "";
                    strDatei = "";
                    // strquelle names the table whose column commands are waiting in listBefehle;
                    // comparing it with the next line's table decides when the pending batch must
                    // be flushed.
                    strquelle = "";
                    listBefehle = new List<string[]>();
                    // One wait form serves the whole run; each helper sets its label and progress
                    // range for the table it is working on.
                    HISForm.Tools.AI_WaitForm frmWait = new HISForm.Tools.AI_WaitForm();
                    frmWait.NoEscape = true;
                    frmWait.Text = string.Format("Messedaten", 0);
                    frmWait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                    frmWait.Show();
                    for (int n = 0; n < strLines.Length; n++)
                    {
                        strLine = strLines[n];
                        if (!strLine.StartsWith("#"))
                        {
                            // StringSplitOptions.None keeps empty fields, so a three-field line
                            // with an empty column still counts as three fields; lines with any
                            // other field count are skipped without a message.
                            string[] strThreeParts = strLine.Split(new string[] { ";" }, StringSplitOptions.None);
                            if (strThreeParts.Length == 4) // Alle Treffer in der INI aendern
                            {
                                strTmpDatei = strThreeParts[0];
                                string strZiel = strThreeParts[1];
                                strBefehl = strThreeParts[2];
                                strDatei = strThreeParts[3];

                                // Wenn noetig, Vorgang in Datei abschließen
                                if (strquelle != string.Empty && listBefehle.Count > 0)
                                {
                                    // Wenn Wildcard oder Aufruf der ersten Zeile, dann auch Befehle abschliessen
                                    Messedaten_aendereDatei(ref frmWait, strquelle, listBefehle);
                                    listBefehle = new List<string[]>();
                                }
                                // The pending table batch was flushed just above, so table edits
                                // written before this INI line take effect before it, in script
                                // order. INI paths are taken relative to the directory GetUSER
                                // returns.
                                strTmpDatei = TaldeVik.DBCode.GetUSER() + strTmpDatei;
                                strDatei = strDatei.Trim('\"');
                                // A missing INI file is skipped silently.
                                if (File.Exists(strTmpDatei))
                                {
                                    MiroRo.MiroRoNET.SetIni(strDatei, strZiel, strBefehl, strTmpDatei);
                                }
                                // Clearing strquelle means a later column line, even for the table
                                // used before, starts a new batch instead of joining the already
                                // flushed one.
                                strquelle = string.Empty;
                            }
                            else if (strThreeParts.Length == 3) // Tabelle komplett ersetzen
                            {
                                // Three fields: table file name relative to the DBF directory,
                                // column name, command text.
                                strTmpDatei = strThreeParts[0];
                                strBefehl = strThreeParts[1];
                                strDatei = strThreeParts[2];

                                // An empty column, written either as nothing or as a pair of
                                // quotes, marks a whole-file command such as PACK, REINDEX or ZAP
                                // in the third field.
                                if (strBefehl == string.Empty || strBefehl == "\"\"") // dann Datei ersetzen
                                {
                                    // Wenn noetig, Vorgang in Datei abschließen
                                    if (strquelle != string.Empty && listBefehle.Count > 0)
                                    {
                                        // Wenn Wildcard oder Aufruf der ersten Zeile, dann auch Befehle abschliessen
                                        Messedaten_aendereDatei(ref frmWait, strquelle, listBefehle);
                                        listBefehle = new List<string[]>();
                                    }

                                    // Here strDatei holds the command text, not a file name; the
                                    // string overload runs it once on the whole table.
                                    Messedaten_aendereDatei(ref frmWait, strTmpDatei, strDatei);
                                }
                                else // Datensaetze ordnen!
                                {
                                    // Batching example: the lines A.DBF;NAME;CONSTSTR(x) and
                                    // A.DBF;ORT;CONSTSTR(y) in a row end up in one list, so A.DBF
                                    // is opened and walked once with both commands applied to each
                                    // record. A line for another table in between splits them into
                                    // two passes.
                                    if (strTmpDatei == strquelle)
                                    {
                                        listBefehle.Add(strThreeParts);
                                    }
                                    else
                                    {
                                        // Wenn noetig, Vorgang in Datei abschließen
                                        if (strquelle != string.Empty && listBefehle.Count > 0)
                                        {
                                            // Wenn Wildcard oder Aufruf der ersten Zeile, dann auch Befehle abschliessen
                                            Messedaten_aendereDatei(ref frmWait, strquelle, listBefehle);
                                            listBefehle = new List<string[]>();
                                        }
                                        listBefehle.Add(strThreeParts);
                                    }
                                }
                                // Set in both branches, so after a whole-file command, further
                                // column lines for that table start a fresh batch in the now empty
                                // list.
                                strquelle = strTmpDatei;
                            }
                        }
                    }
                    // Flush the last batch. strTmpDatei holds the table of the last three- or
                    // four-field line read, which is the batch's table whenever the script ends
                    // with column lines.
                    if (listBefehle.Count > 0)
                    {
                        Messedaten_aendereDatei(ref frmWait, strTmpDatei, listBefehle);
                    }
                    frmWait.Close();
                    frmWait.Dispose();
                }
                finally
                {
                    // The reader was already closed after reading; disposing it again here covers
                    // an exception thrown by ReadToEnd or Split before that close.
                    if (sr != null)    ((IDisposable)sr).Dispose();
                }
            }
            else // no INI-File
            {
                System.Windows.Forms.MessageBox.Show("Datei \"Messedaten.txt\" nicht im Schuh-Verzeichnis! Funktion wird abgebrochen!");
            }
        }
        /// <summary>
        /// Runs one whole-file command, PACK, REINDEX or ZAP in any letter case, on a table in the
        /// DBF directory. Returns 0 on success and -1 if the name does not end in .DBF. Returns -2
        /// if the file is missing, -3 if opening or selecting fails or the command throws, and -99
        /// for an unknown command. Errors are also shown in a message box, and Messedaten does not
        /// read the return value.
        /// </summary>
        static int Messedaten_aendereDatei(ref HISForm.Tools.AI_WaitForm wait, string strDatei, string strBefehl)
        {
            int nRet = 0;
            if (strDatei.ToUpper().EndsWith(".DBF"))
            {
                if (File.Exists(TaldeVik.DBCode.GetDBF() + strDatei))
                {
                    using (TaldeVik.DBDatei dbDatei = new TaldeVik.DBDatei())
                    {
                        // The table is opened EXCLUSIVE for these file-wide commands, and the name
                        // passed is the bare file name without extension.
                        if (dbDatei.OpenDatei(Path.GetFileNameWithoutExtension(strDatei), TaldeVik.DBDatei.EXCLUSIVE) == TaldeVik.DBCode.__r4success
                            && dbDatei.select() == TaldeVik.DBCode.__r4success)
                        {
                            wait.m_LbText.Text = string.Format("Bearbeite Datei: {0}", strDatei);

                            try
                            {
                                if (strBefehl.ToUpper() == "PACK")
                                {
                                    dbDatei.pack();
                                }
                                else if (strBefehl.ToUpper() == "REINDEX")
                                {
                                    dbDatei.Reindex();
                                }
                                else if (strBefehl.ToUpper() == "ZAP")
                                {
                                    // ZAP always runs pack right after it on the same open table.
                                    dbDatei.zap();
                                    dbDatei.pack();
                                }
                                else
                                {
                                    System.Windows.Forms.MessageBox.Show(string.Format("Unbekannter Befehl \"{0}\" für Datei {1}", strBefehl, strDatei));
                                    nRet = -99;
                                }
                            }
                            catch (Exception ex)
                            {
                                System.Windows.Forms.MessageBox.Show(string.Format("Fehler bei Befehl \"{0}\" für Datei {1}:\r\n{2}", strBefehl, strDatei, ex.ToString()));
                                nRet = -3;
                            }
                            // close runs after success and after a caught failure alike; the using
                            // block disposes the handle in every case.
                            dbDatei.close();
                        }
                        else
                        {
                            nRet = -3;
                        }
                    }
                    // The memo check runs whenever the .DBF exists, even if the command failed:
                    // KUNDEN.DBF leads to a check for KUNDEN.DBT in the DBF directory, and a hit
                    // triggers the rebuild through Messedaten_CloneDatei.
                    if (File.Exists(TaldeVik.DBCode.GetDBF() + strDatei.ToUpper().Replace(".DBF", ".DBT")))
                    {
                        Messedaten_CloneDatei(ref wait, strDatei);
                    }
                }
                else
                {
                    nRet = -2;
                }
            }
            else
            {
                nRet = -1;
            }
            return nRet;
        }
        /// <summary>
        /// Applies a batch of column commands to every record of one table in a single pass. Index
        /// 1 of each entry is the column and index 2 the command. The recognised forms are
        /// CONSTSTR, CONSTINT, CONSTDBL, REPLSTR, VARSTR(FILKURZ) and DIV; any other command is
        /// ignored without a message. Return codes match the string overload.
        /// </summary>
        static int Messedaten_aendereDatei(ref HISForm.Tools.AI_WaitForm wait, string strDatei, List<string[]> listBefehle)
        {
            int nRet = 0;
            // Declared outside the try so the catch can report which column and command were being
            // processed when an exception stopped the pass.
            string strSpalte = "", strBefehl = "";
            if (strDatei.ToUpper().EndsWith(".DBF"))
            {
                if (File.Exists(TaldeVik.DBCode.GetDBF() + strDatei))
                {
                    using (TaldeVik.DBDatei dbDatei = new TaldeVik.DBDatei())
                    {
                        // Opened EXCLUSIVE with a third argument of false and without a select
                        // call, unlike the string overload; the indexes are rebuilt after the pass
                        // instead.
                        if (dbDatei.OpenDatei(Path.GetFileNameWithoutExtension(strDatei), TaldeVik.DBDatei.EXCLUSIVE, false) == TaldeVik.DBCode.__r4success)
                        {
                            wait.m_LbText.Text = string.Format("Bearbeite Datei: {0}", strDatei);
                            // The progress range is the record count, and stepIt advances it once
                            // per record.
                            wait.setRange(0, dbDatei.recCount(), 1);
                            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;

                            try
                            {
                                double dDiv;
                                bool bLocked;
                                string searchit, replaceit;
                                dbDatei.HISTop();
                                while (!dbDatei.eof())
                                {
                                    wait.stepIt();
                                    // bLocked is set by the first command that writes, so a record
                                    // gets one HISLock for all its commands and is unlocked once
                                    // after them. If HISLock returns false, the next writing
                                    // command on the same record tries again.
                                    bLocked = false;
                                    foreach (string[] strThreeParts in listBefehle)
                                    {
                                        strSpalte = strThreeParts[1];
                                        strBefehl = strThreeParts[2];
                                        // The prefix test uses the upper-cased text, but the
                                        // argument is cut from the original, so letter case inside
                                        // the parentheses is kept. CONSTSTR( is nine characters:
                                        // CONSTSTR(ABC) has length 13, and Substring(9, 3) yields
                                        // ABC.
                                        if (strBefehl.ToUpper().StartsWith("CONSTSTR(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            strBefehl = strBefehl.Substring(9, strBefehl.Length - 10);
                                            if (!bLocked)
                                                bLocked = dbDatei.HISLock();
                                            dbDatei.Put(strSpalte, strBefehl);
                                        }
                                        else if (strBefehl.ToUpper().StartsWith("CONSTINT(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            strBefehl = strBefehl.Substring(9, strBefehl.Length - 10);
                                            if (!bLocked)
                                                bLocked = dbDatei.HISLock();
                                            // Convert.ToInt32 throws on text that is not an
                                            // integer; the catch then ends the whole pass at that
                                            // record, and later records stay unchanged.
                                            dbDatei.Put(strSpalte, Convert.ToInt32(strBefehl));
                                        }
                                        else if (strBefehl.ToUpper().StartsWith("CONSTDBL(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            strBefehl = strBefehl.Substring(9, strBefehl.Length - 10);
                                            if (!bLocked)
                                                bLocked = dbDatei.HISLock();
                                            dbDatei.Put(strSpalte, Convert.ToDouble(strBefehl));
                                        }
                                        else if (strBefehl.ToUpper().StartsWith("REPLSTR(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            // REPLSTR( is eight characters. The argument splits at
                                            // the first |: REPLSTR(str\.|Strasse) gives the
                                            // pattern str\. and the replacement Strasse, applied
                                            // as a case-insensitive regular expression to the
                                            // trimmed field value. Without a | nothing is written.
                                            strBefehl = strBefehl.Substring(8, strBefehl.Length - 9);
                                            if (strBefehl.Contains("|"))
                                            {
                                                searchit = strBefehl.Substring(0, strBefehl.IndexOf("|"));
                                                replaceit = strBefehl.Substring(strBefehl.IndexOf("|") + 1);
                                                if (!bLocked)
                                                    bLocked = dbDatei.HISLock();
                                                dbDatei.Put(strSpalte, System.Text.RegularExpressions.Regex.Replace(dbDatei.GetTrim(strSpalte), searchit, replaceit, System.Text.RegularExpressions.RegexOptions.IgnoreCase));
                                            }
                                        }
                                        else if (strBefehl.ToUpper().StartsWith("VARSTR(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            // FILKURZ is the only variable name handled. It writes
                                            // the text FIL, a space and the trimmed NUMMER field
                                            // of the same record, so NUMMER 12 gives FIL 12; other
                                            // names are ignored.
                                            strBefehl = strBefehl.Substring(7, strBefehl.Length - 8);
                                            string strBefUpper = strBefehl.ToUpper();
                                            if (strBefUpper == "FILKURZ")
                                            {
                                                if (!bLocked)
                                                    bLocked = dbDatei.HISLock();
                                                dbDatei.Put(strSpalte, string.Format("{0} {1}", "FIL", dbDatei.GetTrim("NUMMER")));
                                            }
                                        }
                                        else if (strBefehl.ToUpper().StartsWith("DIV(") && strBefehl.ToUpper().EndsWith(")"))
                                        {
                                            // The divisor is parsed with double.TryParse. A
                                            // divisor that does not parse, or that parses to zero,
                                            // is skipped, so no division by zero happens.
                                            // Otherwise the column gets its value divided by the
                                            // divisor: 250 with DIV(4) gives 62.5.
                                            strBefehl = strBefehl.Substring(4, strBefehl.Length - 5);
                                            dDiv = 0;
                                            if (double.TryParse(strBefehl, out dDiv) && dDiv != 0)
                                            {
                                                if (!bLocked)
                                                    bLocked = dbDatei.HISLock();
                                                dbDatei.Put(strSpalte, dbDatei.GetDouble(strSpalte) / dDiv);
                                            }
                                        }
                                    }
                                    // Unlock only when a lock was actually obtained for this
                                    // record.
                                    if (bLocked) dbDatei.unlock();
                                    dbDatei.HISSkip();
                                }
                            }
                            catch (Exception ex)
                            {
                                System.Windows.Forms.MessageBox.Show(string.Format("Fehler bei Befehl \"{0}\" für Datei {1} / Feld: {2}:\r\n{3}", strBefehl, strDatei, strSpalte, ex.ToString()));
                                nRet = -3;
                            }
                            dbDatei.close();

                            // The table is reopened EXCLUSIVE and reindexed, because the writes
                            // above can change values that the indexes are built on. This also
                            // runs after a caught exception, so a partly processed table still
                            // gets fresh indexes.
                            if (dbDatei.OpenDatei(Path.GetFileNameWithoutExtension(strDatei), TaldeVik.DBDatei.EXCLUSIVE) == TaldeVik.DBCode.__r4success)
                            {
                                dbDatei.Reindex();
                                dbDatei.close();
                            }
                        }
                        else
                        {
                            nRet = -3;
                        }
                    }
                    // Same memo check and rebuild as in the string overload, made after the table
                    // handle has been disposed.
                    if (File.Exists(TaldeVik.DBCode.GetDBF() + strDatei.ToUpper().Replace(".DBF", ".DBT")))
                    {
                        Messedaten_CloneDatei(ref wait, strDatei);
                    }
                }
                else
                {
                    nRet = -2;
                }
            }
            else
            {
                nRet = -1;
            }
            return nRet;
        }
        /// <summary>
        /// Fills BENUTZER from entries of the form 'Title First Last|password' and copies the name
        /// parts into PERSONAL records in file order. Entries without | or without a space are
        /// skipped and use no record. Existing BENUTZER records are reused in order, and new ones
        /// are appended past the end. Afterwards, either the table is replaced by one fixed user or
        /// every BENUTZER record not reused is deleted. Returns 0, -1 if either table is invalid,
        /// or -2 on any exception.
        /// </summary>
        public static int Messedaten_Benutzer(string[] vstrPersonal, bool bNurEinBenutzer)
        {
            int nRet = 0;
            // i is one-based and advances once per entry, whether the entry is used or skipped.
            int i = 1;
            // Highest BENUTZNR seen on reused records, so that appended records continue numbering
            // after it.
            int nHöchstBenutznr = 0;
            string strBenutznrFormat;
            string strPersnrFormat;
            string strTitel = "";
            string strVorname = "";
            string strNachname = "";
            // NUMMER of the first PERSONAL record that was given a name; it stays 0 if none was.
            int nPersNr = 0;

            using (TaldeVik.DBDatei dbBenutzer = new TaldeVik.DBDatei("BENUTZER"))
            {
                using (TaldeVik.DBDatei dbPersonal = new TaldeVik.DBDatei("PERSONAL"))
                {
                    if (dbBenutzer.isValid() && dbPersonal.isValid())
                    {
                        dbPersonal.Reindex();

                        try
                        {
                            // Ermitteln, wie Benutznr und Persnr befüllt werden muss
                            strBenutznrFormat = string.Format("{{0:D0{0}}}", dbBenutzer.GetStr("BENUTZNR").Length);
                            // The format width comes from the length of the string GetStr returns
                            // for the field. A length of 4 builds the format {0:D04}, so the
                            // number 7 is written as 0007. Both widths are read before select and
                            // HISTop move the record pointer.
                            strPersnrFormat = string.Format("{{0:D0{0}}}", dbBenutzer.GetStr("PERSNR").Length);

                            dbBenutzer.select();
                            dbBenutzer.HISTop();
                            dbPersonal.select("PERSONAL");
                            dbPersonal.HISTop();
                            if (vstrPersonal != null && vstrPersonal.Length != 0)
                            {
                                while (i <= vstrPersonal.Length)
                                {
                                    if (vstrPersonal[i - 1].Contains("|"))
                                    {
                                        // Split at the first |; the password part is upper-cased
                                        // before it is stored.
                                        string strName = vstrPersonal[i - 1].Substring(0, vstrPersonal[i - 1].IndexOf("|"));
                                        string strPasswort = vstrPersonal[i - 1].Substring(vstrPersonal[i - 1].IndexOf("|") + 1).ToUpper();
                                        // The first word becomes the title, the text after the
                                        // last space the surname, and the text between them the
                                        // first name. With only one space, as in Herr Muster,
                                        // IndexOf and LastIndexOf are both 4, so the title is
                                        // Herr, the first name is empty and the surname is Muster.
                                        if (strName.Contains(" "))
                                        {
                                            strTitel = strName.Substring(0, strName.IndexOf(" "));
                                            strVorname = strName.Substring(strName.IndexOf(" ") + 1, strName.LastIndexOf(" ") - strName.IndexOf(" "));
                                            strNachname = strName.Substring(strName.LastIndexOf(" ") + 1);

                                            // Past the end of BENUTZER, a record is appended and
                                            // numbered one above the highest number seen so far;
                                            // after reused records numbered 3 and 5, the next one
                                            // gets 6.
                                            if (dbBenutzer.eof())
                                            {
                                                dbBenutzer.NeuAppend();
                                                dbBenutzer.HISLock();
                                                dbBenutzer.Put("BENUTZNR", string.Format(strBenutznrFormat, nHöchstBenutznr + 1));
                                                nHöchstBenutznr++;
                                            }
                                            else
                                            {
                                                // A reused record keeps its own number and only
                                                // raises the running maximum.
                                                nHöchstBenutznr = Math.Max(nHöchstBenutznr, dbBenutzer.GetInt("BENUTZNR"));
                                                dbBenutzer.HISLock();
                                            }
                                            dbBenutzer.Put("NAME", strVorname + " " + strNachname);
                                            dbBenutzer.Put("PASSWORT", strPasswort);

                                            // Once PERSONAL is exhausted, PERSNR is left as it was
                                            // on the user record and no personal data is written.
                                            if (!dbPersonal.eof())
                                            {
                                                if (nPersNr == 0)
                                                {
                                                    nPersNr = dbPersonal.GetInt("NUMMER");
                                                }   
                                                dbBenutzer.Put("PERSNR", string.Format(strPersnrFormat, dbPersonal.GetInt("NUMMER")));

                                                dbPersonal.HISLock();
                                                dbPersonal.Put("ANREDE", strTitel);
                                                dbPersonal.Put("VORNAME", strVorname);
                                                dbPersonal.Put("NACHNAME", strNachname);
                                                dbPersonal.unlock();
                                                dbPersonal.HISSkip();
                                            }

                                            // The AUS1 to AUS5 and WIN_SP fields are cleared on
                                            // every user record written here.
                                            dbBenutzer.Put("AUS1", "");
                                            dbBenutzer.Put("AUS2", "");
                                            dbBenutzer.Put("AUS3", "");
                                            dbBenutzer.Put("AUS4", "");
                                            dbBenutzer.Put("AUS5", "");
                                            dbBenutzer.Put("WIN_SP", "");
                                            dbBenutzer.unlock();
                                            i++;
                                            // Advance BENUTZER only after a used entry, so skipped
                                            // entries do not consume a user record.
                                            dbBenutzer.HISSkip();
                                        }
                                        else
                                        {
                                            i++;
                                        }
                                    }
                                    else
                                    {
                                        i++;
                                    }
                                }
                            }
                            // With bNurEinBenutzer, zap empties the table, and a single record is
                            // created with number 1, a fixed name and password, and the first
                            // PERSONAL number recorded above.
                            if (bNurEinBenutzer)
                            {
                                dbBenutzer.zap();
                                dbBenutzer.NeuAppend();
                                dbBenutzer.HISLock();
                                dbBenutzer.Put("BENUTZNR", string.Format(strBenutznrFormat, 1));
                                dbBenutzer.Put("NAME", "Syvono Informatik");
                                dbBenutzer.Put("PASSWORT", "HIS");
                                dbBenutzer.Put("PERSNR", string.Format(strPersnrFormat, nPersNr));
                                dbBenutzer.unlock();
                            }
                            else
                            {
                                // Otherwise every record from the current position onward, that is
                                // each one not reused by an entry, is marked deleted, and pack
                                // then removes them. With no usable entries, this empties the
                                // whole table.
                                while (!dbBenutzer.eof())
                                {
                                    dbBenutzer.HISLock();
                                    dbBenutzer.LoeschSatz();
                                    dbBenutzer.unlock();
                                    dbBenutzer.HISSkip();
                                }
                                dbBenutzer.pack();
                            }
                        }
                        catch (Exception)
                        {
                            // Any exception, including one from a lock or put call, ends the work
                            // with -2; records written before it stay written.
                            nRet = -2;
                        }
                        dbBenutzer.close();
                        dbPersonal.close();
                    }
                    else
                    {
                        nRet = -1;
                    }
                }
            }
            return nRet;
        }
        /// <summary>
        /// Shuffles the NUMMER and NAME2 values of KUNDEN among its records, so every value stays
        /// in the table but lands on a random record. The two columns are drawn independently, so a
        /// record's new NUMMER and NAME2 usually come from different original records. Returns 0,
        /// -1 for an invalid table, or -2 on an exception.
        /// </summary>
        public static int Messedaten_Kunden(ref HISForm.Tools.AI_WaitForm wait)
        {
            int nRet = 0;
            Dictionary<int, string> dictNummer = new Dictionary<int, string>();
            SortedList<int, string> slName2 = new SortedList<int, string>();
            using (TaldeVik.DBDatei dbKunden = new TaldeVik.DBDatei("KUNDEN"))
            {
                if (dbKunden.isValid())
                {
                    try
                    {
                        wait.m_LbText.Text = string.Format("Anonymisiere Kundendaten: Schritt 1/2: Daten ermitteln", 0);
                        wait.setRange(0, dbKunden.recCount(), 1);
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        dbKunden.select();
                        dbKunden.HISTop();
                        while (!dbKunden.eof())
                        {
                            wait.stepIt();
                            // Keyed by record number, which is unique per record, so Add meets no
                            // duplicate key.
                            dictNummer.Add(dbKunden.recNo(), dbKunden.GetStr("NUMMER"));
                            slName2.Add(dbKunden.recNo(), dbKunden.GetStr("NAME2"));
                            dbKunden.HISSkip();
                        }

                        // Value order does not affect the result, since each pick below is random.
                        List<string> listNummer = dictNummer.Values.ToList<string>();
                        List<string> listName2 = slName2.Values.ToList<string>();

                        // The parameterless Random constructor seeds itself, so each run gives a
                        // different arrangement.
                        System.Random random = new System.Random();
                        wait.m_LbText.Text = string.Format("Anonymisiere Kundendaten: Schritt 2/2: Nummer und Nachname tauschen", 0);
                        wait.setRange(0, dbKunden.recCount(), 1);
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        dbKunden.HISTop();
                        while (!dbKunden.eof())
                        {
                            wait.stepIt();
                            dbKunden.HISLock();
                            // Drawing a random index and removing the used entry uses each value
                            // exactly once. With three values, the first record draws from three,
                            // the second from two, and the last takes the one left. This relies on
                            // the record count staying the same between the two passes.
                            int nIndex = random.Next(0, listNummer.Count());
                            dbKunden.Put("NUMMER", listNummer.ElementAt(nIndex));
                            listNummer.RemoveAt(nIndex);
                            nIndex = random.Next(0, listName2.Count());
                            dbKunden.Put("NAME2", listName2.ElementAt(nIndex));
                            listName2.RemoveAt(nIndex);
                            dbKunden.unlock();
                            dbKunden.HISSkip();
                        }
                    }
                    catch (Exception)
                    {
                        nRet = -2;
                    }
                    dbKunden.close();
                }
                else
                {
                    nRet = -1;
                }
            }
            return nRet;
        }
        /// <summary>
        /// Rebuilds a table by creating AUSW001.DBF in the print temp directory from the existing
        /// table and copying every record into it. It then copies the new .DBF and, if present, its
        /// .DBT over the originals and reindexes. The originals are overwritten only if the record
        /// copy loop ran.
        /// </summary>
        static void Messedaten_CloneDatei(ref HISForm.Tools.AI_WaitForm wait, string strDatei)
        {
            if (strDatei.ToUpper().EndsWith(".DBF"))
            {
                // KUNDEN.DBF becomes KUNDEN, the form used for the DBDatei constructor and for the
                // target paths below.
                strDatei = strDatei.Substring(0, strDatei.Length - 4);
            }
            string strTmpDir;
            bool bKopiert = false;
            TaldeVik.DBDatei dbNeu = new TaldeVik.DBDatei();

            strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
            // HISCreate gets the temp target and the full path of the existing table without
            // extension; if it fails, the method returns without touching the originals.
            if (dbNeu.HISCreate(strTmpDir + "AUSW001.DBF", TaldeVik.DBCode.GetDBF() + strDatei, false) == TaldeVik.DBCode.__r4success)
            {
                using (TaldeVik.DBDatei dbAlt = new TaldeVik.DBDatei(strDatei))
                {
                    if (dbAlt.isValid() && dbAlt.select() == TaldeVik.DBCode.__r4success)
                    {
                        wait.m_LbText.Text = string.Format("Bearbeite Datei: {0}", strDatei.ToUpper().Replace(".DBF", ".DBT"));
                        wait.setRange(0, dbAlt.recCount(), 1);
                        wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                        dbAlt.HISTop();
                        while (!dbAlt.eof())
                        {
                            wait.stepIt();
                            // copyRecord takes the current record of dbAlt into dbNeu.
                            dbNeu.copyRecord(dbAlt);
                            dbAlt.HISSkip();
                        }
                        bKopiert = true;
                        dbAlt.close();
                    }
                }
                // dbNeu is closed before the copy, so the temp files are complete when they
                // replace the originals.
                dbNeu.close();
                dbNeu.Dispose();
            }
            if (!bKopiert)
            {
                return;
            }
            try
            {
                // Copy with overwrite replaces the original files. Both callers invoke this method
                // after leaving their own using block, so their handles on the table are already
                // disposed.
                File.Copy(strTmpDir + "AUSW001.DBF", TaldeVik.DBCode.GetDBF() + strDatei + ".DBF", true);
                if (File.Exists(strTmpDir + "AUSW001.DBT"))
                {
                    File.Copy(strTmpDir + "AUSW001.DBT", TaldeVik.DBCode.GetDBF() + strDatei + ".DBT", true);
                }
                // The rebuilt table is reopened and reindexed. Any failure while copying back or
                // reindexing is swallowed by the catch, so the caller gets no sign of it.
                using (TaldeVik.DBDatei dbAlt = new TaldeVik.DBDatei(strDatei))
                {
                    if (dbAlt.isValid() && dbAlt.select() == TaldeVik.DBCode.__r4success)
                    {
                        dbAlt.Reindex();
                        dbAlt.close();
                    }
                }
            }
            catch (Exception) { }
        }
        #endregion

        #region berechneFilialanteileSortimentsverteilung
        /// <summary>
        /// Rebuilds WUMSVERT from WG_SAIS. For each record of a listed season with positive
        /// VERKAUF, the quantity is added to sixteen key combinations: the product group and its
        /// coarser prefixes, times the supplier and the all-supplier key, times the branch and the
        /// branch-total key. A second pass turns each row's UMSPAAR into a percentage of its
        /// group-and-supplier total and stores it as both PROZIST and PROZSOLL.
        /// </summary>
        public static void berechneFilialanteileSortimentsverteilung(List<int> listSaisons)
        {
            // Branch key of the total rows, read from the settings; these rows collect the sum
            // over all branches and are left out of the share base in step 2.
            string strFilSum = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();
            string strWarGrp, strFiliale, strLief;
            int nSaison, nVerkauf;
            List<string> listWarGrp = new List<string>();
            List<string> listLieferant = new List<string>();
            List<string> listFilialen = new List<string>();

            int nTasks = 2;

            HISForm.Tools.AI_WaitForm frmWait = new HISForm.Tools.AI_WaitForm();
            frmWait.NoEscape = true;
            frmWait.Text = string.Format("Filialanteile für automatische Sortimentsverteilung berechnen", 0);
            frmWait.NachfrageAbbrechen = true;
            frmWait.Show();

            TaldeVik.DBDatei dbWUmsVert = new TaldeVik.DBDatei("WUMSVERT");
            if (dbWUmsVert.isValid())
            {
                // The seeks below build keys as WARGRP + HERSTELLER + FILIALE, so the order
                // selected as WUMSV2 in the check has to sort that way for both steps to work.
                dbWUmsVert.select("WUMSVERT");
            }
            TaldeVik.DBDatei dbWaSa = new TaldeVik.DBDatei("WG_SAIS");
            if (dbWaSa.isValid())
            {
                dbWaSa.select("WG_SAIS");
            }
            if (dbWUmsVert.isValid() && dbWUmsVert.select("WUMSV2") == TaldeVik.DBCode.__r4success
                && dbWaSa.isValid() && dbWaSa.select() == TaldeVik.DBCode.__r4success
                )
            {
                frmWait.m_LbText.Text = string.Format("Schritt {0}/{1}: {2}", 0, nTasks, "Datei WUMSVERT leeren");
                frmWait.setRange(0, dbWaSa.recCount(), 1);
                frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                // zap empties WUMSVERT first, so every run starts from nothing and the sums are
                // not added on top of an earlier run.
                dbWUmsVert.zap();

                frmWait.m_LbText.Text = string.Format("Schritt {0}/{1}: {2}", 1, nTasks, "Umsatzmengen berechnen");
                frmWait.setRange(0, dbWaSa.recCount(), 1);
                frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                dbWaSa.HISTop();
                while (!dbWaSa.eof())
                {
                    // The product group is the first three characters of NUMMER. Seasons not in
                    // listSaisons, groups starting with A, and records without a positive VERKAUF
                    // are skipped.
                    strWarGrp = dbWaSa.GetStr("NUMMER").Substring(0, 3);
                    nSaison = dbWaSa.GetInt("SAISON");
                    nVerkauf = dbWaSa.GetInt("VERKAUF");
                    if (listSaisons.Contains(nSaison) && !strWarGrp.StartsWith("A") && nVerkauf > 0)
                    {
                        strFiliale = dbWaSa.GetStr("FILIALE");
                        // The supplier number is zero-padded to six digits, so 123 becomes 000123;
                        // the key 000000 added below stands for all suppliers.
                        strLief = string.Format("{0:D06}", dbWaSa.GetInt("LIEFERANT"));

                        listWarGrp.Clear();
                        listLieferant.Clear();
                        listFilialen.Clear();
                        // Group 123 yields 123, 12A, 1AA and AAA, each padded with spaces to six
                        // characters, from the finest group to the all-groups row.
                        for (int i = 3; i >= 0; i--)
                        {
                            listWarGrp.Add(strWarGrp.Substring(0, i).PadRight(3, 'A').PadRight(6, ' '));
                        }
                        listLieferant.Add(strLief);
                        listLieferant.Add("000000");
                        listFilialen.Add(strFiliale);
                        listFilialen.Add(strFilSum);
                        foreach (string strWSv2 in listWarGrp)
                        {
                            foreach (string strLv2 in listLieferant)
                            {
                                foreach (string strFil in listFilialen)
                                {
                                    // Each key is sought. A missing row is appended with its key
                                    // fields, an existing one is locked, and in both cases VERKAUF
                                    // is added to UMSPAAR.
                                    if (dbWUmsVert.HISSeek(strWSv2 + strLv2 + strFil) != TaldeVik.DBCode.__r4success)
                                    {
                                        dbWUmsVert.NeuAppend();
                                        dbWUmsVert.HISLock();
                                        dbWUmsVert.Put("WARGRP", strWSv2);
                                        dbWUmsVert.Put("FILIALE", strFil);
                                        dbWUmsVert.Put("HERSTELLER", strLv2);
                                    }
                                    else
                                    {
                                        dbWUmsVert.HISLock();
                                    }
                                    dbWUmsVert.AddWert("UMSPAAR", nVerkauf);
                                    dbWUmsVert.unlock();
                                }
                            }
                        }
                    }
                    dbWaSa.HISSkip();
                    frmWait.stepIt();
                }

                frmWait.m_LbText.Text = string.Format("Schritt {0}/{1}: {2}", 2, nTasks, "Filialanteile berechnen");
                frmWait.setRange(0, dbWUmsVert.recCount(), 1);
                frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                // Rows of one WARGRP and HERSTELLER are contiguous in the selected order, so each
                // outer iteration handles one block.
                dbWUmsVert.HISTop();
                while (!dbWUmsVert.eof())
                {
                    strWarGrp = dbWUmsVert.GetStr("WARGRP");
                    strLief = dbWUmsVert.GetStr("HERSTELLER");
                    nVerkauf = 0;
                    // First sum UMSPAAR over the block's rows, leaving out the branch-total row;
                    // branches with 30 and 70 give 100.
                    while (dbWUmsVert.GetStr("WARGRP") == strWarGrp && dbWUmsVert.GetStr("HERSTELLER") == strLief && !dbWUmsVert.eof())
                    {
                        if (dbWUmsVert.GetStr("FILIALE") != strFilSum)
                        {
                            nVerkauf += dbWUmsVert.GetInt("UMSPAAR");
                        }
                        dbWUmsVert.HISSkip();
                    }
                    // Seek back to the block's first row to write the shares; the next loop stops
                    // on the first row of the following block, where the outer loop continues.
                    // With 30 and 70, the branches get 30 and 70 percent, and the total row, which
                    // collected the same 100, gets 100 percent.
                    dbWUmsVert.HISSeek(strWarGrp + strLief);
                    while (dbWUmsVert.GetStr("WARGRP") == strWarGrp && dbWUmsVert.GetStr("HERSTELLER") == strLief && !dbWUmsVert.eof())
                    {
                        dbWUmsVert.HISLock();
                        dbWUmsVert.Put("PROZIST", (double)dbWUmsVert.GetDouble("UMSPAAR") / nVerkauf * 100);
                        // The target share starts out equal to the computed actual share.
                        dbWUmsVert.Put("PROZSOLL", dbWUmsVert.GetDouble("PROZIST"));
                        dbWUmsVert.unlock();
                        dbWUmsVert.HISSkip();
                        frmWait.stepIt();
                    }
                }
                System.Windows.Forms.MessageBox.Show("Berechnung abgeschlossen!");
            }
            else
            {
                // Lists whichever of the two tables could not be opened.
                string strDateinamen = "";
                if (!dbWUmsVert.isValid())
                {
                    strDateinamen += "WUMSVERT\r\n";
                }
                if (!dbWaSa.isValid())
                {
                    strDateinamen += "WG_SAIS\r\n";
                }
                System.Windows.Forms.MessageBox.Show("Folgende Datenbanken konnten konnten nicht geöffnet werden! Funktion wird abgebrochen!\r\n" + strDateinamen, "FEHLER", MessageBoxButtons.OK);
            }
            // Both handles are closed only if valid, and disposed in every case, whether the
            // calculation ran or not.
            if (dbWUmsVert != null)
            {
                if (dbWUmsVert.isValid())
                {
                    dbWUmsVert.close();
                }
                dbWUmsVert.Dispose();
            }
            if (dbWaSa != null)
            {
                if (dbWaSa.isValid())
                {
                    dbWaSa.close();
                }
                dbWaSa.Dispose();
            }
            frmWait.Close();
            frmWait.Dispose();
        }
        #endregion

        #region Datenbank bereinigen
        /// <summary>
        /// Deletes records dated on or before dtDatumBis from those listed files it knows. Each
        /// file that lost records is packed and reindexed, and five of them then get a matching
        /// bereinigeReferenzen_ call. Each record's date is built as a yyyyMMdd string and compared
        /// as text, which orders like dates because every value has eight digits. Always returns 0;
        /// files that fail to open are skipped without a message.
        /// </summary>
        public static int bereinigeDatenbank(List<string> listDateien, DateTime dtDatumBis)
        {
            // Both flags are fixed to true here, so files are opened EXCLUSIVE, packed and
            // reindexed after deletion, and the same values go to the reference cleanups.
            bool bIndiziere = true;
            bool bPacke = true;
            bool bStartProzess;
            string strVerwert;
            string strDatum = dtDatumBis.ToString("yyyyMMdd");
            string strAktJahr, strAktMonat;

            // Dictionary mit yyyyMMdd des letzten Tags der Saison bestimmen
            SortedList<string, string> slLastOfSaisons = new SortedList<string, string>();
            // The key is the season's record number as two digits, so record 3 gives 03, and the
            // value is its BIS date as yyyyMMdd. Seasons without a BIS date are left out; the
            // month tables look the key up by their MONAT field below.
            using (TaldeVik.DBDatei dbSaisons = new TaldeVik.DBDatei("SAISONS"))
            {
                dbSaisons.HISTop();
                while (!dbSaisons.eof())
                {
                    if (dbSaisons.GetDatum("BIS") > DateTime.MinValue)
                    {
                        slLastOfSaisons.Add(string.Format("{0:D02}", dbSaisons.recNo()), dbSaisons.GetDatum("BIS").ToString("yyyyMMdd"));
                    }
                    dbSaisons.HISSkip();
                }
            }

            // Wait-Fenster
            int nSumDateien = listDateien.Count;
            HISForm.Tools.AI_WaitForm frmWait = new HISForm.Tools.AI_WaitForm();
            frmWait.NoEscape = true;
            frmWait.Text = string.Format("Datenbanken bereinigen", 0);
            frmWait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            frmWait.m_LbText.Text = "";
            frmWait.Show();

            TaldeVik.DBDatei dbTemp = new TaldeVik.DBDatei();
            for (int i = 0; i < nSumDateien; i++)
            {
                // Entries are upper-cased and cut at the first comma, so verkauf,x is handled as
                // VERKAUF.
                string strDatei = listDateien[i].ToUpper();
                if (strDatei.Contains(","))
                {
                    strDatei = strDatei.Substring(0, strDatei.IndexOf(","));
                }
                frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2}", i + 1, nSumDateien, strDatei);
                frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                frmWait.Refresh();
                bStartProzess = false;

                // Only these seventeen names are processed; any other list entry is passed over,
                // apart from the label update above.
                if (strDatei == "ABSCHLUS"
                    || strDatei == "ABSCSAMM"
                    || strDatei == "ARTBESTP"
                    || strDatei == "ART_EING"
                    || strDatei == "ART_EINP"
                    || strDatei == "ART_MON"
                    || strDatei == "ARTMBEST"
                    || strDatei == "ARTMBESM"
                    || strDatei == "ARTMDISP"
                    || strDatei == "ARTMDISM"
                    || strDatei == "BKORRPRT"
                    || strDatei == "ENT_SAMM"
                    || strDatei == "GUTSSAMM"
                    || strDatei == "KUNDSAMM"
                    || strDatei == "RCKNAHME"
                    || strDatei == "VERKAUF"
                    || strDatei == "ZAHLSAMM"
                )
                {
                    dbTemp = new TaldeVik.DBDatei();
                    // With bIndiziere set, the file is opened EXCLUSIVE and the third argument is
                    // false; otherwise it is opened SHARED and must still be selected.
                    if (dbTemp.OpenDatei(strDatei, bIndiziere ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, !bIndiziere) == TaldeVik.DBCode.__r4success)
                    {
                        if (bIndiziere || dbTemp.select() == TaldeVik.DBCode.__r4success)
                        {
                            int nrecCount = dbTemp.recCount();
                            // Progress updates are thinned out. With 12000 records, 12000 / 5000
                            // is 2, times 10 gives an update every 20th record. Below 5000 records
                            // the step is 1, and below 1000 every record updates anyway.
                            int nStep = Math.Max(1, nrecCount / 5000 * 10);
                            int nRec = 0;
                            frmWait.setRange(nRec, nrecCount, 1);
                            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                            dbTemp.HISTop();
                            while (!dbTemp.eof())
                            {
                                nRec++;
                                if (nRec == 1 || nrecCount < 1000 || nRec % nStep == 0)
                                {
                                    frmWait.m_ProgressBar.Value = nRec;
                                    frmWait.m_ProgressBar.Refresh();
                                }
                                strVerwert = string.Empty;
                                // Each file group takes its date from a different field or
                                // combination of fields.
                                if (strDatei == "ABSCHLUS" || strDatei == "ABSCSAMM")
                                {
                                    strVerwert = dbTemp.GetStr("DATUM");
                                }
                                else if (strDatei == "ARTBESTP" || strDatei == "KUNDSAMM")
                                {
                                    strVerwert = dbTemp.GetStr("ERFDAT");
                                }
                                else if (strDatei == "ART_EING"
                                    || strDatei == "ART_EINP"
                                    || strDatei == "RCKNAHME"
                                    || strDatei == "VERKAUF"
                                )
                                {
                                    // JAHR, MONAT and TAG are concatenated as stored, so the text
                                    // comparison below relies on them holding four, two and two
                                    // digits.
                                    strVerwert = dbTemp.GetStr("JAHR")
                                        + dbTemp.GetStr("MONAT")
                                        + dbTemp.GetStr("TAG");
                                }
                                else if (strDatei == "ART_MON"
                                    || strDatei == "ARTMBEST"
                                    || strDatei == "ARTMBESM"
                                    || strDatei == "ARTMDISP"
                                    || strDatei == "ARTMDISM"
                                )
                                {
                                    strAktJahr = dbTemp.GetStr("JAHR");
                                    strAktMonat = dbTemp.GetStr("MONAT");
                                    // JAHR xxxx marks a season row, dated by that season's end. A
                                    // season without a BIS date leaves the value empty, so the row
                                    // is kept.
                                    if (strAktJahr == "xxxx")
                                    {
                                        if (slLastOfSaisons.ContainsKey(strAktMonat))
                                        {
                                            strVerwert = slLastOfSaisons[strAktMonat];
                                        }
                                    }
                                    else if (strAktMonat == "xx")
                                    {
                                        // MONAT xx marks a whole-year row, dated 1231 of that
                                        // year, so it goes only when the whole year lies on or
                                        // before the cut-off.
                                        strVerwert = strAktJahr + "1231";
                                    }
                                    else
                                    {
                                        // Month rows are dated to the month's last day, so they go
                                        // only when the whole month lies on or before the cut-off.
                                        // February is always taken as the 28th, and an unknown
                                        // month text leaves the value empty, so the row is kept.
                                        switch (strAktMonat)
                                        {
                                            case "01":
                                            case "03":
                                            case "05":
                                            case "07":
                                            case "08":
                                            case "10":
                                            case "12":
                                                strVerwert = strAktJahr + strAktMonat + "31";
                                                break;
                                            case "02":
                                                strVerwert = strAktJahr + strAktMonat + "28";
                                                break;
                                            case "04":
                                            case "06":
                                            case "09":
                                            case "11":
                                                strVerwert = strAktJahr + strAktMonat + "30";
                                                break;
                                            default:
                                                break;
                                        }
                                    }
                                }
                                else if (strDatei == "BKORRPRT"
                                    || strDatei == "ENT_SAMM"
                                    || strDatei == "GUTSSAMM"
                                    || strDatei == "ZAHLSAMM"
                                )
                                {
                                    // These files carry a real date field, formatted the same way.
                                    strVerwert = dbTemp.GetDatum("DATUM").ToString("yyyyMMdd");
                                }
                                // A row dated to the 30th of April of some year is deleted when
                                // the cut-off falls on that day or later, since the eight-digit
                                // strings compare like the dates. Rows with an empty value are
                                // never deleted.
                                if (strVerwert != string.Empty && string.Compare(strVerwert, strDatum) <= 0)
                                {
                                    bStartProzess = true;
                                    // A record whose lock fails is left in place, but
                                    // bStartProzess is still set, so pack, reindex and the
                                    // reference cleanup run for the file.
                                    if (dbTemp.HISLock())
                                    {
                                        dbTemp.LoeschSatz();
                                        dbTemp.unlock();
                                    }
                                }
                                dbTemp.HISSkip();
                            }
                            // pack runs only if at least one record qualified for deletion.
                            if (bStartProzess && bPacke)
                            {
                                frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (PACK)", i + 1, nSumDateien, strDatei);
                                frmWait.Refresh();
                                dbTemp.pack();
                            }
                            dbTemp.close();

                            // The file is reopened EXCLUSIVE for the reindex, after the pack above
                            // has changed it.
                            if (bStartProzess && bIndiziere
                                && dbTemp.OpenDatei(strDatei, TaldeVik.DBDatei.EXCLUSIVE) == TaldeVik.DBCode.__r4success)
                            {
                                frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (REINDEX)", i + 1, nSumDateien, strDatei);
                                frmWait.Refresh();
                                dbTemp.Reindex();
                                dbTemp.close();
                            }
                        }
                    }
                    if (dbTemp != null)
                    {
                        dbTemp.Dispose();
                    }
                    // The reference cleanups run only after the file has been purged, closed and
                    // disposed, and only for these five files.
                    if (bStartProzess)
                    {
                        if (strDatei == "ABSCHLUS")
                        {
                            frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (Referenzen)", i + 1, nSumDateien, strDatei);
                            frmWait.Refresh();
                            bereinigeReferenzen_ABSCHLUS(ref frmWait, bIndiziere, bPacke);
                        }
                        else if (strDatei == "ARTBESTP")
                        {
                            frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (Referenzen)", i + 1, nSumDateien, strDatei);
                            frmWait.Refresh();
                            bereinigeReferenzen_ARTBESTP(ref frmWait, bIndiziere, bPacke);
                        }
                        else if (strDatei == "RCKNAHME")
                        {
                            frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (Referenzen)", i + 1, nSumDateien, strDatei);
                            frmWait.Refresh();
                            bereinigeReferenzen_RCKNAHME(ref frmWait, bIndiziere, bPacke);
                        }
                        else if (strDatei == "VERKAUF")
                        {
                            frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (Referenzen)", i + 1, nSumDateien, strDatei);
                            frmWait.Refresh();
                            bereinigeReferenzen_VERKAUF(ref frmWait, bIndiziere, bPacke);
                        }
                        else if (strDatei == "ZAHLSAMM")
                        {
                            frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (Referenzen)", i + 1, nSumDateien, strDatei);
                            frmWait.Refresh();
                            bereinigeReferenzen_ZAHLSAMM(ref frmWait, bIndiziere, bPacke);
                        }
                    }
                }
            }
            // The wait form closes after all files, and a message tells the user that the function
            // has finished.
            frmWait.Close();
            frmWait.Dispose();
            System.Windows.Forms.MessageBox.Show("Funktion \"Datenbank bereinigen\" beendet!");
            return 0;
        }
        #endregion
    }
}
