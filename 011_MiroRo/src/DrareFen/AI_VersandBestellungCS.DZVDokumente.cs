/*
 * Rejects or partly confirms order positions in the DZV process, releases shipping papers once
 * every DZV answer of an order is in, and reads the stored branch answers back from the SQL
 * tables. DZVablehnenPos updates each given position in bestellpositionen and in its VSP_BDZV
 * record. It may split a partly confirmed position or create a goods transfer, then passes the
 * rejected quantities to DZVNeuverteilungPos and calls the private DZVDokumenteBereitStellenPos on
 * its still open connection. The methods share the lazily created table fields m_VSP_BEST and
 * m_VSP_BDZV, select an index before seeking, and close only connections they opened themselves.
 * DZVgetDZVData returns one entry per SQL position row of the order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using System.Windows.Forms;
using System.ServiceModel;
using System.Collections;
using System.IO.Compression;
using System.Net.Mail;
using System.Net.NetworkInformation;
using System.Web.UI.WebControls;
using System.Timers;
using System.Net.Sockets;

using System.Xml.Serialization;
using System.ServiceModel.Channels;

using Newtonsoft.Json;

using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using MiroRo.Umlagern;

using HisCloudLib;
using HisCloudLib.Basis;

using HisSqlLib;


namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Ein paar Positionen wurden zwischenzeitlich bereits beim Innendiest bestätigt
        /// Für die anderen wird ein erneuter DZV durchgeführt.
        /// (gilt nicht im NBR, wenn bereits Innendienst zust.)
        /// </summary>
        /// <param name="slPos">Position und bestätigte Menge</param>
        public HisCloudLib.Basis.Errorcode DZVablehnenPos(SortedList<int, int> slPos, bool bMitNeuverteilung = true, bool bFilialStornierung = false)
        {
            //DZV nur für aktiven Filialmodus
            if (AI_VersandParam.DZV.Modus <= 0)
                return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
            // The invoice mode is turned away as well, so only the other positive modes reach the
            // database work below; both early exits return NotDone before any connection is
            // opened.
            if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
                return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
            // Declared outside the try so that the finally block can close the connection and
            // dispose the command and the transfer object on every exit path. The first two are
            // only filled as out arguments of DZVopenDB.
            HisSqlLib.HisServer.Datenbank pDB_Database = null;
            HisSqlLib.HisServer pDBSrv_Database = null;
            HisSqlLib.HisConnection pDBConnection = null;
            HisSqlLib.HisCommand pSqlCmd = null;
            MiroRo.Umlagern.AI_Umlager pIART_Umlagern = null;
            // Set once, to the branch of the first position handled in the loop, and later added
            // to the branch list passed to DZVNeuverteilungPos.
            string strVerkBestNr = null;

            // Exceptions thrown anywhere below end in the outer catch, which logs them and returns
            // the Errorcode stored under key 0 in Data.
            try
            {
                HisCloudLib.Basis.Errorcode rErrorcode = HisCloudLib.Basis.Errorcode.iTypConvert_Done;

                // A false result and an exception from DZVopenDB both return code 101, but only
                // the exception is written to the protocol.
                try
                {
                    if (DZVopenDB(out pDB_Database, out pDBSrv_Database, out pDBConnection) == false)
                    {
                        return (HisCloudLib.Basis.Errorcode)101;             // DZV DArlg. Verk. Bst oDB $Bestellung stellen
                    }
                }
                catch (Exception err)
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)));    // DZV DArlg. Verk oD& Bst.$ Dat.$
                    return (HisCloudLib.Basis.Errorcode)101;             // DZV DArlg. Verk. Bst oDB $Bestellung stellen
                }

                // One command serves every position of the loop; its parameters are cleared at the
                // start of each pass.
                pSqlCmd = new HisSqlLib.HisCommand(ref pDBConnection);

                // The table object is created on first use and kept in the field, so later calls
                // on this instance reuse it; the VSP_BNP index is selected because the seeks below
                // use order number plus position as key.
                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new TaldeVik.DBDatei("VSP_BEST");
                }

                if (!m_VSP_BEST.isValid()) return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
                m_VSP_BEST.select("VSP_BNP");

                // Same lazy creation for the DZV answer table; its index is also searched with
                // order number plus position.
                if (m_VSP_BDZV == null)
                {
                    m_VSP_BDZV = new TaldeVik.DBDatei("VSP_BDZV");
                }

                if (!m_VSP_BDZV.isValid()) return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
                m_VSP_BDZV.select("VSP_BDZV");

                // rErrorcode is not changed after this point, so a run that reaches the end of the
                // try returns Done.
                rErrorcode = HisCloudLib.Basis.Errorcode.iTypConvert_Done;

                string strBestellnummer = getBestNr().Trim();
                // Builds a format string from the POS field length: with length 3 the result is
                // "{0:D03}", which turns position 7 into "007", the form used in the table keys
                // and in the SQL position parameter.
                string strPosFormat = string.Format("{{0:D0{0}}}", m_VSP_BEST.GetFeldLen("POS"));

                // The filter finds the position by order number, master branch and position, and
                // only while it is not rejected, not z-cancelled and not delivered. Unless
                // bFilialStornierung is set it must also be not yet accepted, not cancelled,
                // without ready documents and not printed, so a branch cancellation can still
                // reject positions in those later states.
                string strPosJoin = " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                string strPosWhere = " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                strPosWhere += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                strPosWhere += " AND position = @posposition";
                strPosWhere += " AND pos_abgelehnt is null";
                if (!bFilialStornierung)
                {
                    strPosWhere += " AND pos_angenommen is null";
                }
                if (!bFilialStornierung)
                {
                    strPosWhere += " AND pos_storniert is null";
                }
                strPosWhere += " AND pos_zstorniert is null";
                if (!bFilialStornierung)
                {
                    strPosWhere += " AND pos_dokumentebereit is null";
                }
                if (!bFilialStornierung)
                {
                    strPosWhere += " AND pos_gedruckt is null";
                }
                strPosWhere += " AND pos_ausgeliefert is null";

                // Collects, only when bMitNeuverteilung is set, the fully rejected positions and
                // the split-off remainder of partly confirmed ones; they are redistributed after
                // the loop.
                List<AI_VersandBestellung.STRUC_DOKUMENT_POS> listRedirectDok = new List<AI_VersandBestellung.STRUC_DOKUMENT_POS>();
                 
                //Alle Positionen ohne Bestand in VSP_BSTDZV lesen
                foreach (int iPos in slPos.Keys)
                {
                    // Example: with the "{0:D03}" format, key 12 becomes "012", and the seek key
                    // is the trimmed order number followed by "012".
                    string strPos = string.Format(strPosFormat, iPos);

                    // A position missing from VSP_BEST stops the loop at once with NotDone;
                    // positions after it in slPos are not processed.
                    if (m_VSP_BEST.HISSeek(strBestellnummer + strPos) != TaldeVik.DBCode.__r4success)
                        return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;

                    // An empty FILIALE falls back to the selling branch, which then also serves as
                    // the master branch in the SQL filter.
                    string strFiliale = m_VSP_BEST.GetTrim("FILIALE");

                    if (strFiliale.Length == 0)
                        strFiliale = getVerkFil().Trim();

                    if (strVerkBestNr == null)
                        strVerkBestNr = strFiliale;

                    // The value from slPos is the confirmed quantity: above zero keeps that amount
                    // and rejects the rest, while zero or below takes the rejection branch of the
                    // update.
                    int iAnzahl = slPos[iPos];

                    pSqlCmd.CommandText = "UPDATE bestellpositionen";
                    pSqlCmd.CommandText += strPosJoin;
                    // With a positive quantity both mengeist and mengesoll become the confirmed
                    // amount. Otherwise the row is stamped as rejected with that quantity as
                    // mengeist, and a branch cancellation also clears the acceptance and stamps it
                    // as cancelled.
                    if (iAnzahl > 0)
                    {
                        pSqlCmd.CommandText += " SET mengeist = @posmenge, mengesoll = @posmenge";
                    }
                    else
                    {
                        pSqlCmd.CommandText += " SET pos_abgelehnt = CURRENT_TIMESTAMP, mengeist = @posmenge";
                        if (bFilialStornierung)
                        {
                            pSqlCmd.CommandText += ", pos_angenommen = NULL, pos_storniert = CURRENT_TIMESTAMP";
                        }

                    }
                    pSqlCmd.CommandText += strPosWhere;

                    // Clearing is needed because the same command object carries the parameters of
                    // the previous position.
                    pSqlCmd.Parameters.Clear();
                    pSqlCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);
                    pSqlCmd.Parameters.Add("@bestmasterfiliale", strFiliale);
                    pSqlCmd.Parameters.Add("@posposition", strPos);
                    pSqlCmd.Parameters.Add("@posmenge", iAnzahl);

                    // No affected row means the position no longer matched the filter, for example
                    // because it was already rejected or delivered; the call then ends with
                    // iTypConvert_Failed through the outer catch.
                    if (pSqlCmd.ExecuteNonQuery() <= 0)
                        throw new Exception("Es konnte keine Bestandsablehnung erfolgen.")
                        {
                            Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                        };

                    // Everything below, the VSP_BDZV update, the split, the redistribution entry
                    // and the goods transfer, only happens when a DZV record exists for this
                    // position; without one only the SQL update above remains.
                    if (m_VSP_BDZV.HISSeek(strBestellnummer + strPos) == TaldeVik.DBCode.__r4success)
                    {
                        // The record is locked before any Put and unlocked after the date and time
                        // are written.
                        if (!m_VSP_BDZV.HISLock())
                            throw new Exception("Es konnte keine Bestandsablehnung erfolgen.")
                            {
                                Data = { { 0, HisCloudLib.Basis.Errorcode.LockedFile } },
                            };

                        // The record is assigned to the position's branch in DZV mode and its
                        // quantity reset to 0, whatever amount was confirmed.
                        m_VSP_BDZV.Put("FILIALE", strFiliale);
                        m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                        m_VSP_BDZV.Put("MENGE", 0);

                        // Only exactly zero counts as full rejection here; the whole ordered
                        // BEST_MENGE of the position goes into the redistribution list.
                        if (iAnzahl == 0)                                   //alles abgelehnt
                        {
                            m_VSP_BDZV.Put("STATUS", STATUS_DZV_NICHT_LIEFERBAR);

                            if (bMitNeuverteilung)
                            {
                                AI_VersandBestellung.STRUC_DOKUMENT_POS str_REDIrect_Doc = new AI_VersandBestellung.STRUC_DOKUMENT_POS();
                                str_REDIrect_Doc.iPos = m_VSP_BEST.GetInt("POS");
                                str_REDIrect_Doc.strIartNr = m_VSP_BEST.GetStr("IARTNR");
                                str_REDIrect_Doc.iGroePos = m_VSP_BEST.GetInt("GROEPOS");
                                str_REDIrect_Doc.iMenge = m_VSP_BEST.GetInt("BEST_MENGE");
                                listRedirectDok.Add(str_REDIrect_Doc);
                            }
                        }
                        else if (iAnzahl > 0)                               //es kann nur ein Teil abgelehnt worden sein
                        {
                            // teilePosition receives the position, its current status as both
                            // status arguments, the ordered and the confirmed quantity; its result
                            // is used as the number of the new position, and a result of zero or
                            // below aborts with code 100. Example: ordered 5, confirmed 2 gives a
                            // redistribution entry of 3 for the new position.
                            int iStat = m_VSP_BEST.GetInt("STATUS");
                            int iPosWithoutstock = teilePosition(m_VSP_BEST.GetTrim("POS"), iStat, iStat, m_VSP_BEST.GetInt("BEST_MENGE"), iAnzahl);

                            if (iPosWithoutstock <= 0)
                                throw new Exception("Es konnte keine Bestandsablehnung erfolgen. Positiosteilung gescheitert.")
                                {
                                    Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                                };

                            if (bMitNeuverteilung)
                            {
                                AI_VersandBestellung.STRUC_DOKUMENT_POS str_REDIrect_Doc = new AI_VersandBestellung.STRUC_DOKUMENT_POS();
                                str_REDIrect_Doc.iPos = iPosWithoutstock;
                                str_REDIrect_Doc.strIartNr = m_VSP_BEST.GetStr("IARTNR");
                                str_REDIrect_Doc.iGroePos = m_VSP_BEST.GetInt("GROEPOS");
                                str_REDIrect_Doc.iMenge = m_VSP_BEST.GetInt("BEST_MENGE") - iAnzahl;
                                listRedirectDok.Add(str_REDIrect_Doc);
                            }

                            // A second order object for the same order number creates the VSP
                            // record of the new position through DZVinsertSatzBestPos; afterwards
                            // the new position's SQL row is stamped as rejected with mengeist 0,
                            // using the same filter and the same number width.
                            using (var pVersandBest = new AI_VersandBestellungCS(strBestellnummer))
                            {
                                string strPosNew = string.Format(string.Format("{{0:D0{0}}}", m_VSP_BEST.GetFeldLen("POS")), iPosWithoutstock);

                                // Failures while inserting or rejecting the split-off position are
                                // passed on to the outer catch, which returns the error code.
                                try
                                {
                                    if (pVersandBest.DZVinsertSatzBestPos(strPosNew, false))
                                    {
                                        using (var pSqlPosCmd = new HisSqlLib.HisCommand(ref pDBConnection))
                                        {
                                            pSqlPosCmd.CommandText = "UPDATE bestellpositionen";
                                            pSqlPosCmd.CommandText += strPosJoin;
                                            pSqlPosCmd.CommandText += " SET pos_abgelehnt = CURRENT_TIMESTAMP, mengeist = @posmenge";
                                            pSqlPosCmd.CommandText += strPosWhere;

                                            pSqlPosCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);
                                            pSqlPosCmd.Parameters.Add("@bestmasterfiliale", strFiliale);
                                            pSqlPosCmd.Parameters.Add("@posposition", strPosNew);
                                            pSqlPosCmd.Parameters.Add("@posmenge", 0);

                                            if (pSqlPosCmd.ExecuteNonQuery() <= 0)
                                                throw new Exception("Es konnte keine Bestandsablehnung erfolgen.")
                                                {
                                                    Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                                                };
                                        }
                                    }
                                    else
                                        throw new Exception("Es konnte keine Bestandsablehnung erfolgen.")
                                        {
                                            Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                                        };
                                }
                                catch (Exception)
                                {
                                    throw;
                                }
                            }
                        }

                        // ZEIT is stored as HHMMSS, so 9:05:07 is written as "090507"; DATUM comes
                        // from the same DateTime value.
                        DateTime dtNow = DateTime.Now;

                        m_VSP_BDZV.PutDatum("DATUM", dtNow);
                        m_VSP_BDZV.Put("ZEIT", string.Format("{0:D02}{1:D02}{2:D02}", dtNow.Hour, dtNow.Minute, dtNow.Second));

                        m_VSP_BDZV.unlock();

                        // A goods transfer is only created for redistribution when the position's
                        // branch differs from the selling branch, because the position can no
                        // longer be delivered from there.
                        if (bMitNeuverteilung && strFiliale != getVerkFil().Trim())
                        {
                            //Nach der Ablehnung ist die Position nicht mehr lieferbar. Deshalb die Warenverschiebung erzeugen
                            if (pIART_Umlagern == null)
                            {
                                // One transfer object is created on first need and reused for the
                                // following positions; the finally block disposes it.
                                pIART_Umlagern = new AI_Umlager();
                            }

                            // Holds one quantity per size; only the slot at GROEPOS minus one gets
                            // the unconfirmed rest. Example: GROEPOS 3, ordered 5, confirmed 2
                            // gives slot 2 the value 3 and all other slots 0; a GROEPOS outside 1
                            // to MaxGroesse leaves every slot at 0.
                            int[] iAnzAbt = new int[AI_Einstellungen.MaxGroesse];
                            int iGroePos = m_VSP_BEST.GetInt("GROEPOS");

                            for (int i = 0; i < iAnzAbt.Length; i++)
                            {
                                if (i == iGroePos - 1)
                                {
                                    iAnzAbt[i] = m_VSP_BEST.GetInt("BEST_MENGE") - iAnzahl;
                                }
                                else
                                {
                                    iAnzAbt[i] = 0;
                                }
                            }

                            string strNewBestNr = null;

                            try
                            {
                                // Transfers from the selling branch to the position's branch; both
                                // numbers are converted inside the try, so a conversion error and
                                // any failure of the transfer are swallowed and do not stop the
                                // rejection.
                                pIART_Umlagern.erzeugeWarenverschiebung(m_VSP_BEST.GetStr("IARTNR"), Convert.ToInt32(getVerkFil().Trim()), Convert.ToInt32(strFiliale), iAnzAbt, AI_Umlager.ArtUmlager, false, out strNewBestNr, true);
                            }
                            catch (Exception)
                            {
                                //                                Zunächst wird auf einen Rücksetzer verzichtet. Kommt darauf an wo der Fehler herkam.
                            }
                        }
                    }
                } //Ende foreach pos

                // After all positions: collects the branches that rejected the same article and
                // size today, adds strVerkBestNr, passes the list with the positions to
                // DZVNeuverteilungPos and then releases the papers on the still open connection.
                if (bMitNeuverteilung)
                {
                    List<string> arrFilialen = new List<string>();

                    using (HisSqlLib.HisCommand pSqlFilCmd = new HisSqlLib.HisCommand(ref pDBConnection))
                    {
                        //Welche Filialen logen für die einzelnen Positionen in dieser und den letzten TAge Ablehnungen vor?
                        string strFilialenBereitsAbgeleht = string.Format("{{0:D0{0}}}", MiroRo.Basisdaten.AI_Filiale.getLenNummer());
                        // The branch numbers from the query are zero-padded to the branch number
                        // length, e.g. length 3 turns 12 into "012", and each one is added to
                        // arrFilialen only once.
                        foreach (var doc in listRedirectDok)
                        {
                            pSqlFilCmd.CommandText = "SELECT bestellungen.masterfiliale FROM bestellpositionen";
                            pSqlFilCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                            // DATE(pos_abgelehnt) = CURRENT_DATE restricts the match to rejections
                            // stamped today, for any order with the same article number and size
                            // index.
                            pSqlFilCmd.CommandText += " WHERE DATE(pos_abgelehnt) = CURRENT_DATE AND ziartnr = @posziartnr AND zgrindex = @poszgrindex";
                            pSqlFilCmd.Parameters.Clear();
                            pSqlFilCmd.Parameters.Add("@posziartnr", doc.strIartNr);
                            pSqlFilCmd.Parameters.Add("@poszgrindex", doc.iGroePos);
                            HisSqlLib.HisDataReader pReader = pSqlFilCmd.ExecuteReader();

                            while (pReader.read())
                            {
                                string strFiliale = string.Format(strFilialenBereitsAbgeleht, pReader.getInt("masterfiliale"));
                                if (!arrFilialen.Contains(strFiliale))
                                {
                                    arrFilialen.Add(strFiliale);
                                }
                            }

                            // The reader is closed before the next pass because the same command
                            // is reused for the next document.
                            pReader.close();

                            if (!arrFilialen.Contains(strVerkBestNr))
                            {
                                arrFilialen.Add(strVerkBestNr);
                            }
                        }
                    }

                    // DZVDokumenteBereitStellenPos gets the connection by ref, so it does not open
                    // its own; exceptions it throws reach the outer catch of this method.
                    DZVNeuverteilungPos(listRedirectDok, arrFilialen);

                    //für Neuverteilung neue Papiere sofort erzeugen
                    DZVDokumenteBereitStellenPos(ref pDBConnection);
                }

                return rErrorcode;
            }
            catch (Exception err)
            {
                // Logs the error, then returns the Errorcode from Data[0]; exceptions without
                // data, or whose Data[0] cannot be cast to an Errorcode, give NotDone.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)));    // DZV DArlg. Verk oD& Bst.$ Dat.$

                if (err.Data == null || err.Data.Count == 0) return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
                try
                {
                    return (HisCloudLib.Basis.Errorcode)err.Data[0];
                }
                catch
                {
                    return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
                }
            }
            finally
            {
                // Runs on every exit, including the early returns; the connection is closed only
                // while open and is always disposed.
                if (pIART_Umlagern != null)
                {
                    pIART_Umlagern.Dispose();
                }

                if (pSqlCmd != null)
                {
                    pSqlCmd.Dispose();
                }

                if (pDBConnection != null)
                {
                    if (pDBConnection.State == ConnectionState.Open)
                    {
                        pDBConnection.close();
                    }
                    pDBConnection.Dispose();
                    pDBConnection = null;
                }
            }
        }

        /// <summary>
        /// Wird in der Zentrale aufgerufen, wenn die Filiale Positionen bestätigt oder abgelehnt hat
        /// Die Positionen mit Bestand sollen auf jeden Fall ausgeliefert werden.
        /// </summary>
        public static HisCloudLib.Basis.Errorcode DZVbestaetigeVersandPos(string strBestNr, List<int> listPos)
        {
            return HisCloudLib.Basis.Errorcode.iTypConvert_NotDone;
        }

        /// <summary>
        /// Creates a temporary order object and passes a null connection, so the private method
        /// opens and closes its own; bVonZentrale true allows the invoice fallback for orders with
        /// several branches.
        /// </summary>
        public static bool DZVDokumenteBereitStellenPosZentral(string strBestNr)
        {
            using (AI_VersandBestellungCS pBestellung = new AI_VersandBestellungCS(strBestNr))
            {
                HisSqlLib.HisConnection pDBConnection = null;
                return pBestellung.DZVDokumenteBereitStellenPos(ref pDBConnection, true);
            }
        }


        /// <summary>
        /// Same wrapper without the central flag, so an order whose invoice cannot be created fails
        /// with code 104.
        /// </summary>
        protected static bool DZVDokumenteBereitStellenPos(string strBestNr)
        {
            using (AI_VersandBestellungCS pBestellung = new AI_VersandBestellungCS(strBestNr))
            {
                HisSqlLib.HisConnection pDBConnection = null;
                return pBestellung.DZVDokumenteBereitStellenPos(ref pDBConnection);
            }
        }
        /// <summary>
        /// DZV-Papiere bereitstellen
        /// Dokument wird erst angelegt wenn alle Positionen beantwortet sind
        /// ohne Bestandsantwort gelten auch die Positionen als beantwortet
        /// </summary>
        /// <param name="InConnection">offene Verbindung oder null</param>
        private bool DZVDokumenteBereitStellenPos(ref HisSqlLib.HisConnection InConnection, bool bVonZentrale = false)
        {
            // pDBConnection stays null when the caller passes a connection, so the finally block
            // closes only a connection this method opened.
            HisSqlLib.HisServer.Datenbank pDB_Database = null;
            HisSqlLib.HisServer pDBSrv_Database = null;
            HisSqlLib.HisConnection pDBConnection = null;

            try
            {
                // A failed open throws an ApplicationException with Failed; other exceptions while
                // opening are logged and wrapped with Errorcode.Exception. ApplicationException is
                // rethrown unchanged so it is not wrapped twice.
                if (InConnection == null)
                {
                    try
                    {
                        if (DZVopenDB(out pDB_Database, out pDBSrv_Database, out pDBConnection) == false)
                        {
                            DBCode.Write_Prot(DBCode.DBGetText(26, 4, 71, getBestNr()));                 // "DZV Papiere bereitstellen" + Bestellung filter.Text
                            throw new ApplicationException(DBCode.DBGetText(26, 4, 71, getBestNr()))
                            {
                                Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                            };
                        }
                    }
                    catch (ApplicationException)
                    {
                        throw;
                    }
                    catch (Exception err)
                    {
                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)));    // DZV DArlg. Verk oD& Bst.$ Dat.$
                        throw new ApplicationException(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)))
                        {
                            Data = { { 0, HisCloudLib.Basis.Errorcode.Exception } },
                        };
                    }
                }

                string strBestellnummer = getBestNr().Trim();

                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new TaldeVik.DBDatei("VSP_BEST");
                }

                // A table that cannot be opened, and a missing DZV record for the order, all throw
                // with code 100.
                if (!m_VSP_BEST.isValid())
                    throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                    {
                        Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                    };
                m_VSP_BEST.select("VSP_BNP");


                if (m_VSP_BDZV == null)
                {
                    m_VSP_BDZV = new TaldeVik.DBDatei("VSP_BDZV");
                }

                if (!m_VSP_BDZV.isValid())
                    throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                    {
                        Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                    };
                m_VSP_BDZV.select("VSP_BDZV");


                // Seeking with the order number alone positions on the first DZV record of the
                // order.
                if (m_VSP_BDZV.HISSeek(strBestellnummer) != TaldeVik.DBCode.__r4success)
                    throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                    {
                        Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                    };

                // iGes counts every DZV record of the order, iMA the answered ones, iNL the
                // confirmed-not-deliverable or delivered ones whose order position is no longer
                // deliverable; records with other statuses count only in iGes.
                int iGes = 0;
                int iNL = 0;
                int iMA = 0;

                // The body runs at least once, then moves on while the next record still belongs
                // to the order. Example: one accepted record, one confirmed-not-deliverable record
                // with a no-longer-deliverable position and one unanswered record give iGes 3, iMA
                // 1, iNL 1, so the check below returns false.
                do
                {
                    DZV_STATUS iStatus = (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS");
                    if (iStatus == DZV_STATUS.STATUS_DZV_NICHT_LIEFERBAR_BESTAETIGT ||       //Einzelne Pos ausgeliefert
                        iStatus == DZV_STATUS.STATUS_DZV_AUSGELIEFERT)
                    {
                        if (m_VSP_BEST.HISSeek(strBestellnummer + m_VSP_BDZV.GetStr("POS")) != TaldeVik.DBCode.__r4success)
                            throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                            {
                                Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                            };

                        if (m_VSP_BEST.GetInt("STATUS") == STATUS_BESTPOS_NICHTMEHR_LIEFERBAR)
                        {
                            iNL++;
                        }
                    }
                    else if (iStatus == DZV_STATUS.STATUS_DZV_ANGENOMMEN_AZ ||      //00x Gestellt 
                             iStatus == DZV_STATUS.STATUS_DZV_ANGENOMMEN_DZV)
                    {
                        iMA++;
                    }
                    else if (iStatus == DZV_STATUS.STATUS_DZV_NICHT_LIEFERBAR_AZ ||    //Auf Unlieferslp oder Ungestell eingestellt (3xx)
                                  iStatus == DZV_STATUS.STATUS_DZV_AUSGELIEFERT_VOR_BESTTIGT ||
                        iStatus == DZV_STATUS.STATUS_DZV_AUSGELIEFERT_ANGENOMMEN)
                    {
                        iMA++;
                    }
                    else
                    {
                        // dann könnte die DZV Antwort wegen Zeitüberschreitung fehlen
                    }
                    iGes++;
                    m_VSP_BDZV.HISSkip();
                } while (m_VSP_BDZV.GetStr("BESTNR") == strBestellnummer && !m_VSP_BDZV.eof());

                // False means papers are not due yet; nothing has been changed at this point.
                if (iGes != iMA + iNL)
                {
                    return false;			//	ret:= true; nur wenn alle DZV beantw
                }

                // A position still in the undefined status also returns false; when the order has
                // no VSP_BEST record this check is skipped.
                if (m_VSP_BEST.HISSeek(strBestellnummer) == TaldeVik.DBCode.__r4success)
                {
                    do
                    {
                        if (m_VSP_BEST.GetInt("STATUS") == STATUS_BESTPOS_UNDEFINIERT)
                        {
                            return false;		//	ret:= true; nur wenn alle DZV beantw
                        }
                        m_VSP_BEST.HISSkip();
                    } while (!m_VSP_BEST.eof() && m_VSP_BEST.GetTrim("BESTNR") == strBestellnummer);
                }

                // Second pass over the order's DZV records: accepted records are switched to
                // STATUS_DZV_NICHT_LIEFERBAR_AZ and written with SchreibeAZ, so a later call
                // counts them in iMA again.
                if (m_VSP_BDZV.HISSeek(strBestellnummer) != TaldeVik.DBCode.__r4success)
                    throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                    {
                        Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                    };

                do
                {
                    DZV_STATUS iStatus = (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS");
                    if (iStatus == DZV_STATUS.STATUS_DZV_ANGENOMMEN_AZ ||
                        iStatus == DZV_STATUS.STATUS_DZV_ANGENOMMEN_DZV)
                    {
                        // Only records in DZV branch mode also get pos_dokumentebereit stamped in
                        // SQL, and only when the row is accepted and in no later state; no
                        // affected row aborts with Failed.
                        if (m_VSP_BDZV.GetInt("FIL_MODUS") == AI_Filiale.DZV_Modus_DZV)
                        {
                            // A new command per record, on this method's connection or the
                            // caller's one, disposed in the finally block below.
                            HisSqlLib.HisCommand pSqlCmd = null;
                            try
                            {
                                if (InConnection == null)
                                {
                                    pSqlCmd = new HisSqlLib.HisCommand(ref pDBConnection);
                                }
                                else
                                {
                                    pSqlCmd = new HisSqlLib.HisCommand(ref InConnection);
                                }

                                string strPosJoin = " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                                string strPosWhere = " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                                strPosWhere += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                                strPosWhere += " AND position = @posposition";
                                strPosWhere += " AND pos_abgelehnt is null";
                                strPosWhere += " AND pos_angenommen is not null";
                                strPosWhere += " AND pos_storniert is null";
                                strPosWhere += " AND pos_zstorniert is null";
                                strPosWhere += " AND pos_dokumentebereit is null";
                                strPosWhere += " AND pos_gedruckt is null";
                                strPosWhere += " AND pos_ausgeliefert is null";

                                pSqlCmd.CommandText = "UPDATE bestellpositionen";
                                pSqlCmd.CommandText += strPosJoin;
                                pSqlCmd.CommandText += " SET pos_dokumentebereit = CURRENT_TIMESTAMP";
                                pSqlCmd.CommandText += strPosWhere;

                                pSqlCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);
                                pSqlCmd.Parameters.Add("@bestmasterfiliale", m_VSP_BDZV.GetStr("FILIALE"));
                                pSqlCmd.Parameters.Add("@posposition", m_VSP_BDZV.GetStr("POS"));

                                if (pSqlCmd.ExecuteNonQuery() <= 0)
                                    throw new Exception("Es konnte keine Freigabe der Versandpapiere  erfolgen.")
                                    {
                                        Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                                    };
                            }
                            catch (ApplicationException)
                            {
                                throw;
                            }
                            catch (Exception err)
                            {
                                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, strBestellnummer, err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)));    // DZV DArlg. Verk oD& Bst.$ Dat.$
                                new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer)).Data.Add(0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed);
                                throw err;
                            }
                            finally
                            {
                                if (pSqlCmd != null)
                                {
                                    pSqlCmd.Dispose();
                                }
                            }
                        }

                        // The status is changed under lock and written with SchreibeAZ before
                        // unlocking.
                        if (!m_VSP_BDZV.HISLock())
                            throw new Exception(DBCode.DBGetText(26, 4, 71, strBestellnummer))                  // "DZV Papiere bereitstellen" + Bestellung filter.Text
                            {
                                Data = { { 0, (HisCloudLib.Basis.Errorcode)100 } },
                            };

                        m_VSP_BDZV.Put("STATUS", STATUS_DZV_NICHT_LIEFERBAR_AZ);

                        m_VSP_BDZV.SchreibeAZ();

                        m_VSP_BDZV.unlock();
                    }
                    m_VSP_BDZV.HISSkip();
                } while (m_VSP_BDZV.GetStr("BESTNR") == strBestellnummer && !m_VSP_BDZV.eof());

                // Invoices are only created and printed when at least one record counted as
                // answered in iMA.
                if (iMA > 0)
                {
                    STRUC_RECH[] arrRechnung = null;

                    string strRechNr = this.erzeugeRechnung(false, false, null);
                    // A null or empty invoice number fails with code 104, except from the central,
                    // which then falls back to the existing invoices from getRechnungen and fails
                    // only when there are none.
                    if (strRechNr == null || strRechNr == string.Empty)
                    {
                        if (bVonZentrale)       //Es können unterschiedliche Filialen in einer Bestellung sein
                        {
                            arrRechnung = getRechnungen(false);
                            if (arrRechnung.Length == 0)
                            {
                                throw new Exception(string.Format("Es konnte keine Rechnung für die Bestellung {0} erzeugt werden.", strBestellnummer))
                                {
                                    Data = { { 0, (HisCloudLib.Basis.Errorcode)104 } },
                                };
                            }
                        }
                        else
                        {
                            throw new Exception(string.Format("Es konnte keine Rechnung für die Bestellung {0} erzeugt werden.", strBestellnummer))
                            {
                                Data = { { 0, (HisCloudLib.Basis.Errorcode)104 } },
                            };
                        }
                    }

                    // In the central fallback each invoice with status created or created and paid
                    // is printed and others are skipped; otherwise the newly created invoice is
                    // printed. Any failed print aborts with code 104.
                    if (bVonZentrale && arrRechnung != null)
                    {
                        foreach (AI_VersandBestellung.STRUC_RECH hlpRech in arrRechnung)
                        {
                            if (hlpRech.m_iStatus == STATUS_RECH_ERZEUGT || hlpRech.m_iStatus == STATUS_RECH_ERZEUGT_BEZAHLT)
                            {
                                if (!druckeRechnung(hlpRech.m_strRechNr))
                                {
                                    throw new Exception(string.Format("Die Rechnung {0} konnte nicht gedruckt werden.", strRechNr))
                                    {
                                        Data = { { 0, (HisCloudLib.Basis.Errorcode)104 } },
                                    };
                                }
                            }
                        }
                    }
                    else
                    {
                        if (!druckeRechnung(strRechNr))
                        {
                            throw new Exception(string.Format("Die Rechnung {0} konnte nicht gedruckt werden.", strRechNr))
                            {
                                Data = { { 0, (HisCloudLib.Basis.Errorcode)104 } },
                            };
                        }
                    }
                }

                // True only after all records were released and any due invoice printed.
                return true;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // Closes and disposes only a connection opened here; a connection passed in by the
                // caller stays open.
                if (pDBConnection != null)
                {
                    if (pDBConnection.State == ConnectionState.Open)
                    {
                        pDBConnection.close();
                    }
                    pDBConnection.Dispose();
                    pDBConnection = null;
                }
            }
        }

        /// <summary>
        /// Abfrage der ermittelten Bestände der einzelnen Filialen
        /// </summary>
        public List<DZV_DB_Set> DZVgetDZVData()
        {
            // One entry per SQL row of the order, ordered by position and, within a position,
            // newest creation date first; a position can occur once per matching bestellungen row.
            List<DZV_DB_Set> ret = new List<DZV_DB_Set>();

            HisSqlLib.HisServer.Datenbank pDB_Database = null;
            HisSqlLib.HisServer pDBSrv_Database = null;
            HisSqlLib.HisConnection pDBConnection = null;

            try
            {
                try
                {
                    // Opening errors are handled as in DZVDokumenteBereitStellenPos: a failed open
                    // gives Failed, other exceptions are wrapped with Errorcode.Exception.
                    if (DZVopenDB(out pDB_Database, out pDBSrv_Database, out pDBConnection) == false)
                    {
                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 71, getBestNr()));                 // "DZV Papiere bereitstellen" + Bestellung filter.Text
                        throw new ApplicationException(DBCode.DBGetText(26, 4, 71, getBestNr()))
                        {
                            Data = { { 0, HisCloudLib.Basis.Errorcode.iTypConvert_Failed } },
                        };
                    }
                }
                catch (ApplicationException)
                {
                    throw;
                }
                catch (Exception err)
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)));    // DZV DArlg. Verk oD& Bst.$ Dat.$
                    throw new ApplicationException(DBCode.DBGetText(26, 4, 68, getBestNr(), err.Message + (err.InnerException != null ? "\n" + err.InnerException.Message : string.Empty)))
                    {
                        Data = { { 0, HisCloudLib.Basis.Errorcode.Exception } },
                    };
                }

                using (HisSqlLib.HisCommand pSqlCmd = new HisSqlLib.HisCommand(ref pDBConnection))
                {
                    // The position width comes from the VSP_BEST field definition through DBCode,
                    // so the table itself is not opened here.
                    string strPosFormat = string.Format("{{0:D0{0}}}", TaldeVik.DBCode.DBGetFeldLen("VSP_BEST", "POS"));
                    string strBestellnummer = getBestNr().Trim();

                    pSqlCmd.CommandText = "SELECT bestellpositionen.*, bestellungen.masterfiliale, bestellungen.erstelldatum FROM bestellpositionen";
                    pSqlCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                    pSqlCmd.CommandText += " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                    pSqlCmd.CommandText += " ORDER BY bestellpositionen.position,bestellungen.erstelldatum DESC";
                    pSqlCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);

                    HisSqlLib.HisDataReader reader = pSqlCmd.ExecuteReader();
                    while (reader.read())
                    {
                        // hlp is used without new, so every field is assigned on every path before
                        // it is added; null timestamps are stored as DateTime.MinValue, which
                        // callers can test instead of null.
                        DZV_DB_Set hlp;
                        hlp.m_strBestNr = strBestellnummer;
                        hlp.m_strPos = string.Format(strPosFormat, reader.GetInt32("position"));
                        hlp.m_strMasterFiliale = reader.getString("masterfiliale");
                        hlp.m_dtErstelldatum = reader.getDateTime("Erstelldatum");
                        hlp.m_iMengeSoll = reader.GetInt32("mengesoll");
                        hlp.m_iMengeIst = reader.GetInt32("mengeist");
                        if (reader.IsDBNull(reader.getOrdinal("pos_abgelehnt")))
                        {
                            hlp.m_dtPos_abgelehnt = DateTime.MinValue;
                        }
                        else
                        {
                            hlp.m_dtPos_abgelehnt = reader.getDateTime("pos_abgelehnt");
                        }
                        if (reader.IsDBNull(reader.getOrdinal("pos_angenommen")))
                        {
                            hlp.m_dtPos_angenommen = DateTime.MinValue;
                        }
                        else
                        {
                            hlp.m_dtPos_angenommen = reader.getDateTime("pos_angenommen");
                        }
                        if (reader.IsDBNull(reader.getOrdinal("pos_storniert")))
                        {
                            hlp.m_dtPos_storniert = DateTime.MinValue;
                        }
                        else
                        {
                            hlp.m_dtPos_storniert = reader.getDateTime("pos_storniert");
                        }
                        if (reader.IsDBNull(reader.getOrdinal("pos_zstorniert")))
                        {
                            hlp.m_dtPos_zstorniert = DateTime.MinValue;
                        }
                        else
                        {
                            hlp.m_dtPos_zstorniert = reader.getDateTime("pos_zstorniert");
                        }
                        if (reader.IsDBNull(reader.getOrdinal("pos_ausgeliefert")))
                        {
                            hlp.m_dtPos_ausgeliefert = DateTime.MinValue;
                        }
                        else
                        {
                            hlp.m_dtPos_ausgeliefert = reader.getDateTime("pos_ausgeliefert");
                        }
                        ret.Add(hlp);
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                if (pDBConnection != null)
                {
                    if (pDBConnection.State == ConnectionState.Open)
                    {
                        pDBConnection.close();
                    }
                    pDBConnection.Dispose();
                    pDBConnection = null;
                }
            }

            // Reached only without an exception; errors propagate to the caller after the finally
            // block has closed the connection.
            return ret;
        }
    }
}
