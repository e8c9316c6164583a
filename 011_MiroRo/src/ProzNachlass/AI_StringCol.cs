/*
 * A string-only collection built on CollectionBase, plus static helpers that read discount voucher
 * records for one client from the PROZGUTK table and filter them. getFilterData walks the client's
 * records in key order. It copies each usable record into an AuswahlDBData and resolves the
 * customer name and number through getKundenName against KUNDEN. It then keeps the record only if
 * IstSatzImFilter accepts it. The KUNDEN handle is opened once in getFilterData and shared with
 * getKundenName for every record, so lookups reuse the same open table.
 */
using System;
using System.Collections.Generic;
using System.Collections;

using MiroRo.ProzNachlass;
using TaldeVik;
using HisExc;

namespace MiroRo.ProzNachlass
{
    /// <summary>
    /// Collection on Strings.
    /// </summary>
    public class AI_StringCol : System.Collections.CollectionBase
    {
        #region CollectionBase members
        /// <summary>
        /// The getter casts the stored object back to string; the setter goes through OnValidate
        /// and OnSet, so only strings can be stored.
        /// </summary>
        public string this[int iIndex]
        {
            get { return (string)List[iIndex]; }
            set { List[iIndex] = value; }
        }

        public int Add(string value)
        {
            // Returns the index the new item received in the inner list.
            return (List.Add((object)value));
        }

        public int IndexOf(string value)
        {
            return (List.IndexOf(value));
        }

        public void Insert(int index, string value)
        {
            List.Insert(index, value);
        }

        public void Remove(string value)
        {
            List.Remove(value);
        }

        public bool Contains(string value)
        {
            return (List.Contains(value));
        }

        /// <summary>
        /// The type check compares exact runtime types, so only System.String passes; a null value
        /// fails at GetType with a NullReferenceException rather than the ArgumentException.
        /// </summary>
        protected override void OnInsert(int index, Object value)
        {
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("value must be of type String.", "value");
        }

        protected override void OnRemove(int index, Object value)
        {
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("value must be of type String.", "value");
        }
        
        protected override void OnSet(int index, Object oldValue, Object newValue)
        {
            if (newValue.GetType() != System.Type.GetType("System.String"))
                throw new ArgumentException("newValue must be of type String.", "newValue");
        }

        /// <summary>
        /// CollectionBase calls this before the insert, set and remove hooks, so it is the first
        /// check every write passes through.
        /// </summary>
        protected override void OnValidate(Object value)
        {
            if (value.GetType() != System.Type.GetType("System.String"))
                throw new
                ArgumentException("value must be of type String.");
        }
        #endregion

