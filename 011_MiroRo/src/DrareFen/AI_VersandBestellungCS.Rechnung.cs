/*
 * Turns an order held in VSK_BEST and VSP_BEST into an invoice. erzeugeRechnung decides whether
 * anything is to be invoiced, then schreibeRechnungKopf writes the VSK_RECH header with a new
 * number and copies order texts. schreibeRechnungPositionen then copies the chosen positions into
 * VSP_RECH, marks deliverable order positions as in progress and copies their position texts. The
 * three methods share the lazily opened DBDatei fields of the instance and the order number from
 * getBestNr, and the header must come first because positions are stored under its number. Two
 * static routines handle incoming shipping data: one imports Belege XML files from a configured
 * directory and hands shipped or returned orders to helper methods, the other records a TBMarket
 * tracking code against an invoice in VS_IDENT and sends a status mail.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using TaldeVik;
using MiroRo.Misc;
using MiroRo.TBMarket.Messages;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// HERO : Erzeugung der Rechnung.
    /// </summary>
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Erzeugung interner Belege aus einer Bestellung. Es werden die Positionen in den Datenbestand geschrieben.
        /// </summary>
        /// <param name="bIstNachlieferung"></param>
        /// <param name="bImmerErzeugen"></param>
        /// <param name="listPos"></param>
        /// <returns></returns>
        public string erzeugeRechnung(bool bIstNachlieferung, bool bImmerErzeugen, List<string> listPos)
        {
            // Stays empty unless header writing succeeds, so an empty return tells the caller that
            // no invoice was created, whether because the order was not found, nothing was
            // invoiceable or a write failed.
            string strRechNr = String.Empty;
            bool bRet = false;

            // Bestellnr des Artikels
            string bestNr = getBestNr();

            // The table handles are opened once per instance and reused by the header and position
            // writers below, which select their own indexes before use.
            if (m_VSK_BEST == null)
            {
                m_VSK_BEST = new DBDatei("VSK_BEST");
            }
            if (m_VSP_BEST == null)
            {
                m_VSP_BEST = new DBDatei("VSP_BEST");
            }

            if (m_VSK_BEST.isValid() && m_VSP_BEST.isValid())
            {
                // Both tables are searched by order number; for VSP_BEST the seek lands on a
                // position of the order and the loop below walks forward while BESTNR still
                // matches.
                m_VSK_BEST.select("VSK_BN");
                m_VSP_BEST.select("VSP_BNP");
                if (m_VSK_BEST.HISSeek(bestNr) == DBCode.__r4success)
                {
                    // An explicit position list or bImmerErzeugen bypasses the status check, so an
                    // invoice is attempted even if no position is currently deliverable.
                    if (listPos != null && listPos.Count > 0)
                    {
                        bRet = true; // bestimmte Pos aus der Liste oder immer
                    }
                    else if (bImmerErzeugen)
                    {
                        bRet = true; // bestimmte Pos aus der Liste oder immer
                    }
                    else
                    {
                        // Without either, an invoice is only created if at least one position is
                        // deliverable or awaited from a branch, goods receipt or customer order;
                        // an order whose positions are all no longer deliverable produces no
                        // invoice here, although schreibeRechnungPositionen would accept such
                        // positions.
                        if (m_VSP_BEST.HISSeek(bestNr) == DBCode.__r4success)
                        {
                            while (!m_VSP_BEST.eof() && m_VSP_BEST.GetStr("BESTNR") == bestNr)
                            {
                                int status = m_VSP_BEST.GetInt("STATUS");
                                if ((status == STATUS_BESTPOS_LIEFERBAR) ||
                                    (status == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET) ||
                                    (status == STATUS_BESTPOS_WARENEINGANG_ERWARTET) ||
                                    (status == STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET))
                                {
                                    bRet = true;
                                    break;
                                }
                                // Advances to the next position; the loop ends at end of file or
                                // when the next record belongs to another order.
                                m_VSP_BEST.HISSkip();
                            }
                        }
                    }
                }
            }

            if (bRet)
            {
                // The header is written first because its number is the key that every position
                // record below is stored under.
                strRechNr = schreibeRechnungKopf(bIstNachlieferung);
                bRet = (strRechNr != String.Empty);
            }

            if (bRet)
            {
                // Positions are written only after a header exists; if writing them fails, the
                // header record stays, the follow-up steps are skipped and the number is still
                // returned.
                bRet = schreibeRechnungPositionen(strRechNr, bImmerErzeugen, listPos);
            }

            if (bRet)
            {
                // Deliverable order positions were changed during position writing, with invoice
                // number and status, so both handles are refreshed before the order status is
                // recalculated from them.
                m_VSK_BEST.refresh();
                m_VSP_BEST.refresh();
                aktualisiereBestStatus();

                if (MiroRo.Misc.AI_Einstellungen.dorraTor)
                {
                    //Versand im eOrchester kann auch kostenfrei oder was auch immer sein
                    int iVersKz = hatAbweichendeVSKostenart(strRechNr);
                    // Only a result of zero or above overwrites the invoice's shipping cost type
                    // and its text; a negative result leaves the values copied from the order.
                    if (iVersKz >= 0)
                    {
                        setRechVS_Kosten(strRechNr, iVersKz);
                        setRechVS_ArtText(strRechNr, AI_VersandParam.getVersandartText(iVersKz));
                    }
                } // if (MiroRo.Misc.AI_Einstellungen.dorraTor)

                // MAil nur wenn ganze Rechnung, nur Teile gehen extra raus
                if (listPos == null || listPos.Count == 0 || !bIstNachlieferung)
                {
                    // Mail goes out for every regular invoice and for a follow-up delivery of the
                    // whole order; only a follow-up delivery restricted to a non-empty position
                    // list skips it. Example: bIstNachlieferung true and listPos with one entry
                    // sends nothing here.
                    sendMailToCustomer(AI_VersandBestellung.MailTrigger_RechErzeug, bestNr, strRechNr);
                }

                // Anzahlung muss hier auch eingetragen weden, da sonst der Gutschein bei Nachlieferung 2mal verrechnet wird.
                if (!bIstNachlieferung)
                {
                    // Only positive down payments are stored, and only on invoices that are not
                    // follow-up deliveries.
                    double dAnz = getAnzahlung();
                    if (dAnz > 0.0)
                    {
                        setAnzahlung(strRechNr, dAnz);
                    }
                }
            }
            return strRechNr;
        }

        /// <summary>
        /// Erzeugung des Rechnungskopfteils
        /// </summary>
        /// <param name="bIstNachlieferung"></param>
        /// <returns></returns>
        private string schreibeRechnungKopf(bool bIstNachlieferung)
        {
            // Opened on first use and kept on the instance for later invoices.
            if (m_VSK_RECH == null)
            {
                m_VSK_RECH = new DBDatei("VSK_RECH");
            }
            // An unusable invoice table yields an empty number, which erzeugeRechnung treats as
            // failure.
            if (!m_VSK_RECH.isValid())
            {
                return String.Empty;
            }

            string strRechNr = String.Empty;
            m_VSK_RECH.select("VSK_RN");

            // Schreibe neuen Datensatz
            using (AI_Zaehler rechNrZaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.RECHNR, true))
            {
                // Numbers are only drawn while the counter is valid; the counter is released with
                // UnLockZaehler only after the header record has been written, and the using block
                // disposes it even on exceptions.
                if (rechNrZaehler.istGueltig())
                {
                    // Bestellnr des Artikels
                    string bestellNr = getBestNr();
                    // The next number is derived with the order number as input; a null result
                    // skips the record, so strRechNr stays empty.
                    string strNeueRechNr = holeNaechsteRechNr(bestellNr);
                    if (strNeueRechNr != null)
                    {
                        // The number is only taken over once a new record is appended and locked;
                        // if either step fails, strRechNr stays empty.
                        if (m_VSK_RECH.NeuAppend() == DBDatei.SUCCESS && m_VSK_RECH.HISLock())
                        {
                            strRechNr = strNeueRechNr;
                            // With prefix mode 2 the number is also saved as the last number for
                            // the shop given by getIShopID.
                            if (AI_Einstellungen.VersandRechNrMitPraefix == 2)
                            {
                                AI_DrareFen.setVSLastRNr(getIShopID().Trim(), strRechNr);
                            }

                            // The invoice date is the current local date; only day, month and year
                            // are stored.
                            DateTime aktDatum = DateTime.Now;
                            m_VSK_RECH.Put("RECHNR", strRechNr);
                            m_VSK_RECH.PutDatum("RECHDAT", aktDatum.Day, aktDatum.Month, aktDatum.Year);
                            m_VSK_RECH.Put("BESTNR", bestellNr);
                            // Customer, client and delivery address come from the current VSK_BEST
                            // record, which must already stand on the order, as erzeugeRechnung
                            // ensures with its seek on the order number.
                            m_VSK_RECH.Put("MANDANT", m_VSK_BEST.GetStr("MANDANT"));
                            m_VSK_RECH.Put("KUND_NR", m_VSK_BEST.GetStr("KUND_NR"));
                            m_VSK_RECH.Put("LIEFERADR", m_VSK_BEST.GetStr("LIEFERADR"));

                            // Follow-up invoices are marked with J, others with N, and the order's
                            // follow-up reference is carried along.
                            m_VSK_RECH.Put("ISTNACHLIE", (bIstNachlieferung ? "J" : "N"));
                            m_VSK_RECH.Put("NACHLIEREF", m_VSK_BEST.GetStr("NACHLIEREF"));

                            // The order-level discount, its reason and its percent flag are copied
                            // unchanged.
                            m_VSK_RECH.Put("NACHLASS", m_VSK_BEST.GetDouble("NACHLASS"));
                            m_VSK_RECH.Put("NACHGRUND", m_VSK_BEST.GetInt("NACHGRUND"));
                            m_VSK_RECH.Put("PROZENT", m_VSK_BEST.GetStr("PROZENT"));

                            // bei Nachlieferung ist NACHNAHME nicht erlaubt. Es wird der Standard REchnung eingetragen.
                            if (bIstNachlieferung)
                            {
                                // Cash on delivery is replaced by the plain invoice payment type
                                // on follow-up deliveries; any other payment type passes through.
                                int iZahlart = m_VSK_BEST.GetInt("ZAHLART");
                                if (iZahlart == ZAHLART_NACHNAHME)
                                {
                                    iZahlart = ZAHLART_RECHNUNG;
                                }
                                m_VSK_RECH.Put("ZAHLART", iZahlart);

                                //Schliche für Dorteno: Wenn Auftrag aus dem eShop kommt, müssen die Kosten überschrieben werden.
                                if (m_VSK_BEST.GetInt("VS_KOSTEN") < 5 && !AI_Einstellungen.Dorteno)
                                {
                                    // Order shipping cost values below 5 become the
                                    // no-shipping-cost value with its text unless Dorteno is set;
                                    // otherwise the order's value is kept, or forced to no cost
                                    // when TelriTo is set, and the order's text is kept.
                                    m_VSK_RECH.Put("VS_KOSTEN", VERSANDKOSTEN_NEIN);
                                    m_VSK_RECH.Put("VS_ARTTEXT", AI_VersandParam.getVersandartText(VERSANDKOSTEN_NEIN));
                                }
                                else
                                {
                                    if (AI_Einstellungen.TelriTo)
                                        m_VSK_RECH.Put("VS_KOSTEN", VERSANDKOSTEN_NEIN);
                                    else
                                        m_VSK_RECH.Put("VS_KOSTEN", m_VSK_BEST.GetInt("VS_KOSTEN"));

                                    m_VSK_RECH.Put("VS_ARTTEXT", m_VSK_BEST.GetStr("VS_ARTTEXT"));
                                }

                                m_VSK_RECH.Put("VS_MWST", m_VSK_BEST.GetDouble("VS_MWST"));
                                // A follow-up invoice carries no shipping amount of its own, while
                                // the cost type and VAT rate are still copied.
                                m_VSK_RECH.Put("VS_BETRAG", 0.0);
                            }
                            else
                            {
                                // A regular invoice copies payment type and all shipping fields
                                // unchanged from the order.
                                m_VSK_RECH.Put("ZAHLART", m_VSK_BEST.GetInt("ZAHLART"));

                                m_VSK_RECH.Put("VS_KOSTEN", m_VSK_BEST.GetInt("VS_KOSTEN"));
                                m_VSK_RECH.Put("VS_MWST", m_VSK_BEST.GetDouble("VS_MWST"));
                                m_VSK_RECH.Put("VS_BETRAG", m_VSK_BEST.GetDouble("VS_BETRAG"));
                                m_VSK_RECH.Put("VS_ARTTEXT", m_VSK_BEST.GetStr("VS_ARTTEXT"));
                            }

                            // getZahlungIShop decides the initial status: already paid through the
                            // shop, or only created.
                            if (getZahlungIShop(bestellNr))
                            {
                                m_VSK_RECH.Put("STATUS", STATUS_RECH_ERZEUGT_BEZAHLT); // mit aufnehmen, dass etwas erzeugt wurde, aber erst bei Verkauf auf Bezahlt gesetzt wird
                            }
                            else
                            {
                                m_VSK_RECH.Put("STATUS", STATUS_RECH_ERZEUGT); // mit aufnehmen, dass etwas erzeugt wurde, aber erst bei Verkauf auf Bezahlt gesetzt wird
                            }

                            // Origin and the net-invoice flag are copied from the order header.
                            m_VSK_RECH.Put("HERKUNFT", m_VSK_BEST.GetInt("HERKUNFT"));

                            m_VSK_RECH.Put("NETTORECH", m_VSK_BEST.GetBool("NETTORECH"));
                            // A new invoice waits for picking (AI_VersandRuest takes invoices in this state).
                            m_VSK_RECH.Put("RUESTATUS", STATUS_RUEST_ZU_RUESTEN);

                            // Flush writes the record before unlock releases it.
                            m_VSK_RECH.flush();
                            m_VSK_RECH.unlock();
                        }
                    }
                }
                // The counter is unlocked in every path through the using block, including when no
                // number was issued or no record could be appended.
                rechNrZaehler.UnLockZaehler(true);
            }

            //Aus VST_BEST Text füllen
            if (m_VST_RECH == null)
            {
                m_VST_RECH = new DBDatei("VST_RECH");
            }
            // For a follow-up invoice with a configured follow-up text, that text replaces the
            // customer text of the order; otherwise the order's customer text is copied. Either
            // way at most one customer text record is appended.
            if (bIstNachlieferung && AI_Einstellungen.VersandNachsendText.Trim().Length > 0)
            {
                if (m_VST_RECH.isValid())
                {
                    m_VST_RECH.select("VST_RECH");
                    if (m_VST_RECH.NeuAppend() == DBDatei.SUCCESS && m_VST_RECH.HISLock())
                    {
                        // The text is stored under the invoice number that this method returns,
                        // with the customer text type.
                        m_VST_RECH.Put("RECHNR", strRechNr);
                        m_VST_RECH.Put("TYP", VST_TEXTTYP_KUNDE);
                        m_VST_RECH.Put("TEXT", AI_Einstellungen.VersandNachsendText.Trim());
                        m_VST_RECH.unlock();
                    }
                }
            }
            else
            {
                if (m_VST_BEST == null)
                {
                    m_VST_BEST = new DBDatei("VST_BEST");
                }

                if (m_VST_BEST.isValid() && m_VST_RECH.isValid())
                {
                    m_VST_RECH.select("VST_RECH");
                    m_VST_BEST.select("VST_BEST");

                    // Bestellnr des Artikels
                    string sBestellNr = getBestNr();

                    // The text table is searched by order number followed by the text type, so
                    // this finds the order's customer text; only the first matching record is
                    // copied and blank text is skipped.
                    if (m_VST_BEST.HISSeek(sBestellNr + VST_TEXTTYP_KUNDE) == DBDatei.SUCCESS)
                    {
                        string sText = m_VST_BEST.GetTrim("TEXT");

                        if (sText.Length > 0)
                        {
                            if (m_VST_RECH.NeuAppend() == DBDatei.SUCCESS && m_VST_RECH.HISLock())
                            {
                                m_VST_RECH.Put("RECHNR", strRechNr);
                                m_VST_RECH.Put("TYP", VST_TEXTTYP_KUNDE);
                                m_VST_RECH.Put("TEXT", sText);
                                m_VST_RECH.unlock();
                            }
                        }
                    }
                }
            }

            // interne Texte
            if (AI_Einstellungen.RundSObranor || AI_Einstellungen.Dorteno)
            {
                // Internal texts are copied only when one of the two settings is on, in addition
                // to the customer text above.
                if (m_VST_BEST == null)
                {
                    m_VST_BEST = new DBDatei("VST_BEST");
                }

                if (m_VST_BEST.isValid() && m_VST_RECH.isValid())
                {
                    m_VST_RECH.select("VST_RECH");
                    m_VST_BEST.select("VST_BEST");

                    // Bestellnr des Artikels
                    string sBestellNr = getBestNr();

                    // Same lookup as above but with the internal text type; the copied record
                    // keeps that type on the invoice.
                    if (m_VST_BEST.HISSeek(sBestellNr + VST_TEXTTYP_INTERN) == DBDatei.SUCCESS)
                    {
                        string sText = m_VST_BEST.GetTrim("TEXT");

                        if (sText.Length > 0)
                        {
                            if (m_VST_RECH.NeuAppend() == DBDatei.SUCCESS && m_VST_RECH.HISLock())
                            {
                                m_VST_RECH.Put("RECHNR", strRechNr);
                                m_VST_RECH.Put("TYP", VST_TEXTTYP_INTERN);
                                m_VST_RECH.Put("TEXT", sText);
                                m_VST_RECH.unlock();
                            }
                        }
                    }
                }
            }
            // Empty when no number was drawn or the header could not be appended.
            return strRechNr;
        }

        /// <summary>
        /// Copies the order positions chosen by listPos, bImmerErzeugen or status into VSP_RECH
        /// under strRechNr. Returns false if a table cannot be opened, the order has no positions,
        /// or any chosen position could not be appended; a failed append does not stop the loop, so
        /// the other positions are still written.
        /// </summary>
        private bool schreibeRechnungPositionen(String strRechNr, bool bImmerErzeugen, List<String> listPos)
        {
            if (m_VSP_BEST == null)
            {
                m_VSP_BEST = new DBDatei("VSP_BEST");
            }
            if (!m_VSP_BEST.isValid())
            {
                // Returns false without touching the invoice positions.
                return false;
            }

            if (m_VSP_RECH == null)
            {
                m_VSP_RECH = new DBDatei("VSP_RECH");
            }
            if (!m_VSP_RECH.isValid())
            {
                return false;
            }

            // Order positions are found by order number; invoice positions are written under the
            // invoice number index.
            m_VSP_BEST.select("VSP_BNP");
            m_VSP_RECH.select("VSP_RNP");

            string strBestellNr = getBestNr(); // Bestellnr des Artikels

            // An order without any positions returns false, so erzeugeRechnung skips status
            // update, mail and down payment.
            if (m_VSP_BEST.HISSeek(strBestellNr) != DBCode.__r4success)
            {
                return false;
            }

            bool bRet = true;

            int iStatus;
            int iPos = 0;

            // One timestamp is used for all positions, so every invoice position and every order
            // position marked here gets the same invoice date.
            DateTime aktDatum = DateTime.Now;
            // A do-while fits because the seek above succeeded, so the current record already
            // belongs to the order.
            do
            {
                iPos++;

                iStatus = m_VSP_BEST.GetInt("STATUS");
                String strPos = m_VSP_BEST.GetStr("POS");

                // With a non-empty list only the listed positions are taken, whatever their
                // status; with a null or empty list, bImmerErzeugen takes all positions and
                // otherwise only deliverable, no-longer-deliverable and awaited ones. Example:
                // listPos holding one awaited position copies just that position and ignores
                // bImmerErzeugen.
                if ( // bestimmte Pos aus der Liste oder alle Lieferbaren
                    (listPos != null && listPos.Contains(strPos)) ||
                    ((listPos == null || listPos.Count == 0) &&
                     (bImmerErzeugen || iStatus == STATUS_BESTPOS_LIEFERBAR ||
                      iStatus == STATUS_BESTPOS_NICHTMEHR_LIEFERBAR ||
                      iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET ||
                      iStatus == STATUS_BESTPOS_WARENEINGANG_ERWARTET ||
                      iStatus == STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET)))
                {
                    // A failed append or lock sets the result to false, but the loop still moves
                    // on to the next position.
                    if (m_VSP_RECH.NeuAppend() == DBDatei.SUCCESS && m_VSP_RECH.HISLock())
                    {
                        m_VSP_RECH.Put("RECHNR", strRechNr);
                        m_VSP_RECH.PutDatum("RECHDAT", aktDatum.Day, aktDatum.Month, aktDatum.Year);
                        m_VSP_RECH.Put("POS", strPos);

                        m_VSP_RECH.Put("IARTNR", m_VSP_BEST.GetStr("IARTNR"));
                        m_VSP_RECH.Put("ARTIKEL_NR", m_VSP_BEST.GetStr("ARTIKEL_NR"));
                        m_VSP_RECH.Put("GROESSE", m_VSP_BEST.GetStr("GROESSE"));
                        m_VSP_RECH.Put("GROEPOS", m_VSP_BEST.GetStr("GROEPOS"));
                        // The invoice quantity is the full ordered quantity of the position.
                        m_VSP_RECH.Put("RECH_MENGE", m_VSP_BEST.GetInt("BEST_MENGE"));

                        m_VSP_RECH.Put("PERS_NR", m_VSP_BEST.GetStr("PERS_NR"));
                        // The status decides the invoice position status and whether prices are
                        // carried over.
                        iStatus = m_VSP_BEST.GetInt("STATUS");
                        // Awaited positions appear on the invoice as to be delivered later with
                        // all amounts zero; only the discount reason is kept.
                        if (iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET)
                        {
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_WIRD_NACHGELIEFERT);

                            m_VSP_RECH.Put("PREIS", 0.0);
                            m_VSP_RECH.Put("RED_PREIS", 0.0);
                            m_VSP_RECH.Put("NACHLASS", 0.0);
                            m_VSP_RECH.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_RECH.Put("PROZENT", false);
                            m_VSP_RECH.Put("GESAMT", 0.0);
                        }
                        else if (iStatus == STATUS_BESTPOS_KUNDENBESTELLUNG_ERWARTET)
                        {
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_WIRD_NACHGELIEFERT);

                            m_VSP_RECH.Put("PREIS", 0.0);
                            m_VSP_RECH.Put("RED_PREIS", 0.0);
                            m_VSP_RECH.Put("NACHLASS", 0.0);
                            m_VSP_RECH.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_RECH.Put("PROZENT", false);
                            m_VSP_RECH.Put("GESAMT", 0.0);
                        }
                        else if (iStatus == STATUS_BESTPOS_WARENEINGANG_ERWARTET)
                        {
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_WIRD_NACHGELIEFERT);
                            m_VSP_RECH.Put("PREIS", 0.0);
                            m_VSP_RECH.Put("RED_PREIS", 0.0);
                            m_VSP_RECH.Put("NACHLASS", 0.0);
                            m_VSP_RECH.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_RECH.Put("PROZENT", false);
                            m_VSP_RECH.Put("GESAMT", 0.0);
                        }
                        else if (iStatus == STATUS_BESTPOS_NICHTMEHR_LIEFERBAR)
                        {
                            // Positions that can no longer be delivered keep that status on the
                            // invoice, also with zero amounts.
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_NICHTMEHR_LIEFERBAR);

                            m_VSP_RECH.Put("PREIS", 0.0);
                            m_VSP_RECH.Put("RED_PREIS", 0.0);
                            m_VSP_RECH.Put("NACHLASS", 0.0);
                            m_VSP_RECH.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_RECH.Put("PROZENT", false);
                            m_VSP_RECH.Put("GESAMT", 0.0);
                        }
                        else if (iStatus == STATUS_BESTPOS_LIEFERBAR)
                        {
                            // auf STATUS_BESTPOS_INBERABEITUNG setzen
                            // Verkauf buchen, damit die nächsten Rechnungen den Artikel nicht auch nochmal  belegen
                            if (m_VSP_BEST.HISLock())
                            {
                                // Invoice number, invoice date and the in-progress status are
                                // written to the order position together under one lock.
                                m_VSP_BEST.Put("RECHNR", strRechNr);
                                m_VSP_BEST.PutDatum("RECHDAT", aktDatum.Day, aktDatum.Month, aktDatum.Year);
                                m_VSP_BEST.Put("STATUS", STATUS_BESTPOS_INBERABEITUNG);
                                m_VSP_BEST.unlock();
                            }
                            if (!AI_Einstellungen.VersandVerkRech)
                            {
                                // für Obranor kommt der Verkauf erst bei Paketierung 
                                bucheVerkaeufe(strPos, VERKAUF_GEBUCHT, aktDatum);
                                // The position record is re-read after booking, so the prices
                                // copied below come from the stored record.
                                m_VSP_BEST.refreshRecord();
                            }

                            // Only deliverable positions carry prices, discount, total and VAT
                            // onto the invoice; VAT is written in no other branch.
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_LIEFERBAR);

                            m_VSP_RECH.Put("PREIS", m_VSP_BEST.GetDouble("PREIS"));
                            m_VSP_RECH.Put("RED_PREIS", m_VSP_BEST.GetDouble("RED_PREIS"));
                            m_VSP_RECH.Put("NACHLASS", m_VSP_BEST.GetDouble("NACHLASS"));
                            m_VSP_RECH.Put("NACHGRUND", m_VSP_BEST.GetInt("NACHGRUND"));
                            m_VSP_RECH.Put("PROZENT", m_VSP_BEST.GetStr("PROZENT"));
                            m_VSP_RECH.Put("GESAMT", m_VSP_BEST.GetDouble("GESAMT"));
                            m_VSP_RECH.Put("MWST", m_VSP_BEST.GetDouble("MWST"));
                        }
                        else
                        {
                            // Any other status, reachable only through the position list or
                            // bImmerErzeugen, is billed as to be delivered later with zero amounts
                            // and a zero discount reason.
                            m_VSP_RECH.Put("STATUS", STATUS_RECHPOS_WIRD_NACHGELIEFERT);
                            m_VSP_RECH.Put("PREIS", 0.0);
                            m_VSP_RECH.Put("RED_PREIS", 0.0);
                            m_VSP_RECH.Put("NACHLASS", 0.0);
                            m_VSP_RECH.Put("NACHGRUND", 0);
                            m_VSP_RECH.Put("PROZENT", false);
                            m_VSP_RECH.Put("GESAMT", 0.0);
                        }
                        // The invoice position is unlocked before the position texts are copied.
                        m_VSP_RECH.unlock();

                        //Interne Positionsbezogene Texte
                        if (m_VST_REPO == null)
                        {
                            m_VST_REPO = new DBDatei("VST_REPO");
                        }
                        if (m_VST_BEPO == null)
                        {
                            m_VST_BEPO = new DBDatei("VST_BEPO");
                        }

                        if (m_VST_BEPO.isValid() && m_VST_REPO.isValid())
                        {
                            m_VST_REPO.select("VST_REPO");
                            m_VST_BEPO.select("VST_BEPO");

                            // Position texts are keyed by order number plus position; every
                            // following text record with the same order and position is copied,
                            // keeping its type.
                            if (m_VST_BEPO.HISSeek(strBestellNr + strPos) == DBCode.__r4success)
                            {
                                do
                                {
                                    if (m_VST_REPO.NeuAppend() == DBDatei.SUCCESS && m_VST_REPO.HISLock())
                                    {
                                        m_VST_REPO.Put("RECHNR", strRechNr);
                                        m_VST_REPO.Put("TYP", m_VST_BEPO.GetStr("TYP"));
                                        m_VST_REPO.Put("POS", m_VST_BEPO.GetStr("POS"));
                                        m_VST_REPO.Put("TEXT", m_VST_BEPO.GetStr("TEXT"));
                                        m_VST_REPO.unlock();
                                    }
                                    m_VST_BEPO.HISSkip();
                                } while (!m_VST_BEPO.eof() && (m_VST_BEPO.GetStr("BESTNR") == strBestellNr) &&
                                         (m_VST_BEPO.GetStr("POS") == strPos));
                            }
                        }
                    }
                    else
                    {
                        bRet = false;
                    }
                }
                // Moves to the next order position; the loop ends at end of file or at the first
                // position of another order.
                m_VSP_BEST.HISSkip();
            } while (!m_VSP_BEST.eof() && m_VSP_BEST.GetStr("BESTNR") == strBestellNr);
            // Invoice positions and position texts are flushed once after the loop.
            m_VSP_RECH.flush();
            if (m_VST_REPO != null)
            {
                m_VST_REPO.flush();
            }

            return bRet;
        }

        /// <summary>
        /// Scans the configured import directory for Belege*.xml files and passes each cyvimex
        /// order document with delivered or returned quantities to the shipping and return helpers;
        /// strPersonal is handed to the return booking.
        /// </summary>
        public static void SM24ImportXMLBelege(string strPersonal)
        {
            DBCode.Write_Prot("Start Import Belege Sellavex");
            DBDatei VSK_RECH = null;
            DBDatei VS_IDENT = null;
            DBDatei VSK_SHIP = null;

            try
            {
                string sImportDir = string.Empty;
                // The directory comes from the cyvimex section of the ini file; an empty value
                // ends the import without error.
                sImportDir = MiroRoNET.GetIniApp("cyvimex", "SportMarkenImport", String.Empty).Trim();

                if (sImportDir.Length == 0)
                {
                    DBCode.Write_Prot("Export Sellavex: Kein Verzeichnis oder FTP - Server für Belege vorhanden");
                    return;
                }
                // Opened once with the invoice number index and reused for every document of every
                // file.
                VSK_RECH = new DBDatei("VSK_RECH");
                VSK_RECH.select("VSK_RN");

                string[] XMLFiles = Directory.GetFileSystemEntries(sImportDir, "Belege*.xml");

                int iCount = 1;
                foreach (string impFile in XMLFiles)
                {
                    try
                    {
                        DBCode.Write_Prot("Lese Datei " + impFile);
                        // erst mal die Datei umbenennen
                        DateTime aktDat = DateTime.Now;
                        // The new name is four-digit year, two-digit month and day, underscore,
                        // hour, minute and second, underscore, the counter with three digits,
                        // underscore, then the old name; since it no longer starts with Belege, a
                        // later scan does not pick the file up again even if processing fails.
                        string sNewFile =
                            string.Format("{0:D4}{1:D2}{2:D2}_{3:D2}{4:D2}{5:D2}_{6:D3}_",
                                aktDat.Year, aktDat.Month, aktDat.Day,
                                aktDat.Hour, aktDat.Minute, aktDat.Second, iCount) + Path.GetFileName(impFile);
                        string sFileName = Path.Combine(sImportDir, sNewFile);
                        try
                        {
                            // If the rename fails, the file is skipped without a log entry and
                            // stays under its old name for the next run.
                            File.Move(impFile, sFileName);
                        }
                        catch (Exception)
                        {
                            continue;
                        }

                        XmlSerializer xmlser = new XmlSerializer(typeof(ValdeZa.SM24XMLBelege.docdata));
                        using (FileStream fs = new FileStream(sFileName, FileMode.Open))
                        {
                            using (TextReader tr = new StreamReader(fs, Encoding.Default))
                            {
                                XmlReaderSettings xmlSettings = new XmlReaderSettings();
                                // DTDs are rejected and no resolver is set, so the reader loads no
                                // external entities or documents.
                                xmlSettings.DtdProcessing = DtdProcessing.Prohibit;
                                xmlSettings.XmlResolver = null;
                                ValdeZa.SM24XMLBelege.docdata docdata;
                                using (XmlReader xr = XmlReader.Create(tr, xmlSettings))
                                {
                                    docdata = (ValdeZa.SM24XMLBelege.docdata) xmlser.Deserialize(xr);
                                }

                                // A file without doc elements is only moved to the processed
                                // folder.
                                if (docdata.doc != null)
                                {
                                    foreach (ValdeZa.SM24XMLBelege.docdataDoc curDoc in docdata.doc)
                                    {
                                        if (curDoc.head != null)
                                        {
                                            string sDocSource = string.Empty;
                                            if (curDoc.head.docsource != null)
                                            {
                                                sDocSource = curDoc.head.docsource.Trim();
                                            }

                                            string sDocType = string.Empty;
                                            if (curDoc.head.doctype != null)
                                            {
                                                sDocType = curDoc.head.doctype.Trim();
                                            }

                                            // Only documents whose source is cyvimex and whose
                                            // type is Bestellung, both compared ignoring case, and
                                            // that have a non-zero order head id are processed.
                                            if (sDocSource.Length > 0 && string.Compare(sDocSource, "cyvimex", true) == 0
                                                && sDocType.Length > 0 && string.Compare(sDocType, "Bestellung", true) == 0
                                                && curDoc.head.orderheadid != 0u)
                                            {
                                                try
                                                {
                                                    // Rechnung holen
                                                    string BestNr = string.Format(
                                                        string.Format("{{0:D0{0}}}", AI_VersandBestellung.LenRechNr),
                                                        curDoc.head.orderheadid);
                                                    // Documents whose number is not found as an invoice
                                                    // are skipped.
                                                    if (VSK_RECH.HISSeek(BestNr) != DBCode.__r4success)
                                                    {
                                                        continue;
                                                    }

                                                    // Ist es eine Rechnung
                                                    if (curDoc.positions != null && curDoc.positions.Length > 0 && curDoc.positions[0].sizes != null && curDoc.positions[0].sizes.size != null)
                                                    {
                                                        // Only the size counts of the first position are
                                                        // looked at; other positions do not affect the
                                                        // decision.
                                                        byte iDelivered = curDoc.positions[0].sizes.size.count_delivered;
                                                        int iRetoure = curDoc.positions[0].sizes.size.count_returned;
                                                        // Any delivered or returned quantity updates the
                                                        // shipping data, so a return also passes through the
                                                        // shipping step before the return is booked.
                                                        if (iDelivered > 0 || iRetoure > 0)
                                                        {
                                                            SM24ImportXMLBelegeShipping(VSK_RECH, ref VS_IDENT,
                                                                ref VSK_SHIP, curDoc);
                                                        }

                                                        // gefundene Retouren direkt eintragen
                                                        if (iRetoure > 0)
                                                        {
                                                            SM24ImportXMLBelegeRetoure(VSK_RECH, iRetoure, strPersonal,
                                                                curDoc);
                                                        }

                                                        //Gutschriften werden an Obranor nach Rückmeldung Kunde übertragen
                                                    }
                                                }
                                                catch (Exception exD)
                                                {
                                                    // Errors for one document are logged with file name
                                                    // and order head id, and the loop goes on with the
                                                    // next document.
                                                    DBCode.Write_Prot(string.Format(
                                                        "Import Sellavex {0} Rechnung {2}. Fehler: {1} ",
                                                        impFile, exD.Message, curDoc.head.orderheadid));
                                                }
                                            }
                                        }
                                    }
                                }

                                tr.Close();
                            }

                            // Filestream schließen
                            fs.Close();
                        }

                        // file verschieben
                        try
                        {
                            // Processed files go into the verarbeitet subfolder, created on
                            // demand; a failed move is ignored and leaves the renamed file in the
                            // import directory.
                            string sZielDir = Path.Combine(sImportDir, "verarbeitet");
                            if (!Directory.Exists(sZielDir))
                            {
                                Directory.CreateDirectory(sZielDir);
                            }
                            File.Move(Path.Combine(sImportDir, sNewFile),
                                Path.Combine(sZielDir, sNewFile));
                        }
                        catch (Exception)
                        {
                        }
                    }
                    catch (Exception exF)
                    {
                        // Any other error with this file is logged and the next file is processed.
                        DBCode.Write_Prot(string.Format("Import Sellavex {0}. Fehler: {1} ", impFile, exF.Message));
                    }
                } // foreach (string impFile in XMLFiles)
            }
            catch (Exception exG)
            {
                // Errors outside the per-file handling are logged and rethrown to the caller.
                DBCode.Write_Prot("Import Belege Sellavex: Fehler: " + exG.Message);
                throw;
            }
            finally
            {
                // VS_IDENT and VSK_SHIP start as null and are only passed by reference, so
                // whatever the helpers opened is disposed here once, after all files.
                if (VSK_RECH != null)
                {
                    VSK_RECH.Dispose();
                }
                if (VS_IDENT != null)
                {
                    VS_IDENT.Dispose();
                }
                if (VSK_SHIP != null)
                {
                    VSK_SHIP.Dispose();
                }
                DBCode.Write_Prot("Ende Import Belege Sellavex");
            }
        }

        /// <summary>
        /// TBMarket SendMessage acknowledge
        /// </summary>
        protected static bool TBMarketMessageAcknowledge()
        {
            return true;
        }

        /// <summary>
        /// TBMarket VersandXML-Meldungen verarbeiten ....
        /// </summary>
        private static bool TBMarketMessageShip(ref DBDatei VSK_RECH, ref DBDatei VS_IDENT, typeMessage message)
        {
            // Null identifiers become empty strings so the lookups below need no null checks; the
            // channel order id is used as invoice number, and the order number stays empty if no
            // invoice matches.
            string channelorderid = (message.CHANNEL_ORDER_ID == null ? string.Empty : message.CHANNEL_ORDER_ID.Trim());
            string bestnr = string.Empty;

            // Handles passed by reference are opened only while still null, so the caller can
            // reuse them across messages and is left to dispose them.
            if (VSK_RECH == null)
            { VSK_RECH = new DBDatei("VSK_RECH"); }
            VSK_RECH.select("VSK_RN");
            if (VSK_RECH.HISSeek(channelorderid) == DBCode.__r4success)
            {
                bestnr = VSK_RECH.GetStr("BESTNR");
            }

            string idcode = message.IDCODE == null ? string.Empty : message.IDCODE.Trim();
            if (idcode.Length > 0)
            {
                bool bFound = false;
                // Tracking codes are stored against references of type R with the channel order id
                // as reference number.
                string strType = "R";
                // in das umgebaute VS_IDENT schreiben
                if (VS_IDENT == null)
                { VS_IDENT = new DBDatei("VS_IDENT"); }
                VS_IDENT.select("VS_IDREF");
                // Walks all VS_IDENT records with this type and reference number looking for the
                // same code, so a message received twice adds no second record.
                if (VS_IDENT.HISSeek(strType + channelorderid) == DBCode.__r4success)
                {
                    do
                    {
                        if (VS_IDENT.GetTrim("IDENTCODE") == idcode)
                        {
                            bFound = true;
                            break;
                        }
                        VS_IDENT.HISSkip();
                    } while (!VS_IDENT.eof() &&
                             (VS_IDENT.GetTrim("REF_TYP") == strType) &&
                             (VS_IDENT.GetTrim("REFERENZNR") == channelorderid));
                }
                if (!bFound)
                {
                    // A new record is only written when the channel order id matched an invoice.
                    if (bestnr != string.Empty)
                    {
                        if (VS_IDENT.NeuAppend() == DBCode.__r4success && VS_IDENT.HISLock())
                        {
                            // BESTNR is read again from the invoice record found above.
                            bestnr = VSK_RECH.GetStr("BESTNR");
                            VS_IDENT.Put("BESTNR", bestnr);
                            VS_IDENT.Put("REFERENZNR", channelorderid);
                            VS_IDENT.Put("REF_TYP", strType);
                            VS_IDENT.Put("IDENTCODE", idcode);
                            if (message.IDCODE_RETURN_PROPOSAL != null)
                            {
                                VS_IDENT.Put("IDENTRET", message.IDCODE_RETURN_PROPOSAL.Trim());
                            }
                            VS_IDENT.PutDatum("CLOSEDATE", DateTime.Now);
                            if (message.CARRIER_PARCEL_TYPE != null)
                            {
                                // Shipper (DPD DHL...)
                                try
                                { VS_IDENT.Put("SHIPPER", message.CARRIER_PARCEL_TYPE.Trim()); }
                                catch (Exception)
                                {
                                }
                                // The first three characters of the carrier type, ignoring case,
                                // select the value stored in VERSENDER; other carriers leave it
                                // unset.
                                if (String.Compare(message.CARRIER_PARCEL_TYPE.Trim(), 0, "DPD", 0, 3, true) == 0)
                                {
                                    VS_IDENT.PutZero("VERSENDER", 7);
                                }
                                else if (String.Compare(message.CARRIER_PARCEL_TYPE.Trim(), 0, "DHL", 0, 3, true) == 0)
                                {
                                    VS_IDENT.PutZero("VERSENDER", 6);
                                }
                            }
                        }
                        VS_IDENT.unlock();
                        VS_IDENT.flush();
                    }
                }
            }

            #region eigenes Statusmail verschicken
            if (bestnr != string.Empty)
            {
                try
                {
                    // The status mail is sent whenever the invoice was found, even if the tracking
                    // code was missing or already recorded; failures are ignored so the message
                    // still counts as handled.
                    AI_VersandBestellung.sendeStatusMeldung(bestnr);
                }
                catch (Exception)
                {
                }
            }
            #endregion

            // Returns true in every case.
            return true;
        }

    } // public class AI_VersandBestellungCS : AI_VersandBestellung
} // namespace MiroRo.DrareFen
