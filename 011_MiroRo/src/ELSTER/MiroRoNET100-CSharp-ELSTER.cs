/*
 * Holds data for two ELSTER processes: a tax-number change with its effective date, and the log of
 * XML exports kept in the ELSTMELD database file. AI_ELSTER_AenderungStNr turns DatumAb into Ab
 * and Bis date strings, treating DateTime.MinValue as "no date" and returning empty strings for
 * it. AI_ELSTER_ExportXMLInfo is built either from the current environment for a new export or
 * from the current ELSTMELD record. appendDBF writes it, setStorno stamps the cancelling user and
 * time, and static lookups read one record by ID, the newest record, or all records. Each database
 * method opens its own DBDatei, turns exceptions into false or null, and closes and disposes the
 * file in finally.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.ELSTER
{
    /// <summary>
    /// DatumAb of DateTime.MinValue means no date is set; the NEU and ALT pairs hold new and old
    /// values side by side.
    /// </summary>
    public class AI_ELSTER_AenderungStNr
    {
        public Aufzeichnung146aAufzeichnung146aAllgAngaben AllgAngaben_NEU { get; set; }
        public Aufzeichnung146aAufzeichnung146aAllgAngaben AllgAngaben_ALT { get; set; }
        public string FirmaNr { get; set; } = "";
        public string ELSTERStNr_NEU { get; set; } = "";
        public DateTime DatumAb { get; set; } = DateTime.MinValue;
        public string ELSTERStNr_ALT { get; set; } = "";

        /// <summary>
        /// Datum im ISO-Format vom Datumfeld (Ab-Datum) der Vollmacht. EMPTY falls keine VM vorhanden
        /// </summary>
        public string getDatumAbISO()
        {
            // Any real date gives eight digits in yyyyMMdd form; MinValue gives an empty string.
            if (DatumAb > DateTime.MinValue)
                return DatumAb.ToString("yyyyMMdd");
            return "";
        }
        /// <summary>
        /// Datum im DE-Format vom Datumfeld (Ab-Datum) der Vollmacht. EMPTY falls keine VM vorhanden
        /// </summary>
        public string getDatumAbDE()
        {
            if (DatumAb > DateTime.MinValue)
                return DatumAb.ToString("dd.MM.yyyy");
            return "";
        }
        /// <summary>
        /// Das Datum bis wenn die aktuell gültige (DatumAb von) Vollmacht gültig ist. Entspricht immer Wirkung ab (immer 1 Tag vorher)
        /// </summary>
        public DateTime getDatumBis()
        {
            if (DatumAb > DateTime.MinValue)
            {
                // Bis is the day before Ab with the time dropped, so an Ab on the 1st of a month
                // gives the last day of the previous month. MinValue is returned as is because
                // subtracting a day from it would throw.
                DateTime dteAb = DatumAb;
                dteAb = dteAb.AddDays(-1);
                return dteAb.Date;
            }
            return DatumAb;
        }
        /// <summary>
        /// Datum im ISO-Format wenn die aktuell gültige (DatumAb von) Vollmacht gültig ist. Entspricht immer Wirkung ab (immer 1 Tag vorher)
        /// </summary>
        public string getDatumBisISO()
        {
            DateTime dte = getDatumBis();
            // getDatumBis returns MinValue for an unset Ab date, and that maps to an empty string
            // here.
            if (dte > DateTime.MinValue)
                return dte.ToString("yyyyMMdd");
            return "";
        }
        /// <summary>
        /// Datum im DE-Format wenn die aktuell gültige (DatumAb von) Vollmacht gültig ist. Entspricht immer Wirkung ab (immer 1 Tag vorher)
        /// </summary>
        public string getDatumBisDE()
        {
            DateTime dte = getDatumBis();
            if (dte > DateTime.MinValue)
                return dte.ToString("dd.MM.yyyy");
            return "";
        }
    }
    /// <summary>
    /// One row of the ELSTMELD export log; an empty ID_Basis marks a full export, otherwise it
    /// names the export this delta is based on.
    /// </summary>
    public class AI_ELSTER_ExportXMLInfo
    {
        public string ID { get; set; } = "";
        public string ID_Basis { get; set; } = "";
        public string EnvironmentUserName { get; set; } = "";
        public string EnvironmentUserDomainName { get; set; } = "";
        public string EnvironmentMachineName { get; set; } = "";
        public string TerminalServicesClientName { get; set; } = "";
        public string ExportPfad { get; set; } = "";
        public int AnzahlXML { get; set; }
        public int ErfassungUserID { get; set; }
        public DateTime ErfassungDatumZeit { get; set; } = DateTime.MinValue;
        public int StornoUserID { get; set; }
        public DateTime StornoDatumZeit { get; set; } = DateTime.MinValue;
        public int RecNo { get; set; }

        /// <summary>
        /// Used for a new export: captures the current Windows user, domain, machine and
        /// terminal-services client name; the Erfassung, Storno and RecNo fields keep their
        /// defaults.
        /// </summary>
        public AI_ELSTER_ExportXMLInfo(string strID, string strID_Basis, string strExportPfad, int iAnzahlXML)
        {
            this.ID = strID;
            this.ID_Basis = strID_Basis;
            this.EnvironmentUserName = System.Environment.UserName;
            this.EnvironmentUserDomainName = System.Environment.UserDomainName;
            this.EnvironmentMachineName = System.Environment.MachineName;
            this.TerminalServicesClientName = AI_TerminalServicesInfo.GetTerminalServicesClientName(true);
            this.ExportPfad = strExportPfad;
            this.AnzahlXML = iAnzahlXML;
        }
        /// <summary>
        /// Reads whichever record the DBDatei is currently on, so callers must seek or skip first.
        /// RecNo keeps that record's number, which getInfoText uses to recognise the first export.
        /// </summary>
        public AI_ELSTER_ExportXMLInfo(ref TaldeVik.DBDatei ELSTMELD)
        {
            this.ID = ELSTMELD.GetTrim("ID");
            this.ID_Basis = ELSTMELD.GetTrim("ID_BASIS");
            this.EnvironmentUserName = ELSTMELD.GetTrim("ENV_USER");
            this.EnvironmentUserDomainName = ELSTMELD.GetTrim("ENV_DOMAIN");
            this.EnvironmentMachineName = ELSTMELD.GetTrim("ENV_MACHIN");
            this.TerminalServicesClientName = ELSTMELD.GetTrim("CLIENTNAME");
            this.ExportPfad = ELSTMELD.GetTrim("EXPORTPFAD");
            this.AnzahlXML = ELSTMELD.GetInt("ANZAHL_XML");
            this.ErfassungUserID = ELSTMELD.GetInt("ERFBENUTZ");
            // Date and time fields are joined as eight digits plus six digits, the yyyyMMdd and
            // HHmmss pair setStorno writes, so only a 14-character result is parsed. An empty or
            // partial stamp leaves MinValue.
            string strDate = ELSTMELD.GetTrim("ERFDAT") + ELSTMELD.GetTrim("ERFZEIT");
            if (strDate.Length == 14)
            {
                DateTime dte = DateTime.MinValue;
                if(MiroRo.Misc.AI_GlobaleFunktionenCS.Timestamp2DateTime(strDate, out dte))
                    this.ErfassungDatumZeit = dte;
            }
            this.StornoUserID = ELSTMELD.GetInt("STORN_BENU");
            strDate = ELSTMELD.GetTrim("STORN_DAT") + ELSTMELD.GetTrim("STORN_ZEIT");
            if (strDate.Length == 14)
            {
                DateTime dte = DateTime.MinValue;
                if (MiroRo.Misc.AI_GlobaleFunktionenCS.Timestamp2DateTime(strDate, out dte))
                    this.StornoDatumZeit = dte;
            }
            this.RecNo = ELSTMELD.recNo();
        }

        public string getInfoText()
        {
            string strInfo = "";
            strInfo = strInfo + "ID: " + this.ID + "\r\n";
            // Export kind: no base ID with record number 1 is the first export, no base ID on a
            // later record is a complete export, and a base ID means a delta against that export.
            if (this.ID_Basis == string.Empty)
            {
                if (this.RecNo == 1)
                    strInfo = strInfo + "Art: ERST-Export\r\n";
                else
                    strInfo = strInfo + "Art: KOMPLETT-Export\r\n";
            }
            else
            {
                strInfo = strInfo + "Art: DELTA-Export\r\n";
                strInfo = strInfo + "Änderungen zu ID: " + this.ID_Basis + "\r\n";
            }
            strInfo = strInfo + "\r\n";
            strInfo = strInfo + "\r\n";

            strInfo = strInfo + "Informationen zu Export\r\n";
            strInfo = strInfo + new string('-', 32) + "\r\n";
            // User names are resolved from the stored IDs when the text is built; the computer
            // line shows the terminal-services client name, not the machine name.
            strInfo = strInfo + "HIS-Benutzer: " + MiroRo.Misc.AI_GlobaleFunktionenCS.getHISUserName(this.ErfassungUserID) + "\r\n";
            strInfo = strInfo + "Datum/Zeit: " + this.ErfassungDatumZeit.ToString("dd.MM.yyyy  HH:mm:ss") + " Uhr\r\n";
            strInfo = strInfo + "Anzahl XML-Dateien: " + this.AnzahlXML.ToString() + "\r\n";
            strInfo = strInfo + "Windows-Benutzer: " + this.EnvironmentUserName + "\r\n";
            strInfo = strInfo + "Rechner: " + this.TerminalServicesClientName + "\r\n";
            strInfo = strInfo + "Export-Pfad: " + Misc.getClientPfadLokal(this.ExportPfad) + "\r\n";
            strInfo = strInfo + "\r\n";
            strInfo = strInfo + "\r\n";

            // The Storno block appears only once setStorno has stamped a time; MinValue means not
            // cancelled.
            if (this.StornoDatumZeit != DateTime.MinValue)
            {
                strInfo = strInfo + "Informationen zu Storno\r\n";
                strInfo = strInfo + new string('-', 32) + "\r\n";
                strInfo = strInfo + "HIS-Benutzer: " + MiroRo.Misc.AI_GlobaleFunktionenCS.getHISUserName(this.StornoUserID) + "\r\n";
                strInfo = strInfo + "Datum/Zeit: " + this.StornoDatumZeit.ToString("dd.MM.yyyy  HH:mm:ss") + " Uhr\r\n";
                strInfo = strInfo + "\r\n";
            }

            return strInfo;
        }

        /// <summary>
        /// With bUpdate false, an ID that already exists returns false, so this method does not
        /// append a second record for it. With bUpdate true, the existing record is overwritten.
        /// </summary>
        public bool appendDBF(bool bUpdate = false)
        {
            TaldeVik.DBDatei ELSTMELD = null;
            try
            {
                ELSTMELD = new TaldeVik.DBDatei("ELSTMELD");
                if (ELSTMELD.isValid())
                {
                    if (ELSTMELD.select("ELSTMELD") == TaldeVik.DBCode.__r4success)
                    {
                        ELSTMELD.SetAutoAZ(false);
                        if (ELSTMELD.HISSeek(this.ID) == TaldeVik.DBCode.__r4success)
                        {
                            if (!bUpdate)
                                return false;
                            //else -> vorhandener Datensatz wird aktualisiert
                        }
                        else
                        {
                            // No record to update exists, so a new one is appended whatever
                            // bUpdate was.
                            bUpdate = false;
                        }

                        if (!bUpdate)
                        {
                            // A new record gets its ID written, SchreibeAZ called and the file
                            // flushed before the shared Put calls below fill in the remaining
                            // fields under the same lock.
                            ELSTMELD.NeuAppend();
                            ELSTMELD.HISLock();
                            ELSTMELD.Put("ID", this.ID);
                            ELSTMELD.SchreibeAZ();
                            ELSTMELD.flush();
                        }
                        else
                        {
                            ELSTMELD.HISLock();
                        }
                        // Shared by both paths; the Erfassung and Storno columns are not written
                        // here.
                        ELSTMELD.Put("ID_BASIS", this.ID_Basis);
                        ELSTMELD.Put("ENV_USER", this.EnvironmentUserName);
                        ELSTMELD.Put("ENV_DOMAIN", this.EnvironmentUserDomainName);
                        ELSTMELD.Put("ENV_MACHIN", this.EnvironmentMachineName);
                        ELSTMELD.Put("CLIENTNAME", this.TerminalServicesClientName);
                        ELSTMELD.Put("EXPORTPFAD", this.ExportPfad);
                        ELSTMELD.Put("ANZAHL_XML", this.AnzahlXML);
                        ELSTMELD.unlock();

                        // Returning inside try still runs the finally block, which closes and
                        // disposes the file.
                        return true;
                    }
                }
            }
            catch
            {

            }
            finally
            {
                if (ELSTMELD != null)
                {
                    if (ELSTMELD.isValid())
                        ELSTMELD.close();
                    ELSTMELD.Dispose();
                }
            }

            return false;
        }

        /// <summary>
        /// Storno eines ExportXML-Vorganges
        /// </summary>
        /// <returns></returns>
        public bool setStorno()
        {
            int iUserID = HisUsr.USR_HisMandant.Exemplar().GetId();
            if (iUserID == int.MaxValue)
                iUserID = 0;
            DateTime dteStorno = AI_ELSTER_Settings.getELSTERNow();

            TaldeVik.DBDatei ELSTMELD = null;
            try
            {
                ELSTMELD = new TaldeVik.DBDatei("ELSTMELD");
                if (ELSTMELD.isValid())
                {
                    if (ELSTMELD.select("ELSTMELD") == TaldeVik.DBCode.__r4success)
                    {
                        ELSTMELD.SetAutoAZ(false);
                        // Only an existing record can be cancelled; an unknown ID returns false
                        // without writing.
                        if (ELSTMELD.HISSeek(this.ID) == TaldeVik.DBCode.__r4success)
                        {
                            ELSTMELD.HISLock();
                            ELSTMELD.PutZero("STORN_BENU", iUserID);
                            // Date and time go into separate fields as yyyyMMdd and HHmmss, so a
                            // cancel at 14:05:09 stores 140509. The record constructor later joins
                            // the two into the 14-character stamp.
                            ELSTMELD.Put("STORN_DAT", dteStorno.ToString("yyyyMMdd"));
                            ELSTMELD.Put("STORN_ZEIT", dteStorno.ToString("HHmmss"));
                            ELSTMELD.unlock();

                            return true;
                        }
                    }
                }
            }
            catch
            {

            }
            finally
            {
                if (ELSTMELD != null)
                {
                    if (ELSTMELD.isValid())
                        ELSTMELD.close();
                    ELSTMELD.Dispose();
                }
            }

            return false;
        }
        /// <summary>
        /// Returns null when the ID is not found, the file cannot be opened or selected, or an
        /// exception occurs.
        /// </summary>
        public static AI_ELSTER_ExportXMLInfo getExportXMLInfo(string strExportID)
        {
            AI_ELSTER_ExportXMLInfo expXMLInfo = null;
            TaldeVik.DBDatei ELSTMELD = null;
            try
            {
                ELSTMELD = new TaldeVik.DBDatei("ELSTMELD");
                if (ELSTMELD.isValid())
                {
                    if (ELSTMELD.select("ELSTMELD") == TaldeVik.DBCode.__r4success)
                    {
                        if (ELSTMELD.HISSeek(strExportID) == TaldeVik.DBCode.__r4success)
                        {
                            expXMLInfo = new AI_ELSTER_ExportXMLInfo(ref ELSTMELD);
                        }
                    }
                }
            }
            catch
            {
                expXMLInfo = null;
            }
            finally
            {
                if (ELSTMELD != null)
                {
                    if (ELSTMELD.isValid())
                        ELSTMELD.close();
                    ELSTMELD.Dispose();
                }
            }

            return expXMLInfo;
        }
        /// <summary>
        /// Liest den letzten Datensatz aus ELSTMELD und gibt diesen als export in der Klasse zurueck
        /// </summary>
        public static AI_ELSTER_ExportXMLInfo getLastExportXMLInfo(bool bSkipStorniert = true)
        {
            AI_ELSTER_ExportXMLInfo expXMLInfo = null;
            TaldeVik.DBDatei ELSTMELD = null;
            try
            {
                ELSTMELD = new TaldeVik.DBDatei("ELSTMELD");
                if (ELSTMELD.isValid())
                {
                    if (ELSTMELD.select("ELSTMELD") == TaldeVik.DBCode.__r4success)
                    {
                        if (ELSTMELD.recCount() > 0)
                        {
                            // goEof moves past the last record, so one step back lands on the
                            // newest record in physical order.
                            ELSTMELD.goEof();
                            ELSTMELD.HISSkip(-1);

                            if(!ELSTMELD.bof() && bSkipStorniert)
                            {
                                // Walks backwards over cancelled exports, those with a non-empty
                                // STORN_DAT. If every record is cancelled, the walk ends at bof
                                // and null is returned.
                                while(ELSTMELD.GetTrim("STORN_DAT") != string.Empty && !ELSTMELD.bof())
                                {
                                    ELSTMELD.HISSkip(-1);
                                }
                            }
                            if (!ELSTMELD.bof())
                            {
                                // A record with an empty ID yields null; the method does not look
                                // further back for another one.
                                if (ELSTMELD.GetTrim("ID") != string.Empty)
                                {
                                    expXMLInfo = new AI_ELSTER_ExportXMLInfo(ref ELSTMELD);
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                expXMLInfo = null;
            }
            finally
            {
                if (ELSTMELD != null)
                {
                    if (ELSTMELD.isValid())
                        ELSTMELD.close();
                    ELSTMELD.Dispose();
                }
            }

            return expXMLInfo;
        }
        /// <summary>
        /// Returns an empty list when the file has no records, and null when opening, selecting or
        /// reading fails. Keys are export IDs; for a repeated ID only the first record met is kept.
        /// </summary>
        public static SortedList<string, AI_ELSTER_ExportXMLInfo> getListeExportID_XMLInfo()
        {
            //String-Key ist die ExportID (=Zeichnungsdatum)
            SortedList<string, AI_ELSTER_ExportXMLInfo> listELSTMELD = null;
            TaldeVik.DBDatei ELSTMELD = null;
            try
            {
                ELSTMELD = new TaldeVik.DBDatei("ELSTMELD");
                if (ELSTMELD.isValid())
                {
                    // Unlike the other lookups this calls select without a tag name, and records
                    // are read from HISTop to eof in that order.
                    if (ELSTMELD.select() == TaldeVik.DBCode.__r4success)
                    {
                        listELSTMELD = new SortedList<string, AI_ELSTER_ExportXMLInfo>();
                        if (ELSTMELD.recCount() > 0)
                        {
                            ELSTMELD.HISTop();
                            while (!ELSTMELD.eof())
                            {
                                string strExportIDNew = ELSTMELD.GetTrim("ID");
                                if (ELSTMELD.GetTrim("ID") != string.Empty && !listELSTMELD.ContainsKey(strExportIDNew))
                                    listELSTMELD.Add(strExportIDNew, new AI_ELSTER_ExportXMLInfo(ref ELSTMELD));
                                ELSTMELD.HISSkip();
                            }
                        }
                    }
                }
            }
            catch
            {
                listELSTMELD = null;
            }
            finally
            {
                if (ELSTMELD != null)
                {
                    if (ELSTMELD.isValid())
                        ELSTMELD.close();
                    ELSTMELD.Dispose();
                }
            }

            return listELSTMELD;
        }
    }
}
