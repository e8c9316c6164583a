/*
 * Provides static helpers for mail-order shipments. Some work on local DBDatei tables (VSK_RECH,
 * VSP_RECH, VSP_BEST, VSP_BRAB, VSTYP2VS, VSP_BDZV) and others on a SQL database opened through
 * DZVopenDB. One group looks up a replacement shipping-cost type for an invoice by searching
 * VSTYP2VS with ever broader keys, and another adds, changes and deletes discount rows in
 * VSP_BRAB. The decentral-shipping region collects invoice, delivery-note and label PDFs for an
 * order or an invoice, creates and prints a delivery note when none exists, and then stamps the
 * positions in SQL and their status locally. getPDF searches several folder layouts for a stored
 * document PDF. Tables and connections are opened and released inside the method that uses them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using HisSqlLib;
using System.Diagnostics;
using System.IO;
using TaldeVik;
using System.Windows;
using Excel5=SpreadsheetGear;
using MiroRo.BrisaTia;
using Newtonsoft.Json;
using System.Web;
using NorveTor.DPDCloudService;
using HisCloudLib.Basis;
using MiroRo.Basisdaten;
using MiroRo.Drucken;
using MiroRo.Kunden;
using MiroRo.Misc;
using NorveTor;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        private static string s_strTBServer = null;
        private static string s_strTBUser = null;
        private static string s_strTBPwd = null;
        private static string s_strTBChannelId = null;
        private static string s_strTBAccountNr = null;
        private static string s_strTBChannelSign = null;

        /// <summary>
        /// Returns a per-day protocol file path in the Debug\HISMailorder folder below
        /// DBCode.GetSCHUH(), and creates that folder on the first call. The name is the base name,
        /// an underscore, the current year, month and day as digits, and ".prt". For example, base
        /// name "Export" gives "Export_yyyyMMdd.prt" filled with today's digits, so all calls on
        /// the same day share one file.
        /// </summary>
        public static string getDebugDatei(string strBaseName)
        {
            String strDebugPath = Path.Combine(DBCode.GetSCHUH(), "Debug", "HISMailorder");
            if (!Directory.Exists(strDebugPath))
                Directory.CreateDirectory(strDebugPath);
            return String.Format(Path.Combine(strDebugPath, String.Format("{0}_{1:yyyy}{1:MM}{1:dd}.prt", strBaseName, DateTime.Now)));
        }

        public AI_VersandBestellungCS() : base()
        { }

        /// <summary>
        /// Passes the order number to the base class; callers such as DZVholeDokumente check
        /// IstPersistent afterwards to learn whether the order was loaded.
        /// </summary>
        public AI_VersandBestellungCS(string strBestNr)
            : base(strBestNr)
        { }

        /// <summary>
        /// Opens VSK_RECH, positions it on the invoice's header row and hands the positioned table
        /// to the protected overload. It returns -1 when the table cannot be opened or the invoice
        /// number is not found. The using block disposes the table after the overload returns, so
        /// the overload must not close it.
        /// </summary>
        public static int hatAbweichendeVSKostenart(string strRechNr)
        {
            using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
            {
                if (VSK_RECH.isValid() == false)
                    return -1;

                // The VSK_RN index must be selected before HISSeek so that the seek key is read as
                // an invoice number.
                VSK_RECH.select("VSK_RN");

                if (VSK_RECH.HISSeek(strRechNr) != DBDatei.SUCCESS)
                    return -1;

                return hatAbweichendeVSKostenart(strRechNr, VSK_RECH);
            }
        }

        /// <summary>
        /// Expects VSK_RECH to be positioned on the invoice header. It returns the VSARTEN_ID of a
        /// VSTYP2VS mapping whose id differs from the invoice's current shipping type, and -1
        /// otherwise. ApplicationException reaches the caller, while any other exception becomes
        /// -1. The order, the branch object and the three tables opened here are released in
        /// finally, also on the early returns.
        /// </summary>
        protected static int hatAbweichendeVSKostenart(string strRechNr, DBDatei VSK_RECH)
        {
            DBDatei VSP_RECH = null;
            DBDatei VSP_BEST = null;
            DBDatei VSTYP2VS = null;
            AI_Filiale Filiale = null;
            AI_VersandBestellung bestellung = null;

            try
            {
                // The order is loaded from BESTNR of the current invoice row; if it does not
                // exist, no mapping can be checked and -1 is returned.
                bestellung = new AI_VersandBestellung(VSK_RECH.GetStr("BESTNR"));
                if (bestellung.IstPersistent() == false)
                    return -1;

                // VS_KOSTEN holds the id of the invoice's shipping type, and its m_eType is the
                // first part of every VSTYP2VS key built below.
                AI_VersandParam.Versandart VSVersandart = AI_VersandParam.getVersandart(VSK_RECH.GetInt("VS_KOSTEN"));

                // handelt es sich theoretisch um HSP, dann schauen wir ob DHL oder DHL_Ret
                if (VSVersandart.m_eType == AI_VersandParam.Versandart.S24_Tpye.HSP)
                {
                    // HSP
                    string strDHLProdukt = VSVersandart.m_strDHL_Produkt.Trim();
                    // Only HSP types with a product code longer than two characters are narrowed
                    // down, using the second and third characters. For example, a trimmed code
                    // "X01..." yields "01" and becomes INLAND, or INLAND_RUECK when a return
                    // participation is set. Shorter codes, or codes with other digits, keep the
                    // HSP type for the lookup.
                    if (strDHLProdukt.Length > 2)
                    {
                        // Produktnummmer prüfen
                        strDHLProdukt = strDHLProdukt.Substring(1, 2);
                        if (strDHLProdukt == "01") // Inland
                        {
                            if (VSVersandart.m_strDHL_TeilnahmeRet.Trim().Length > 0)
                                VSVersandart.m_eType = AI_VersandParam.Versandart.S24_Tpye.INLAND_RUECK;
                            else
                                VSVersandart.m_eType = AI_VersandParam.Versandart.S24_Tpye.INLAND;
                        }
                        else if (strDHLProdukt == "53") // Ausland
                        {
                            if (VSVersandart.m_strDHL_TeilnahmeRet.Trim().Length > 0)
                                VSVersandart.m_eType = AI_VersandParam.Versandart.S24_Tpye.AUSLAND_RUECK;
                            else
                                VSVersandart.m_eType = AI_VersandParam.Versandart.S24_Tpye.AUSLAND;
                        }
                    }
                }

                // Seeking VSP_RECH by invoice number lands on the first position row of the
                // invoice. Only that position is used to find the branch, so later positions with
                // another branch have no effect.
                VSP_RECH = new DBDatei("VSP_RECH");
                if (VSP_RECH.isValid() == false) return -1;

                VSP_RECH.select("VSP_RNP");
                if (VSP_RECH.HISSeek(strRechNr) != DBDatei.SUCCESS) return -1;

                VSP_BEST = new DBDatei("VSP_BEST");
                if (VSP_BEST.isValid() == false) return -1;

                VSP_BEST.select("VSP_BNP");
                // The VSP_BEST key is the order number followed by the POS string exactly as it is
                // stored in VSP_RECH, so both tables must hold POS in the same fixed-width form.
                if (VSP_BEST.HISSeek(VSK_RECH.GetStr("BESTNR") + VSP_RECH.GetStr("POS")) != DBDatei.SUCCESS) return -1;

                // A position without its own branch falls back to the order's selling branch, so
                // strFil is empty only when both are empty.
                string strFil = VSP_BEST.GetTrim("FILIALE").Trim();
                if (strFil.Length == 0)
                    strFil = bestellung.getVerkFil().Trim();

                string strShopID = bestellung.getIShopID();

                VSTYP2VS = new DBDatei("VSTYP2VS");
                VSTYP2VS.select("VSTYP2VS");

                // Builds a format string that zero-pads the type to the length of the S24TYP
                // field. For a field length of 3, this yields "{0:D03}", so type 5 becomes "005"
                // and the key parts line up with the index columns.
                string strTMP = String.Format("{{0:D0{0}}}", VSTYP2VS.GetFeldLen("S24TYP"));

                // First and most specific attempt: type, shop id and branch together.
                bool bFound = VSTYP2VS.HISSeek(String.Format(strTMP, (int)VSVersandart.m_eType) + strShopID + strFil) == DBCode.__r4success;

                // Second attempt: the same type and shop with the branch column filled with zeros,
                // followed by the company of the branch. The branch object is loaded only when
                // this fallback is reached.
                if (!bFound)
                {
                    if (Filiale == null)
                        Filiale = AI_Filiale.getObject(strFil);

                    if (Filiale.isValid())
                    {
                        // Example with S24TYP length 3 and FILIALE length 4: the format becomes
                        // "{0:D03}{1}{2:D04}{3}", giving "005" + shop id + "0000" + company.
                        strTMP = String.Format("{{0:D0{0}}}{{1}}{{2:D0{1}}}{{3}}", VSTYP2VS.GetFeldLen("S24TYP"), VSTYP2VS.GetFeldLen("FILIALE"));
                        bFound = VSTYP2VS.HISSeek(String.Format(strTMP, (int)VSVersandart.m_eType, strShopID, 0, Filiale.getFirma().Trim())) == DBCode.__r4success;
                    }
                }

                // Third attempt: the type, a zero-filled shop column and the branch, meaning a
                // rule that applies to this branch in any shop.
                if (!bFound)
                {
                    strTMP = String.Format("{{0:D0{0}}}{{1:D0{1}}}", VSTYP2VS.GetFeldLen("S24TYP"), VSTYP2VS.GetFeldLen("SHOP"));
                    bFound = VSTYP2VS.HISSeek(String.Format(strTMP, (int)VSVersandart.m_eType, 0) + strFil) == DBCode.__r4success;
                }

                // Fourth and broadest attempt: the type, zero-filled shop and branch columns, and
                // the company of the branch. The branch object is loaded here if the second
                // attempt did not already load it.
                if (!bFound)
                {
                    strTMP = String.Format("{{0:D0{0}}}{{1:D0{1}}}{{2:D0{2}}}", VSTYP2VS.GetFeldLen("S24TYP"), VSTYP2VS.GetFeldLen("SHOP"), VSTYP2VS.GetFeldLen("FILIALE"));
                    if (Filiale == null)
                        Filiale = AI_Filiale.getObject(strFil);

                    if (Filiale.isValid())
                    {
                        bFound = VSTYP2VS.HISSeek(String.Format(strTMP, (int)VSVersandart.m_eType, 0, 0) + Filiale.getFirma().Trim()) == DBCode.__r4success;
                    }
                }

                // A match counts only if its id is non-negative and differs from the invoice's own
                // type, so a mapping back to the same type also yields -1.
                if (bFound)
                {
                    int iFoundVSVersandart = VSTYP2VS.GetInt("VSARTEN_ID");
                    if (iFoundVSVersandart >= 0 && iFoundVSVersandart != VSVersandart.m_iID)
                        return iFoundVSVersandart;
                }

                return -1;
            }
            catch (ApplicationException)
            {
                // ApplicationException is passed on unchanged so that callers can tell deliberate
                // errors apart; the general catch below turns every other failure into "no
                // deviation".
                throw;
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                // Runs for the early returns as well. Each table is closed only when valid and is
                // always disposed; VSK_RECH belongs to the caller and is not touched.
                if (bestellung != null)
                    bestellung.Dispose();
                if (Filiale != null)
                    Filiale.Dispose();

                if (VSP_RECH != null)
                {
                    if (VSP_RECH.isValid())
                        VSP_RECH.close();

                    VSP_RECH.Dispose();
                }

                if (VSP_BEST != null)
                {
                    if (VSP_BEST.isValid())
                        VSP_BEST.close();

                    VSP_BEST.Dispose();
                }

                if (VSTYP2VS != null)
                {
                    if (VSTYP2VS.isValid())
                        VSTYP2VS.close();

                    VSTYP2VS.Dispose();
                }
            }
        }

        /// <summary>
        /// erzeugt einen Nachlass in VSP_BRAB
        /// </summary>
        /// <returns></returns>
        public static string erzeugeNachlass(string strBestNr, Nachlass nachlass, bool bBestellImport = false, AI_Zaehler Zaehler = null)
        {
            // Stays empty unless a row is written, so an empty return means no discount was
            // created. A caller-supplied counter skips creating and locking the
            // VERSAND_NACHLASS_LNR counter here and remains the caller's to release. The new ID
            // comes from holeNaechsteNachlassNr, and LFDNR continues the order's existing rows.
            string strNachlassID = string.Empty;

            AI_Zaehler lokalZaehler = null;

            using (DBDatei VSP_BRAB = new DBDatei("VSP_BRAB"))
            {
                // VSP_BRBL is the index used to seek by order number and then step through that
                // order's rows in sequence.
                VSP_BRAB.select("VSP_BRBL");

                // Zähler holen
                if (Zaehler == null)
                    lokalZaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.VERSAND_NACHLASS_LNR, true);

                try
                {
                    // Works only with a caller's counter or a local counter that is valid after
                    // construction; otherwise nothing is written and the empty string is returned.
                    if (Zaehler != null || (lokalZaehler != null && lokalZaehler.istGueltig()))
                    {
                        string strNachlassIDTmp = AI_VersandBestellung.holeNaechsteNachlassNr(strBestNr);

                        // Nachlass Zeile in vsp_brab

                        // # Nachlass holen höchste Zeilennr. holen 
                        int iLFDNr = 0;
                        // Walks all rows of the order and keeps the LFDNR of the last one read.
                        // This is the highest number when the index orders an order's rows by
                        // LFDNR.
                        if ((VSP_BRAB.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success))
                        {
                            do
                            {
                                iLFDNr = VSP_BRAB.GetInt("LFDNR");
                                VSP_BRAB.HISSkip();
                            } while (VSP_BRAB.eof() == false && VSP_BRAB.GetStr("BESTNR") == strBestNr);
                        }
                        // For example, existing rows numbered 1, 2 and 3 give 4, and an order
                        // without rows gives 1.
                        iLFDNr++;

                        // nun VSP_BRAB ergänzen
                        if (strNachlassIDTmp != null && strNachlassIDTmp != string.Empty)
                        {
                            // The row is filled only when both the append and the lock succeed.
                            // Automatic AZ handling is switched off so that SchreibeAZ runs once
                            // after all fields are set, before flush and unlock.
                            if (VSP_BRAB.NeuAppend() == TaldeVik.DBCode.__r4success && VSP_BRAB.HISLock())
                            {
                                VSP_BRAB.SetAutoAZ(false);
                                VSP_BRAB.Put("ID", strNachlassIDTmp);
                                VSP_BRAB.Put("BESTNR", strBestNr);
                                VSP_BRAB.PutZero("LFDNR", iLFDNr);
                                VSP_BRAB.Put("WERT", nachlass.m_dWert);
                                VSP_BRAB.Put("BEMERKUNG", nachlass.m_strBemerkung);
                                VSP_BRAB.Put("AUFSCHLAG", nachlass.m_bAufschlag);
                                VSP_BRAB.Put("PROZENT", nachlass.m_bProzent);
                                VSP_BRAB.Put("REDUZIERVK", nachlass.m_bReduzierVk);
                                VSP_BRAB.Put("FIBU_SOLL", nachlass.m_bFibuExport);
                                // Marks whether the discount was created during an order import;
                                // aktualisiereNachlass leaves this flag unchanged.
                                VSP_BRAB.Put("IMPORTIERT", bBestellImport);
                                VSP_BRAB.SchreibeAZ();
                                VSP_BRAB.flush();
                                VSP_BRAB.unlock();

                                // The ID becomes the return value only after the row has been
                                // flushed and unlocked.
                                strNachlassID = strNachlassIDTmp;
                            }
                            else
                            {
                                strNachlassIDTmp = string.Empty;
                            }
                        }
                    }
                }
                finally
                {
                    // A locally created counter is unlocked and disposed even when writing throws;
                    // a counter passed in by the caller is left untouched.
                    if (lokalZaehler != null)
                    {
                        lokalZaehler.UnLockZaehler(true);
                        lokalZaehler.Dispose();
                    }
                }
            }

            return strNachlassID;
        }

        /// <summary>
        /// löscht einen Nachlass in VSP_BRAB zu einer ID
        /// </summary>
        /// <returns></returns>
        public static bool loescheNachlass(string strID)
        {
            // Returns true only when the ID is found in the VSP_BRAB index, the row can be locked
            // and LoeschSatz reports success. A missing ID or a failed lock returns false without
            // throwing.
            bool bRetVal = false;

            using (DBDatei VSP_BRAB = new DBDatei("VSP_BRAB"))
            {
                VSP_BRAB.select("VSP_BRAB");

                if (VSP_BRAB.HISSeek(strID) == TaldeVik.DBCode.__r4success)
                {
                    if (VSP_BRAB.HISLock())
                    {
                        // The lock is released right after the delete, whether or not the delete
                        // succeeded.
                        bRetVal = VSP_BRAB.LoeschSatz() == TaldeVik.DBCode.__r4success;
                        VSP_BRAB.unlock();
                        VSP_BRAB.flush();
                    }
                }
            }

            return bRetVal;
        }


        /// <summary>
        /// Ändert die Daten eines Nachlasses
        /// </summary>
        /// <param name="nachlass"></param>
        /// <returns></returns>
        public static bool aktualisiereNachlass(Nachlass nachlass)
        {
            // Finds the row through nachlass.m_strID and overwrites the editable fields that the
            // insert also writes. ID, BESTNR, LFDNR and IMPORTIERT are kept. It returns true once
            // the lock succeeded and the fields were written, and false when the ID is missing or
            // the row is locked elsewhere.
            bool bRetVal = false;
                        
            using (DBDatei VSP_BRAB = new DBDatei("VSP_BRAB"))
            {
                VSP_BRAB.select("VSP_BRAB");

                if (VSP_BRAB.HISSeek(nachlass.m_strID) == TaldeVik.DBCode.__r4success)
                {
                    // Automatic AZ handling is switched off before locking, so the single
                    // SchreibeAZ call below records this change.
                    VSP_BRAB.SetAutoAZ(false);
                    if (VSP_BRAB.HISLock())
                    {
                        VSP_BRAB.Put("WERT", nachlass.m_dWert);
                        VSP_BRAB.Put("BEMERKUNG", nachlass.m_strBemerkung);
                        VSP_BRAB.Put("AUFSCHLAG", nachlass.m_bAufschlag);
                        VSP_BRAB.Put("PROZENT", nachlass.m_bProzent);
                        VSP_BRAB.Put("REDUZIERVK", nachlass.m_bReduzierVk);
                        VSP_BRAB.Put("FIBU_SOLL", nachlass.m_bFibuExport);
                        VSP_BRAB.SchreibeAZ();
                        VSP_BRAB.flush();
                        VSP_BRAB.unlock();

                        bRetVal = true;
                    }
                }
            }

            return bRetVal;
        }


        #region Dezentralversand

        /// <summary>
        /// Takes the SQL record id of an order and returns an Errorcode instead of throwing. The
        /// flow is: open SQL, read the order's releasable positions, build the document paths for
        /// the platform, stamp the positions in SQL, and set the local VSP_BDZV status on the first
        /// fetch. Each internal failure throws ApplicationException with its Errorcode in Data
        /// under key 0, and the outer catch translates it.
        /// </summary>
        public static Errorcode DZVholeDokumente(long lBestellDBID, out string strLieferscheinPDF, out string strRechnungPDF, out string strLabelPDF, out string strLieferscheinFormat, out string strRechnungFormat, out string strLabelFormat)
        {
            DBCode.Write_Prot("Start: DZVholeDokumente");

            // All outputs start empty, so callers get empty strings for documents that were not
            // produced, also when an error code is returned.
            strLieferscheinPDF = string.Empty;
            strRechnungPDF = string.Empty;
            strLabelPDF = string.Empty;
            strLieferscheinFormat = string.Empty;
            strRechnungFormat = string.Empty;
            strLabelFormat = string.Empty;

            HisSqlLib.HisServer.Datenbank myDB = null;
            HisSqlLib.HisServer myServer = null;
            HisSqlLib.HisConnection myConn = null;

            try
            {                
                // MasterFiliale für die Bestellnummer ermitteln.
                HisSqlLib.HisCommand myCmd;
                                
                // A failed DZVopenDB is rethrown as is, carrying ER_VERSAND_HOLE_DOKU_DB. Any
                // other exception during opening is logged and wrapped with ER_BPSQL_DB_CONNECTION
                // so that the outer catch finds a code.
                try
                {
                    // DB Verbindung öffnen.
                    if (!DZVopenDB(out myDB, out myServer, out myConn))
                    {
                        DBCode.Write_Prot("Fehler beim Öffnen der SQL DB");
                        throw new ApplicationException("Fehler beim Öffnen der SQL DB") { Data = { { (object) 0, (object) Errorcode.ER_VERSAND_HOLE_DOKU_DB} } };
                    }
                }
                catch (ApplicationException)
                {
                    throw;
                }
                catch (Exception ex)
                {
                    // es ist ein Fehler beim Öffnen der Datenbank aufgetreten
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 59, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                    throw new ApplicationException(DBCode.DBGetText(26, 4, 59, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty))) { Data = { { (object)0, Errorcode.ER_BPSQL_DB_CONNECTION } } };
                }

                // Positionen mit Bestellnummer suchen, die versandt werden dürfen.
                List<Int32> arrPositionen = new List<int>();
                string strMasterFiliale = null;
                int iLieferscheinGedruckt = -1;

                // The same JOIN and WHERE strings are reused for the later UPDATE. This makes sure
                // that only the positions read here (accepted, not rejected, not cancelled,
                // documents ready) are stamped.
                using (myCmd = new HisSqlLib.HisCommand(ref myConn, ""))
                {
                    string strJoin = " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";

                    string strWhere = " WHERE bestellungen.id = @bestellID";
                    strWhere += " AND pos_abgelehnt is null";
                    strWhere += " AND pos_angenommen is not null";
                    strWhere += " AND pos_storniert is null";
                    strWhere += " AND pos_zstorniert is null";
                    strWhere += " AND pos_dokumentebereit is not null";

                    myCmd.CommandText = "SELECT bestellnummer, position, pos_gedruckt FROM bestellpositionen";
                    myCmd.CommandText += strJoin;
                    myCmd.CommandText += strWhere;
                    myCmd.Parameters.Add("@bestellID", lBestellDBID);

                    HisDataReader rdr = myCmd.ExecuteReader();
                    while (rdr.read())
                    {
                        arrPositionen.Add(Convert.ToInt32((byte)rdr["position"]));
                        // The order number of the first row is zero-padded to LenBestNr and stored
                        // in strMasterFiliale. For example, a LenBestNr of 8 turns 12345 into
                        // "00012345", which is the key form the local tables and the order object
                        // use.
                        if (strMasterFiliale == null)
                            strMasterFiliale = string.Format(string.Format("{{0:D0{0}}}", LenBestNr), (long)rdr["bestellnummer"]);

                        // Only the first row decides: 1 if its pos_gedruckt is set, 0 if not. The
                        // value stays -1 when no rows were read, and that case is rejected right
                        // below.
                        if (iLieferscheinGedruckt < 0)
                            iLieferscheinGedruckt = rdr.IsDBNull(rdr.getOrdinal("pos_gedruckt")) ? 0 : 1;
                    }
                    rdr.close();
                    
                    // No matching positions means nothing may be shipped, and this is reported as
                    // ER_VERSAND_UPD_BEST_STATUS before any document is touched.
                    if (strMasterFiliale == null || strMasterFiliale == string.Empty || arrPositionen.Count == 0)
                    {
                        // es ist ein Fehler beim Öffnen der Datenbank aufgetreten
                        DBCode.Write_Prot("Fehler Ermitteln der Bestellnummer in der SQL DB.");
                        throw new ApplicationException("Fehler Ermitteln der Bestellnummer in der SQL DB.") { Data = { { (object) 0, Errorcode.ER_VERSAND_UPD_BEST_STATUS } } };
                    }

                    // The order object is disposed when this block ends, after all document paths
                    // have been set.
                    using (AI_VersandBestellungCS VersBestellung = new AI_VersandBestellungCS(strMasterFiliale))
                    {
                        if (VersBestellung.IstPersistent() == false)
                        {
                            DBCode.Write_Prot("Fehler Erstellen Bestellobjekt.");
                            throw new ApplicationException("Fehler Erstellen Bestellobjekt.") { Data = { { (object) 0, Errorcode.ER_VERSAND_UPD_BEST_STATUS } } };
                        }

                        string strPos;


                        // IShop Plattform
                        if (AI_VersandParam.Plattform.istSchuheDE_Plattform(VersBestellung.getPlattform().Trim()))
                        {
                            // @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@ SCHUHDE @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
                            // SchuheDE
                            try
                            {
                                // Für SchuheDE müssen alle Papier im PDF vorhanden sein.
                                // Merkmal, dass die Papiere fertig sind, ist die erste Position.
                                strPos = string.Format("{0:D03}", arrPositionen[0]);

                                // The first position is padded to three digits (position 7 gives
                                // "007"), and its label list holds all documents of the order. A
                                // file name containing "label" is taken as the shipping label and
                                // every other file as the delivery note, so when several match,
                                // the last one in the list wins.
                                List<string> labelListe = AI_VersandLabel.getLabelList(false, strMasterFiliale, strPos);

                                if (labelListe.Count == 0)
                                {
                                    DBCode.Write_Prot("Versandpapiere konnten nicht geladen werden.");
                                    throw new ApplicationException("Versandpapiere konnten nicht geladen werden.") { Data = { { (object) 0, Errorcode.ER_VERSAND_LIEFERSCHEIN_ERZ } } };
                                }

                                foreach (string sLabel in labelListe)
                                {
                                    if (Path.GetFileName(sLabel).IndexOf("label") >= 0)
                                    {
                                        strLabelPDF = sLabel;
                                    }
                                    else
                                    {
                                        strLieferscheinPDF = sLabel;
                                    }
                                }
                            }
                            catch (Exception)
                            {
                                throw;
                            }

                            // @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@ SCHUHDE @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
                        }
                        else
                        {
                            // HIS Plattform
                            DBCode.Write_Prot("Erstelle HIS Papiere.");

                            string strRechNrTmp = string.Empty;

                            // The invoice part runs only when RechnungVersenden is above zero;
                            // otherwise strRechnungPDF stays empty.
                            if (AI_VersandParam.DZV.RechnungVersenden > 0)
                            {
                                DBCode.Write_Prot("Erstelle Rechnung.");

                                // wurde die Rechnung für die Position angelegt
                                using (DBDatei dBest = new DBDatei("VSP_BEST"))
                                {
                                    if (dBest.isValid())
                                    {
                                        dBest.select("VSP_BNP");
                                        // The first position is padded to the POS field length of
                                        // VSP_BEST, so the seek key matches the stored order
                                        // number plus position.
                                        strPos = string.Format(string.Format("{{0:D0{0}}}", dBest.GetFeldLen("POS")), arrPositionen[0]);
                                        if (dBest.HISSeek(strMasterFiliale + strPos) == DBCode.__r4success)
                                        {
                                            // An empty RECHNR means the first position has no
                                            // invoice yet, and the invoice output stays empty.
                                            string strRechnungsnummerTMP = dBest.GetTrim("RECHNR");
                                            if (strRechnungsnummerTMP != string.Empty) // Rechnung ist vorhanden
                                            {
                                                // Rechnung der erste Position der Bestellung suchen
                                                using (DBDatei dRech = new DBDatei("VSP_RECH"))
                                                {
                                                    if (dRech.isValid())
                                                    {
                                                        dRech.select("VSP_RNP");

                                                        if (dRech.HISSeek(strRechnungsnummerTMP) == DBCode.__r4success)
                                                        {
                                                            // Walks the rows of this invoice number until one
                                                            // belongs to the collected positions, which accepts
                                                            // the invoice. The walk stops without a match at a
                                                            // row with status STATUS_BESTPOS_LIEFERBAR, at the
                                                            // end of the table or when the invoice number
                                                            // changes.
                                                            do
                                                            {
                                                                int iPosTMP = dRech.GetInt("POS");

                                                                if (arrPositionen.IndexOf(iPosTMP) >= 0)
                                                                {
                                                                    // gefunden
                                                                    strRechNrTmp = strRechnungsnummerTMP;
                                                                    break;
                                                                }

                                                                // ist die bestellung schon storniert
                                                                if (dRech.GetInt("STATUS") == STATUS_BESTPOS_LIEFERBAR)
                                                                    break;

                                                                dRech.HISSkip();
                                                            } while (dRech.eof() == false && strRechnungsnummerTMP == dRech.GetTrim("RECHNR"));
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                // abgeholte Rechnung liegt auf dem Server.
                                if (strRechNrTmp != string.Empty)
                                {
                                    // Only the path is computed here; whether the file exists is
                                    // not checked before it is returned.
                                    strRechnungPDF = AI_VersandBestellung.getPDFFilePathRech(strRechNrTmp, true);
                                }
                            }

                            string strLieferscheinNrTMP = string.Empty;
                            if (AI_VersandParam.DZV.LieferscheinVersenden > 0)
                            {
                                DBCode.Write_Prot("Erstelle Lieferschein.");

                                // When the first position was printed before, the existing
                                // delivery note is reused through LIEFNR instead of creating a new
                                // one.
                                if (iLieferscheinGedruckt > 0)
                                {
                                    // wurde ggf schon der Lieferschein erzeugt
                                    using (DBDatei dBest = new DBDatei("VSP_BEST"))
                                    {
                                        if (dBest.isValid())
                                        {
                                            dBest.select("VSP_BNP");
                                            strPos = string.Format(string.Format("{{0:D0{0}}}", dBest.GetFeldLen("POS")), arrPositionen[0]);
                                            if (dBest.HISSeek(strMasterFiliale + strPos) == DBCode.__r4success)
                                            {
                                                strLieferscheinNrTMP = dBest.GetTrim("LIEFNR");
                                            }
                                        }
                                    }

                                    // abgeholter Lieferschein liegt auf dem Server.
                                    if (strLieferscheinNrTMP != string.Empty)
                                    {
                                        strLieferscheinPDF = AI_VersandBestellung.getPDFFilePathLief(strLieferscheinNrTMP, true);
                                    }
                                }

                                // A new delivery note is created only when no path was found
                                // above. A non-empty path from the reuse step is enough to skip
                                // this, even if its file is missing.
                                if (strLieferscheinPDF == string.Empty)
                                {
                                    // One delivery note covers all collected positions, and it is
                                    // printed to PDF at once. An empty number or a failed print
                                    // both end in ER_VERSAND_LIEFERSCHEIN_ERZ.
                                    strLieferscheinNrTMP = VersBestellung.erzeugeLieferschein(arrPositionen.ToArray());
                                    if (strLieferscheinNrTMP == string.Empty)
                                    {
                                        DBCode.Write_Prot("Lieferschein konnte nicht erzeugt werden.");
                                        throw new ApplicationException("Lieferschein konnte nicht erzeugt werden.") { Data = { { (object) 0, Errorcode.ER_VERSAND_LIEFERSCHEIN_ERZ } } };
                                    }
                                    if (AI_VersandBestellung.druckeLieferschein(strLieferscheinNrTMP, string.Empty, true, true) == false)
                                    {
                                        DBCode.Write_Prot("Lieferschein konnte nicht als PDF erzeugt werden.");
                                        throw new ApplicationException("Lieferschein konnte nicht als PDF erzeugt werden.") { Data = { { (object) 0, Errorcode.ER_VERSAND_LIEFERSCHEIN_ERZ } } };
                                    }
                                    else
                                    {
                                        strLieferscheinPDF = AI_VersandBestellung.getPDFFilePathLief(strLieferscheinNrTMP);
                                    }
                                }
                            }
                            
                            // The label is looked up by delivery-note number with 2 as the first
                            // argument, or by invoice number with 1 when there is no delivery
                            // note. When neither number exists, no lookup happens and
                            // ER_VERSAND_GETLABEL is raised.
                            if (AI_VersandParam.DZV.LabelVersenden > 0)
                            {
                                DBCode.Write_Prot("Erstelle Label.");

                                string strLabelPDFTemp = null;
                                string strLabelZPLTemp = null;

                                // The return value of getLabel replaces the out value in
                                // strLabelPDFTemp, so the method's returned path is the one
                                // checked below.
                                if (strLieferscheinNrTMP != null && strLieferscheinNrTMP != string.Empty)
                                    strLabelPDFTemp = AI_VersandLabel.getLabel(out strLabelPDFTemp, out strLabelZPLTemp, 2, strLieferscheinNrTMP, 0, null);

                                else if (strRechNrTmp != null && strRechNrTmp != string.Empty)
                                    strLabelPDFTemp = AI_VersandLabel.getLabel(out strLabelPDFTemp, out strLabelZPLTemp, 1, strRechNrTmp, 0, null);

                                if (strLabelPDFTemp == null || strLabelPDFTemp == string.Empty)
                                {
                                    DBCode.Write_Prot("Versandlabel konnte nicht geladen werden.");
                                    throw new ApplicationException("Versandlabel konnte nicht geladen werden.") { Data = { { (object) 0, Errorcode.ER_VERSAND_GETLABEL } } };
                                }
                                else
                                {
                                    strLabelPDF = strLabelPDFTemp;
                                }
                            }
                        }
                    }

                    // Versandstatus in der SQL Datenbank aktualisieren.
                    myCmd.Parameters.Clear();
                    // The command is reused, so its parameters are cleared and the order id is
                    // added again before the UPDATE text is built.
                    myCmd.Parameters.Add("@bestellID", lBestellDBID);

                    myCmd.CommandText = "UPDATE bestellpositionen";
                    myCmd.CommandText += strJoin;
                    myCmd.CommandText += " SET pos_gedruckt = CURRENT_TIMESTAMP";

                    // With PosAusgeliefertAuto above zero, the positions are also marked as
                    // delivered in the same statement.
                    if (AI_VersandParam.DZV.PosAusgeliefertAuto > 0)
                    {
                        myCmd.CommandText += ", pos_ausgeliefert = CURRENT_TIMESTAMP";
                    }

                    myCmd.CommandText += strWhere;
                    // An update that touches no row is treated as an error, even though all
                    // documents were already collected.
                    if (myCmd.ExecuteNonQuery() <= 0)
                    {
                        throw new ApplicationException("Nach dem Holen der Dokumente konnte die Datenbank nicht aktualisiert werden.") { Data = { { (object) 0, Errorcode.ER_VERSAND_HOLE_DOKU_DB } } };
                    }
                }

                // Versandstatus aktualisieren
                if (iLieferscheinGedruckt <= 0)
                {
                    // Status nur beim ersten Holen ändern.
                    using (DBDatei BEST = new DBDatei("VSP_BDZV"))
                    {
                        // Runs only when the first position had not been printed before, so
                        // repeated fetches do not change the local status again. The status value
                        // depends on PosAusgeliefertAuto, in the same way as the SQL update above.
                        if (BEST.isValid())
                        {
                            BEST.select("VSP_BDZV");

                            // Builds a format string that pads each position to the POS field
                            // length of VSP_BDZV; positions that are not found or cannot be locked
                            // are skipped silently.
                            string strPos = string.Format("{{0:D0{0}}}", BEST.GetFeldLen("POS"));
                            foreach (Int32 iPos in arrPositionen)
                            {
                                string strPosTMP = string.Format(strPos, iPos);

                                if (BEST.HISSeek(strMasterFiliale + strPosTMP) == DBCode.__r4success)
                                {
                                    if (BEST.HISLock())
                                    {
                                        // war die Ware schon 'Abgeholt'
                                        if (AI_VersandParam.DZV.PosAusgeliefertAuto > 0)
                                            BEST.Put("STATUS", 8);
                                        else
                                            BEST.Put("STATUS", 7);

                                        BEST.unlock();
                                    }
                                }
                            }
                        }
                    }
                }

                // Reached only after the documents, the SQL update and the local status have all
                // completed.
                return Errorcode.ER_FEHLER_KEIN;
            }
            catch (Exception ex)
            {
                // Exceptions without Data cannot carry a code and are reported as an unknown
                // error. For all others, the code is read from key 0: when the key is missing, the
                // null cast throws, and the inner catch returns ERR_UNBEKANNTER_FEHLER.
                if (ex.Data == null || ex.Data.Count == 0)
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 70, lBestellDBID, "Unbekannter Fehler."));
                    return Errorcode.ERR_UNBEKANNTER_FEHLER;
                }

                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 
                    70, 
                    lBestellDBID, 
                    ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));

                try
                {
                    return (Errorcode)ex.Data[(object) 0];
                }
                catch (Exception)
                {
                    return Errorcode.ERR_UNBEKANNTER_FEHLER;
                }
            }
            finally
            {
                // The SQL connection is closed and disposed on every path, including error
                // returns, and the end of the call is logged.
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                        myConn.close();
                    myConn.Dispose();
                }

                DBCode.Write_Prot("Ende: DZVholeDokumente");
            }
        }

        /// <summary>
        /// Short form of the invoice-based fetch that drops the two format outputs.
        /// </summary>
        public static void DZVholeDokumente(string strRechNr, out string strRechnungPDF, out string strLabelPDF)
        {
            string strDummy1, strDummy2;
            DZVholeDokumente(strRechNr, out strRechnungPDF, out strLabelPDF, out strDummy1, out strDummy2);
        }

        /// <summary>
        /// Setzt den Status für abgeholte Dokumente und liefert die vorhandenen Dokumente.
        /// </summary>
        /// <param name="strRechNr">Rechnungsnummer</param>
        /// <param name="strRechnungPDF">Rechnungs PDF Datei für Anzeige im HIS.</param>
        /// <param name="strLabelPDF">Versandlabel-PDF für Anzeige im HIS.</param>
        /// <param name="strRechnungFormat">Druckformat für die Rechnung</param>
        /// <param name="strLabelFormat">Druckformat für das Label</param>
        public static void DZVholeDokumente(string strRechNr, out string strRechnungPDF, out string strLabelPDF, out string strRechnungFormat, out string strLabelFormat)
        {
            // All outputs start empty, and strRechnungFormat is not assigned beyond this empty
            // value.
            strRechnungPDF = string.Empty;
            strLabelPDF = string.Empty;
            strRechnungFormat = string.Empty;
            strLabelFormat = string.Empty;

            // A missing invoice number is the only case that throws; the failures below return
            // with whatever outputs are set at that point.
            if (strRechNr == null || strRechNr.Length == 0)
            {
                throw new Exception(DBCode.DBGetText(26, 4, 48));
            }

            // Versandstatus aktualisieren
            int iVSVersandart = -1;
            // Returns with all outputs empty when VSK_RECH cannot be opened, the invoice is
            // missing, its DZV status is none or any exception occurs. So PDFs are delivered only
            // for invoices that take part in decentral shipping.
            try
            {
                using (DBDatei FM = new DBDatei("VSK_RECH"))
                {
                    if (!FM.isValid()) return;

                    FM.select("VSK_RN");

                    if (FM.HISSeek(strRechNr) != DBCode.__r4success) return;

                    AI_VersandBestellung.DZV_STATUS statusDZV = (AI_VersandBestellung.DZV_STATUS)FM.GetInt("DZV_STATUS");
                    if (statusDZV == DZV_STATUS.none) return;

                    iVSVersandart = FM.GetInt("VS_KOSTEN");

                    // Only a status below abgeholt is raised, so the first fetch keeps its date
                    // and time on later calls. The time is stored as HHmmss, for example 14:05:09
                    // becomes "140509", and RUESTATUS is set to STATUS_RUEST_WIRD_GERUESTET at the
                    // same time.
                    if (statusDZV < DZV_STATUS.abgeholt)
                    {
                        // Status nur beim ersten Holen ändern.
                        if (FM.HISLock())
                        {
                            FM.Put("DZV_STATUS", (Int32)DZV_STATUS.abgeholt);
                            FM.PutDatum("DZV_DATUM");

                            DateTime datNow = DateTime.Now;
                            string strUhrzeit = string.Format("{0:HH}" + "{0:mm}" + "{0:ss}", datNow);
                            FM.Put("DZV_ZEIT", strUhrzeit);
                            FM.Put("RUESTATUS", (int)AI_VersandBestellung.STATUS_RUEST_WIRD_GERUESTET);

                            FM.unlock();
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Fehler, aber erstmal egal.
                return;
            }

            // The label is returned only when its file exists. A print format is added only when
            // the shipping type uses DPD, by mapping its DPD label format to a LabelSizeType and
            // passing that to DZV.getLblFormat.
            string strPDFFile = AI_VersandBestellung.getPDFFilePathLabel(strRechNr);
            if (File.Exists(strPDFFile))
            {
                strLabelPDF = strPDFFile;

                if (iVSVersandart >= 0)
                {
                    AI_VersandParam.Versandart Versand = AI_VersandParam.getVersandart(iVSVersandart);

                    if (Versand.m_iPaketdienst == (int)HaendlerPaketdienst.DPD)
                    {
                        NorveTor.DPDCloudService.LabelSizeType LabelMedium = AI_VersandParam.getDPDLblFormat(Versand.m_iDPDLblFormat).Format;
                        strLabelFormat = AI_VersandParam.DZV.getLblFormat(LabelMedium);
                    }
                }
            }

            // Rechnung
            strPDFFile = AI_VersandBestellung.getPDFFilePathRech(strRechNr);
            // When Master24 is set, an external tool writes a web-optimized copy with the same
            // file name into the temp folder. The call waits for the tool to exit without a time
            // limit. The copy is used only if it exists, and any failure keeps the original path.
            if (File.Exists(strPDFFile))
            {
                // mit pdf24-DocTool.exe die Rechnung auf eine Seite optimieren
                if (AI_Einstellungen.Master24)
                {
                    try
                    {
                        string strTmpFile = Path.Combine(AI_DruckBasis.getTmpDir(), Path.GetFileName(strPDFFile));

                        using (Process pProcess = new Process())
                        {
                            pProcess.StartInfo.FileName = "pdf24-doctool.exe";
                            pProcess.StartInfo.Arguments = String.Format(@"-weboptimize -noProgress -outputfile ""{0}"" ""{1}""", strTmpFile, strPDFFile);
                            pProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                            pProcess.StartInfo.UseShellExecute = false;

                            if (pProcess.Start())
                            {
                                pProcess.WaitForExit();

                                if (File.Exists(strTmpFile))
                                    strPDFFile = strTmpFile;
                            }
                        }
                    }
                    catch (Exception)
                    { }
                }

                // wir verwenden nun den Dateinamen des heruntergeladenen PDFs
                strRechnungPDF = strPDFFile;

                // Retourenlabel an die Rechnung anhängen
                string strRetPDF = AI_VersandBestellung.getPDFFilePathLabelRet(strRechNr);
                // An existing return label is merged onto the end of the invoice PDF. When the
                // optimized copy is in use, the temp copy is changed and the stored original is
                // not. Merge errors are ignored, and the invoice is returned without the return
                // label.
                if (File.Exists(strRetPDF))
                {
                    List<string> targetPDFdataInv = new List<string>();
                    targetPDFdataInv.Add(strRechnungPDF);
                    targetPDFdataInv.Add(strRetPDF);

                    try
                    {
                        AI_PDF.Merge(targetPDFdataInv, strRechnungPDF);
                    }
                    catch (Exception)
                    { }
                }
            }
        }





        /// <summary>
        /// getPDFRech, getPDFLabel and getPDFLabelRet only choose the print type for getPDF.
        /// </summary>
        public static string getPDFRech(string strDokNr)
        {
            return getPDF(strDokNr, (int)DRUCKART.dr_rechnung);
        }

        public static string getPDFLabel(string strDokNr)
        {
            return getPDF(strDokNr, (int)DRUCKART.dr_label);
        }

        public static string getPDFLabelRet(string strDokNr)
        {
            return getPDF(strDokNr, (int)DRUCKART.retdr_label);
        }

        /// <summary>
        /// Tries the candidate paths in a fixed order and returns the first existing file, or an
        /// empty string. First comes the full number in the branch/year/month layout, then the
        /// number without a leading "000". Next is the older location, either the flat PDF folder
        /// when VersandPDFStruktur is set or getPDFFilePath with true. Last is that older location
        /// without "000".
        /// </summary>
        protected static string getPDF(string strDokNr, int iModus)
        {
            // 1. Struktur mit Fiale:Jahr:Monat bevorzugen
            string strfile = AI_VersandBestellung.getPDFFilePath(strDokNr.Trim(), iModus);
            if (File.Exists(strfile))
            {
                return strfile;
            }

            // 2. Alte Form ohne Jahr/Monat ggf mit '000' suchen
            strfile = strDokNr.Trim();

            bool bOhneCode = false;
            // The "000" prefix is dropped only for invoices with at least 9 characters and for
            // modes 3 or 4 with at least 15 characters. For example, invoice "000123456" is also
            // searched as "123456", while "00012345" stays whole.
            if (iModus == (int)DRUCKART.dr_rechnung)
            {
                // Kostenvoranschlag
                if (strfile.Length >= 9)
                {
                    if (strfile.Substring(0, 3) == "000")
                    {
                        // ohne '000'
                        bOhneCode = true;
                    }
                }
            }
            else if (iModus == 3 || iModus == 4)
            {
                // Label
                if (strfile.Length >= 15)
                {
                    if (strfile.Substring(0, 3) == "000")
                    {
                        // ohne '000'
                        bOhneCode = true;
                    }
                }
            }

            // Second step: the shortened number in the same layout as the first step.
            if (bOhneCode)
            {
                // ohne Code ("000")
                strfile = AI_VersandBestellung.getPDFFilePath(strfile.Substring(3), iModus);
                if (File.Exists(strfile))
                {
                    return strfile;
                }
            }

            // 3. Ohne Jahr/Monat mit '000' unbedingt auch noch suchen
            if (AI_Einstellungen.VersandPDFStruktur)
            {
                 // nur in Main! (durch PDF-Struktur)
                strfile = strDokNr.Trim();
                // Third step: with VersandPDFStruktur, the full number is looked for directly in
                // the PDF folder; otherwise getPDFFilePath is called with the extra true argument.
                if (File.Exists(Path.Combine(AI_VersandBestellung.getPDFPath(), AI_VersandBestellung.getPDFFileName(strfile, iModus))))
                {
                    return Path.Combine(AI_VersandBestellung.getPDFPath(), AI_VersandBestellung.getPDFFileName(strfile, iModus));
                }
            }
            else
            {
                strfile = AI_VersandBestellung.getPDFFilePath(strDokNr.Trim(), iModus, true);
                if (File.Exists(strfile))
                {
                    return strfile;
                }
            }

            // Fourth step: the prefix check is repeated, and the shortened number is searched in
            // the location chosen by VersandPDFStruktur.
            strfile = strDokNr.Trim();

            // Rechnung '000'
            bOhneCode = false;
            if (iModus == (int)DRUCKART.dr_rechnung)
            {
                // Kostenvoranschlag
                if (strfile.Length >= 9)
                {
                    if (strfile.Substring(0, 3) == "000")
                    {
                        // ohne '000'
                        bOhneCode = true;
                    }
                }
            }
            else if (iModus == 3 || iModus == 4)
            {
                // Label
                if (strfile.Length >= 15)
                {
                    if (strfile.Substring(0, 3) == "000")
                    {
                        // ohne '000'
                        bOhneCode = true;
                    }
                }
            }

            if (bOhneCode)
            {
                if (AI_Einstellungen.VersandPDFStruktur)
                {
                    // nur in Main! (durch PDF-Struktur)
                    strfile = strfile.Substring(3);
                    if (File.Exists(Path.Combine(AI_VersandBestellung.getPDFPath(), AI_VersandBestellung.getPDFFileName(strfile, iModus))))
                    {
                        return Path.Combine(AI_VersandBestellung.getPDFPath(), AI_VersandBestellung.getPDFFileName(strfile, iModus));
                    }
                }
                else
                {
                    strfile = AI_VersandBestellung.getPDFFilePath(strfile.Substring(3), iModus);
                    if (File.Exists(strfile))
                    {
                        return strfile;
                    }
                }
            }

            // An empty string tells callers that no candidate file exists.
            return string.Empty;
        }


        /// <summary>
        /// liefert true, wenn die Rechnung in der DB vorhanden ist.
        /// </summary>
        /// <param name="strRechNr"></param>
        /// <returns></returns>
        public static bool DZVRechnungVorhanden(string strRechNr)
        {            
            // Opens its own SQL connection, asks the overload that takes a connection, and closes
            // the connection in finally. A failed open is logged and thrown as a plain Exception,
            // which reaches the caller without being caught here.
            HisSqlLib.HisServer.Datenbank myDB = null;
            HisSqlLib.HisServer myServer = null;
            HisSqlLib.HisConnection myConn = null;            

            try
            {
                // DB Verbindung öffnen.
                if (DZVopenDB(out myDB, out myServer, out myConn) == false)
                {
                    // es ist ein Fehler beim Öffnen der Datenbank aufgetreten
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 56, strRechNr));
                    throw new Exception(DBCode.DBGetText(26, 4, 56, strRechNr));
                }

                return DZVRechnungVorhanden(strRechNr, ref myConn);                
            }
            finally
            {
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                        myConn.close();
                    myConn.Dispose();
                }
            }
        }

        /// <summary>
        /// gibt die Record ID zur Bestellnummer zurück
        /// </summary>
        /// <param name="strBestNr"></param>
        /// <returns></returns>
        protected static int DZVBestellungVorhanden(string strBestNr, string strFiliale, ref HisSqlLib.HisConnection myConn)
        {
            // Returns the id of the first bestellungen row matching both the order number and the
            // master branch, or -1 when none matches. The caller owns the connection and keeps it
            // open.
            using (HisSqlLib.HisCommand myCmd = new HisSqlLib.HisCommand(ref myConn, ""))
            {
                int iRecordID = -1;

                myCmd.CommandText = "SELECT id FROM bestellungen WHERE bestellnummer = @bestellnummer and masterfiliale = @masterfiliale";
                myCmd.Parameters.Add("@bestellnummer", strBestNr);
                myCmd.Parameters.Add("@masterfiliale", strFiliale);

                HisDataReader rdr = myCmd.ExecuteReader();
                if (rdr.read())
                {
                    iRecordID = rdr.GetInt32("id");
                }
                rdr.close();

                return iRecordID;
            }
        }

        /// <summary>
        /// Errors while opening the connection are logged and rethrown. Errors during the lookup
        /// return true, so callers treat the position as present and stop searching. The connection
        /// is closed in finally in both cases.
        /// </summary>
        public static bool DZVBestellPosVorhanden(string strBestNr, string strPos, string strFiliale)
        {
            HisSqlLib.HisServer.Datenbank myDB = null;
            HisSqlLib.HisServer myServer = null;
            HisSqlLib.HisConnection myConn = null;

            try
            {
                // DB Verbindung öffnen.
                if (!DZVopenDB(out myDB, out myServer, out myConn))
                {
                    // es ist ein Fehler beim Öffnen der Datenbank aufgetreten
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 65, strBestNr, strPos));
                    throw new Exception(DBCode.DBGetText(26, 4, 65, strBestNr, strPos));
                }
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, strBestNr, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }

            try
            {
                return DZVBestellPosVorhanden(strBestNr, strPos, strFiliale, ref myConn);                
            }
            catch (Exception)
            {
                // im Fehlerfall wird 'true' zurückgegeben. D.h. es wird nicht weitergesucht.
                return true;
            }
            finally
            {
                if (myConn != null)
                {
                    if (myConn.State == ConnectionState.Open)
                        myConn.close();
                    myConn.Dispose();
                }
            }
        }

        #endregion
    }
}
