using System;                         // FormatException
using System.IO;                      // Path
using System.Collections.Generic;     // Dirctionary
using System.Data;                    // ConnectionState
using System.Data.Common;             // DbConnection
using System.Threading;               // Thread
using System.Linq;                    // Methode Count
using System.Net.Mail;                // SendCompletedEventHandler
using TaldeVik;                          // DBDatei
using MiroRo.Artikel;                 // AI_Artikel
using MiroRo.Misc;                    // AI_Programm, AI_GlobalFnkt
using MiroRo.Kunden;                  // AI_Kunde
using MiroRo.Basisdaten;              // AI_Filiale
using HisSqlLib;                      // HisSqlLib, HisServer, HisConnection
using System.Windows.Forms;           // Messagebox
using RestSharp.Authenticators;
using System.Drawing.Printing;
using System.ComponentModel.Design;

namespace MiroRo.DrareFen
{
    // ------------------------------------------------------------------------
    /// <summary>
    /// AI_VersandBestellungCS ist die C#-Klasse zum Versand von Rechnungen zwischen Versandcenter
    /// (Versandcenter <-> Zustellbasis)
    /// </summary>
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Inserts rows to the DZV via a delivery note number (REAL -> REAL communication).
        /// </summary>
        /// <param name="strRechNr">The delivery note number.</param>
        public bool DZVInsertSatz(string strRechNr, bool bErzeugeVersandlabel = true)
        {
            // Returns false without touching the DZV when this object is not valid, because every
            // later step reads its order number, customer and dates.
            if (!istGueltig()) { return false; }

            // These are filled by DZVopenDB. Only the connection is used afterwards, and the final
            // cleanup closes and disposes it.
            HisServer.Datenbank VSA_DBServer = null;
            HisServer VSA_Server = null;
            HisConnection VSA_Connection = null;

            // The DZV connection is opened before any table work. A failure is logged and
            // rethrown, so the caller receives an exception rather than false.
            try
            {
                // Verbindung zum Server herstellen
                if (!DZVopenDB(out VSA_DBServer, out VSA_Server, out VSA_Connection) == true)
                {
                    // When DZVopenDB reports failure, text 54 is logged and thrown. The catch
                    // below then also logs text 46 with that message before rethrowing.
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 54, strRechNr));
                    throw new Exception(DBCode.DBGetText(26, 4, 54, strRechNr));
                }
            }
            catch (Exception ex)
            {
                // The log text carries the exception message, plus the inner exception's message
                // after a newline when there is one.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 46, strRechNr, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }

            // These objects are shared across loop iterations. One AI_Artikel is reloaded per
            // position instead of being recreated, and getMapppingsOrchest opens the two Orchest
            // tables lazily. All three are disposed in finally.
            AI_Artikel Artikel = null;
            DBDatei pOR_ARTIK = null;
            DBDatei pOR_ARTGR = null;
            // Counts the deliverable positions added to the batch. This count decides both whether
            // anything is executed and what the method returns.
            int iPosCount = 0;
            try
            {
                // Rechnungskopf
                if (m_VSK_RECH == null) { m_VSK_RECH = new DBDatei("VSK_RECH"); }

                // Tabelle Rechnungspositionen
                if (m_VSP_RECH == null) { m_VSP_RECH = new DBDatei("VSP_RECH"); }

                // Tabelle Bestellpositionen
                if (m_VSP_BEST == null) { m_VSP_BEST = new DBDatei("VSP_BEST"); }

                // Wenn die Tabellen da sind
                if (m_VSK_RECH.isValid() && m_VSP_RECH.isValid() && m_VSP_BEST.isValid())
                {
                    // Indizes
                    m_VSK_RECH.select("VSK_RN");
                    // Both position tables are searched by key prefix below: VSP_RNP with the
                    // invoice number, and VSP_BNP with order number plus position.
                    m_VSP_RECH.select("VSP_RNP");
                    m_VSP_BEST.select("VSP_BNP");

                    // Work continues only when both the invoice header and at least one invoice
                    // row are found. Otherwise nothing is inserted and the method returns false.
                    if (m_VSK_RECH.HISSeek(strRechNr) == DBCode.__r4success &&
                        m_VSP_RECH.HISSeek(strRechNr) == DBCode.__r4success)
                    {
                        // Bestell-INSERT's
                        string sInsBestCol = "masterfiliale,bestellnummer,rechnungsnummer,kunde,erstelldatum,bestelldatum,rechnungsdatum";
                        // Turns the column list into parameter names, e.g.
                        // "masterfiliale,bestellnummer" becomes
                        // "@bestmasterfiliale,@bestbestellnummer". The header values are later
                        // added under exactly these keys.
                        string sInsBestValNames = "@best" + sInsBestCol.Replace(",", ",@best");
                        string sBestNr = getBestNr();

                        // Stays false until the first deliverable position has prepared the label
                        // and the header parameters. It is then set true, so that block runs once
                        // per invoice.
                        bool bNoInsBest = false;    // Es sind noch keine Positionen erkannt worden
                        // Holds the tracking number returned by the label creation. It stays null
                        // when no label is requested, and every position then gets an empty
                        // sendungsnummer.
                        string sShipmentracking = null;
                        // Collects the article numbers of positions whose article was found, so
                        // that images can be made for them after a successful insert.
                        List<string> listIArtNrArtikel = new List<string>();
                        // A single dictionary holds the parameters for the header and for every
                        // position. Keys stay distinct because position parameters carry the
                        // position number as a prefix.
                        Dictionary<string, object> dicBestParams = new Dictionary<string, object>();

                        // + Anhängen der Positionen
                        string sInsBestPos
                          = "position,hiartnr,hartikelnr,hgroesse,ziartnr,zartikelnr,zgrindex"
                          + ",hersteller,fabrikartikelnummer,fabrikartikelbezeichnung"
                          + ",mengesoll,mengeist"
                          + ",gtin,sendungsnummer"
                          + ",preis"
                          + ",sollpreis"
                          + ",lagerort"
                          + ",farbe";

                        // Per-position parameter names, rebuilt in each iteration with that
                        // position's prefix.
                        string sInsBestPosValNames;


                        // The header INSERT comes first in the batch, and the position INSERTs are
                        // appended to the same string.
                        string sInsBest
                          = string.Format("INSERT INTO BESTELLUNGEN ({0}) VALUES ({1});", sInsBestCol, sInsBestValNames);

                        // Rechnungspositionen
                        do
                        {
                            // Only rows with status STATUS_RECHPOS_LIEFERBAR become positions.
                            // Other rows are skipped but still advance the cursor.
                            if (m_VSP_RECH.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR)
                            {
                                // Position
                                string sPos = m_VSP_RECH.GetTrim("POS");

                                // Prüfen noch mal im Detail in der Bestellposition, nicht in der Rechnungsposition
                                // Existiert in der Bestellung die Position
                                bool bBestposExist = false;


                                // Header preparation for the first deliverable position: shipping
                                // label, branch, dates and customer name.
                                if (bNoInsBest == false)
                                {
                                    // The caller can suppress label creation. Without a label no
                                    // file is moved and sendungsnummer stays empty.
                                    if (bErzeugeVersandlabel)
                                    {
                                        // Versandetikett erzeugen
                                        string sRetourLabelPath;
                                        string sRetourLink;
                                        // Creates the label for this invoice. An empty or null
                                        // tracking number throws text 47, which aborts the whole
                                        // transfer before anything is inserted.
                                        sShipmentracking = AI_VersandLabel.erstelleLabel(strRechNr, 1, out sRetourLabelPath, out sRetourLink);
                                        if(sShipmentracking == null || sShipmentracking == string.Empty)
                                        {
                                            throw new Exception(DBCode.DBGetText(26, 4, 47));
                                        }
                                        // Etikett umbenennen + an einen bestimmten anderen Ort verschieben
                                        try
                                        {
                                            // The target directory is created if needed, then the
                                            // label PDF is moved to the path given by
                                            // getPDFFilePathLabel.
                                            string path = Path.GetDirectoryName(getPDFFilePathLabel(strRechNr));
                                            if (!Directory.Exists(path)) { Directory.CreateDirectory(path); }
                                            File.Move(sRetourLabelPath, getPDFFilePathLabel(strRechNr));
                                        }
                                        catch (Exception)
                                        {
                                            // Falls die Datei bereits existiert ...
                                            if (File.Exists(getPDFFilePathLabel(strRechNr)))
                                            {
                                                // If the move failed and the target file exists, the
                                                // old file is deleted and the move is repeated. Any
                                                // other move failure is rethrown.
                                                File.Delete(getPDFFilePathLabel(strRechNr));
                                                File.Move(sRetourLabelPath, getPDFFilePathLabel(strRechNr));
                                            }
                                            else { throw; }
                                        }
                                        // The return label is moved only when its path is
                                        // non-empty and the file exists. The same
                                        // replace-if-present rule applies to it.
                                        if (sRetourLink.Trim().Length > 0 && File.Exists(sRetourLink))
                                        {
                                            // Retourenetikett umbenennen + an einen bestimmten anderen Ort verschieben
                                            try
                                            {
                                                string path = Path.GetDirectoryName(getPDFFilePathLabelRet(strRechNr));
                                                if (!Directory.Exists(path)) { Directory.CreateDirectory(path); }
                                                File.Move(sRetourLink, getPDFFilePathLabelRet(strRechNr));
                                            }
                                            catch (Exception)
                                            {
                                                // Falls die Datei bereits existiert ...
                                                if (File.Exists(getPDFFilePathLabelRet(strRechNr)))
                                                {
                                                    File.Delete(getPDFFilePathLabelRet(strRechNr));
                                                    File.Move(sRetourLink, getPDFFilePathLabelRet(strRechNr));
                                                }
                                                else { throw; }
                                            }
                                        }
                                    }

                                    // Hole die Filiale zur -> Position
                                    string sFiliale = string.Empty;
                                    // The branch is taken from the matching order position, looked
                                    // up by order number plus position. bBestposExist records the
                                    // hit so that the later lookups in this iteration skip their
                                    // seek. For later positions it stays false, and they seek on
                                    // their own.
                                    if (m_VSP_BEST.HISSeek(sBestNr + sPos) == DBCode.__r4success)
                                    {
                                        // Filiale aus der Bestellung
                                        bBestposExist = true;
                                        sFiliale = m_VSP_BEST.GetTrim("FILIALE");
                                    }
                                    // Falls back to the selling branch when the order position is
                                    // missing or has no branch.
                                    if (sFiliale == string.Empty)
                                    {
                                        sFiliale = getVerkFil().Trim();
                                    }
                                    // The header's masterfiliale comes from the first deliverable
                                    // position only. Later positions with other branches do not
                                    // change it.
                                    dicBestParams.Add("@bestmasterfiliale", sFiliale);


                                    dicBestParams.Add("@bestbestellnummer", sBestNr);
                                    dicBestParams.Add("@bestrechnungsnummer", m_VSP_RECH.GetInt("RECHNR"));
                                    // erstelldatum is the local time of the transfer. bestelldatum
                                    // comes from the order and rechnungsdatum from the invoice
                                    // header.
                                    dicBestParams.Add("@besterstelldatum", DateTime.Now);
                                    dicBestParams.Add("@bestbestelldatum", getBestDat());
                                    dicBestParams.Add("@bestrechnungsdatum", m_VSK_RECH.GetDatum("RECHDAT"));
                                    // Kundennachname (aus der Rechnung)
                                    using (AI_Kunde Kunde = new AI_Kunde(getKundMand(), getKundNr()))
                                    {
                                        // LIEFERADR on the invoice header selects the
                                        // delivery-address name fields instead of the billing
                                        // ones.
                                        bool bLiefadr = m_VSK_RECH.GetBool("LIEFERADR");

                                        string strLastName1 = (bLiefadr == true) ? Kunde.getName1L().Trim() : Kunde.getName1().Trim();
                                        string strLastName2 = (bLiefadr == true) ? Kunde.getName2L().Trim() : Kunde.getName2().Trim();
                                        // Example: name1 "X" and name2 "Y" give "Y, X". An empty
                                        // name1 leaves just "Y".
                                        string strLastName1_2 = strLastName1.Length > 0 ? strLastName2 + ", " + strLastName1 : strLastName2;
                                        dicBestParams.Add("@bestkunde", strLastName1_2);
                                    }
                                    // Marks the header as prepared, so the label, dates and
                                    // customer are not added again; a second Add of the same keys
                                    // would throw.
                                    bNoInsBest = true;
                                }

                                // Spezielle Felder sind abhängig von der Besterllung
                                string sInsBestPosColParam = "@" + sPos;
                                // Example for position "3": "position,hiartnr" becomes
                                // "@3position,@3hiartnr". The prefix keeps the parameters of
                                // different positions apart, so POS must be unique among the
                                // deliverable rows of the invoice, or Dictionary.Add throws.
                                sInsBestPosValNames = sInsBestPosColParam + sInsBestPos.Replace(",", "," + sInsBestPosColParam);

                                // Each position appends its own INSERT, which takes its bestellung
                                // value from last_insert_id(). All statements are sent later as
                                // one command.
                                sInsBest += string.Format("INSERT INTO BESTELLPOSITIONEN (bestellung,{0}) VALUES (last_insert_id(),{1});", sInsBestPos, sInsBestPosValNames);

                                // The position column is bound to the integer POS, while the
                                // parameter prefix uses the trimmed string form.
                                dicBestParams.Add(sInsBestPosColParam + "position", m_VSP_RECH.GetInt("POS"));


                                // These default to empty, so the h* columns get empty strings when
                                // no order position or mapping is found.
                                string strUmlFil = string.Empty;
                                string sIArtNr = string.Empty;
                                string strArtik_Nr = string.Empty;
                                string strGroesse = string.Empty;

                                // Mapping aus Orchest-Tabellen (Master24-Filialen)
                                if (bBestposExist || m_VSP_BEST.HISSeek(sBestNr + sPos) == DBCode.__r4success)
                                {
                                    // Fills the h* values from the Orchest mapping tables. They
                                    // stay empty unless Master24 is set and the branch and article
                                    // are found. pOR_ARTIK and pOR_ARTGR are reused across
                                    // positions.
                                    getMapppingsOrchest(m_VSP_BEST, ref pOR_ARTIK, ref pOR_ARTGR
                                                       , out strUmlFil
                                                       , out sIArtNr, out strArtik_Nr, out strGroesse);
                                }

                                // hiartnr, hartikelnr and hgroesse hold the mapped values, while
                                // the z* columns below hold the values of the invoice row itself.
                                dicBestParams.Add(sInsBestPosColParam + "hiartnr", sIArtNr.Trim());
                                dicBestParams.Add(sInsBestPosColParam + "hartikelnr", strArtik_Nr.Trim());
                                dicBestParams.Add(sInsBestPosColParam + "hgroesse", strGroesse.Trim());
                                string sZIartnr = m_VSP_RECH.GetTrim("IARTNR");
                                dicBestParams.Add(sInsBestPosColParam + "ziartnr", sZIartnr);
                                dicBestParams.Add(sInsBestPosColParam + "zartikelnr", m_VSP_RECH.GetTrim("ARTIKEL_NR"));
                                // zgrindex is the size position GROEPOS, which is also used for
                                // the EAN lookup.
                                dicBestParams.Add(sInsBestPosColParam + "zgrindex", m_VSP_RECH.GetInt("GROEPOS"));

                                // The article object is created once. It is reloaded only when the
                                // previous load did not find the article or the article number
                                // changed.
                                if (Artikel == null)
                                {
                                    Artikel = new AI_Artikel(sZIartnr, true);
                                }
                                else if (!Artikel.IstPersistent() || Artikel.getIArtNr().Trim() != sZIartnr)
                                {
                                    Artikel.loadWithIArtNr(sZIartnr);
                                }

                                // Article details are written only for persistent articles, and
                                // only those get an image later. Otherwise the same six columns
                                // receive empty strings.
                                if (Artikel.IstPersistent())
                                {
                                    // Für diese Artikel werden nach dem Einfügen die Bilder erstellt
                                    listIArtNrArtikel.Add(sZIartnr);

                                    dicBestParams.Add(sInsBestPosColParam + "hersteller", Artikel.getLiefBez().Trim());
                                    dicBestParams.Add(sInsBestPosColParam + "fabrikartikelnummer", Artikel.getLiefNr().Trim());
                                    dicBestParams.Add(sInsBestPosColParam + "fabrikartikelbezeichnung", Artikel.getBezeich().Trim());
                                    string sEANCode = string.Empty;
                                    // The EAN code is looked up for the row's size position.
                                    Artikel.getEAN_Code(out sEANCode, m_VSP_RECH.GetInt("GROEPOS"));
                                    dicBestParams.Add(sInsBestPosColParam + "gtin", sEANCode.Trim());

                                    // lagerort is written empty in both branches.
                                    dicBestParams.Add(sInsBestPosColParam + "lagerort", string.Empty);

                                    string sColor = Artikel.getFarbeBez().Trim();
                                    string sColorTxt = Artikel.getFarbTxt().Trim();

                                    // Example: colour "Blue" and text "Navy" give "Blue / Navy".
                                    // If one part is empty the other is used alone, and the value
                                    // is empty when both are.
                                    if (sColor.Length > 0 && sColorTxt.Length > 0)
                                    {
                                        dicBestParams.Add(sInsBestPosColParam + "farbe", sColor + " / " + sColorTxt);

                                    }
                                    else
                                    {
                                        dicBestParams.Add(sInsBestPosColParam + "farbe", sColor + sColorTxt);
                                    }
                                }
                                else
                                {
                                    dicBestParams.Add(sInsBestPosColParam + "hersteller", string.Empty);
                                    dicBestParams.Add(sInsBestPosColParam + "fabrikartikelnummer", string.Empty);
                                    dicBestParams.Add(sInsBestPosColParam + "fabrikartikelbezeichnung", string.Empty);
                                    dicBestParams.Add(sInsBestPosColParam + "gtin", string.Empty);
                                    dicBestParams.Add(sInsBestPosColParam + "lagerort", string.Empty);
                                    dicBestParams.Add(sInsBestPosColParam + "farbe", string.Empty);
                                }

                                // The invoiced quantity is written as both the target quantity and
                                // the actual quantity.
                                int iMenge = m_VSP_RECH.GetInt("RECH_MENGE");
                                dicBestParams.Add(sInsBestPosColParam + "mengesoll", iMenge);
                                dicBestParams.Add(sInsBestPosColParam + "mengeist", iMenge);

                                // Die Nachverfolgungsnummer muss hinten eingetragen werden
                                if (sShipmentracking != null)
                                {
                                    // sShipmentracking is set only in the first position's label
                                    // step and is reused for every later position of the invoice.
                                    dicBestParams.Add(sInsBestPosColParam + "sendungsnummer", sShipmentracking.Trim());
                                }
                                else
                                {
                                    dicBestParams.Add(sInsBestPosColParam + "sendungsnummer", string.Empty);
                                }
                                // Example with VKHAUSWAER 100, RED_PREIS 80 and PREIS 90: preis
                                // becomes 100 and sollpreis becomes AIRoundFrac(100 / 80 * 90),
                                // that is AIRoundFrac(112.5).
                                double dPrice = 0d;
                                double dPriceTarget = 0d;

                                // Preiskalkulation bezieht sich auf den Endpreis im Katalog!
                                if (bBestposExist || m_VSP_BEST.HISSeek(sBestNr + sPos) == DBCode.__r4success)
                                {
                                    dPrice = m_VSP_BEST.GetDouble("VKHAUSWAER");
                                    // When VKHAUSWAER is zero, the code falls back to RED_PREIS
                                    // and PREIS of the order position.
                                    if (dPrice != 0d)
                                    {
                                        double dRedPrice = m_VSP_BEST.GetDouble("RED_PREIS");
                                        // A positive RED_PREIS scales PREIS by the ratio
                                        // VKHAUSWAER / RED_PREIS. A zero or negative RED_PREIS
                                        // skips the division and uses VKHAUSWAER unchanged as the
                                        // target.
                                        if (dRedPrice > 0d)
                                        {
                                            dPriceTarget = AI_GlobalFnkt.AIRoundFrac((dPrice / dRedPrice) * m_VSP_BEST.GetDouble("PREIS"));
                                        }
                                        else
                                        {
                                            dPriceTarget = dPrice;
                                        }
                                    }
                                    else
                                    {
                                        dPrice = m_VSP_BEST.GetDouble("RED_PREIS");
                                        dPriceTarget = m_VSP_BEST.GetDouble("PREIS");
                                    }
                                }
                                else
                                {
                                    // Without a matching order position, both prices come from the
                                    // invoice row.
                                    dPrice = m_VSP_RECH.GetDouble("RED_PREIS");
                                    dPriceTarget = m_VSP_RECH.GetDouble("PREIS");
                                }

                                dicBestParams.Add(sInsBestPosColParam + "preis", dPrice);
                                dicBestParams.Add(sInsBestPosColParam + "sollpreis", dPriceTarget);

                                iPosCount++;
                            }
                            // The cursor advances before the loop test. The loop ends at the end
                            // of the table or when RECHNR no longer equals strRechNr.
                            m_VSP_RECH.HISSkip();
                        }
                        while (!m_VSP_RECH.eof() && m_VSP_RECH.GetStr("RECHNR") == strRechNr);

                        // Nothing is sent to the DZV when no row was deliverable, and the method
                        // then returns false.
                        if (iPosCount > 0)
                        {
                            // The whole batch, header plus all positions, runs as one command with
                            // one parameter dictionary.
                            using (HisCommand pBestOder = new HisCommand(ref VSA_Connection, sInsBest))
                            {
                                // Excecute all params in one
                                pBestOder.Parameters = dicBestParams;
                                int iInsertsCount = 0;

                                HisTransaction transaction = null;
                                try
                                {
                                    // The batch is committed as a single transaction. On failure
                                    // it is rolled back and the exception goes on to the outer
                                    // catch for logging.
                                    transaction = VSA_Connection.BeginTransaction();
                                    iInsertsCount = pBestOder.ExecuteNonQuery();
                                    transaction.Commit();
                                }
                                catch (Exception)
                                {
                                    transaction?.Rollback();
                                    throw;
                                }

                                // An affected-row count of zero or less after the commit is
                                // reported as an error with text 45.
                                if (iInsertsCount <= 0)
                                {
                                    throw new Exception(DBCode.DBGetText(26, 4, 45));
                                }

                                // Artikel-Bilder werden erstellt
                                try
                                {
                                    // Images are made only after a successful insert. Failures
                                    // here are swallowed and do not change the result.
                                    foreach (string sIArtNr in listIArtNrArtikel)
                                    {
                                        NorleRa.NorleRa.makeDZVImage(sIArtNr, 320, true, "", "");
                                    }
                                }
                                catch (Exception) { }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Every failure during the table work is logged with text 46 and rethrown. The
                // finally block still disposes the objects and the connection.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 46, strRechNr, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }
            finally
            {
                // Aufräumen
                if (Artikel != null) Artikel.Dispose();
                // The Orchest tables were opened through ref by getMapppingsOrchest, so this
                // method owns them and disposes them here.
                if (pOR_ARTIK != null) pOR_ARTIK.Dispose();
                if (pOR_ARTGR != null) pOR_ARTGR.Dispose();
                if (VSA_Connection != null)
                {
                    // The connection is closed only when it is open, and it is disposed in either
                    // case.
                    if (VSA_Connection.State == ConnectionState.Open) { VSA_Connection.close(); }
                    VSA_Connection.Dispose();
                }
            }

            // True when at least one deliverable position was inserted. False when the invoice
            // header, its rows or any deliverable row was missing.
            return iPosCount > 0 ? true : false;
        }

        /// <summary>
        /// Insert rows to the DZV with a order number and delivery note number (REAL -> REAL communication).
        /// </summary>
        /// <param name="strBestNr">The order number.</param>
        /// <param name="strRechNr">The delivery note number.</param>
        public static bool DZVinsertSatz(string strBestNr, string strRechNr, bool bErzeugeVersandlabel = true)
        {
            // A fresh instance is loaded for each call and disposed afterwards, so its table
            // members are not reused between calls.
            using (AI_VersandBestellungCS Best = new AI_VersandBestellungCS())
            {
                bool bBestLoaded = false;
                // The DZV mode picks the key. Invoice mode loads by invoice number, and both order
                // modes load by order number. Any other mode leaves bBestLoaded false, so the
                // method returns false.
                if (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypRechnung)
                {
                    bBestLoaded = Best.loadWithRechNr(strRechNr);
                }
                else if ((AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypBestellungDezentral) || 
                         (AI_VersandParam.DZV.Modus == AI_VersandParam.DZV.ModusTypBestellungZentral))
                {
                    string strBestNrC = strBestNr;
                    // Order numbers shorter than LenBestNr are left-padded with zeros, provided
                    // they are numeric.
                    if (strBestNr.Length < LenBestNr)
                    {
                        // "{0:D06}"
                        string strFormat = string.Format("{{0:D0{0}}}", LenBestNr);
                        // Example with LenBestNr 6: the format string is "{0:D06}" and "123"
                        // becomes "000123". A non-numeric value makes Convert.ToInt64 throw; this
                        // is ignored and the value stays as given.
                        try { strBestNrC = string.Format(strFormat, Convert.ToInt64(strBestNr)); }
                        catch (Exception) { }
                    }

                    bBestLoaded = Best.load(strBestNrC);
                }

                if (bBestLoaded == false) { return false; }

                // strRechNr is passed on in every mode, even when the order was loaded by order
                // number.
                return Best.DZVInsertSatz(strRechNr, bErzeugeVersandlabel);
            }
        }


        /// <summary>
        /// Insert row to the DZV with a Bestpos number (REAL -> REAL communication).
        /// </summary>
        /// <param name="strPos">The order position.</param>
        protected bool DZVinsertSatzBestPos(string strPos, bool bUpdate = false)
        {
            // Returns false when this object, the VSP_BEST table or the requested order position
            // is not available. No DZV connection is opened in that case.
            if (!istGueltig()) { return false; }

            // Bestellpositionen
            if (m_VSP_BEST == null) { m_VSP_BEST = new DBDatei("VSP_BEST"); }

            // Wenn die Tabellen nicht da sind
            if (!m_VSP_BEST.isValid()) { return false; }

            // Indizes
            m_VSP_BEST.select("VSP_BNP");

            // Wenn die Bestellung nicht gefunden wird
            if (m_VSP_BEST.HISSeek(getBestNr() + strPos) != DBCode.__r4success) { return false; }

            // The seek leaves m_VSP_BEST on the requested position, which the overload below reads
            // as its current row.
            return DZVinsertSatzBestPos(bUpdate);
        }

        /// <summary>
        /// Insert row to the DZV with the current Bestpos (REAL -> REAL communication).
        /// </summary>
        protected bool DZVinsertSatzBestPos(bool bUpdate = false)
        {
            // Auftragsnummer etc. abfragen
            string strBestNr = getBestNr();
            // Precondition: m_VSP_BEST must already point at the order position to send, as the
            // overload above arranges.
            string sPos = m_VSP_BEST.GetTrim("POS");

            // Verbindung zum Server herstellen
            HisServer.Datenbank VSA_DBServer;
            // These are filled by DZVopenDB. The connection is closed and disposed in the final
            // cleanup.
            HisServer VSA_Server;
            HisConnection VSA_Connection;
            try
            {
                // A failed open is logged and thrown with text 65. The catch then logs text 66 and
                // rethrows, so the caller gets an exception rather than false.
                if (DZVopenDB(out VSA_DBServer, out VSA_Server, out VSA_Connection) == true)
                {
                    // OK!
                }
                else
                {
                    DBCode.Write_Prot(DBCode.DBGetText(26, 4, 65, strBestNr, sPos));
                    throw new Exception(DBCode.DBGetText(26, 4, 65, strBestNr, sPos));
                }
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, strBestNr, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }

            try
            {
                // Filiale
                string sFiliale = m_VSP_BEST.GetTrim("FILIALE");
                // An empty FILIALE falls back to the selling branch. The branch also scopes the
                // existence check for the order.
                if (sFiliale == string.Empty) { sFiliale = getVerkFil().Trim(); }

                // Prüfen ob die Bestellung bereits hochgeladen wurde
                int iBestNr = DZVBestellungVorhanden(strBestNr, sFiliale, ref VSA_Connection);

                // iBestNr from DZVBestellungVorhanden decides the shape of the batch. A negative
                // value means a header insert plus the position; otherwise only the position is
                // inserted under that id.
                string sCols = null;
                string sVals = null;
                string sInsBest = null;

                // Holds the "@best" header parameters and the "@pos" position parameters. The
                // UPDATE path reuses this dictionary and extends it.
                Dictionary<string, object> dicBestParams
                  = new Dictionary<string, object>();

                // Bestell-INSERT's
                if (iBestNr < 0)
                {
                    // For a new order header, prio is 0 and modus is the current DZV mode. The
                    // ishop fields come from the order's ishop ID.
                    sCols = "masterfiliale,bestellnummer,kunde,erstelldatum,bestelldatum,prio,modus,ishopnr,ishopname1,ishopkurz";
                    // Parameter names use the "@best" prefix, e.g. "prio" becomes "@bestprio".
                    sVals = "@best" + sCols.Replace(",", ",@best");
                    sInsBest
                      = string.Format("INSERT INTO BESTELLUNGEN ({0}) VALUES ({1});",sCols,sVals);

                    // Bestellung erzeugen
                    string sMasterFil = sFiliale;  // Versandcenter ist Master-Filiale

                    // The position's branch also serves as master branch of the new header.
                    dicBestParams.Add("@bestmasterfiliale", sMasterFil);
                    dicBestParams.Add("@bestbestellnummer", strBestNr);
                    dicBestParams.Add("@besterstelldatum", DateTime.Now);
                    dicBestParams.Add("@bestbestelldatum", getBestDat());
                    // Kundenname
                    using (AI_Kunde Kunde = new AI_Kunde(getKundMand(), getKundNr()))
                    {
                        // The order's delivery-address flag decides between the delivery and the
                        // billing name fields.
                        bool bLiefadr = getLieferAdr();

                        string strLastName1 = (bLiefadr == true) ? Kunde.getName1L().Trim() :  Kunde.getName1().Trim();
                        string strLastName2 = (bLiefadr == true) ? Kunde.getName2L().Trim() :  Kunde.getName2().Trim();
                        // Example: name1 "X" and name2 "Y" give "X Y" here. An empty name1 leaves
                        // "Y".
                        string strLastName1_2 = strLastName1.Length > 0 ? strLastName1 + " " + strLastName2 : strLastName2;
                        dicBestParams.Add("@bestkunde", strLastName1_2);
                    }
                    // ishopnr is added before the lookup, so it is present even when the name
                    // lookup fails.
                    dicBestParams.Add("@bestishopnr", getIShopID().Trim());
                    try
                    {
                        // A non-numeric ishop ID or a failing lookup is ignored, and the two name
                        // parameters are then not added.
                        using (AI_DrareFen ishop = AI_DrareFen.getObject(Convert.ToInt32(getIShopID().Trim())))
                        {
                            dicBestParams.Add("@bestishopname1", ishop.getName1().Trim());
                            dicBestParams.Add("@bestishopkurz", ishop.getKurztext().Trim());
                        }
                    }
                    catch (Exception) { }

                    dicBestParams.Add("@bestprio", 0);
                    dicBestParams.Add("@bestmodus", AI_VersandParam.DZV.Modus);
                }

                // Wenn die Bestellung bereits existiert, wird die Position an sie angehängt
                string sInsBestPos;
                string sInsBestPosValNames;
                // For an existing order, the column list starts with bestellung, bound to
                // @posbestellung. For a new order, bestellung is prepended inside the INSERT and
                // filled from last_insert_id().
                if (iBestNr >= 0)
                {
                    sInsBestPos = "bestellung,";
                }
                else
                {
                    sInsBestPos = string.Empty;
                }
                // + Anhängen der Positionen
                sInsBestPos += "position,hiartnr,hartikelnr,hgroesse,ziartnr,zartikelnr,zgrindex"
                             + ",hersteller,fabrikartikelnummer,fabrikartikelbezeichnung"
                             + ",mengesoll,mengeist"
                             + ",gtin,preis,sollpreis,lagerort,farbe";

                // Example: "bestellung,position" becomes "@posbestellung,@posposition".
                sInsBestPosValNames = "@pos" + sInsBestPos.Replace(",", ",@pos");

                if (iBestNr >= 0)
                {
                    // sInsBest is still null when the order exists. Concatenating onto null yields
                    // just the position INSERT, so the command holds a single statement.
                    sInsBest += string.Format("INSERT INTO BESTELLPOSITIONEN ({0}) VALUES ({1});", sInsBestPos, sInsBestPosValNames);

                    // + Anhängen der Positionen
                    dicBestParams.Add("@posbestellung", iBestNr);
                }
                else
                {
                    sInsBest += string.Format("INSERT INTO BESTELLPOSITIONEN (bestellung,{0}) VALUES (last_insert_id(),{1})", sInsBestPos, sInsBestPosValNames);
                }
                // position is bound to the trimmed POS string here, unlike the integer used in the
                // invoice path.
                dicBestParams.Add("@posposition", sPos);

                // Both the h* and the z* columns receive the order position's own article number
                // and article display number. No Orchest mapping is applied here.
                string sIArtNr = m_VSP_BEST.GetTrim("IARTNR");
                string sArtik_Nr = m_VSP_BEST.GetTrim("ARTIKEL_NR");

                dicBestParams.Add("@poshiartnr", sIArtNr);
                dicBestParams.Add("@poshartikelnr", sArtik_Nr);
                dicBestParams.Add("@poshgroesse", m_VSP_BEST.GetTrim("GROESSE"));

                dicBestParams.Add("@posziartnr", sIArtNr);
                dicBestParams.Add("@poszartikelnr", sArtik_Nr);
                dicBestParams.Add("@poszgrindex", m_VSP_BEST.GetInt("GROEPOS"));

                // Article details come from AI_Artikel when istGueltig holds. Otherwise the six
                // columns receive empty strings.
                using (AI_Artikel Artikel = new AI_Artikel(sIArtNr))
                {
                    if (Artikel.istGueltig())
                    {
                        dicBestParams.Add("@poshersteller", Artikel.getLiefBez().Trim());
                        dicBestParams.Add("@posfabrikartikelnummer", Artikel.getLiefNr().Trim());
                        dicBestParams.Add("@posfabrikartikelbezeichnung", Artikel.getBezeich().Trim());
                        string sEANCode = string.Empty;
                        // The EAN code is looked up for the position's size GROEPOS.
                        Artikel.getEAN_Code(out sEANCode, m_VSP_BEST.GetInt("GROEPOS"));
                        dicBestParams.Add("@posgtin", sEANCode.Trim());
                        dicBestParams.Add("@poslagerort", string.Empty);

                        string sColor = Artikel.getFarbeBez().Trim();
                        string sColorTxt = Artikel.getFarbTxt().Trim();

                        // Colour becomes "Bez / Txt" when both parts exist, otherwise whichever
                        // part is non-empty.
                        if (sColor.Length > 0 && sColorTxt.Length > 0)
                        {
                            dicBestParams.Add("@posfarbe", sColor + " / " + sColorTxt);
                        }
                        else
                        {
                            dicBestParams.Add("@posfarbe", sColor + sColorTxt);
                        }
                    }
                    else
                    {
                        dicBestParams.Add("@poshersteller", string.Empty);
                        dicBestParams.Add("@posfabrikartikelnummer", string.Empty);
                        dicBestParams.Add("@posfabrikartikelbezeichnung", string.Empty);
                        dicBestParams.Add("@posgtin", string.Empty);
                        dicBestParams.Add("@poslagerort", string.Empty);
                        dicBestParams.Add("@posfarbe", string.Empty);
                    }
                }

                // The ordered quantity BEST_MENGE fills both mengesoll and mengeist.
                int iMenge = m_VSP_BEST.GetInt("BEST_MENGE");
                dicBestParams.Add("@posmengesoll", iMenge);
                dicBestParams.Add("@posmengeist", iMenge);

                double dPrice = 0d;
                double dPriceTarget = 0d;

                // Preiskalkulation bezieht sich auf den Endpreis im Katalog!
                dPrice = m_VSP_BEST.GetDouble("VKHAUSWAER");
                // Same price rule as the invoice path, always read from the order position.
                // Example: VKHAUSWAER 50, RED_PREIS 40 and PREIS 60 give preis 50 and sollpreis
                // AIRoundFrac(50 / 40 * 60), that is AIRoundFrac(75).
                if (dPrice != 0d)
                {
                    double dRedPrice = m_VSP_BEST.GetDouble("RED_PREIS");
                    if (dRedPrice > 0d)
                    {
                        dPriceTarget = AI_GlobalFnkt.AIRoundFrac((dPrice / dRedPrice) * m_VSP_BEST.GetDouble("PREIS"));
                    }
                    else
                    {
                        dPriceTarget = dPrice;
                    }
                }
                else
                {
                    // When VKHAUSWAER is zero, RED_PREIS becomes preis and PREIS becomes
                    // sollpreis.
                    dPrice = m_VSP_BEST.GetDouble("RED_PREIS");
                    dPriceTarget = m_VSP_BEST.GetDouble("PREIS");
                }

                dicBestParams.Add("@pospreis", dPrice);
                dicBestParams.Add("@possollpreis", dPriceTarget);

                // One command inserts the header and position inside a transaction. The same
                // command object is reused for the reset UPDATE.
                using (HisCommand pBestOder = new HisCommand(ref VSA_Connection, sInsBest))
                {
                    // Set when the insert failed as a duplicate and an update was requested; it
                    // switches the command to the reset UPDATE.
                    bool bUpdateN = false;
                    // Excecute all params in one 
                    pBestOder.Parameters = dicBestParams;
                    int iInsertsCount = 0;
                    HisTransaction transaction = null;
                    try
                    {
                        try
                        {
                            transaction = VSA_Connection.BeginTransaction();
                            iInsertsCount = pBestOder.ExecuteNonQuery();
                            transaction.Commit();
                        }
                        catch (Exception ex)
                        {
                            transaction?.Rollback();
                            // A duplicate error leads to a reset only when bUpdate is set, the
                            // message contains "DUPLICATE" and an existing order id above zero was
                            // found. Every other failure is rethrown after the rollback.
                            if (bUpdate && (ex.Message.ToUpper().IndexOf("DUPLICATE") >= 0) && iBestNr > 0)
                            {
                                bUpdateN = true;
                            }
                            else { throw; }
                        }
                    }
                    finally
                    {
                        // The transaction is disposed whether the insert succeeded or led into the
                        // update path.
                        transaction?.Dispose();
                        transaction = null;
                    }
                    // Resets the already uploaded position: the listed pos_* columns become NULL
                    // and mengeist takes the current quantity.
                    if (bUpdateN)
                    {
                        // Bereits vorhandene Position zurücksetzen
                        string sJoinTab = " JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung";
                        // The position is matched by order number and master branch through a
                        // join, plus its position number, not by the id iBestNr.
                        string sWhere = " WHERE bestellungen.bestellnummer = @bestbestellnummer";
                        sWhere += " AND bestellungen.masterfiliale = @bestmasterfiliale";
                        sWhere += " AND position = @posposition";
                        pBestOder.CommandText = "UPDATE bestellpositionen";
                        pBestOder.CommandText += sJoinTab;
                        pBestOder.CommandText += " SET pos_angenommen = NULL";
                        pBestOder.CommandText += ", pos_abgelehnt = NULL";
                        pBestOder.CommandText += ", pos_storniert = NULL";
                        pBestOder.CommandText += ", pos_zstorniert = NULL";
                        pBestOder.CommandText += ", pos_dokumentebereit = NULL";
                        pBestOder.CommandText += ", pos_gedruckt = NULL";
                        pBestOder.CommandText += ", pos_ausgeliefert = NULL";
                        pBestOder.CommandText += ", mengeist = @posmenge";
                        // These keys can be added because this path requires iBestNr > 0, so no
                        // "@best" header parameters were added earlier. "@posposition" already
                        // exists and is overwritten through the indexer.
                        pBestOder.CommandText += sWhere;
                        ((Dictionary<string, object>)pBestOder.Parameters).Add("@bestbestellnummer", strBestNr);
                        ((Dictionary<string, object>)pBestOder.Parameters).Add("@bestmasterfiliale", sFiliale);
                        ((Dictionary<string, object>)pBestOder.Parameters)["@posposition"] = sPos;
                        ((Dictionary<string, object>)pBestOder.Parameters).Add("@posmenge", iMenge);
                        // The UPDATE runs without a transaction, and its affected-row count
                        // replaces the insert count for the check below.
                        iInsertsCount = pBestOder.ExecuteNonQuery();
                    }

                    // Zero affected rows from either the insert or the update is reported as an
                    // error with text 45.
                    if (iInsertsCount <= 0)
                    {
                        throw new Exception(DBCode.DBGetText(26, 4, 45));
                    }

                    // Artikel-Bilder werden erstellt
                    try { NorleRa.NorleRa.makeDZVImage(sIArtNr, 320, true, "", ""); } catch (Exception) { }
                }
            }
            catch (Exception ex)
            {
                // Errors after the connection is opened are logged with text 66 and rethrown. The
                // finally block still closes the connection.
                DBCode.Write_Prot(DBCode.DBGetText(26, 4, 66, strBestNr, ex.Message + (ex.InnerException != null ? "\n" + ex.InnerException.Message : string.Empty)));
                throw;
            }
            finally
            {
                // Verbindung schließen
                if (VSA_Connection != null)
                {
                    // The connection is closed only when it is open, and it is disposed in either
                    // case.
                    if (VSA_Connection.State == ConnectionState.Open) { VSA_Connection.close(); }
                    VSA_Connection.Dispose();
                }
            }

            // This overload never returns false: it either returns true or throws.
            return true;
        }

        /// <summary>
        /// Looks up the Orchest mapping for the current VSP_BEST row: the branch's
        /// getOrHaendlerFiliale value, the mapped article number and display number from OR_ARTIK,
        /// and the size text from OR_ARTGR. The tables are passed by ref so the caller's loop opens
        /// them once and the caller disposes them. Any exception is swallowed, leaving whatever
        /// values were set so far.
        /// </summary>
        protected static void getMapppingsOrchest(DBDatei VSP_BEST, ref DBDatei OR_ARTIK, ref DBDatei OR_ARTGR
                                                 , out string strUmlFil, out string strIArtNr, out string strArtik_Nr, out string strGroesse)
        {
            // These defaults are returned when Master24 is off, the branch is empty or invalid, a
            // table cannot be opened, or a seek misses.
            strUmlFil = string.Empty;
            strIArtNr = string.Empty;
            strArtik_Nr = string.Empty;
            strGroesse = string.Empty;

            // Anwendung auf Umlagerer
            if (!AI_Einstellungen.Master24) { return; }

            AI_Filiale Filiale = null;

            try
            {
                string sKundenFiliale = VSP_BEST.GetTrim("FILIALE");
                if (sKundenFiliale.Length == 0) { return; }
                // The AI_Filiale object is disposed in finally on every exit path.
                Filiale = AI_Filiale.getObject(sKundenFiliale);
                if (!Filiale.istGueltig()) { return; }
                // strUmlFil is kept even if the later table lookups fail.
                strUmlFil = Filiale.getOrHaendlerFiliale();

                // Datenbankverbindungen
                if (OR_ARTIK == null) { OR_ARTIK = new DBDatei(); }
                // The table is opened only when not yet valid, so repeated calls from the position
                // loop reuse the open table.
                if (!OR_ARTIK.isValid()) { OR_ARTIK.OpenDatei("OR_ARTIK"); }
                if (!OR_ARTIK.isValid()) { return; }
                OR_ARTIK.select("OR_ARTIK");

                // The key is the article number followed by the branch's firm.
                if (OR_ARTIK.HISSeek(VSP_BEST.GetStr("IARTNR") + Filiale.getFirma()) == DBCode.__r4success)
                {
                    strIArtNr = OR_ARTIK.GetTrim("H_IARTNR");
                    strArtik_Nr = OR_ARTIK.GetTrim("H_ARTNRANZ");
                }

                if (OR_ARTGR == null) { OR_ARTGR = new DBDatei(); }
                if (!OR_ARTGR.isValid()) { OR_ARTGR.OpenDatei("OR_ARTGR"); }
                if (!OR_ARTGR.isValid()) { return; }
                OR_ARTGR.select("OR_ARTGR");

                // The key is article number, size position and firm, so the size text is looked up
                // per size.
                if (OR_ARTGR.HISSeek(VSP_BEST.GetStr("IARTNR") + VSP_BEST.GetStr("GROEPOS") + Filiale.getFirma()) == DBCode.__r4success)
                {
                    strGroesse = OR_ARTGR.GetTrim("H_GROETXT");
                }
            }
            catch (Exception) { }
            finally
            {
                Filiale?.Dispose();
            }
        }

#region Rechnungserzeugen



        /// <summary>
        /// Erzeugt Rechnungen für Umlagerer/Filialen
        /// <para>Rückgabewert ist eine Liste von Rechnungsnummern, wobei der 1. Eintrag für die gedruckte Version gelesen wird</para>
        /// </summary>
        public List<string> erzeugeRechnungProUmlagerFil()
        {
            // Passing null means that every position with a deliverable or expected status is
            // considered.
            return erzeugeRechnungProUmlagerFil(null);
        }

        /// <summary>
        /// Erzeugt Rechnungen für Umlagerer/Filialen
        /// <para>Parameter listPos: Liste von Postionsnummern, falls nicht angegeben wird für jede lieferbare Position einzeln Rechnung erzeugt</para>
        /// <para>Rückgabewert ist eine Liste von Rechnungsnummern, wobei der 1. Eintrag für die gedruckte Version gelesen wird</para>
        /// </summary>
        public List<string> erzeugeRechnungProUmlagerFil(List<string> listPos)
        {
            // Stays empty when VSP_BEST is missing, the order has no positions, or no position
            // qualifies.
            List<string> listRech = new List<string>();

            if (m_VSP_BEST == null) { m_VSP_BEST = new DBDatei("VSP_BEST"); }
            if (m_VSP_BEST.isValid())
            {
                m_VSP_BEST.select("VSP_BNP");
                // Maps each branch to its selected position numbers. Each key later becomes one
                // invoice through erzeugeRechnung.
                Dictionary<string, List<string>> dicFilPos = new Dictionary<string, List<string>>();
                string sBestNr = getBestNr();
                // Seeking by order number lands on the first position. The loop then walks forward
                // until the order number changes.
                if (m_VSP_BEST.HISSeek(sBestNr) == DBCode.__r4success)
                {
                    do
                    {
                        // Soll für die Position eine Rechnung erzeugt werden?
                        bool bCreateRech = false;
                        string sPos = m_VSP_BEST.GetStr("POS");
                        // A non-empty listPos selects positions by number regardless of status,
                        // and an empty list behaves like null. Entries must match POS as returned
                        // by GetStr.
                        if (listPos != null && listPos.Count > 0)
                        {
                            bCreateRech = listPos.Contains(sPos);
                        }
                        else
                        {
                            int iStatus = m_VSP_BEST.GetInt("STATUS");
                            // Without a list, a position qualifies when its status is deliverable
                            // or one of the three expected statuses.
                            if (iStatus == STATUS_BESTPOS_LIEFERBAR ||
                                iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET ||
                                iStatus == STATUS_BESTPOS_WARENEINGANG_ERWARTET ||
                                iStatus == STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET)
                            {
                                bCreateRech = true;
                            }
                        }
                        if (bCreateRech)
                        {
                            string sFil = m_VSP_BEST.GetTrim("FILIALE");
                            // Positions without a branch are skipped and get no invoice.
                            if (sFil != string.Empty)
                            {
                                if (!dicFilPos.ContainsKey(sFil))
                                {
                                    dicFilPos.Add(sFil, new List<string>());
                                }
                                dicFilPos[sFil].Add(m_VSP_BEST.GetStr("POS"));
                            }
                        }
                        m_VSP_BEST.HISSkip();
                    }
                    while (!m_VSP_BEST.eof() && m_VSP_BEST.GetStr("BESTNR") == sBestNr);


                    // Versandkosten nur einmalig pro Bestellung
                    bool bVersandKosten = false;
                    // bVersandKosten starts false and is passed to every erzeugeRechnung call. It
                    // becomes true once an existing invoice or the first new invoice already
                    // covers shipping costs.
                    double dVS_Kosten = getVS_Betrag();

                    // Die Umlager sind versandkostenpflichtig, die Versandkosten für die Umlager schlagen sich in der Versandkostentabelle nieder
                    if (dVS_Kosten == 0d && AI_Einstellungen.Master24 == false)
                    {
                        // Without a fixed amount and with Master24 off, a shipping-cost code below
                        // 5 is converted to an amount by getVersandkosten. Codes of 5 and above
                        // leave the amount at zero.
                        int iVSKosten = getVS_Kosten();
                        if (iVSKosten < 5)
                        {
                            dVS_Kosten = AI_VersandBestellung.getVersandkosten(iVSKosten);
                        }
                    }

                    // Existing invoices are checked only when the cost is positive. A
                    // non-cancelled invoice that carries shipping costs sets the flag before any
                    // new invoice is created.
                    if (dVS_Kosten > 0d)
                    {
                        // Prüfen, ob eine nicht stornierte Rechnung bereits Versandkosten enthält.
                        foreach (STRUC_RECH strcRech in getRechnungen())
                        {
                            if (strcRech.m_dVSKosten > 0d && strcRech.m_iStatus != STATUS_RECH_STORNIERT)
                            {
                                bVersandKosten = true;
                                break;
                            }
                        }
                    }

                    // Jede Filiale Einzelauftrag
                    foreach (List<string> listPosXZ in dicFilPos.Values)
                    {
                        // An empty result means no invoice was created for that branch and leaves
                        // the flag unchanged. The first non-empty result sets the flag, so later
                        // invoices are created with it true.
                        string sRech = erzeugeRechnung(bVersandKosten, false, listPosXZ);
                        if (sRech != string.Empty)
                        {
                            // Bei mindestens einer Rechnung soll nicht nochmal Versandkosten verlangt werden
                            bVersandKosten = true;
                            listRech.Add(sRech);
                        }
                    }

                    // Rechnungs-Mail an den Kunden
                    if (listRech.Count > 0)
                    {
                        // One mail with argument 1 and the first invoice is sent first, then one
                        // mail with argument 2 for each invoice, so the first invoice appears in
                        // both kinds of mail.
                        sendMailToCustomer(AI_VersandBestellung.MailTrigger_RechErzeug, 1, sBestNr, listRech.First(), true, null);
                        foreach (string sRech in listRech)
                        {
                            sendMailToCustomer(AI_VersandBestellung.MailTrigger_RechErzeug, 2, sBestNr, sRech, true, null);
                        }
                    }
                }
            }

            // The invoice numbers are returned in the order they were created.
            return listRech;
        }
#endregion Rechnungserzeugen
    }
}