        /// <summary>
        /// Clears and fills the caller's list with matching records and returns how many it holds.
        /// It returns 0 if any of the three tables fails to open or select. If a HISException
        /// occurs, a message box is shown and the records added before it remain in the list and
        /// are counted.
        /// </summary>
        public static int getFilterData(string strMandant, AuswahlFilter filter, ref ArrayList data)
        {
            data.Clear();
            DBDatei dbPROZGUTK = new DBDatei();
            DBDatei dbPROZGUTP = new DBDatei();
            DBDatei dbErstattungsKunden = new DBDatei();
            try
            {

                if (dbPROZGUTK.OpenDatei("PROZGUTK") != DBCode.__r4success ||
                    dbPROZGUTP.OpenDatei("PROZGUTP") != DBCode.__r4success ||
                    dbErstattungsKunden.OpenDatei("KUNDEN") != DBCode.__r4success)
                    return (0);

                if (dbPROZGUTK.select("PROZGUTK") != DBCode.__r4success ||
                    dbPROZGUTP.select("PROZGUTP") != DBCode.__r4success ||
                    dbErstattungsKunden.select("KUNDEN") != DBCode.__r4success)
                    return (0);

                // Only records whose trimmed REF_NR fills the whole field width are taken; shorter
                // reference numbers are skipped below.
                int iRefLen = dbPROZGUTK.GetFeldLen("REF_NR");

                // The seek positions on the first record keyed by this client, and the loop stops
                // at end of file or at the first record of another client.
                if (dbPROZGUTK.HISSeek(strMandant) == TaldeVik.DBDatei.SUCCESS)
                {
                    while (!dbPROZGUTK.eof() && dbPROZGUTK.GetTrim("MANDANT") == strMandant)
                    {
                        // Deleted records and short reference numbers are skipped; each path must
                        // call HISSkip or the loop would not advance.
                        if (dbPROZGUTK.deleted() || dbPROZGUTK.GetTrim("MANDANT") != strMandant || dbPROZGUTK.GetTrim("REF_NR").TrimEnd(null).Length != iRefLen)
                        {
                            dbPROZGUTK.HISSkip();
                            continue;
                        }

                        AuswahlDBData DataDB = new AuswahlDBData();

                        // The record number is kept so the caller can find the row again later.
                        DataDB.iSatzNr = dbPROZGUTK.recNo();

                        DataDB.strMandant = dbPROZGUTK.GetTrim("mandant");
                        DataDB.strRefNummer = dbPROZGUTK.GetTrim("ref_nr");
                        DataDB.strPosition = dbPROZGUTK.GetTrim("POS");
                        DataDB.iStatus = dbPROZGUTK.GetInt("status");
                        DataDB.dProzWert = dbPROZGUTK.GetDouble("prozent");
                        DataDB.strAktionID = dbPROZGUTK.GetTrim("ID_Aktion");
                        DataDB.strAktionTxt = dbPROZGUTK.GetTrim("aktiontxt");
                        DataDB.dtAustellDatum = dbPROZGUTK.GetDatum("ausstdatum");
                        DataDB.dtGueltigAb = dbPROZGUTK.GetDatum("gueltigvon");
                        DataDB.dtGueltigBis = dbPROZGUTK.GetDatum("gueltigbis");
                        DataDB.strKundenNr = dbPROZGUTK.GetTrim("Kundnr");
                        DataDB.strAenderungsdatum = dbPROZGUTK.GetTrim("AENDDAT");
                        DataDB.strAenderungszeit = dbPROZGUTK.GetTrim("AENDZEIT");
                        DataDB.strPersonalnummmer = dbPROZGUTK.GetTrim("PERSNR");
                        DataDB.iGesperrt = dbPROZGUTK.GetInt("Gesperrt");
                        DataDB.strSperrgrund = dbPROZGUTK.GetTrim("sperrgrund");
                        DataDB.iMehrfach = dbPROZGUTK.GetInt("Mehrfach");
                        DataDB.iZaehler = dbPROZGUTK.GetInt("zaehler");
                        DataDB.iEinzel_Bon = dbPROZGUTK.GetInt("Einzel_bon");
                        DataDB.iHisReduzierung = dbPROZGUTK.GetInt("HISREDZ");
                        DataDB.iKassenReduzierung = dbPROZGUTK.GetInt("KASSEREDU");
                        DataDB.iRab_VKArt = dbPROZGUTK.GetInt("RABVKART");
                        DataDB.iRed_Grund = dbPROZGUTK.GetInt("RED_GRUND");
                        DataDB.dMinVK = dbPROZGUTK.GetDouble("MIN_VK");
                        DataDB.dMaxVK = dbPROZGUTK.GetDouble("MAX_VK");
                        DataDB.dtDruckDatum = dbPROZGUTK.GetDatum("DRUCKDAT");

                        #region getID
                        if (DataDB.strKundenNr.Length > 0)
                        {
                            // When the customer is found, the number is rewritten to the
                            // zero-padded width of KUNDEN.NUMMER. For example, "42" with a field
                            // width of 6 builds the format "{0:D06}" and becomes "000042". When
                            // the customer is not found, or no number is set, both number and name
                            // are cleared.
                            if (getKundenName(DataDB.strKundenNr, ref dbErstattungsKunden, ref DataDB.strKundenName))
                            {
                                string strFormat = String.Format("{{0:D0{0}}}", dbErstattungsKunden.GetFeldLen("NUMMER"));
                                int ID = System.Convert.ToInt32(DataDB.strKundenNr);
                                DataDB.strKundenNr = String.Format(strFormat, ID); // Normiertes Feldformat
                            }
                            else
                            {
                                DataDB.strKundenName = String.Empty;
                                DataDB.strKundenNr = String.Empty;
                            }
                        }
                        else
                        {
                            DataDB.strKundenName = String.Empty;
                            DataDB.strKundenNr = String.Empty;
                        }
                        #endregion

                        // The filter sees the normalized customer number, so a customer filter
                        // must use the same padded form.
                        if (IstSatzImFilter(ref filter, ref DataDB))
                            data.Add(DataDB);

                        dbPROZGUTK.HISSkip();
                    }
                }
            	
            }
            catch (HISException exp)
            {
                exp.DoMessageBox();
            }
            finally
            {
                // All three handles are disposed on every exit path, including the early returns
                // on open or select failure.
                if (dbPROZGUTK != null) dbPROZGUTK.Dispose();
                if (dbPROZGUTP != null) dbPROZGUTP.Dispose();
                if (dbErstattungsKunden != null) dbErstattungsKunden.Dispose();
            }

            return (data.Count);
        }

