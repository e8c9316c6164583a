/*
 * Cancels a shipping order's invoice or single order positions, both in the local tables and in
 * the central ordering database. The local tables are DBDatei objects located by index seeks, and
 * the central database is reached through DZVopenDB and parameterised SQL. DZVstorniereRechnung
 * checks and sets the DZV status of the invoice record and cancels the invoice through the order
 * object. It then corrects article stock, creates stock transfers and live-stock entries for each
 * cancelled position, and can start a redistribution. The position methods first check every DZV
 * status of the order, then reject positions locally or stamp them as cancelled in the central
 * table. Each central connection is opened per call and closed in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Data;

using TaldeVik;

using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo.Umlagern;
using MiroRo.Umtausch;

using HisCloudLib.Basis;

using HisSqlLib;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Prueft, ob eine Bestellposition in der Zentrale abgelehnt oder storniert ist.
        /// </summary>
        protected static bool DZVBestellPosVorhanden(string strBestNr, string strPos, string strFiliale, ref HisConnection myConn)
        {
            // Every exception, including a FormatException from a non-numeric argument, ends in
            // false, so false can mean "no such position", "not flagged" or "query failed".
            try
            {
                using (HisCommand myCmd = new HisCommand(ref myConn, ""))
                {
                    myCmd.CommandText = "select pos_abgelehnt, pos_storniert, pos_zstorniert from bestellpositionen";
                    myCmd.CommandText += " join bestellungen on bestellungen.id = bestellpositionen.bestellung";
                    myCmd.CommandText += " where bestellungen.bestellnummer = @bestbestellnummer and bestellungen.masterfiliale = @bestmasterfiliale and position = @posposition";
                    // The three strings are converted to numbers before binding, so "00042" is
                    // matched as 42.
                    myCmd.Parameters.Add("@bestbestellnummer", Convert.ToInt64(strBestNr));
                    myCmd.Parameters.Add("@bestmasterfiliale", Convert.ToInt32(strFiliale));
                    myCmd.Parameters.Add("@posposition", Convert.ToInt32(strPos));
                    HisDataReader myReader = myCmd.ExecuteReader();
                    // No row for this order number, master branch and position counts as not
                    // cancelled.
                    if (!myReader.hasRows)
                        return false;
                    while (myReader.read())
                    {
                        // One non-empty flag out of the three on any returned row is enough for
                        // true.
                        if ((myReader.getValue("pos_abgelehnt") != null) || (myReader.getValue("pos_storniert") != null) || (myReader.getValue("pos_zstorniert") != null))
                        {
                            return true;
                        }
                    }
                    myReader.close();
                    // Rows were found but none of them carries a rejection or cancellation flag.
                    return false;
                }
            }
            catch (System.Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Prueft ob eine Rechnung vom Hauptsystem der Zentrale bekannt ist.
        /// </summary>
        protected static bool DZVRechnungVorhanden(string strRechNr, ref HisConnection myConn)
        {
            // No exception is caught here, so a failing conversion or query reaches the caller.
            using (HisCommand myCmd = new HisCommand(ref myConn, ""))
            {
                bool bVorhanden = false;
                // The number is converted to an int before it is formatted into the statement, so
                // only its digits reach the SQL text; a non-numeric value throws a FormatException
                // first.
                myCmd.CommandText = string.Format("SELECT id FROM bestellungen WHERE rechnungsnummer = {0}", Convert.ToInt32(strRechNr));
                HisDataReader myReader = myCmd.ExecuteReader();
                // The first row alone decides the result; how many orders share the number does
                // not matter.
                if (myReader.read())
                {
                    bVorhanden = true;
                }
                myReader.close();
                return bVorhanden;
            }
        }

        /// <summary>
        /// Setzt den Status einer Bestellung in der Zentrale auf Storno.
        /// </summary>
        public static bool DZVsetzeZentralStorno(string strRechNr)
        {
            HisServer.Datenbank myServer = null;
            HisServer mySrv = null;
            HisConnection myConn = null;
            try
            {
                // DZVopenDB reports failure through its return value; only the connection it hands
                // back is used and cleaned up afterwards.
                if (!DZVopenDB(out myServer, out mySrv, out myConn))
                {
                    // The same text is written to the protocol and then thrown, so the failure is
                    // both logged and reported to the caller.
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 55, strRechNr));
                    throw new Exception(DBCode.DBGetText(26, 4, 55, strRechNr));
                }
                // The overload does the work; the finally block below still closes the connection
                // when it throws.
                return DZVsetzeZentralStorno(strRechNr, ref myConn);
            }
            finally
            {
                // The connection is closed only when it is still open, but it is disposed whenever
                // one was created.
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                    {
                        myConn.close();
                    }
                    myConn.Dispose();
                }
            }
        }

        /// <summary>
        /// Setzt den Status einer Bestellung in der Zentrale auf Storno.
        /// </summary>
        protected static bool DZVsetzeZentralStorno(string strRechNr, ref HisConnection myConn)
        {
            using (HisCommand myCmd = new HisCommand(ref myConn, ""))
            {
                // The invoice must exist in the central table; otherwise the method returns false
                // without updating, and a non-numeric number throws here.
                if (DZVRechnungVorhanden(strRechNr, ref myConn))
                {
                    // Every order row carrying this invoice number gets the same cancellation time
                    // stamp.
                    myCmd.CommandText = string.Format("UPDATE bestellungen SET zstorniert = @zstorniert WHERE rechnungsnummer = @rechnungsnummer");
                    myCmd.Parameters.Clear();
                    // The update binds the trimmed string, while the existence check above used
                    // the int conversion of the same value.
                    myCmd.Parameters.Add("@rechnungsnummer", strRechNr.Trim());
                    myCmd.Parameters.Add("@zstorniert", DateTime.Now);
                    // True when at least one row was changed.
                    return (myCmd.ExecuteNonQuery() > 0);
                }
                return false;
            }
        }

        /// <summary>
        /// Prueft einen Zentralauftrag ob der alte Status ok ist.
        /// Dann wird der Zentralauftrag in der DBDatei auf abgelehnt gesetzt.
        /// Kam das Storno nicht per DZV, wird eine Storno-Nachricht an die Zentrale geschickt.
        /// Danach storniert er den Warenkorbauftrag in Artikelstamm und Lager.
        /// Im Anschluss wird noch eine Neuverteilung gestartet.
        /// (Das Flag bMitNeuverteilung ist mitlerweile nicht mehr sinnvoll, wird aber noch bedient.)
        /// </summary>
        /// <param name="bDZVStornierung">Kam das Storno per DZV?</param>
        public static bool DZVstorniereRechnung(string strRechNr, bool bMitNeuverteilung = true, bool bDZVStornierung = true)
        {
            // An empty or null number is rejected before any file or connection is opened.
            if ((strRechNr == null) || (strRechNr.Length == 0))
            {
                throw new Exception(DBCode.DBGetText(26, 4, 50));
            }
            HisServer.Datenbank myServer = null;
            HisServer mySrv = null;
            HisConnection myConn = null;
            bool bSuccess = false;
            try
            {
                // The invoice header file stays open for the whole method and is disposed by the
                // using block, even on return or throw.
                using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
                {
                    if (!VSK_RECH.isValid())
                    {
                        throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                    }
                    // Index VSK_RN is selected so that the seek below finds the header by invoice
                    // number.
                    VSK_RECH.select("VSK_RN");
                    if (VSK_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                    {
                        throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                    }
                    // DZV-Status
                    DZV_STATUS istStatus = (DZV_STATUS)VSK_RECH.GetInt("DZV_STATUS");
                    // prüft ob DZV-Status = Null ist, dann kam keine neue Zentralrechnung an
                    if (istStatus == DZV_STATUS.DZV_STATUS_UNDEFINIERT)
                    {
                        // Without a DZV status no central invoice has arrived, so nothing may be
                        // cancelled.
                        throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                    }
                    else if ((istStatus == DZV_STATUS.DZVRechAbgelehnt) && (bDZVStornierung == true))
                    {
                        // abgelelhnt, nochmalige Ablehnung wird verweigert
                        return false;
                    }
                    else if ((istStatus == DZV_STATUS.DZVStornierungAbgelehnt) && (bDZVStornierung == false))
                    {
                        // abgelelhnt, nochmalige Ablehnung wird verweigert
                        return false;
                    }
                    // wird derzeit angestossen
                    else if ((istStatus != DZV_STATUS.DZVRechAbgelehnt) && (istStatus != DZV_STATUS.DZVStornierungAbgelehnt))
                    {
                        // Only headers in neither rejected status get here; the two rejected
                        // statuses combined with the other flag value skip every branch and end in
                        // return bSuccess, which is still false, so any rejected invoice yields
                        // false.
                        using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS())
                        {
                            // The order is loaded through the invoice number; a failure throws,
                            // and the outer finally still closes any connection.
                            if (!bst.loadWithRechNr(strRechNr))
                            {
                                throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                            }
                            // Status setzen
                            bSuccess = bst.storniereRechnung(strRechNr, string.Empty);
                            // The invoice must be cancelled successfully before any DZV status is
                            // written.
                            if (!bSuccess)
                            {
                                throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                            }
                            // The header record is read again before it is locked and written.
                            VSK_RECH.refreshRecord();
                            // nun Status auf abgelehnt
                            if (VSK_RECH.HISLock())
                            {
                                // The written status depends on the origin: a DZV cancellation
                                // stores DZVStornierungAbgelehnt, a branch cancellation
                                // DZVRechAbgelehnt. A later call on this invoice then ends with
                                // false.
                                VSK_RECH.Put("DZV_STATUS", (int)((bDZVStornierung == true) ? DZV_STATUS.DZVStornierungAbgelehnt : DZV_STATUS.DZVRechAbgelehnt));
                                VSK_RECH.PutDatum("DZV_DATUM");
                                DateTime t = DateTime.Now;
                                // The time is stored as six digits, e.g. 14:05:09 becomes
                                // "140509".
                                string strTime = string.Format("{0:HH}{0:mm}{0:ss}", t);
                                VSK_RECH.Put("DZV_ZEIT", strTime);
                                // If the lock fails, none of these four fields is written, but
                                // processing goes on.
                                VSK_RECH.Put("RUESTATUS", string.Empty);
                                VSK_RECH.unlock();
                            }
                            // Im Master und Satelittenmodus wird die Statusänderung zurück zum Server gemeldet.
                            // Im Direktmodus dürfte das nicht notwendig sein, aber es soll so ausgeführt werden.
                            if (bDZVStornierung == false)
                            {
                                // Hier wird jetzt der Ablehnungsstatus von der Filiale an die Zentrale gemeldet.
                                if (!DZVopenDB(out myServer, out mySrv, out myConn))
                                {
                                    // Only a branch-initiated cancellation opens the central
                                    // database here; a failure is logged and thrown.
                                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 55, strRechNr));
                                    throw new Exception(DBCode.DBGetText(26, 4, 55, strRechNr));
                                }
                                // The result is ignored, so an invoice unknown to the central
                                // table does not stop the local cancellation.
                                DZVsetzeZentralStorno(strRechNr, ref myConn);
                            }
                            // Rechnungspositionen in Verkaufstabelle auf Null setzen
                            MiroRo.Artikel.AI_Artikel ART = null;
                            MiroRo.Umlagern.AI_Umlager UML = null;
                            DBDatei VSP_RECH = null;
                            DBDatei VSP_BEST = null;
                            DBDatei VSP_BVKA = null;
                            try
                            {
                                // Index VSP_RNP is used so that the invoice positions are found by
                                // invoice number.
                                VSP_RECH = new DBDatei("VSP_RECH");
                                if (!VSP_RECH.isValid())
                                {
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                                }
                                VSP_RECH.select("VSP_RNP");
                                if (VSP_RECH.HISSeek(strRechNr) != DBCode.__r4success)
                                {
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                                }
                                List<STRUC_DOKUMENT_POS> Position = new List<STRUC_DOKUMENT_POS>();
                                // The invoice number is compared only after each skip, so the
                                // record found by the seek is always read; the loop ends at end of
                                // file or at the first record of another invoice.
                                while (true)
                                {
                                    int i1 = VSP_RECH.GetInt("STATUS");
                                    // Nur wenn Status ok, dann ist Position storniert
                                    if (i1 == AI_VersandBestellung.STATUS_RECH_STORNIERT)
                                    {
                                        // Only positions whose invoice status is cancelled are
                                        // collected; all others are skipped.
                                        STRUC_DOKUMENT_POS pos = new STRUC_DOKUMENT_POS();
                                        pos.iPos = VSP_RECH.GetInt("POS");
                                        pos.strIartNr = VSP_RECH.GetStr("IARTNR");
                                        pos.iGroePos = VSP_RECH.GetInt("GROEPOS");
                                        // Das Wichtigste ist, dass in der Filiale der Bereitstellauftrag storniert wird,
                                        // somit wird kein Warenkorbauftrag neu erzeugt.
                                        pos.iMenge = VSP_RECH.GetInt("RECH_MENGE");
                                        // Under Master24, returns booked against this position are
                                        // switched to central cancellation, at most as many as the
                                        // invoiced quantity.
                                        if (AI_Einstellungen.Master24)
                                        {
                                            // This local copy counts down the pieces still to
                                            // switch; pos.iMenge keeps the invoiced quantity.
                                            int iMenge = pos.iMenge;
                                            string szBestnr = bst.getBestNr().Trim();
                                            // The position is read as a string for the key, while
                                            // pos.iPos holds it as an int.
                                            string szPos = VSP_RECH.GetStr("POS");
                                            // The file is opened once, reused for later positions
                                            // and disposed in the finally block.
                                            if (VSP_BVKA == null)
                                            {
                                                VSP_BVKA = new DBDatei("VSP_BVKA");
                                            }
                                            VSP_BVKA.select("VSP_BVKA");
                                            // The key is the trimmed order number followed by the
                                            // stored position string.
                                            if (VSP_BVKA.HISSeek(szBestnr + szPos) == DBCode.__r4success)
                                            {
                                                // This do-while reads the first found record before
                                                // any check, then continues while order and position
                                                // match, the file has records left and pieces
                                                // remain. With RECH_MENGE 2 and three returns in
                                                // STORNO, two are switched.
                                                do
                                                {
                                                    string szRckId = VSP_BVKA.GetTrim("RCKID");
                                                    if (szRckId.Length > 0)
                                                    {
                                                        using (AI_Umtausch RCK = new AI_Umtausch(szRckId))
                                                        {
                                                            // Only a valid return still in STORNO is switched,
                                                            // and each one uses up one piece.
                                                            if ((RCK.istGueltig()) && (RCK.getVkStorno() == (int)VK_STORNO.STORNO))
                                                            {
                                                                RCK.setVkStorno((int)VK_STORNO.STORNO_ZENTRAL, true);
                                                                iMenge--;
                                                            }
                                                        }
                                                    }
                                                    VSP_BVKA.HISSkip();
                                                }
                                                while ((!VSP_BVKA.eof()) && (VSP_BVKA.GetStr("BESTNR") == szBestnr) && (VSP_BVKA.GetStr("POS") == szPos) && (iMenge > 0));
                                            }
                                        }
                                        Position.Add(pos);
                                    }
                                    VSP_RECH.HISSkip();
                                    if ((VSP_RECH.eof()) || (VSP_RECH.GetStr("RECHNR") != strRechNr))
                                    {
                                        break;
                                    }
                                }
                                // If no position is cancelled, the method returns false. The
                                // header status and any central flag set above stay written.
                                if (Position.Count == 0)
                                {
                                    return false;
                                }
                                // Die im Zentralsystem gesetzten Mengen mit angeben.
                                // Auf diese Weise kann die Filiale entscheiden, wie sie sich zur Neuverteilung verhält.
                                if ((AI_Einstellungen.Master24) && (bDZVStornierung == true))
                                {
                                    try
                                    {
                                        // An already opened connection is reused; in this branch,
                                        // which needs a DZV cancellation, the branch-only open
                                        // above has not run.
                                        if ((myConn == null) && (!DZVopenDB(out myServer, out mySrv, out myConn)))
                                        {
                                            DBCode.Write_Prot(DBCode.DBGetText(26, 4, 55, strRechNr));
                                            throw new Exception(DBCode.DBGetText(26, 4, 55, strRechNr));
                                        }
                                        using (HisCommand cmd = new HisCommand(ref myConn, ""))
                                        {
                                            // The positions of the central order are selected
                                            // through the order id that belongs to the invoice
                                            // number.
                                            cmd.CommandText = "SELECT position, mengesoll, mengeist FROM bestellpositionen WHERE bestellung = (SELECT id FROM bestellungen WHERE rechnungsnummer = @rechnungsnummer)";
                                            cmd.Parameters.Clear();
                                            cmd.Parameters.Add("@rechnungsnummer", strRechNr.Trim());
                                            HisDataReader myReader = cmd.ExecuteReader();
                                            if (myReader.hasRows)
                                            {
                                                while (myReader.read())
                                                {
                                                    // The cast requires the reader to return the
                                                    // position column as a byte.
                                                    int i1 = Convert.ToInt32((byte)myReader["position"]);
                                                    for (int i2 = 0; i2 < Position.Count; i2++)
                                                    {
                                                        if (i1 == Position[i2].iPos)
                                                        {
                                                            int i3 = myReader.GetInt32("mengesoll");
                                                            int i4 = myReader.GetInt32("mengeist");
                                                            // The open central quantity replaces the invoiced
                                                            // one, e.g. mengesoll 5 and mengeist 3 give 2.
                                                            // Positions missing from the result keep RECH_MENGE.
                                                            // Writing through the list indexer changes the
                                                            // stored element, which the language allows only
                                                            // because the element type is a class.
                                                            Position[i2].iMenge = (i3 - i4);
                                                            break;
                                                        }
                                                    }
                                                }
                                            }
                                            myReader.close();
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // Errors are only logged; the list then keeps the
                                        // quantities from the invoice file.
                                        DBCode.Write_Prot(DBCode.DBGetText(26, 4, 60, strRechNr, ex));
                                    }
                                }
                                VSP_BEST = new DBDatei("VSP_BEST");
                                if (!VSP_BEST.isValid())
                                {
                                    throw new Exception(DBCode.DBGetText(26, 4, 51, strRechNr));
                                }
                                VSP_BEST.select("VSP_BNP");
                                // The position is zero-padded to the key field width; with width 3
                                // the format is "{0:D03}" and position 7 becomes "007".
                                string szFormat = string.Format("{{0:D0{0}}}", VSP_BEST.GetFeldLen("POS"));
                                foreach (STRUC_DOKUMENT_POS r in Position)
                                {
                                    // Das Wichtigste ist, dass in der Filiale der Bereitstellauftrag storniert wird,
                                    // somit wird kein Warenkorbauftrag neu erzeugt. 
                                    if (VSP_BEST.HISSeek(bst.getBestNr().Trim() + string.Format(szFormat, r.iPos)) == DBCode.__r4success)
                                    {
                                        // i1 is the quantity taken out of stock and i2 the
                                        // quantity to transfer. Without Master24, i1 is 0 and i2
                                        // the whole ordered quantity. With Master24, BEST_MENGE 5
                                        // and iMenge 2 give i1 2 and i2 3. Positions not found are
                                        // skipped.
                                        int i1 = 0;
                                        int i2 = VSP_BEST.GetInt("BEST_MENGE");
                                        if (AI_Einstellungen.Master24)
                                        {
                                            // Zugriff auf Bereitstellauftrag.
                                            // Artikel muss noch gelagert werden, obwohl abgelehnt!
                                            i1 = r.iMenge;
                                            i2 = (VSP_BEST.GetInt("BEST_MENGE") - i1);
                                        }
                                        if (i1 > 0)
                                        {
                                            // The article object is created on first need and
                                            // reused for later positions.
                                            if (ART == null)
                                            {
                                                ART = new MiroRo.Artikel.AI_Artikel();
                                            }
                                            bool bOk = ART.loadWithIArtNr(VSP_BEST.GetStr("IARTNR"));
                                            if (bOk)
                                            {
                                                // The stock array is indexed by size, and GROEPOS is
                                                // 1-based, hence the -1.
                                                int[] best = ART.getBestAll(bst.getVerkFil());
                                                int iGroePos = VSP_BEST.GetInt("GROEPOS");
                                                if (best[iGroePos - 1] > 0)
                                                {
                                                    // The reduction stops at zero: stock 3 with i1 5
                                                    // gives 0, and stock 4 with i1 1 gives 3. Zero or
                                                    // negative stock is left unchanged.
                                                    if ((best[iGroePos - 1] - i1) <= 0)
                                                    {
                                                        best[iGroePos - 1] = 0;
                                                    }
                                                    else
                                                    {
                                                        best[iGroePos - 1] = best[iGroePos - 1] - i1;
                                                    }
                                                    ART.korrigiereBestand(bst.getVerkFil(), best, "Automatische Korrektur", VSP_BEST.GetTrim("FILIALE") );
                                                }
                                            }
                                            if (bOk)
                                            {
                                                // If the position names another branch than the
                                                // selling one, that branch's stock for this size is
                                                // set to zero whenever it is positive, whatever i1
                                                // is.
                                                string strTmpFiliale = VSP_BEST.GetStr("FILIALE").Trim();
                                                if ((strTmpFiliale.Length > 0) && (strTmpFiliale != bst.getVerkFil()))
                                                {
                                                    int[] best = ART.getBestAll(strTmpFiliale);
                                                    int iGroePos = VSP_BEST.GetInt("GROEPOS");
                                                    if (best[iGroePos - 1] > 0)
                                                    {
                                                        best[iGroePos - 1] = 0;
                                                        ART.korrigiereBestand(strTmpFiliale, best, "Automatische Korrektur", strTmpFiliale);
                                                    }
                                                }
                                            }
                                        }
                                        // The remaining quantity is moved from the selling branch
                                        // to the position's branch.
                                        if (i2 > 0)
                                        {
                                            if (UML == null)
                                            {
                                                UML = new MiroRo.Umlagern.AI_Umlager();
                                            }
                                            // A non-numeric selling branch throws here and leaves
                                            // the method through the finally blocks.
                                            int iAbFiliale = Convert.ToInt32(bst.getVerkFil().Trim());
                                            int iZuFiliale = VSP_BEST.GetInt("FILIALE");
                                            // Filiale != Zentrale && Filiale != 0
                                            if ((iAbFiliale > 0) && (iAbFiliale != iZuFiliale))
                                            {
                                                // Only the slot of the position's size gets i2; e.g.
                                                // size 3 and i2 3 give [0, 0, 3, 0, ...].
                                                int[] iBestand = new int[AI_Einstellungen.MaxGroesse];
                                                for (int i3 = 0; i3 < iBestand.Length; i3++)
                                                {
                                                    if (i3 == (r.iGroePos - 1))
                                                    {
                                                        iBestand[i3] = i2;
                                                    }
                                                    else
                                                    {
                                                        iBestand[i3] = 0;
                                                    }
                                                }
                                                string szMeldung = null;
                                                // No transfer is created when the source branch is 0
                                                // or equals the target branch, and the returned
                                                // message is not evaluated.
                                                UML.erzeugeWarenverschiebung(VSP_BEST.GetStr("IARTNR"),
                                                                             iAbFiliale,
                                                                             iZuFiliale,
                                                                             iBestand,
                                                                             AI_Umlager.ArtUmlager,
                                                                             false,
                                                                             out szMeldung,
                                                                             true);
                                            }
                                        }
                                        // The order position status is reset to undefined; if the
                                        // lock fails the old status stays.
                                        if (VSP_BEST.HISLock())
                                        {
                                            VSP_BEST.Put("STATUS", AI_VersandBestellung.STATUS_BESTPOS_UNDEFINIERT);
                                            VSP_BEST.unlock();
                                        }
                                        // Live muessen auch die Bestände der Umlager aktualisiert werden
                                        if (((i1 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, bst.getVerkFil().Trim()))) ||
                                            ((i2 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, bst.getVerkFil().Trim()))) ||
                                            ((i2 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, VSP_BEST.GetTrim("FILIALE")))))
                                        {
                                            // Buffered changes to the order positions are written
                                            // before any live-stock entry is started.
                                            VSP_BEST.flush();
                                        }
                                        if ((i1 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, bst.getVerkFil().Trim())))
                                        {
                                            // When both i1 and i2 are positive, the selling branch
                                            // receives two entries, this one and the next.
                                            DBCode.LiveStockStarteEintrag(r.strIartNr, bst.getVerkFil(), r.iGroePos, false);
                                        }
                                        if ((i2 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, bst.getVerkFil().Trim())))
                                        {
                                            DBCode.LiveStockStarteEintrag(r.strIartNr, bst.getVerkFil().Trim(), r.iGroePos, false);
                                        }
                                        if ((i2 > 0) && (AI_Einstellungen.VirtuellBestandVersand) &&
                                             (DBCode.LiveStockPruefe(r.strIartNr, VSP_BEST.GetTrim("FILIALE"))))
                                        {
                                            // The position's own branch receives an entry only for
                                            // a transferred quantity.
                                            DBCode.LiveStockStarteEintrag(r.strIartNr, VSP_BEST.GetTrim("FILIALE"), r.iGroePos, false);
                                        }
                                    }
                                }
                                // All changes to the order positions are written before the order
                                // status is recomputed.
                                VSP_BEST.flush();
                                // The order status is updated from its positions before any
                                // redistribution starts.
                                bst.aktualisiereBestStatus();
                                if (bMitNeuverteilung)
                                {
                                    // The redistribution result becomes the return value; if it
                                    // fails, the order status is set to STATUS_BEST_NULL.
                                    bSuccess = DZVNeuverteilungIntern(bst, strRechNr, VSK_RECH, VSP_RECH, VSP_BEST, true);
                                    if (!bSuccess)
                                    {
                                        bst.setStatus(STATUS_BEST_NULL);
                                    }
                                }
                                else
                                {
                                    // Without redistribution bSuccess stays true from the invoice
                                    // cancellation, and the order status is set to null.
                                    bst.setStatus(STATUS_BEST_NULL);
                                }
                            }
                            finally
                            {
                                // Only objects created on the way are disposed; this also runs on
                                // the early return and on exceptions.
                                if (ART != null)
                                {
                                    ART.Dispose();
                                }
                                if (UML != null)
                                {
                                    UML.Dispose();
                                }
                                if (VSP_RECH != null)
                                {
                                    VSP_RECH.Dispose();
                                }
                                if (VSP_BEST != null)
                                {
                                    VSP_BEST.Dispose();
                                }
                                if (VSP_BVKA != null)
                                {
                                    VSP_BVKA.Dispose();
                                }
                            }
                        }
                    }
                }
                // Still false when the header already had a rejected status.
                return bSuccess;
            }
            finally
            {
                // Closes the central connection from either open above, also after exceptions.
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                    {
                        myConn.close();
                    }
                    myConn.Dispose();
                }
            }
        }

        /// <summary>
        /// Die Funktion storniert als Filiale eine Positionen in der Rechnung
        /// </summary>
        /// <param name="strBestNr">Bestellnummer</param>
        /// <param name="slPos">Positionen als SortedList<int, int>, Key Position, Int Artikelgroesse</param>
        /// <param name="bMitNeuverteilung">Soll neu verteilt werden. (b.z.Z. alle auf true)</param>
        /// <returns>Erfolg?</returns>
        public static Errorcode DZVstornierePos(string strBestNr, SortedList<int, int> slPos, bool bMitNeuverteilung = true)
        {
            // A short order number is zero-padded to LenBestNr, e.g. "1234" with length 8 becomes
            // "00001234". A non-numeric value keeps its original form because the conversion error
            // is swallowed.
            string szCheckedBestnr = strBestNr;
            if (strBestNr.Length < LenBestNr)
            {
                string szFormat = string.Format("{{0:D0{0}}}", LenBestNr);
                try
                {
                    szCheckedBestnr = string.Format(szFormat, Convert.ToInt64(strBestNr));
                }
                catch (Exception)
                {
                }
            }
            using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS(szCheckedBestnr))
            {
                if (!bst.istGueltig())
                {
                    // An order that cannot be loaded is reported as NotFound before anything is
                    // checked.
                    return Errorcode.NotFound;
                }
                return bst.DZVstornierePos(slPos, bMitNeuverteilung);
            }
        }

        /// <summary>
        /// Prueft die Positionen der Bestellung und lehnt die uebergebenen Positionen ab.
        /// </summary>
        private Errorcode DZVstornierePos(SortedList<int, int> slPos, bool bMitNeuverteilung = true)
        {
            // The instance must hold a loaded order.
            if (!istGueltig())
            {
                return Errorcode.NotFound;
            }
            string szBestNr = base.getBestNr().Trim();
            try
            {
                // m_VSP_BDZV is created on first use and kept on the instance, so later calls
                // reuse the open file.
                if (m_VSP_BDZV == null)
                {
                    m_VSP_BDZV = new DBDatei("VSP_BDZV");
                }
                if (!m_VSP_BDZV.isValid())
                {
                    return Errorcode.FileError;
                }
                m_VSP_BDZV.select("VSP_BDZV");
                // Keys[0] is the lowest requested position because the list is sorted, padded to
                // the POS width. An empty list throws here and ends as Errorcode.Unknown.
                string szPos = string.Format(string.Format("{{0:D0{0}}}", m_VSP_BDZV.GetFeldLen("POS")), slPos.Keys[0]);
                if (m_VSP_BDZV.HISSeek(szBestNr + szPos) != DBCode.__r4success)
                {
                    DBCode.Write_Prot("Fehler beim Suchen einer Bestellposition.");
                    return Errorcode.NotFound;
                }
                // The position must carry a master branch, otherwise the order is treated as not
                // found.
                if (m_VSP_BDZV.GetTrim("FILIALE").Length == 0)
                {
                    DBCode.Write_Prot("Fehler beim Suchen der Masterfiliale.");
                    return Errorcode.NotFound;
                }
                // A second seek by the order number alone positions the loop below on the order's
                // records.
                if (m_VSP_BDZV.HISSeek(szBestNr) != DBCode.__r4success)
                {
                    DBCode.Write_Prot("Fehler beim Suchen einer Bestellposition.");
                    return Errorcode.NotFound;
                }
                // The loop checks every record of the order, and one bad status aborts with
                // InvalidState before anything changes. Requested positions may be neither
                // rejected by the central system nor reported as shipped. Other positions may be
                // neither shipped nor have shipping papers fetched.
                do
                {
                    DZV_STATUS istStatus = (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS");
                    int iPos = m_VSP_BDZV.GetInt("POS");
                    if (slPos.Keys.Contains(iPos))
                    {
                        if (istStatus == DZV_STATUS.DZVRechAbgelehnt)
                        {
                            DBCode.Write_Prot("Fehler beim Stornieren der Bestellposition.\nBestellung wurde von der Zentrale storniert.");
                            return Errorcode.InvalidState;
                        }
                        if (istStatus == DZV_STATUS.DZVVersandGemeldet)
                        {
                            DBCode.Write_Prot("Fehler beim Stornieren der Bestellposition.\nBestellung wurde berits als versandt gemeldet.");
                            return Errorcode.InvalidState;
                        }
                    }
                    else
                    {
                        if (istStatus == DZV_STATUS.DZVVersandGemeldet)
                        {
                            DBCode.Write_Prot("Fehler beim Stornieren der Bestellposition.\nBestellung wurde berits als versandt gemeldet.");
                            return Errorcode.InvalidState;
                        }
                        if (istStatus == DZV_STATUS.DZVVersandpapiereAbgerufen)
                        {
                            DBCode.Write_Prot("Fehler beim Stornieren der Bestellposition.\nVersandpapiere wurden berits abgefufen.");
                            return Errorcode.InvalidState;
                        }
                    }
                    m_VSP_BDZV.HISSkip();
                }
                while ((m_VSP_BDZV.GetTrim("BESTNR") == szBestNr) && (!m_VSP_BDZV.eof()));
                // The actual rejection is passed on with the full list, including the sizes in its
                // values.
                return this.DZVablehnenPos(slPos, true, true);
            }
            catch (Exception ex)
            {
                // The inner exception message is appended when present, so both levels reach the
                // protocol.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 72, base.getBestNr(), ex.Message + ((ex.InnerException != null) ? "\n" + ex.InnerException.Message : string.Empty)));
                return Errorcode.Unknown;
            }
        }

        /// <summary>
        /// Storniert eine Bestellposition in der Zentrale.
        /// </summary>
        public static bool DZVstornierePosZentral(string strBestNr, string strPos)
        {
            // Same zero-padding as in DZVstornierePos; a non-numeric number keeps its original
            // form.
            string szCheckedBestnr = strBestNr;
            if (strBestNr.Length < LenBestNr)
            {
                string szFormat = string.Format("{{0:D0{0}}}", LenBestNr);
                try
                {
                    szCheckedBestnr = string.Format(szFormat, Convert.ToInt64(strBestNr));
                }
                catch (Exception)
                {
                }
            }
            using (AI_VersandBestellungCS bst = new AI_VersandBestellungCS(szCheckedBestnr))
            {
                // Unlike DZVstornierePos, the order is not checked for validity before it is used.
                return bst.DZVstornierePosZentral(strPos);
            }
        }

        /// <summary>
        /// Storniert eine Bestellposition in der Zentrale und setzt den DZV-Status der Position.
        /// </summary>
        public bool DZVstornierePosZentral(string strPos)
        {
            // With DZV switched off or set to invoice mode, false is returned and nothing is
            // touched.
            if (AI_VersandParam.DZV.Modus <= 0)
            {
                return false;
            }
            if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
            {
                return false;
            }
            string szBestNr = base.getBestNr().Trim();
            if (m_VSP_BEST == null)
            {
                m_VSP_BEST = new DBDatei("VSP_BEST");
            }
            if (!m_VSP_BEST.isValid())
            {
                return false;
            }
            m_VSP_BEST.select("VSP_BNP");
            // strPos is appended unchanged, so it has to be formatted the way positions are stored
            // in the key.
            if (m_VSP_BEST.HISSeek(szBestNr + strPos) != DBCode.__r4success)
            {
                return false;
            }
            int iStatus = m_VSP_BEST.GetInt("STATUS");
            // Only positions in processing, deliverable or shipped may be cancelled centrally.
            if ((iStatus != AI_VersandBestellung.STATUS_BESTPOS_INBERABEITUNG) &&
                (iStatus != AI_VersandBestellung.STATUS_BESTPOS_LIEFERBAR) &&
                (iStatus != AI_VersandBestellung.STATUS_BESTPOS_VERSANDT))
            {
                return false;
            }
            // A position without its own branch falls back to the selling branch for the central
            // lookup.
            string szFiliale = m_VSP_BEST.GetTrim("FILIALE");
            if (szFiliale.Length == 0)
            {
                szFiliale = base.getVerkFil().Trim();
            }
            if (m_VSP_BDZV == null)
            {
                m_VSP_BDZV = new DBDatei("VSP_BDZV");
            }
            if (!m_VSP_BDZV.isValid())
            {
                return false;
            }
            m_VSP_BDZV.select("VSP_BDZV");
            if (m_VSP_BDZV.HISSeek(szBestNr + strPos) != DBCode.__r4success)
            {
                return false;
            }
            DZV_STATUS istStatus = (DZV_STATUS)m_VSP_BDZV.GetInt("STATUS");
            // Only these eight DZV statuses permit a central cancellation; any other status gives
            // false.
            if ((istStatus != DZV_STATUS.DZVRechAngenommen) &&
                (istStatus != DZV_STATUS.DZVRechAngenommenTeil) &&
                (istStatus != DZV_STATUS.DZVRechLieferbar) &&
                (istStatus != DZV_STATUS.DZVRechLieferbarTeil) &&
                (istStatus != DZV_STATUS.DZVRechEingang) &&
                (istStatus != DZV_STATUS.DZVRechEingangTeil) &&
                (istStatus != DZV_STATUS.DZVVersandpapiereAbgerufen) &&
                (istStatus != DZV_STATUS.DZVRechInBearbeitung))
            {
                return false;
            }
            HisServer.Datenbank myServer = null;
            HisServer mySrv = null;
            HisConnection myConn = null;
            try
            {
                // An opening failure is logged once here and again in the catch below before it is
                // rethrown.
                if (!DZVopenDB(out myServer, out mySrv, out myConn))
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 65, szBestNr, strPos));
                    throw new Exception(DBCode.DBGetText(26, 4, 65, szBestNr, strPos));
                }
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, szBestNr, ex.Message + ((ex.InnerException != null) ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }
            try
            {
                using (HisCommand myCmd = new HisCommand(ref myConn, ""))
                {
                    // Only a central position that is neither cancelled nor delivered yet is
                    // looked for.
                    myCmd.CommandText = "SELECT * FROM bestellpositionen";
                    myCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                    myCmd.CommandText += " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                    myCmd.CommandText += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                    myCmd.CommandText += " AND position = @posposition";
                    myCmd.CommandText += " AND pos_zstorniert is null";
                    myCmd.CommandText += " AND pos_ausgeliefert is null";
                    myCmd.Parameters.Add("@bestbestellnummer", szBestNr);
                    myCmd.Parameters.Add("@bestmasterfiliale", szFiliale);
                    myCmd.Parameters.Add("@posposition", strPos);
                    // A non-null scalar means a matching row exists. Without one, no update runs,
                    // yet the local status below is still set and true is returned.
                    if (myCmd.ExecuteScalar() != null)
                    {
                        myCmd.CommandText = "UPDATE bestellpositionen";
                        myCmd.CommandText += " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                        // The time stamp comes from the database server's CURRENT_TIMESTAMP,
                        // unlike DZVsetzeZentralStorno which uses the local DateTime.Now, and the
                        // delivered quantity is reset to 0.
                        myCmd.CommandText += " SET pos_zstorniert = CURRENT_TIMESTAMP, mengeist = @posmengeist";
                        myCmd.CommandText += " WHERE bestellungen.bestellnummer = @bestbestellnummer and bestellungen.masterfiliale = @bestmasterfiliale and position = @posposition";
                        myCmd.CommandText += " AND pos_zstorniert is null";
                        myCmd.CommandText += " AND pos_ausgeliefert is null";
                        myCmd.Parameters.Clear();
                        myCmd.Parameters.Add("@bestbestellnummer", szBestNr);
                        myCmd.Parameters.Add("@bestmasterfiliale", szFiliale);
                        myCmd.Parameters.Add("@posposition", strPos);
                        myCmd.Parameters.Add("@posmengeist", 0);
                        // A row found above that is not updated counts as an error; it is logged
                        // and rethrown, and the local status stays unchanged.
                        if (myCmd.ExecuteNonQuery() <= 0)
                        {
                            throw new Exception("Es konnte keine Stornierung erfolgen.");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, szBestNr, ex.Message + ((ex.InnerException != null) ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }
            finally
            {
                // The central connection is released before the local record is written.
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                    {
                        myConn.close();
                    }
                    myConn.Dispose();
                }
            }
            // A failed lock throws although the central table may already show the position as
            // cancelled.
            if (!m_VSP_BDZV.HISLock())
            {
                throw new Exception("Fehler beim Aktualisieren.");
            }
            // The local DZV status of the position becomes DZVRechAbgelehnt.
            m_VSP_BDZV.Put("STATUS", (int)DZV_STATUS.DZVRechAbgelehnt);
            m_VSP_BDZV.unlock();
            return true;
        }
    }
}
