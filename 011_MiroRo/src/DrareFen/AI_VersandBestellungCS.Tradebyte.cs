/*
 * Pulls marketplace messages from Tradebyte and applies each one to mail-order orders, and also
 * imports SM24 shipping and return documents into the order tables. TBMarketGetMessages holds a
 * lock counter, downloads the message list, sends each message by type to the acknowledge, ship,
 * cancel or return handler, and reports every handled message back through
 * TBMarketMessageProcessed. Table objects are passed by ref so a handler opens a table on first
 * use and later messages reuse it, while the caller disposes them at the end. Successful
 * cancellations are collected per channel order and handed to TBMarketNeuverteilung only after the
 * whole list is processed, which assigns the cancelled positions to branches again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;

using Microsoft.VisualBasic;

using TaldeVik;
using MiroRo.TBMarket.Messages;
using System.IO;

using RestSharp;
using RestSharp.Authenticators;

using MiroRo.Misc;
using ValdeZa.SM24XMLBelege;

namespace MiroRo.DrareFen
{
    /// <summary>Klasses zum Abwickeln der Versand-Bestellung (HISShop) mit C#-Teil.</summary>
    public partial class AI_VersandBestellungCS: AI_VersandBestellung
    {

        #region Tradebyte Methoden

        /// <summary>Stornierungs-Meldung wird verarbeitet und Positionsstatus angepasst.</summary>
        /// <param name="VSP_BEST">DBDatei-Objekt VSP_BEST</param>
        /// <param name="VSP_BVKA">DBDatei-Objekt VSP_BVKA</param>
        /// <param name="message">Nachricht von Tradebyte</param>
        /// <returns>True, wenn Verarbeitung erfolgreich, sonst False.</returns>
        protected static bool TBMarketMessageCancel(ref DBDatei VSP_BEST, ref DBDatei VSP_BVKA, MiroRo.TBMarket.Messages.typeMessage message, string strPersonal)
        {
            // Cancels one position: the invoice position is reversed, pending exchange requests
            // use up part of the cancelled quantity, branch stock is corrected, and the order
            // position is set to STATUS_BESTPOS_UNDEFINIERT, the status TBMarketNeuverteilung
            // later looks for.
            DBCode.Write_Prot("Start TBMarketMessageCancel");
            Artikel.AI_Artikel artikel = null;
            Umlagern.AI_Umlager umlager = null;

            try
            {
                // The table is created only when the caller passed null and is handed back through
                // ref, so later messages reuse the open table and TBMarketGetMessages disposes it.
                if(VSP_BEST == null) VSP_BEST = new DBDatei("VSP_BEST");
                VSP_BEST.select("VSP_BNP");
                string strRechNr = (message.CHANNEL_ORDER_ID == null ? string.Empty : message.CHANNEL_ORDER_ID.Trim());
                // The item id holds the invoice number in its first LenRechNr characters followed
                // by a three-character position, so the three characters after the invoice number
                // form the position key.
                string strPos = message.CHANNEL_ORDER_ITEM_ID.Substring(LenRechNr, 3);
                DBCode.Write_Prot(String.Format("TBMarketMessageCancel: RechNr {0} Pos {1}", strRechNr, strPos));
                // A quantity that cannot be converted falls back to 1, so a malformed message
                // still cancels one unit.
                int iAnz = 1;
                try
                {
                    iAnz = Convert.ToInt32(message.QUANTITY);
                }
                catch (Exception) { iAnz = 1; }
                using (AI_VersandBestellungCS versandbestellung = new AI_VersandBestellungCS())
                {
                    // Every early return false leaves the message unreported to Tradebyte; the
                    // finally block still disposes the article and writes the end log line.
                    if (!versandbestellung.loadWithRechNr(strRechNr)) return false; //Fehler Rechnung nicht gefunden
                    DBCode.Write_Prot("TBMarketMessageCancel Vor storniereRechnungPos");

                    if (!versandbestellung.storniereRechnungPos(strRechNr, strPos))
                    {
                        return false;
                    }
                    // Refreshing before the seek below makes VSP_BEST read the order records as
                    // they stand after storniereRechnungPos.
                    VSP_BEST.refresh();
                    DBCode.Write_Prot("TBMarketMessageCancel Nach storniereRechnungPos: erfolgreich");
                    string strBestNr = versandbestellung.getBestNr();
                    // Order positions are keyed by order number plus the three-character position,
                    // the same suffix taken from the item id.
                    if (VSP_BEST.HISSeek(strBestNr + strPos) != DBCode.__r4success) return false; //Fehler Position nicht gefunden
                    artikel = new Artikel.AI_Artikel(VSP_BEST.GetStr("IARTNR"));
                    if (!artikel.istGueltig()) return false; //Fehler
                    // Hole eventuell vorhandene Umtauschanforderungen
                    if (VSP_BVKA == null) VSP_BVKA = new DBDatei("VSP_BVKA");
                    VSP_BVKA.select("VSP_BVKA");
                    string strFilalenPos;
                    // Exchange requests for the position are walked while the records still belong
                    // to this order and position and units of the cancelled quantity remain; each
                    // open request (VkStorno 1) is switched to 2 and uses up one unit. Example:
                    // quantity 2 and two open requests gives iAnz 0 after both, and the loop ends.
                    if (VSP_BVKA.HISSeek(strBestNr + strPos) == DBCode.__r4success)
                    {
                        do
                        {
                            string strUmtNr = VSP_BVKA.GetTrim("RCKID");
                            if (strUmtNr.Length > 0)
                            {
                                using (Umtausch.AI_Umtausch umtausch = new Umtausch.AI_Umtausch(strUmtNr))
                                {
                                    if (umtausch.istGueltig() && umtausch.getVkStorno() == 1)
                                    {
                                        if (umtausch.setVkStorno(2, true))
                                        {
                                            DBCode.Write_Prot("TBMarketMessageCancel Stornoflag gesetzt");
                                            iAnz--;    // eine Retoure wurde schon ausgelöst, entsprechend dekrementieren
                                            int[] ibestAnz = artikel.getBestAll(versandbestellung.getVerkFil());
                                            int iGroessenPos = VSP_BEST.GetInt("GROEPOS");
                                            // GROEPOS is a 1-based size slot, hence the index
                                            // minus one; stock is lowered only when it is
                                            // positive, so it never goes below zero.
                                            if (ibestAnz[iGroessenPos - 1] > 0)
                                            {
                                                ibestAnz[iGroessenPos - 1]--;
                                                artikel.korrigiereBestand(versandbestellung.getVerkFil(), ibestAnz, "Automatische Korrektur", VSP_BEST.GetTrim("FILIALE"));
                                            }
                                        }
                                    }
                                }
                            }
                            VSP_BVKA.HISSkip();
                        }
                        while (!VSP_BVKA.eof() && VSP_BVKA.GetStr("BESTNR") == strBestNr && VSP_BVKA.GetStr("POS") == strPos && iAnz > 0);
                    }
                    // When the position was assigned to a branch other than the order's selling
                    // branch, the whole stock of that size at that branch is set to zero.
                    strFilalenPos = VSP_BEST.GetStr("FILIALE").Trim();
                    if (strFilalenPos.Length > 0 && strFilalenPos != versandbestellung.getVerkFil())
                    {
                        int[] ibestAnz = artikel.getBestAll(strFilalenPos);
                        int iGroessenPos = VSP_BEST.GetInt("GROEPOS");
                        if (ibestAnz[iGroessenPos - 1] > 0)
                        {
                            ibestAnz[iGroessenPos - 1] = 0;
                            artikel.korrigiereBestand(strFilalenPos, ibestAnz, "Automatische Korrektur", strFilalenPos);
                            // VSP_BEST is flushed before the live-stock entry for the article and
                            // branch is started.
                            if (DBCode.LiveStockPruefe(artikel.getIArtNr(), VSP_BEST.GetTrim("FILIALE")))
                            {
                                VSP_BEST.flush();
                                DBCode.LiveStockStarteEintrag(artikel.getIArtNr(), VSP_BEST.GetTrim("FILIALE"), iGroessenPos, false);
                            }
                        }
                    }
                    // Position Storniert setzen
                    if (VSP_BEST.HISLock())
                    {
                        DBCode.Write_Prot("TBMarketMessageCancel Positionssttaus setzen auf STATUS_BESTPOS_UNDEFINIERT");
                        VSP_BEST.Put("STATUS", STATUS_BESTPOS_UNDEFINIERT);
                        VSP_BEST.unlock();
                    }
                    VSP_BEST.flush();
                    // The order as a whole is set to STATUS_BEST_NULL after the position change.
                    versandbestellung.setStatus(STATUS_BEST_NULL);
                }
                return true;
            }
            finally
            {
                if (artikel != null) artikel.Dispose();
                if (umlager != null) umlager.Dispose();

                DBCode.Write_Prot("Ende TBMarketMessageCancel");
            }
        }

        /// <summary>
        /// Groups cancelled item ids by order number, collects those positions still in
        /// STATUS_BESTPOS_UNDEFINIERT, and for each locked order lets verteileAllePositionen and
        /// neuVerteilenPos assign them to branches, creating one invoice per transfer branch. Any
        /// exception is swallowed, and VSP_BEST, although passed by ref, is disposed in the finally
        /// block.
        /// </summary>
        protected static void TBMarketNeuverteilung(ref DBDatei VSP_BEST, SortedList<string, List<string>> slStornos)
        {
            AI_VersandBestellungCS versandbestellung = null;
            try
            {
                versandbestellung = new AI_VersandBestellungCS();
                int iLenBestNr = LenRechNr;
                SortedList<string, List<string>> slNeuverteilungen = new SortedList<string, List<string>>();
                // Each invoice number is mapped to its order number; an invoice that cannot be
                // loaded is skipped without notice.
                foreach (string srtRechNr in slStornos.Keys)
                {
                       
                       if (versandbestellung.loadWithRechNr(srtRechNr))
                       {
                           string strBestNr = versandbestellung.getBestNr();
                           // Several invoice numbers can resolve to the same order, so their
                           // positions are merged under one key.
                           if (!slNeuverteilungen.ContainsKey(strBestNr)) slNeuverteilungen.Add(strBestNr, new List<string>());
                           foreach (string strPos in slStornos[srtRechNr])
                           {
                               // The position is the three characters following the invoice number
                               // in the item id, as in TBMarketMessageCancel.
                               slNeuverteilungen[strBestNr].Add(strPos.Substring(iLenBestNr, 3));                                   
                           }
                       }
                }
                if (slNeuverteilungen.Count > 0)
                {
                    if (VSP_BEST == null) VSP_BEST = new DBDatei("VSP_BEST");
                    if (VSP_BEST.isValid())
                    {
                        foreach (string srtBestNr in slNeuverteilungen.Keys)
                        {
                            List<STRUC_DOKUMENT_POS> listPos = new List<STRUC_DOKUMENT_POS>();
                            foreach (string srtPos in slNeuverteilungen[srtBestNr])
                            {
                                VSP_BEST.select("VSP_BNP");
                                // Only positions still in STATUS_BESTPOS_UNDEFINIERT are taken, so
                                // positions that changed status since the cancellation are left
                                // out.
                                if (VSP_BEST.HISSeek(srtBestNr+srtPos) == DBCode.__r4success && VSP_BEST.GetInt("STATUS") == STATUS_BESTPOS_UNDEFINIERT)
                                {
                                    STRUC_DOKUMENT_POS structDokPos = new STRUC_DOKUMENT_POS();
                                    structDokPos.iPos = VSP_BEST.GetInt("POS");
                                    structDokPos.strIartNr = VSP_BEST.GetStr("IARTNR");
                                    structDokPos.iGroePos = VSP_BEST.GetInt("GROEPOS");
                                    structDokPos.iMenge = VSP_BEST.GetInt("BEST_MENGE");
                                    listPos.Add(structDokPos);
                                }
                            }
                            // Short-circuit order matters: the order is loaded and locked only
                            // when positions exist, and entsperre in the finally block runs only
                            // after sperre succeeded.
                            if(listPos.Count > 0 && versandbestellung.load(srtBestNr) && versandbestellung.sperre())
                            {
                                try
                                {
                                AI_DrareFen drarefen = null;
                                try
                                {
                                    // A shop id that is not numeric or has no shop object leaves
                                    // drarefen null, and the order is skipped.
                                    drarefen = AI_DrareFen.getObject(Convert.ToInt32(versandbestellung.getIShopID()));
                                    
                                }
                                catch (Exception)
                                {
                                }
                                if (drarefen != null)
                                {
                                    List<STRUC_DOKUMENT_POS> listNeuVerteilung = verteileAllePositionen(drarefen, versandbestellung.getVerkFil(), null, listPos);
                                    // This is a reference comparison: work goes on only when a
                                    // list other than the passed listPos object comes back.
                                    if (listNeuVerteilung != null && listNeuVerteilung != listPos)
                                    {
                                        List<string> listUmlRechnr = neuVerteilenPos(versandbestellung, listNeuVerteilung, VSP_BEST);
                                        // Order status and invoices are updated only when
                                        // neuVerteilenPos reports at least one transfer invoice
                                        // number.
                                        if (listUmlRechnr != null && listUmlRechnr.Count > 0)
                                        {
                                            versandbestellung.aktualisiereBestStatus();
                                            versandbestellung.erzeugeRechnungProUmlagerFil(listUmlRechnr);
                                        }
                                    }
                                }
                            }
                                finally
                                {
                                    versandbestellung.entsperre();
                                }
                            }
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (VSP_BEST != null) VSP_BEST.Dispose();
                if (versandbestellung != null) versandbestellung.Dispose();
            }
        }

        /// <summary>Retourmeldung wird verarbeitet und Positionsstatus angepasst.</summary>
        /// <param name="message">Nachricht von Tradebyte</param>
        /// <returns>True, wenn Verarbeitung erfolgreich, sonst False.</returns>
        protected static bool TBMarketMessageReturn(MiroRo.TBMarket.Messages.typeMessage message, string strPersonal)
        {
            // Reverses returned units of one position through stornierePositionOR and then sends
            // the returns-batch status message; true means the reversal succeeded.
            using (AI_VersandBestellung versandbestellung = new AI_VersandBestellung())
            {
                string strRechNr = (message.CHANNEL_ORDER_ID == null ? string.Empty : message.CHANNEL_ORDER_ID.Trim());
                if (!versandbestellung.loadWithRechNr(strRechNr)) return false;
                // The item id must be exactly LenRechNr plus three characters long; otherwise the
                // message is rejected before any change.
                if (message.CHANNEL_ORDER_ITEM_ID == null || message.CHANNEL_ORDER_ITEM_ID.Length != LenRechNr + 3) return false;
                string strBestPos = message.CHANNEL_ORDER_ITEM_ID.Substring(LenRechNr, 3);
                int iBestPos = 0;
                try
                {
                    // A position that is not numeric rejects the message, unlike the quantity
                    // below, which falls back to 1.
                    iBestPos = Convert.ToInt32(strBestPos);
                }
                catch (Exception)
                {
                    return false;
                }
                int iAnz = 1;
                try
                {
                    iAnz = Convert.ToInt32(message.QUANTITY);
                }
                catch (Exception) { iAnz = 1; }
                if (versandbestellung.stornierePositionOR(iBestPos, strPersonal, iAnz))
                {
                    try
                    {
                        // A failed status message is ignored, so the return still counts as
                        // handled and gets reported as processed.
                        versandbestellung.sendeStatusMeldung(StatusTrigger_RetoureImStapel, true);
                    }
                    catch (Exception)
                    {
                    }
                    
                    return true;
                }
            }
            return false;
        }

        /// <summary>ProcessMessage wird verarbeitet.</summary>
        /// <param name="message">Nachricht von Tradebyte</param>
        /// <returns>True, wenn Verarbeitung erfolgreich, sonst False.</returns>
        protected static bool TBMarketMessageProcessed(MiroRo.TBMarket.Messages.typeMessage message, DBDatei VSP_TRBY)
        {
            // Records the handled message in VSP_TRBY, reports it to Tradebyte as processed, and
            // only after a 2xx answer stamps the date and time for the message type; any failure
            // is thrown to the caller.
            try
            {
                if (VSP_TRBY == null) VSP_TRBY = new DBDatei("VSP_TRBY");
                VSP_TRBY.select("VSP_TRBY");
                VSP_TRBY.SetAutoAZ(false);
                // Records are keyed by CHANNEL_ORDER_ITEM_ID, so later messages for the same item
                // update one record and each message type fills its own date and time pair.
                if (VSP_TRBY.HISSeek(message.CHANNEL_ORDER_ITEM_ID) != DBCode.__r4success)
                {
                    // A new record gets invoice number, zero-padded position and Tradebyte order
                    // id once; an existing record is only locked.
                    if (VSP_TRBY.NeuAppend() != DBCode.__r4success) throw new ApplicationException("TBMarketMessageProcessed: Datensatz in DB konnte nicht erstellt werden.");
                    VSP_TRBY.Put("RECHNR", message.CHANNEL_ORDER_ID);
                    VSP_TRBY.PutZero("POS", message.CHANNEL_ORDER_ITEM_ID.Substring(LenRechNr, 3));
                    VSP_TRBY.Put("TB_ID", message.TB_ORDER_ID);
                    VSP_TRBY.SchreibeAZ();
                } 
                else VSP_TRBY.HISLock();
                VSP_TRBY.Put("TB_POSID", message.TB_ORDER_ITEM_ID);

                var client = new RestClient(TBServer);
                client.Authenticator = new HttpBasicAuthenticator(TBUser, TBPwd);
                var request = new RestRequest(string.Format("/{0}/messages/{1}/processed/?channel={2}",
                                                            TBAccountNr, message.MESSAGE_ID, TBChannelId), Method.POST);

                IRestResponse response = client.Execute(request);
                int iState = (int)response.StatusCode;
                // Any status outside 200 to 299, for example 404, ends here: the response body is
                // read as a tradebyte document and its state goes into the exception, so no
                // timestamp is written for this message.
                if (iState < 200 || iState > 299)
                {
                    //Instanziieren des XmlSerializer-Objekts
                    XmlSerializer serHTA = new System.Xml.Serialization.XmlSerializer(typeof(MiroRo.TBMarket.tradebyte));
                    using (StringReader tr = new StringReader(response.Content))
                    {
                        MiroRo.TBMarket.tradebyte tbktDoku; 
                        tbktDoku = (MiroRo.TBMarket.tradebyte)serHTA.Deserialize(tr);
                        throw new ApplicationException("Fehler POST processed TradeByte " + response.StatusDescription + tbktDoku.state);
                    }
                }
                DateTime dtDateiDatum = System.DateTime.Now;
                // The time is stored as HHmmss, for example 14:05:09 becomes 140509.
                string strDateiZeit = String.Format("{0:HH}{0:mm}{0:ss}", dtDateiDatum);
                // Message types other than the four listed only get TB_POSID written.
                if (message.MESSAGE_TYPE == enumMessageType.ORDER_ACKNOWLEDGE)
                {
                    VSP_TRBY.PutDatum("MESACKDATE", dtDateiDatum);
                    VSP_TRBY.Put("MESACKTIME", strDateiZeit);
                }
                else if (message.MESSAGE_TYPE == enumMessageType.CUST_CANCEL || message.MESSAGE_TYPE == enumMessageType.NO_INVENTORY)
                {
                    VSP_TRBY.PutDatum("MESSTODATE", dtDateiDatum);
                    VSP_TRBY.Put("MESSTOTIME", strDateiZeit);
                }
                else if (message.MESSAGE_TYPE == enumMessageType.MERCHANT_SHIPPING)
                {
                    VSP_TRBY.PutDatum("MESSHPDATE", dtDateiDatum);
                    VSP_TRBY.Put("MESSHPTIME", strDateiZeit);
                }
                else if (message.MESSAGE_TYPE == enumMessageType.RETURN)
                {
                    VSP_TRBY.PutDatum("MESRETDATE", dtDateiDatum);
                    VSP_TRBY.Put("MESRETTIME", strDateiZeit);
                }
                VSP_TRBY.SchreibeAZ();
                VSP_TRBY.unlock();
                return true;
            }
            finally
            {
                // The finally block releases the lock and turns automatic AZ handling back on even
                // when the POST or the database write threw.
                if (VSP_TRBY != null && VSP_TRBY.isValid())
                {
                    VSP_TRBY.unlock();
                    VSP_TRBY.SetAutoAZ(true);
                }
            }
        }

        public static void TBMarketGetMessages(string strPersonal)
        {
            // Runs one import pass: a lock counter keeps a second pass from starting, each
            // downloaded message is handled and reported, and cancellations are redistributed at
            // the end; errors inside a message are swallowed per message, other errors are logged
            // and rethrown.
            DBCode.Write_Prot("Start Load Messages TBMarket");
            Misc.AI_Zaehler aizBlock = null;
            DBDatei TBMarketDat = null;
            DBDatei VSP_BEST = null;
            DBDatei VSP_BVKA = null;
            DBDatei VSP_DRUK = null;
            DBDatei VSK_RECH = null;
            // SortedList "Storno" zur spaeteren Neuverteilung 
            SortedList<string, List<string>> stornos = new SortedList<string, List<string>>();

            try
            {
                // If another pass already holds the LOCK_TBMARKET counter, the exception goes to
                // the catch below, is logged and rethrown.
                aizBlock = new AI_Zaehler(MiroRo.Misc.AI_Zaehler.ZAEHLER_ID.LOCK_TBMARKET, true);
                if(!aizBlock.istGueltig()) throw new ApplicationException("Load Messages TBMarket: Verarbeitung läuft bereits.");
                MiroRo.TBMarket.Messages.typeMessageList tbmML = TBMarketDownloadMessages();
                // An empty download result ends the pass; the finally block still releases the
                // lock counter.
                if (tbmML == null) return;

                TBMarketDat = new DBDatei("VSP_TRBY");
                TBMarketDat.select("VSP_TRBY");
                foreach (MiroRo.TBMarket.Messages.typeMessage msg in tbmML.MESSAGE)
                {
                    bool bIntegriert = false;
                    // A message type not handled here leaves bIntegriert false and is not reported
                    // as processed.
                    if (msg.MESSAGE_TYPE == MiroRo.TBMarket.Messages.enumMessageType.ORDER_ACKNOWLEDGE)
                    {
                        try
                        {
                            bIntegriert = TBMarketMessageAcknowledge();
                        }
                        catch (Exception) { bIntegriert = false; }
                    }
                    else if (msg.MESSAGE_TYPE == MiroRo.TBMarket.Messages.enumMessageType.MERCHANT_SHIPPING)
                    {
                        try
                        {
                            bIntegriert = TBMarketMessageShip(ref VSP_DRUK, ref VSK_RECH, msg);
                        }
                        catch (Exception) { bIntegriert = false; }
                    }
                    else if (msg.MESSAGE_TYPE == MiroRo.TBMarket.Messages.enumMessageType.NO_INVENTORY ||
                           msg.MESSAGE_TYPE == MiroRo.TBMarket.Messages.enumMessageType.CUST_CANCEL)
                    {
                        try
                        {
                            bIntegriert = TBMarketMessageCancel(ref VSP_BEST, ref VSP_BVKA, msg, strPersonal);
                            // Only successful cancellations are collected, keyed by channel order
                            // id, with all their item ids, as input for TBMarketNeuverteilung.
                            if (bIntegriert)
                            {
                                if (!stornos.Keys.Contains(msg.CHANNEL_ORDER_ID))
                                {
                                    List<string> lstAnzPos = new List<string>();
                                    lstAnzPos.Add(msg.CHANNEL_ORDER_ITEM_ID);
                                    stornos.Add(msg.CHANNEL_ORDER_ID, lstAnzPos);
                                }
                                else
                                {
                                    stornos[msg.CHANNEL_ORDER_ID].Add(msg.CHANNEL_ORDER_ITEM_ID);
                                }
                            }                                
                        }
                        catch (Exception) { bIntegriert = false; }
                    }
                    else if (msg.MESSAGE_TYPE == MiroRo.TBMarket.Messages.enumMessageType.RETURN)
                    {
                        try
                        {
                            bIntegriert = TBMarketMessageReturn(msg, strPersonal);
                        }
                        catch (Exception) { bIntegriert = false; }
                    }
                    // A failed processed report is logged and the loop goes on with the next
                    // message, while the database changes of the handler stay in place.
                    if (bIntegriert)
                    {
                        try
                        {
                            TBMarketMessageProcessed(msg, TBMarketDat);
                        }
                        catch (Exception ee)
                        {
                            DBCode.Write_Prot("Load Messages TBMarket: Fehler: " + ee.Message);
                        }
                    }

                }
                //Abschließende Operation nach DB-Schreibvorgang laufen lassen
                if (stornos.Count > 0)
                {
                    // Redistribution runs once after all messages, so several cancellations of one
                    // order are handled in a single pass over that order.
                    TBMarketNeuverteilung(ref VSP_BEST, stornos);
                }

            }
            catch (Exception ee)
            {
                DBCode.Write_Prot("Load Messages TBMarket: Fehler: " + ee.Message);
                throw;
            }
            finally
            {
                // Every table opened through ref by a handler is disposed here, with the lock
                // counter released last.
                if (TBMarketDat != null) TBMarketDat.Dispose();
                if (VSP_DRUK != null) VSP_DRUK.Dispose();
                if (VSK_RECH != null) VSK_RECH.Dispose();
                if (VSP_BVKA != null) VSP_BVKA.Dispose();
                if (VSP_BEST != null) VSP_BEST.Dispose();

                if (aizBlock != null) aizBlock.Dispose();
                DBCode.Write_Prot("Ende Load Messages TBMarket");
            }

        }

        private static void SM24ImportXMLBelegeRetoure(DBDatei VSK_RECH, int iAnzRetoure, string strPersonal, ValdeZa.SM24XMLBelege.docdataDoc doc)
        {
            // Reverses returned units for the order behind the VSK_RECH record, using only the
            // first position of the SM24 document, and sends the returns-batch status message;
            // nothing happens when the position is missing, not shipped or already fully returned.
            using (DBDatei dbVSP_BEST = new DBDatei("VSP_BEST"))
            {
                dbVSP_BEST.select("VSP_BNP");
                 // der Positions-Schlüssel wird auf die Feldlänge von POS normiert
                string strNormLenPos = string.Format("{{0:D0{0}}}", dbVSP_BEST.GetFeldLen("POS"));
                string strBestNr = VSK_RECH.GetStr("BESTNR");
                if (dbVSP_BEST.HISSeek(strBestNr+string.Format(strNormLenPos, doc.positions[0].webshoporderposid)) == DBCode.__r4success)
                {
                    int iPosStatus = dbVSP_BEST.GetInt("STATUS");
                    // Only shipped or partly returned positions are accepted, and only while
                    // RETOUR_ANZ is below the ordered quantity.
                    if (iPosStatus == AI_VersandBestellung.STATUS_BESTPOS_VERSANDT ||
                        iPosStatus == AI_VersandBestellung.STATUS_BESTPOS_TEILWEISE_RETOURNIERT)
                    {
                        int iPosAnz = dbVSP_BEST.GetInt("BEST_MENGE");
                        if (dbVSP_BEST.GetInt("RETOUR_ANZ") < iPosAnz)
                        {
                            using (AI_VersandBestellung versandbestellung = new AI_VersandBestellung(strBestNr))
                            {
                                // The reversal uses the branch and position from the order record,
                                // the personnel id and the returned count from the document.
                                if (versandbestellung.stornierePositionOR(dbVSP_BEST.GetStr("FILIALE"), dbVSP_BEST.GetInt("POS"), strPersonal, iAnzRetoure, 0))
                                {
                                    versandbestellung.aktualisiereBestStatus();
                                        try
                                        {
                                            // A failing status message is ignored; the reversal
                                            // and the updated order status remain.
                                            versandbestellung.sendeStatusMeldung(StatusTrigger_RetoureImStapel, true);
                                        }
                                        catch (Exception)
                                        {
                                        }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>Erzeugt Datensätze in die Identcode und Amazon Merkdatei mit import aus SM24 Beleg (Auslieferungsmeldung SM24)</summary>
        /// <param name="VSK_RECH">Öffene Tabelle VSK_RECH</param>
        /// <param name="VS_IDENT">Tabelle VS_IDENT (wird bei Bedarf geöffnet)</param>
        /// <param name="VSAMAZON">Tabelle VSAMAZON (wird bei Bedarf geöffnet)</param>
        /// <param name="doc">SM24 Beleg (unterstützt 1 Position in 1 Beleg)</param>
        private static void SM24ImportXMLBelegeShipping(DBDatei VSK_RECH, 
            ref DBDatei VS_IDENT, ref DBDatei VSAMAZON, ValdeZa.SM24XMLBelege.docdataDoc doc)
        {
            // strRechNr holds the BESTNR field of VSK_RECH; it is written to VS_IDENT.BESTNR and
            // used as the key in VSAMAZON.
            string strRechNr = VSK_RECH.GetStr("BESTNR");
            bool bFound = false;
            if (doc.head.doctrackingids != null && doc.head.doctrackingids.Length > 0)
            {
                string strRefTypRG = "R";
                string strReferenzNr = VSK_RECH.GetStr("RECHNR"); 
                bool bUpdated = false;
                if (VS_IDENT == null) VS_IDENT = new DBDatei("VS_IDENT");
                // VS_IDREF is searched by reference type plus reference number, here R plus the
                // invoice number.
                VS_IDENT.select("VS_IDREF");
                foreach (ValdeZa.SM24XMLBelege.docdataDocHeadItem identcode in doc.head.doctrackingids)
                {
                    bool bMerged = false;
                    // For each tracking id, the existing records of this invoice are scanned for
                    // the same trimmed code, so codes already stored are not added twice.
                    if (VS_IDENT.HISSeek(strRefTypRG + strReferenzNr) == DBCode.__r4success)
                    {
                        do
                        {
                            if (identcode.trackingid != null && VS_IDENT.GetTrim("IDENTCODE") == identcode.trackingid.Trim())
                            {
                                bMerged = true;
                                break;
                            }
                            VS_IDENT.HISSkip();
                        }
                        while (!VS_IDENT.eof() && VS_IDENT.GetTrim("REF_TYP")== strRefTypRG && VS_IDENT.GetTrim("REFERENZNR")== strReferenzNr);
                    }
                    // bFound is overwritten for each tracking id, so after the loop it shows only
                    // whether the last tracking id already existed.
                    bFound = bMerged;
                    // A null tracking id never creates a record; a new code is written only if
                    // appending and locking both succeed.
                    if (!bMerged && identcode.trackingid != null && VS_IDENT.NeuAppend()==DBCode.__r4success)
                    {
                        
                        if (VS_IDENT.HISLock())
                        {
                            VS_IDENT.Put("BESTNR", strRechNr); // in alten Programm Einträge für die Lokalisierung per Kundennr, Bestellnr und Rechnr aber Bestnr entspricht Rechnr, da nur ein Mal mehr oder minder redundant
                            VS_IDENT.Put("REFERENZNR", strReferenzNr); //Rechnung, Gutschrift oder Reserveliste
                            VS_IDENT.Put("REF_TYP", strRefTypRG); 
                            VS_IDENT.Put("IDENTCODE", identcode.trackingid.Trim());
                            using (Kunden.AI_Kunde kunde = new Kunden.AI_Kunde(VSK_RECH.GetStr("KUND_NR")))
                            {
                                // The postcode comes from the delivery address when LIEFERADR is
                                // set, otherwise from the customer's main address.
                                VS_IDENT.Put("PLZ", VSK_RECH.GetBool("LIEFERADR")? kunde.getPLZL().Trim():kunde.getPLZ().Trim());
                            }
                            VS_IDENT.PutDatum("CLOSEDATE", System.DateTime.Now);
                            if(identcode.shipper != null) 
                            {
                                try
                                {
                                    VS_IDENT.Put("SHIPPER", identcode.shipper.Trim());
                                    if(identcode.shipper_service != null)VS_IDENT.Put("SHIP_SERV", identcode.shipper_service.Trim());
                                }
                                catch (Exception) { } // kein feld
                                // DPD is matched on the first three characters ignoring case, so
                                // "dpd Classic" gives VERSENDER 7; DHL and DIS must match in full,
                                // ignoring case, and give 6; other shippers leave VERSENDER
                                // untouched.
                                if (String.Compare(identcode.shipper.Trim(),0, "DPD", 0, 3, true) == 0)
                                {
                                    VS_IDENT.PutZero("VERSENDER", 7);
                                }
                                else if (String.Compare(identcode.shipper.Trim(), "DHL", true) == 0
                                    || String.Compare(identcode.shipper.Trim(), "DIS", true) == 0)
                                {
                                    VS_IDENT.PutZero("VERSENDER", 6);
                                }
                            }
                            VS_IDENT.unlock();
                            bUpdated = true;
                        }
                    }
                }
                // The table is flushed once after the loop and only when at least one record was
                // added.
                if(bUpdated) VS_IDENT.flush();
            }
            // This runs when there were no tracking ids or the last one was new.
            if (!bFound)
            {
                bool bSendeStatusM = true;
                if (VSAMAZON == null) VSAMAZON = new DBDatei("VSAMAZON");
                VSAMAZON.select("VSAMAZON");
                if (VSAMAZON.HISSeek(strRechNr) == DBCode.__r4success)
                {
                    bSendeStatusM = false;
                    // The position id is padded to the BESTPOS field length like the POS key in
                    // the return import; with a length of 3, id 12 becomes 012.
                    string strBestPos = string.Format(string.Format("{{0:D0{0}}}", VSAMAZON.GetFeldLen("BESTPOS")), doc.positions[0].webshoporderposid);
                    do
                    {
                        if (VSAMAZON.GetStr("BESTPOS") == strBestPos)
                        {
                            DateTime strShipping = VSAMAZON.GetDatum("STATSHPDAT");
                            // The shipping date is set and the status sent only when STATSHPDAT is
                            // still empty, read as DateTime.MinValue or MaxValue; a record for the
                            // order without a matching position leaves the status unsent.
                            bSendeStatusM = (strShipping == DateTime.MaxValue || strShipping == DateTime.MinValue);
                            if(bSendeStatusM && VSAMAZON.HISLock())
                            {
                                VSAMAZON.PutDatum("STATSHPDAT", DateTime.Today);
                                VSAMAZON.unlock();
                                VSAMAZON.flush();
                            }
                            break;
                        }
                        VSAMAZON.HISSkip();
                    }
                    while (!VSAMAZON.eof() && VSAMAZON.GetStr("BESTNR") == strRechNr);
                }
                // With no VSAMAZON record for the order the status message is sent; its errors are
                // ignored.
                if (bSendeStatusM) 
                {
                    try
                    {
                        sendeStatusMeldung(strRechNr);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        #endregion
    }
}
