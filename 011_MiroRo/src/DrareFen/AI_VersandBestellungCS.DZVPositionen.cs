/*
 * Keeps the DZV state of an order's positions in step across two stores. One store is the local
 * record files VSP_BEST and VSP_BDZV, reached through DBDatei with a key of order number plus
 * position; the other is the SQL tables bestellungen and bestellpositionen, reached over a
 * connection from DZVopenDB. DZVinitPos puts a position up as a request to its branch,
 * DZVannehmenPosZentral and the protected DZVannehmenPos mark a position as accepted centrally or
 * by the branch, and DZVResetSatz can create shipping labels and then updates an order found by
 * invoice number. Static wrappers build an instance from an order number and hand over to the
 * instance methods. In the acceptance paths the SQL row is changed first and the VSP_BDZV record
 * after, under its lock, with automatic AZ writing switched off until SchreibeAZ; the batch path
 * turns failures into Errorcode values carried in the exception's Data under key 0.
 */
using System;
using System.Collections.Generic;
using System.IO;
using TaldeVik;
using HisCloudLib.Basis;
using HisSqlLib;
using System.Data;
using MiroRo.Basisdaten;
using PdfSharp;
using PdfSharp.Pdf;
using PdfSharp.Drawing;
using System.Net.Mail;
using System.Transactions;
using System.Net.Sockets;
using HisCloudLib;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Updates the order with invoice number strRechNr on the SQL side and, when asked, first
        /// creates its shipping label. Returns false when the instance is not valid or
        /// DZVRechnungVorhanden finds no match, otherwise whether the UPDATE changed any row.
        /// Errors are logged with text 26/4/46 and rethrown, and the connection is closed in
        /// finally in every case.
        /// </summary>
        public bool DZVResetSatz(string strRechNr, bool bErzeugeVersandlabel = true)
        {
            if (!istGueltig())
            {
                return false;
            }
            HisServer.Datenbank pDb = null;
            HisServer pSv = null;
            HisConnection pCn = null;
            try
            {
                // DZVopenDB hands out the connection in pCn; pDb and pSv serve only as its out
                // slots here. On failure the text 54 is logged and thrown, and the catch below
                // then logs a second time with text 46.
                if (!DZVopenDB(out pDb, out pSv, out pCn))
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 54, strRechNr));
                    throw new Exception(DBCode.DBGetText(26, 4, 54, strRechNr));
                }
                // Stays null when no label is created, e.g. when bErzeugeVersandlabel is false or
                // a label PDF already lies at getPDFFilePathLabel; then only the zstorniert UPDATE
                // runs.
                string strSendungsnummer = null;
                if (bErzeugeVersandlabel && !File.Exists(getPDFFilePathLabel(strRechNr)))
                {
                    string strPdfPath;
                    string strPdfRetourePath;
                    // erstelleLabel returns the shipment number and hands out the paths of the
                    // label PDF and the return-label PDF. A null or empty number aborts with text
                    // 26/4/47 before any file is moved or the database is touched.
                    strSendungsnummer = AI_VersandLabel.erstelleLabel(strRechNr, 1, out strPdfPath, out strPdfRetourePath);
                    if (strSendungsnummer == null || strSendungsnummer == string.Empty)
                    {
                        throw new Exception(DBCode.DBGetText(26, 4, 47));
                    }
                    // Moves the label to its place under the invoice number, creating the folder
                    // first. If the move throws and a file already exists at the target, that file
                    // is deleted and the move is tried once more; if no file is there, the
                    // exception is rethrown.
                    try
                    {
                        string strVerz = Path.GetDirectoryName(getPDFFilePathLabel(strRechNr));
                        if (!Directory.Exists(strVerz))
                        {
                            Directory.CreateDirectory(strVerz);
                        }
                        File.Move(strPdfPath, getPDFFilePathLabel(strRechNr));
                    }
                    catch (Exception)
                    {
                        if (File.Exists(getPDFFilePathLabel(strRechNr)))
                        {
                            File.Delete(getPDFFilePathLabel(strRechNr));
                            File.Move(strPdfPath, getPDFFilePathLabel(strRechNr));
                        }
                        else
                        {
                            throw;
                        }
                    }
                    // A return label is optional: only a non-blank path to an existing file is
                    // moved, with the same delete-and-retry rule as the main label.
                    if (strPdfRetourePath.Trim().Length > 0 && File.Exists(strPdfRetourePath))
                    {
                        try
                        {
                            string strVerz = Path.GetDirectoryName(getPDFFilePathLabelRet(strRechNr));
                            if (!Directory.Exists(strVerz))
                            {
                                Directory.CreateDirectory(strVerz);
                            }
                            File.Move(strPdfRetourePath, getPDFFilePathLabelRet(strRechNr));
                        }
                        catch (Exception)
                        {
                            if (File.Exists(getPDFFilePathLabelRet(strRechNr)))
                            {
                                File.Delete(getPDFFilePathLabelRet(strRechNr));
                                File.Move(strPdfRetourePath, getPDFFilePathLabelRet(strRechNr));
                            }
                            else
                            {
                                throw;
                            }
                        }
                    }
                }

                using (HisCommand pCmd = new HisCommand(ref pCn))
                {
                    // Returning false here still runs finally, so the connection is closed.
                    if (!DZVRechnungVorhanden(strRechNr, ref pCn))
                    {
                        return false;
                    }
                    // Writes the @zstorniert parameter, whose value is null, into zstorniert of
                    // the order carrying this invoice number.
                    pCmd.CommandText = string.Format("UPDATE bestellungen SET zstorniert = @zstorniert WHERE rechnungsnummer = @rechnungsnummer");
                    // With a new shipment number, a second statement in the same command stamps it
                    // on every position of that order, found through the subquery on the invoice
                    // number.
                    if (strSendungsnummer != null)
                    {
                        pCmd.CommandText += ";UPDATE bestellpositionen SET bestellpositionen.sendungsnummer = @sendungsnummer "
                                         +  "WHERE bestellung = (SELECT id FROM bestellungen WHERE rechnungsnummer = @rechnungsnummer)";
                    }
                    pCmd.Parameters.Clear();
                    pCmd.Parameters.Add("@rechnungsnummer", strRechNr.Trim());
                    pCmd.Parameters.Add("@zstorniert"     , null                   );
                    if (strSendungsnummer != null)
                    {
                        pCmd.Parameters.Add("@sendungsnummer", strSendungsnummer.Trim());
                    }
                    // True when ExecuteNonQuery reports at least one changed row for the command.
                    return (pCmd.ExecuteNonQuery() > 0);
                }
            }
            catch (Exception pExc)
            {
                // The log holds the message and, when there is one, the inner exception's message
                // on its own line.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 46, strRechNr, pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                throw;
            }
            finally
            {
                if (pCn != null)
                {
                    if (pCn.State == ConnectionState.Open)
                    {
                        pCn.close();
                    }
                    pCn.Dispose();
                }
            }
        }

        /// <summary>
        /// Builds an instance for order strBestNr, runs the instance DZVinitPos for position strPos
        /// and disposes the instance afterwards.
        /// </summary>
        public static bool DZVinitPos(string strBestNr, string strPos, bool bUpdateWennSatzVorhanden = false)
        {
            using (AI_VersandBestellungCS pCls = new AI_VersandBestellungCS(strBestNr))
            {
                return pCls.DZVinitPos(strPos, bUpdateWennSatzVorhanden);
            }
        }

        /// <summary>
        /// Puts one position up as a request to its branch in VSP_BDZV. Returns false when DZV is
        /// off (Modus 0 or less) or in invoice mode, when a record file is not valid, the position
        /// is missing or its status is not one of the three allowed, or DZVinsertSatzBestPos
        /// returns false. Returns true otherwise, also for branches not in DZV mode, where nothing
        /// is written.
        /// </summary>
        public bool DZVinitPos(string strPos, bool bUpdateWennSatzVorhanden = false)
        {
            if (AI_VersandParam.DZV.Modus <= 0)
            {
                return false;
            }
            if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
            {
                return false;
            }
            try
            {
                string strBestNr = getBestNr().Trim();

                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new DBDatei("VSP_BEST");
                }
                if (!m_VSP_BEST.isValid())
                {
                    return false;
                }

                // Index VSP_BNP is searched with order number and position joined, so strPos must
                // already have the stored width; the batch DZVannehmenPos pads it with zeros to
                // the POS field length.
                m_VSP_BEST.select("VSP_BNP");
                if (m_VSP_BEST.HISSeek(strBestNr + strPos) != DBCode.__r4success)
                {
                    return false;
                }
                int intDZV_STATUS = m_VSP_BEST.GetInt("STATUS");
                // Only positions awaiting a branch request, in work or deliverable may be put up
                // as a request.
                if (intDZV_STATUS != STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET && intDZV_STATUS != STATUS_BESTPOS_INBERABEITUNG && intDZV_STATUS != STATUS_BESTPOS_LIEFERBAR)
                {
                    return false;
                }
                // A blank FILIALE falls back to the order's selling branch.
                string strFiliale = m_VSP_BEST.GetTrim("FILIALE");
                if (strFiliale.Length == 0)
                {
                    strFiliale = getVerkFil().Trim();
                }
                // Stays 0 when the branch object is not valid; such a branch does not count as DZV
                // and the method returns true without writing.
                int intModus = 0;
                using (AI_Filiale pCls = AI_Filiale.getObject(strFiliale))
                {
                    if (pCls.istGueltig())
                    {
                        intModus = pCls.getOrModus();
                    }
                }

                if (intModus == AI_Filiale.DZV_Modus_DZV)
                {
                    if (m_VSP_BDZV == null)
                    {
                        m_VSP_BDZV = new DBDatei("VSP_BDZV");
                    }
                    if (!m_VSP_BDZV.isValid())
                    {
                        return false;
                    }

                    m_VSP_BDZV.select("VSP_BDZV");
                    // Switches automatic AZ writing off so the record is stamped only by the
                    // explicit SchreibeAZ; the former setting is returned and put back in finally.
                    bool isAutoAZ = m_VSP_BDZV.SetAutoAZ(false);
                    try
                    {
                        // DZVinsertSatzBestPos runs first; if it returns false, the method ends
                        // with false before any VSP_BDZV record is written.
                        if (!DZVinsertSatzBestPos(bUpdateWennSatzVorhanden))
                        {
                            return false;
                        }
                        // A new key gets an appended record with request counter 1; an existing
                        // key is locked and its counter raised.
                        if (m_VSP_BDZV.HISSeek(strBestNr + strPos) != DBCode.__r4success)
                        {
                            if (m_VSP_BDZV.NeuAppend() == DBCode.__r4success)
                            {
                                m_VSP_BDZV.Put("BESTNR", strBestNr);
                                m_VSP_BDZV.Put("POS", strPos);
                                m_VSP_BDZV.Put("FILIALE", strFiliale);
                                m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                                m_VSP_BDZV.Put("NR_ANFRAGE", 1);
                                m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.Anfragen_an_die_filiale);
                                DateTime dtNow = DateTime.Now;
                                m_VSP_BDZV.PutDatum("EXP_DATUM", dtNow);
                                // D02 pads each part to two digits, so 9:05:07 is stored as
                                // "090507".
                                m_VSP_BDZV.Put("EXP_ZEIT", string.Format("{0:D02}{1:D02}{2:D02}", dtNow.Hour, dtNow.Minute, dtNow.Second));
                                m_VSP_BDZV.SchreibeAZ();
                                m_VSP_BDZV.unlock();
                                // The appended record is flushed; the update branch below only
                                // unlocks.
                                m_VSP_BDZV.flush();
                            }
                        }
                        else
                        {
                            // If the lock cannot be taken, the record stays as it was and the
                            // method still returns true.
                            if (m_VSP_BDZV.HISLock())
                            {
                                m_VSP_BDZV.Put("FILIALE", strFiliale);
                                m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                                int intNrAnfrage = m_VSP_BDZV.GetInt("NR_ANFRAGE");
                                // Counts requests: a record with NR_ANFRAGE 2 gets 3, is set back
                                // to Anfragen_an_die_filiale and gets a fresh export date and
                                // time.
                                m_VSP_BDZV.Put("NR_ANFRAGE", intNrAnfrage + 1);
                                m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.Anfragen_an_die_filiale);
                                DateTime dtNow = DateTime.Now;
                                m_VSP_BDZV.PutDatum("EXP_DATUM", dtNow);
                                m_VSP_BDZV.Put("EXP_ZEIT", string.Format("{0:D02}{1:D02}{2:D02}", dtNow.Hour, dtNow.Minute, dtNow.Second));
                                m_VSP_BDZV.SchreibeAZ();
                                m_VSP_BDZV.unlock();
                            }
                        }
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                    finally
                    {
                        // Restores the AZ setting in every case, including the early false return
                        // and thrown exceptions.
                        if (m_VSP_BDZV != null)
                        {
                            m_VSP_BDZV.SetAutoAZ(isAutoAZ);
                        }
                    }
                }
                return true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Central confirmation of one position: stamps pos_angenommen on the open SQL row and
        /// moves its VSP_BDZV record to a centrally confirmed status, appending the record if it is
        /// missing. Returns false when DZV is off or in invoice mode, a file is not valid, or the
        /// position is missing or not in work or deliverable. Throws when the DZV status does not
        /// allow confirmation or a write fails; returns true otherwise, also for branches not in
        /// DZV mode, where nothing changes.
        /// </summary>
        public bool DZVannehmenPosZentral(string strPos)
        {
            if (AI_VersandParam.DZV.Modus <= 0)
            {
                return false;
            }
            if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
            {
                return false;
            }
            try
            {
                string strBestNr = getBestNr().Trim();

                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new DBDatei("VSP_BEST");
                }
                if (!m_VSP_BEST.isValid())
                {
                    return false;
                }

                m_VSP_BEST.select("VSP_BNP");
                if (m_VSP_BEST.HISSeek(strBestNr + strPos) != DBCode.__r4success)
                {
                    return false;
                }
                int intDZV_STATUS = m_VSP_BEST.GetInt("STATUS");
                // Unlike DZVinitPos, a position still awaiting a branch request is not accepted
                // here.
                if (intDZV_STATUS != STATUS_BESTPOS_INBERABEITUNG && intDZV_STATUS != STATUS_BESTPOS_LIEFERBAR)
                {
                    return false;
                }

                string strFiliale = m_VSP_BEST.GetTrim("FILIALE");
                if (strFiliale.Length == 0)
                {
                    strFiliale = getVerkFil().Trim();
                }
                // The ordered quantity is written as MENGE into VSP_BDZV below.
                int intMenge = m_VSP_BEST.GetInt("BEST_MENGE");

                bool bDZV_SatzVorhanden = false;
                int  intModus = 0;
                DZV_STATUS dzvStatus;

                if (m_VSP_BDZV == null)
                {
                    m_VSP_BDZV = new DBDatei("VSP_BDZV");
                }
                if (!m_VSP_BDZV.isValid())
                {
                    return false;
                }

                m_VSP_BDZV.select("VSP_BDZV");
                // An existing record supplies the mode from its stored FIL_MODUS; only without a
                // record is the branch asked.
                if (m_VSP_BDZV.HISSeek(strBestNr + strPos) == DBCode.__r4success)
                {
                    bDZV_SatzVorhanden = true;
                    intModus = m_VSP_BDZV.GetInt("FIL_MODUS");
                }
                else
                {
                    using (AI_Filiale pCls = AI_Filiale.getObject(strFiliale))
                    {
                        if (pCls.istGueltig())
                        {
                            intModus = pCls.getOrModus();
                        }
                    }
                }
                // Without a request record the line counts as untreated.
                dzvStatus = bDZV_SatzVorhanden ? (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS") : DZV_STATUS.noch_nicht_behandelt;

                if (intModus == AI_Filiale.DZV_Modus_DZV)
                {
                    // Only untreated, requested or branch-rejected positions can be confirmed; any
                    // other status throws in the default case.
                    switch (dzvStatus)
                    {
                        case DZV_STATUS.noch_nicht_behandelt:
                        case DZV_STATUS.Anfragen_an_die_filiale:
                        case DZV_STATUS.filialseitig_abgelehnt:
                            {
                                HisServer.Datenbank pDb = null;
                                HisServer pSv = null;
                                HisConnection pCn = null;
                                try
                                {
                                    // A connection that cannot be opened is logged with text 65
                                    // and thrown, then logged once more with text 66 by the catch
                                    // below.
                                    if (!DZVopenDB(out pDb, out pSv, out pCn))
                                    {
                                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 65, strBestNr, strPos));
                                        throw new Exception(DBCode.DBGetText(26, 4, 65, strBestNr, strPos));
                                    }
                                }
                                catch (Exception pExc)
                                {
                                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, strBestNr, pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                                    throw;
                                }
                                try
                                {
                                    using (HisCommand pCmd = new HisCommand(ref pCn))
                                    {
                                        // The SELECT looks for a position that is still open,
                                        // meaning all six pos_ stamp columns tested below are
                                        // null.
                                        pCmd.CommandText = "SELECT * FROM bestellpositionen";
                                        pCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                                        pCmd.CommandText += " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                                        pCmd.CommandText += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                                        pCmd.CommandText += " AND position = @posposition";
                                        pCmd.CommandText += " AND pos_abgelehnt is null";
                                        pCmd.CommandText += " AND pos_storniert is null";
                                        pCmd.CommandText += " AND pos_zstorniert is null";
                                        pCmd.CommandText += " AND pos_dokumentebereit is null";
                                        pCmd.CommandText += " AND pos_gedruckt is null";
                                        pCmd.CommandText += " AND pos_ausgeliefert is null";
                                        pCmd.Parameters.Add("@bestbestellnummer", strBestNr);
                                        pCmd.Parameters.Add("@bestmasterfiliale", strFiliale);
                                        pCmd.Parameters.Add("@posposition"      , strPos   );
                                        // With no open row, the SQL side is left alone and only
                                        // VSP_BDZV is updated. With one, the UPDATE must change a
                                        // row or it throws.
                                        if (pCmd.ExecuteScalar() != null)
                                        {
                                            // Reuses the parameters already bound, since the WHERE
                                            // clause repeats the SELECT filter.
                                            pCmd.CommandText = "UPDATE bestellpositionen";
                                            pCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                                            pCmd.CommandText += " SET pos_angenommen = CURRENT_TIMESTAMP";
                                            pCmd.CommandText += " WHERE bestellungen.bestellnummer = @bestbestellnummer and bestellungen.masterfiliale = @bestmasterfiliale and position = @posposition";
                                            pCmd.CommandText += " AND pos_abgelehnt is null";
                                            pCmd.CommandText += " AND pos_storniert is null";
                                            pCmd.CommandText += " AND pos_zstorniert is null";
                                            pCmd.CommandText += " AND pos_dokumentebereit is null";
                                            pCmd.CommandText += " AND pos_gedruckt is null";
                                            pCmd.CommandText += " AND pos_ausgeliefert is null";
                                            if (pCmd.ExecuteNonQuery() <= 0)
                                            {
                                                throw new Exception("Es konnte keine Bestandsbestätigung erfolgen.");
                                            }
                                        }
                                    }
                                }
                                catch (Exception pExc)
                                {
                                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, strBestNr, pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                                    throw;
                                }
                                finally
                                {
                                    // The connection is closed here, before the record file is
                                    // changed below.
                                    if (pCn != null)
                                    {
                                        if (pCn.State == ConnectionState.Open)
                                        {
                                            pCn.close();
                                        }
                                        pCn.Dispose();
                                    }
                                }
                                // Existing record: the lock must be taken or the method throws. A
                                // branch-rejected record becomes erneut_zentral_bestaetigt; any
                                // other allowed status becomes zentrale_mangelfrei_bestaetigt.
                                if (bDZV_SatzVorhanden)
                                {
                                    bool isAutoAZ = m_VSP_BDZV.SetAutoAZ(false);
                                    try
                                    {
                                        if (!m_VSP_BDZV.HISLock())
                                        {
                                            throw new Exception("Fehler beim Aktualisieren.");
                                        }
                                        m_VSP_BDZV.Put("FILIALE", strFiliale);
                                        m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                                        m_VSP_BDZV.Put("MENGE", intMenge);
                                        if (m_VSP_BDZV.GetInt("STATUS") == (int)DZV_STATUS.filialseitig_abgelehnt)
                                        {
                                            m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.erneut_zentral_bestaetigt);
                                        }
                                        else
                                        {
                                            m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.zentrale_mangelfrei_bestaetigt);
                                        }
                                        m_VSP_BDZV.SchreibeAZ();
                                        m_VSP_BDZV.unlock();
                                    }
                                    catch (Exception)
                                    {
                                        throw;
                                    }
                                    finally
                                    {
                                        if (m_VSP_BDZV != null)
                                        {
                                            m_VSP_BDZV.SetAutoAZ(isAutoAZ);
                                        }
                                    }
                                }
                                else
                                {
                                    // Missing record: it is appended directly as confirmed, with
                                    // request counter 1, and flushed.
                                    bool isAutoAZ = m_VSP_BDZV.SetAutoAZ(false);
                                    try
                                    {
                                        if (m_VSP_BDZV.NeuAppend() != DBCode.__r4success)
                                        {
                                            throw new Exception("Fehler beim Aktualisieren.");
                                        }
                                        m_VSP_BDZV.Put("BESTNR", strBestNr);
                                        m_VSP_BDZV.Put("POS", strPos);
                                        m_VSP_BDZV.Put("FILIALE", strFiliale);
                                        m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                                        m_VSP_BDZV.Put("MENGE", intMenge);
                                        m_VSP_BDZV.Put("NR_ANFRAGE", 1);
                                        m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.zentrale_mangelfrei_bestaetigt);
                                        m_VSP_BDZV.SchreibeAZ();
                                        m_VSP_BDZV.unlock();
                                        m_VSP_BDZV.flush();
                                    }
                                    catch (Exception)
                                    {
                                        throw;
                                    }
                                    finally
                                    {
                                        if (m_VSP_BDZV != null)
                                        {
                                            m_VSP_BDZV.SetAutoAZ(isAutoAZ);
                                        }
                                    }
                                }
                            }
                            break;
                        default:
                            throw new Exception("Es konnte keine Bestandsbestätigung erfolgen.");
                    }
                }
                return true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Branch acceptance of several positions of this order over one shared connection; slPos
        /// maps position number to actual quantity. Returns GENERAL_EXCEPTION when DZV is off or in
        /// invoice mode and CONNECTION_FAILED when no connection opens. Otherwise it returns the
        /// first code other than ALL_OK from the loop, or ALL_OK.
        /// </summary>
        public Errorcode DZVannehmenPos(SortedList<int, int> slPos)
        {
            if (AI_VersandParam.DZV.Modus <= 0)
            {
                return Errorcode.GENERAL_EXCEPTION;
            }
            if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
            {
                return Errorcode.GENERAL_EXCEPTION;
            }
            HisServer.Datenbank pDb = null;
            HisServer pSv = null;
            HisConnection pCn = null;
            try
            {
                // Connection
                try
                {
                    if (!DZVopenDB(out pDb, out pSv, out pCn))
                    {
                        return Errorcode.CONNECTION_FAILED;
                    }
                }
                catch (Exception pExc)
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                    return Errorcode.CONNECTION_FAILED;
                }

                // Posbehandeln
                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new DBDatei("VSP_BEST");
                }
                if (!m_VSP_BEST.isValid())
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
                // Builds a format from the POS field width: a width of 3 gives "{0:D03}", so
                // position 7 is passed as "007", matching the VSP_BNP key.
                string strFormat = string.Format("{{0:D0{0}}}", m_VSP_BEST.GetFeldLen("POS"));
                Errorcode lerrRueckgabe = Errorcode.ALL_OK;
                // SortedList keys ascend, so the lowest position is handled first. The loop stops
                // at the first failure, and positions before it stay accepted; an empty list
                // returns ALL_OK.
                foreach (int iPos in slPos.Keys)
                {
                    // false makes this a branch acceptance. Passing the open connection means the
                    // overload neither opens nor closes one of its own.
                    lerrRueckgabe = DZVannehmenPos(string.Format(strFormat, iPos), slPos[iPos], false, ref pCn);
                    if (lerrRueckgabe != Errorcode.ALL_OK)
                    {
                        break;
                    }
                }
                return lerrRueckgabe;
            }
            catch (Exception pExc)
            {
                // The Errorcode travels in the exception's Data under key 0; an exception without
                // entries maps to GENERAL_EXCEPTION.
                if (pExc.Data == null || pExc.Data.Count == 0)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
                try
                {
                    // If key 0 is missing, the lookup yields null, the cast throws, and the inner
                    // catch answers GENERAL_EXCEPTION.
                    return (Errorcode)pExc.Data[0];
                }
                catch (Exception)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
            }
            finally
            {	// ConnectionDB
                if (pCn != null)
                {
                    if (pCn.State == ConnectionState.Open)
                    {
                        pCn.close();
                    }
                    pCn.Dispose();
                    pCn = null;
                }
            }
        }

        /// <summary>
        /// Branch acceptance by order number. A number shorter than LenBestNr is read as a 64-bit
        /// integer and padded with zeros, e.g. with LenBestNr 8, "1234" becomes "00001234"; if
        /// parsing throws, the number is used as given. An invalid order is logged and answered
        /// with INVALID_REQUEST.
        /// </summary>
        public static Errorcode DZVannehmenPos(string strBestNr, SortedList<int, int> slPos)
        {
            string strBestellnummer = strBestNr;
            if (strBestNr.Length < LenBestNr)
            {
                string strFormat = string.Format("{{0:D0{0}}}", LenBestNr);
                try
                {
                    strBestellnummer = string.Format(strFormat, Convert.ToInt64(strBestNr));
                }
                catch (Exception)
                {
                }
            }
            using (AI_VersandBestellungCS pCls = new AI_VersandBestellungCS(strBestellnummer))
            {
                if (!pCls.istGueltig())
                {
                    DBCode.Write_Prot("static DZVannehmenPos: Artikel NICHT gültig.");
                    return Errorcode.INVALID_REQUEST;
                }
                else
                {
                    DBCode.Write_Prot("static DZVannehmenPos: Artikel gültig.");
                }
                return pCls.DZVannehmenPos(slPos);
            }
        }

        /// <summary>
        /// Annehmen einer Position
        /// </summary>
        protected Errorcode DZVannehmenPos(string strPos, int iMengeIst, bool bZentral, ref HisConnection InConnection)
        {
            // Accepts one position, by the branch when bZentral is false or centrally otherwise,
            // and reports the outcome as an Errorcode instead of throwing. Uses InConnection when
            // given, else opens its own in pCn and closes it again. A missing or invalid file or
            // position gives GENERAL_EXCEPTION, a position no longer open on the SQL side
            // NOT_AVAILABLE, and a failed connection CONNECTION_FAILED.
            DBCode.Write_Prot("Start: DZVannehmenPos");

            HisServer.Datenbank pDb = null;
            HisServer pSv = null;
            HisConnection pCn = null;
            try
            {
                // Connection
                if (InConnection == null)
                {
                    try
                    {
                        if (!DZVopenDB(out pDb, out pSv, out pCn))
                        {
                            DBCode.Write_Prot(DBCode.DBGetText(26, 4, 67, getBestNr(), strPos));
                            throw new ApplicationException(DBCode.DBGetText(26, 4, 67, getBestNr(), strPos))
                            {
                                Data = { { 0, Errorcode.CONNECTION_FAILED } }
                            };
                        }
                    }
                    catch (ApplicationException)
                    {
                        throw;
                    }
                    catch (Exception pExc)
                    {
                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, getBestNr(), pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                        throw new ApplicationException(DBCode.DBGetText(26, 4, 68, getBestNr(), pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)))
                        {
                            Data = { { 0, Errorcode.CONNECTION_FAILED } }
                        };
                    }
                }

                // Posbehandeln
                string strBestellnummer = getBestNr().Trim();
                if (m_VSP_BEST == null)
                {
                    m_VSP_BEST = new DBDatei("VSP_BEST");
                }
                if (!m_VSP_BEST.isValid())
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
                m_VSP_BEST.select("VSP_BNP");
                if (m_VSP_BEST.HISSeek(strBestellnummer + strPos) != DBCode.__r4success)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
                int intDZV_STATUS = m_VSP_BEST.GetInt("STATUS");
                // Central acceptance requires the status in work or deliverable; branch acceptance
                // checks no status here.
                if (bZentral && intDZV_STATUS != STATUS_BESTPOS_INBERABEITUNG && intDZV_STATUS != STATUS_BESTPOS_LIEFERBAR)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }

                string strFiliale = m_VSP_BEST.GetTrim("FILIALE");
                if (strFiliale.Length == 0)
                {
                    strFiliale = getVerkFil().Trim();
                }
                // A quantity of 0 means as ordered: iMengeIst 0 with BEST_MENGE 5 records 5.
                if (iMengeIst == 0)
                {
                    iMengeIst = m_VSP_BEST.GetInt("BEST_MENGE");
                }

                bool bDZV_SatzVorhanden = false;
                int  intModus = 0;
                DZV_STATUS dzvStatus = DZV_STATUS.noch_nicht_behandelt;

                if (m_VSP_BDZV == null)
                {
                    m_VSP_BDZV = new DBDatei("VSP_BDZV");
                }
                if (!m_VSP_BDZV.isValid())
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }

                m_VSP_BDZV.select("VSP_BDZV");
                // An existing record supplies the status; without one it stays
                // noch_nicht_behandelt.
                if (m_VSP_BDZV.HISSeek(strBestellnummer + strPos) == DBCode.__r4success)
                {
                    bDZV_SatzVorhanden = true;
                    intModus = m_VSP_BDZV.GetInt("FIL_MODUS");
                    dzvStatus = (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS");
                }
                else
                {
                    using (AI_Filiale pCls = AI_Filiale.getObject(strFiliale))
                    {
                        if (pCls.istGueltig())
                        {
                            intModus = pCls.getOrModus();
                        }
                    }
                }

                // A central acceptance whose status has moved on throws without Data, so the outer
                // catch answers GENERAL_EXCEPTION.
                if (bZentral
                    && dzvStatus != DZV_STATUS.noch_nicht_behandelt
                    && dzvStatus != DZV_STATUS.Anfragen_an_die_filiale
                    && dzvStatus != DZV_STATUS.filialseitig_abgelehnt)
                {
                    throw new Exception("Es konnte keine Bestandsbestätigung erfolgen.");
                }

                HisCommand pCmd = null;
                try
                {
                    try
                    {
                        // The command runs on the own connection or on the caller's, whichever is
                        // in use.
                        if (InConnection == null)
                        {
                            pCmd = new HisCommand(ref pCn);
                        }
                        else
                        {
                            pCmd = new HisCommand(ref InConnection);
                        }
                        string strFrom  = " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                        string strWhere = " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                        strWhere += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                        strWhere += " AND position = @posposition";
                        strWhere += " AND pos_abgelehnt is null";
                        strWhere += " AND pos_storniert is null";
                        strWhere += " AND pos_zstorniert is null";
                        strWhere += " AND pos_dokumentebereit is null";
                        strWhere += " AND pos_gedruckt is null";
                        strWhere += " AND pos_ausgeliefert is null";
                        pCmd.CommandText = "SELECT * FROM bestellpositionen";
                        pCmd.CommandText += strFrom;
                        pCmd.CommandText += strWhere;
                        pCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);
                        pCmd.Parameters.Add("@bestmasterfiliale", strFiliale);
                        pCmd.Parameters.Add("@posposition"      , strPos);
                        // For branch acceptance, a position that is no longer open ends in
                        // NOT_AVAILABLE. Central acceptance goes on to the UPDATE, which uses the
                        // same filter, normally changes no row, and so also ends in NOT_AVAILABLE.
                        if (pCmd.ExecuteScalar() == null && !bZentral)
                        {
                            throw new Exception(DBCode.DBGetText(26, 4, 67, strBestellnummer, strPos))
                            {
                                Data = { { 0, Errorcode.NOT_AVAILABLE } }
                            };
                        }

                        // The UPDATE gets the parameters anew, as the other DZV updates do.
                        pCmd.Parameters.Clear();
                        pCmd.Parameters.Add("@bestbestellnummer", strBestellnummer);
                        pCmd.Parameters.Add("@bestmasterfiliale", strFiliale);
                        pCmd.Parameters.Add("@posposition"      , strPos);
                        // Only branch acceptance stores the actual quantity in mengeist.
                        if (!bZentral)
                        {
                            pCmd.Parameters.Add("@posmengeist"      , iMengeIst);
                        }
                        pCmd.CommandText = "UPDATE bestellpositionen";
                        pCmd.CommandText += strFrom;
                        pCmd.CommandText += " SET pos_angenommen = CURRENT_TIMESTAMP";
                        if (!bZentral)
                        {
                            pCmd.CommandText += ", mengeist = @posmengeist";
                        }
                        pCmd.CommandText += strWhere;
                        // An UPDATE that changes no row is answered with NOT_AVAILABLE through
                        // Data.
                        if (pCmd.ExecuteNonQuery() <= 0)
                        {
                            throw new Exception("Es konnte keine Bestandsbestätigung erfolgen.")
                            {
                                Data = { { 0, Errorcode.NOT_AVAILABLE } }
                            };
                        }
                    }
                    catch (ApplicationException)
                    {
                        throw;
                    }
                    catch (Exception pExc)
                    {
                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, strBestellnummer, pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                        throw;
                    }
                }
                finally
                {
                    if (pCmd != null)
                    {
                        pCmd.Dispose();
                    }
                }

                // The own connection is closed right after the SQL work, before the record file is
                // touched, and set to null so finally does not repeat it. With a caller's
                // connection, pCn is null and nothing happens.
                if (pCn != null)
                {
                    if (pCn.State == ConnectionState.Open)
                    {
                        pCn.close();
                    }
                    pCn.Dispose();
                    pCn = null;
                }

                // Only an existing VSP_BDZV record is updated; unlike DZVannehmenPosZentral, none
                // is created here. After a branch rejection the status becomes
                // erneut_zentral_bestaetigt or erneut_filialseitig_angenommen; otherwise it
                // becomes zentrale_mangelfrei_bestaetigt or filialseitig_angenommen, depending on
                // bZentral.
                if (bDZV_SatzVorhanden)
                {
                    bool isAutoAZ = m_VSP_BDZV.SetAutoAZ(false);
                    try
                    {
                        if (!m_VSP_BDZV.HISLock())
                        {
                            throw new Exception("Fehler beim Aktualisieren.");
                        }
                        m_VSP_BDZV.Put("FILIALE", strFiliale);
                        m_VSP_BDZV.Put("FIL_MODUS", AI_Filiale.DZV_Modus_DZV);
                        m_VSP_BDZV.Put("MENGE", iMengeIst);
                        if (m_VSP_BDZV.GetInt("STATUS") == (int)DZV_STATUS.filialseitig_abgelehnt)
                        {
                            m_VSP_BDZV.Put("STATUS", bZentral ? (int)DZV_STATUS.erneut_zentral_bestaetigt : (int)DZV_STATUS.erneut_filialseitig_angenommen);
                        }
                        else
                        {
                            m_VSP_BDZV.Put("STATUS", bZentral ? (int)DZV_STATUS.zentrale_mangelfrei_bestaetigt : (int)DZV_STATUS.filialseitig_angenommen);
                        }
                        // Only branch acceptance stamps DATUM and ZEIT, in the same six-digit form
                        // as the export time.
                        if (!bZentral)
                        {
                            DateTime dtNow = DateTime.Now;
                            m_VSP_BDZV.PutDatum("DATUM", dtNow);
                            m_VSP_BDZV.Put("ZEIT", string.Format("{0:D02}{1:D02}{2:D02}", dtNow.Hour, dtNow.Minute, dtNow.Second));
                        }
                        m_VSP_BDZV.SchreibeAZ();
                        m_VSP_BDZV.unlock();
                    }
                    catch (Exception pExc)
                    {
                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 68, strBestellnummer, pExc.Message + (pExc.InnerException != null ? "\n" + pExc.InnerException.Message : string.Empty)));
                        throw;
                    }
                    finally
                    {
                        if (m_VSP_BDZV != null)
                        {
                            m_VSP_BDZV.SetAutoAZ(isAutoAZ);
                        }
                    }
                }

                // Runs after both stores are updated, with the caller's connection reference,
                // which is null when an own connection was used, and false.
                DZVDokumenteBereitStellenPos(ref InConnection, false);

                return Errorcode.ALL_OK;
            }
            catch (Exception pExc)
            {
                // The Errorcode is taken from Data under key 0 in the same way as in the batch
                // overload.
                if (pExc.Data == null || pExc.Data.Count == 0)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
                try
                {
                    return (Errorcode)pExc.Data[0];
                }
                catch (Exception)
                {
                    return Errorcode.GENERAL_EXCEPTION;
                }
            }
            finally
            {	// ConnectionDB
                if (pCn != null)
                {
                    if (pCn.State == ConnectionState.Open)
                    {
                        pCn.close();
                    }
                    pCn.Dispose();
                    pCn = null;
                }
                // The end marker is logged in every case, including early returns.
                DBCode.Write_Prot("Ende: DZVannehmenPos");
            }
        }

        /// <summary>
        /// Rejection by order number, with the same zero padding of short numbers as
        /// DZVannehmenPos. An invalid order returns INVALID_REQUEST without a log entry; otherwise
        /// the instance DZVablehnenPos runs with bMitNeuverteilung and false.
        /// </summary>
        public static Errorcode DZVablehnenPos(string strBestNr, SortedList<int, int> slPos, bool bMitNeuverteilung = true)
        {
            string strBestellnummer = strBestNr;
            if (strBestNr.Length < LenBestNr)
            {
                string strFormat = string.Format("{{0:D0{0}}}", LenBestNr);
                try
                {
                    strBestellnummer = string.Format(strFormat, Convert.ToInt64(strBestNr));
                }
                catch (Exception)
                {
                }
            }
            using (AI_VersandBestellungCS pCls = new AI_VersandBestellungCS(strBestellnummer))
            {
                if (!pCls.istGueltig())
                {
                    return Errorcode.INVALID_REQUEST;
                }
                return pCls.DZVablehnenPos(slPos, bMitNeuverteilung, false);
            }
        }
    }
}