        /// <summary>
        /// Looks up the customer by number and writes "NAME2, NAME1" into strName, returning true
        /// only when the seek succeeds. An unopened handle is opened and selected on KUNDEN here,
        /// so callers may pass a fresh DBDatei. strName is cleared first, so it is empty on every
        /// false return.
        /// </summary>
        public static bool getKundenName(string strKundNr, ref DBDatei db, ref string strName)
        {
            try
            {
                strName = String.Empty;

                if (strKundNr.Trim() == String.Empty)
                    return (false);

                if (!db.isValid())
                {
                    if (db.OpenDatei("KUNDEN") != DBCode.__r4success)
                        return (false);
                    if (db.select("KUNDEN") != DBCode.__r4success)
                        return (false);
                }

                // The number is padded to the NUMMER field width to match the key format, as in
                // getFilterData; a non-numeric number makes Convert.ToInt32 throw, and only
                // HISException is caught here.
                String strFormat = String.Format("{{0:D0{0}}}", db.GetFeldLen("NUMMER"));
                int ID = System.Convert.ToInt32(strKundNr);
                String strSuchKunde = String.Format(strFormat, ID);

                if (db.HISSeek(strSuchKunde) == DBCode.__r4success)
                {
                    strName = String.Format("{0}, {1}", db.GetTrim("NAME2"), db.GetTrim("NAME1"));
                    return true;
                }
                return (false);
            }
            catch (HISException exp)
            {
                exp.DoMessageBox();
            }
            return (false);
        }

        /// <summary>
        /// Accepts a record only if every criterion group passes: status, issue date, valid-from,
        /// valid-to, customer and action.
        /// </summary>
        private static bool IstSatzImFilter(ref AuswahlFilter filter, ref AuswahlDBData DataDB)
        {
            bool bStatus = false;
            bool bAusstell = false;
            bool bVon = false;
            bool bBis = false;
            bool bKunde = false;
            bool bAktion = false;

            // Status flags are alternatives. With only bOffen set, a record with status 1 and
            // Gesperrt 0 is rejected, while one with status 0 passes.
            if ((filter.bOffen && DataDB.iStatus == 0) ||
                (filter.bErledigt && DataDB.iStatus == 1) ||
                (filter.bGesperrt && DataDB.iGesperrt == 1))
                bStatus = true;

            // Date modes are 0 for any date, 1 for an inclusive range From..To and 2 for on or
            // after a start date. Any other mode value leaves the flag false and rejects the
            // record.
            if (filter.iAuswahlZeitraumAusstellung == 0)
                bAusstell = true;
            else if (filter.iAuswahlZeitraumAusstellung == 1)
            {
                if (DataDB.dtAustellDatum >= filter.dtZRAusstellungVon &&
                    DataDB.dtAustellDatum <= filter.dtZRAusstellungBis)
                    bAusstell = true;
            }
            else if (filter.iAuswahlZeitraumAusstellung == 2)
            {
                if (DataDB.dtAustellDatum >= filter.dtZRAusstellungSeit)
                    bAusstell = true;
            }

            if (filter.iAuswahlZeitraumGueltigAb == 0)
                bVon = true;
            else if (filter.iAuswahlZeitraumGueltigAb == 1)
            {
                if (DataDB.dtGueltigAb >= filter.dtZRVGueltigAbVon &&
                    DataDB.dtGueltigAb <= filter.dtZRGueltigAbBis)
                    bVon = true;
            }
            else if (filter.iAuswahlZeitraumGueltigAb == 2)
            {
                if (DataDB.dtGueltigAb >= filter.dtZRAusstellungSeit)
                    bVon = true;
            }
            if (filter.iAuswahlZeitraumGueltigBis == 0)
                bBis = true;
            else if (filter.iAuswahlZeitraumGueltigBis == 1)
            {
                if (DataDB.dtGueltigBis >= filter.dtZRVGueltigBisVon &&
                    DataDB.dtGueltigBis <= filter.dtZRGueltigBisBis)
                    bBis = true;
            }
            else if (filter.iAuswahlZeitraumGueltigBis == 2)
            {
                if (DataDB.dtGueltigBis >= filter.dtZRAusstellungSeit)
                    bBis = true;
            }
            // Customer and action use exact string equality once their selection mode is not 0.
            if (filter.iAuswahlKunde == 0)
                bKunde = true;
            else if (filter.strKundenNr == DataDB.strKundenNr)
                bKunde = true;
            if (filter.iAuswahlAktion == 0)
                bAktion = true;
            else if (filter.strAktionID == DataDB.strAktionID)
                bAktion = true;

            if (bStatus && bAusstell && bKunde && bAktion && bVon && bBis) 
                return (true);

            return (false);
        }
    }
}
