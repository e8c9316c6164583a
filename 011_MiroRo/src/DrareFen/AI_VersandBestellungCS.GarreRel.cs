/*
 * Exports one mail-order booking from the VSK_BEST table and its position, text and barcode tables
 * as an indented XML order file. The same partial class also wraps calls to the garreRel REST API:
 * a connection test, marketplace lists, cancellation and return reasons, and marking a booking as
 * exported. The export reads the order head, then the billing and delivery address, then the head
 * texts, then the filtered positions with barcode, size, texts and prices. It writes the XML to
 * the temp directory and copies it into a target folder. Each of the five methods that call the
 * API saves ServicePointManager.SecurityProtocol, raises it to the highest TLS version, builds a
 * client with an x-api-key from AI_VersandParam.garreRelAPIPlattform and an optional JSON debug
 * log, and restores the protocol in finally.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Diagnostics;
using System.Xml;
using System.ServiceModel;
using System.Net;
using System.Linq;
using IO = System.IO;
using TaldeVik;
using MiroRo.Misc;
using MiroRo.Artikel;
using MiroRo.Kasse;
using MiroRo.Kunden;
using MiroRo.Basisdaten;
using MiroRo.Drucken;

using PelbeZo.Api;
using PelbeZo.Model;

namespace MiroRo.DrareFen
{
   public partial class AI_VersandBestellungCS : AI_VersandBestellung
   {
      /// <summary>
      /// Builds the XML for one order number and returns how many positions went into it. It
      /// returns 0 without writing a file when VSK_BEST can't be opened, the order isn't found, or
      /// no position passes the filters. strBestNr must be numeric, because it is converted to
      /// UInt32 for orders_id. Exceptions are logged to the protocol and rethrown, and the finally
      /// block disposes the helpers created outside using blocks.
      /// </summary>
      private static int MELDEZAExportXMLBestellung(string strBestNr, List<string> listBestPos, List<int> listStatus_VSK_BEST,
                                                   SortedList<int, uint> slistMappingZahlarten, string strZielDVZ, string strDebugLog)
      {
         int iAnzExportiert = 0;
         // Debug logging is on only when a log path is given and that path is either a bare file
         // name or its directory already exists. Otherwise the path is cleared and passed on with
         // bDebug false.
         bool bDebug = (strDebugLog != null) && (strDebugLog != String.Empty)
                                             && ((IO.Path.GetDirectoryName(strDebugLog) == String.Empty)
                                                 || IO.Directory.Exists(IO.Path.GetDirectoryName(strDebugLog)));
         if (!bDebug)
         {
            strDebugLog = "";
         }
         // The order number is logged first, so the later position lines in the protocol can be
         // attributed to it.
         DBCode.Write_Prot("BestNr " + strBestNr, strDebugLog, bDebug);
         // A null or empty filter list means no filtering for that criterion. Example: listBestPos
         // null and listStatus_VSK_BEST {2, 3} export every position of the order whose STATUS is
         // 2 or 3.
         bool bBestPosLeer = ((listBestPos == null) || (listBestPos.Count == 0));
         bool bStatusBestLeer = ((listStatus_VSK_BEST == null) || (listStatus_VSK_BEST.Count == 0));

         /* export xml string
          */
         AI_VersandBestellungCS vsk_best = null;
         // Declared outside the try so that finally can release them on every exit path, including
         // the early return when no position qualifies and any exception.
         AI_Artikel artikel = null;
         DBDatei EAN_Code_Datei = null;
         DBDatei vst_bepo_file = null;
         try
         {
            /* Versandbestellung holen
             */
            using (var vsk_best_file = new DBDatei("VSK_BEST"))
            {
               if (!vsk_best_file.isValid())
               {
                  DBCode.Write_Prot("  Fehler beim Suchen der Bestellung (Datei VSK_BEST konnte nicht geoeffnet werden)", strDebugLog, bDebug);
                  return 0;
               }
               vsk_best_file.select("VSK_BEST");
               // HISSeek positions VSK_BEST on the order. Any result other than __r4success ends
               // the export with 0 and a protocol line.
               int iFindCode = vsk_best_file.HISSeek(strBestNr);
               if (iFindCode != DBCode.__r4success)
               {
                  DBCode.Write_Prot("  Fehler beim Suchen der Bestellung (Bestellung nicht in VSK_BEST)", strDebugLog, bDebug);
                  return 0;
               }
               /* XML-Bestellung aufbauen
                */
               vsk_best = new AI_VersandBestellungCS(vsk_best_file.GetStr("BESTNR"));
               {
                  // The nested order, customer and orderhead objects are created explicitly before
                  // any of their fields are assigned.
                  ValdeZa.SM24XMLBestellung.data xmlBest = new ValdeZa.SM24XMLBestellung.data();
                  /* allgem.
                   */
                  xmlBest.orders = new ValdeZa.SM24XMLBestellung.dataOrders();
                  xmlBest.orders.order = new ValdeZa.SM24XMLBestellung.dataOrdersOrder();
                  xmlBest.orders.order.customer = new ValdeZa.SM24XMLBestellung.dataOrdersOrderCustomer();
                  xmlBest.orders.order.orderhead = new ValdeZa.SM24XMLBestellung.dataOrdersOrderOrderhead();
                  // A non-numeric order number throws FormatException here, which the catch below
                  // logs and rethrows.
                  xmlBest.orders.order.orderhead.orders_id = Convert.ToUInt32(strBestNr);
                  string strFremdID = vsk_best.getFremdId().Trim();
                  // Optional elements such as foreign_id are assigned only when non-empty, so
                  // otherwise they stay null and XmlSerializer omits them from the output.
                  if (strFremdID.Length > 0)
                  {
                     xmlBest.orders.order.orderhead.foreign_id = strFremdID;
                  }
                  DateTime dtBestDat = vsk_best.getBestDat();
                  // MinValue and MaxValue both count as no date, and date_purchased is then left
                  // unset. Otherwise the date is written as year-month-day hour:minute:second,
                  // zero padded to four digits for the year and two for every other part.
                  if ((dtBestDat != DateTime.MaxValue) && (dtBestDat != DateTime.MinValue))
                  {
                     xmlBest.orders.order.orderhead.date_purchased = String.Format("{0:D04}-{1:D02}-{2:D02} {3:D02}:{4:D02}:{5:D02}",
                                                                                    dtBestDat.Year, dtBestDat.Month, dtBestDat.Day,
                                                                                    dtBestDat.Hour, dtBestDat.Minute, dtBestDat.Second);
                  }
                  /* Bezahlung
                   */
                  int iZahlArt = vsk_best_file.GetInt("ZAHLART");
                  // The order's ZAHLART is looked up in the mapping first, the entry with key -1
                  // acts as a default, and 0 is used if neither exists. Example: ZAHLART 7 with
                  // mapping {1→10, -1→99} gives 99, and with mapping {7→4} it gives 4.
                  if (slistMappingZahlarten.ContainsKey(iZahlArt))
                  {
                     xmlBest.orders.order.orderhead.zahlart = slistMappingZahlarten[iZahlArt];
                  }
                  else if (slistMappingZahlarten.ContainsKey(-1))
                  {
                     xmlBest.orders.order.orderhead.zahlart = slistMappingZahlarten[-1];
                  }
                  else
                  {
                     xmlBest.orders.order.orderhead.zahlart = 0;
                  }
                  int iStatus = vsk_best_file.GetInt("STATUS");
                  // The paid flag is exported as N regardless of the order's data.
                  xmlBest.orders.order.orderhead.bezahlt = "N";
                  xmlBest.orders.order.orderhead.currency = vsk_best.getWaehrung().Trim();
                  /* Herkunft */
                  int iVersandHerkunft = vsk_best_file.GetInt("Herkunft");
                  // VERSANDHERKUNFT_TELEFON maps to Telefon and VERSANDHERKUNFT_FAXPOST to Email.
                  // Every other origin value, including unknown ones, becomes Onlineshop.
                  if (iVersandHerkunft == AI_VersandBestellungCS.VERSANDHERKUNFT_TELEFON)
                  {
                     xmlBest.orders.order.orderhead.herkunft = "Telefon";
                  }
                  else if (iVersandHerkunft == AI_VersandBestellungCS.VERSANDHERKUNFT_FAXPOST)
                  {
                     xmlBest.orders.order.orderhead.herkunft = "Email";
                  }
                  else
                  {
                     xmlBest.orders.order.orderhead.herkunft = "Onlineshop";
                  }
                  // his_status carries the raw STATUS number of the order head. Each position
                  // later gets its own status in the same way.
                  xmlBest.orders.order.orderhead.his_status = vsk_best_file.GetInt("STATUS");
                  /* Kundendaten
                   */
                  string strKundenNr = vsk_best_file.GetTrim("KUND_NR");
                  // The customer is loaded with the number stored on the order. The customer's own
                  // trimmed number then fills customer.id and customers_id, and delivery_id when a
                  // separate delivery address is used.
                  using (Kunden.AI_Kunde kunde = new Kunden.AI_Kunde(strKundenNr))
                  {
                     strKundenNr = kunde.getNummer().Trim();
                     xmlBest.orders.order.customer.id = strKundenNr;
                     xmlBest.orders.order.customer.firstname = kunde.getName1().Trim();
                     xmlBest.orders.order.customer.lastname = kunde.getName2().Trim();
                     xmlBest.orders.order.customer.email_address = kunde.getEmail().Trim();
                     // Telephone elements are set only for a non-empty first phone number, so an
                     // empty number is omitted rather than written as an empty element.
                     if (kunde.getTelefon1().Trim().Length > 0)
                     {
                        xmlBest.orders.order.customer.telephone = kunde.getTelefon1().Trim();
                     }
                     xmlBest.orders.order.orderhead.customers_id = strKundenNr;
                     xmlBest.orders.order.orderhead.customers_firstname = kunde.getName1().Trim();
                     xmlBest.orders.order.orderhead.customers_lastname = kunde.getName2().Trim();
                     strFremdID = kunde.getFirma().Trim();
                     if (strFremdID.Length > 0)
                     {
                        xmlBest.orders.order.orderhead.customers_company = strFremdID;
                     }
                     xmlBest.orders.order.orderhead.customers_street_address = kunde.getStrasse().Trim();
                     xmlBest.orders.order.orderhead.customers_city = kunde.getOrt().Trim();
                     xmlBest.orders.order.orderhead.customers_postcode = kunde.getPLZ().Trim();
                     string strLand;
                     string strLandInfo;
                     // The stored country is converted to an ISO alpha-2 code. If
                     // ErmittleLandISO_Alpha2 returns false, the country element stays unset
                     // rather than carrying the raw value. The info text is not used.
                     if (AI_Einstellungen.ErmittleLandISO_Alpha2(kunde.getLand().Trim(), out strLand, out strLandInfo))
                     {
                        xmlBest.orders.order.orderhead.customer_country_iso_code_2 = strLand;
                     }
                     if (kunde.getTelefon1().Trim().Length > 0)
                     {
                        xmlBest.orders.order.orderhead.customers_telephone = kunde.getTelefon1().Trim();
                     }
                     xmlBest.orders.order.orderhead.customers_email_address = kunde.getEmail().Trim();
                     /* Liefer- oder Rechnungsadresse
                      */
                     if (vsk_best_file.GetBool("LIEFERADR"))
                     {
                        xmlBest.orders.order.orderhead.delivery_id = strKundenNr;
                        xmlBest.orders.order.orderhead.delivery_firstname = kunde.getName1L().Trim();
                        xmlBest.orders.order.orderhead.delivery_lastname = kunde.getName2L().Trim();
                        strFremdID = kunde.getFirmaL().Trim();
                        if (strFremdID.Length > 0)
                        {
                           xmlBest.orders.order.orderhead.delivery_company = strFremdID;
                        }
                        string strStrasse = kunde.getStrasseL().Trim();
                        xmlBest.orders.order.orderhead.delivery_street_address = strStrasse;
                        // The upper-cased street is searched anywhere for PACKSTATION, POSTFILIALE
                        // or PARCELSHOP. Only on a match is the address suffix scanned for a
                        // station number.
                        if ((strStrasse.ToUpper().IndexOf("PACKSTATION", 0) >= 0)
                         || (strStrasse.ToUpper().IndexOf("POSTFILIALE", 0) >= 0)
                         || (strStrasse.ToUpper().IndexOf("PARCELSHOP", 0) >= 0))
                        {
                           string strZusatz = kunde.getZusatzL().Trim();
                           if (strZusatz.Length > 0)
                           {
                              // Every digit of the suffix is kept in order and all other
                              // characters are dropped. Example: suffix "PN 12-34 56" gives
                              // "123456". A suffix without digits leaves delivery_packstation
                              // unset.
                              string strPackstation = String.Empty;
                              for (int i = 0; i < strZusatz.Length; i++)
                              {
                                 if (Char.IsDigit(strZusatz[i]))
                                 {
                                    strPackstation += strZusatz[i].ToString();
                                 }
                              }
                              if (strPackstation != String.Empty)
                              {
                                 xmlBest.orders.order.orderhead.delivery_packstation = strPackstation;
                              }
                           }
                        }
                        xmlBest.orders.order.orderhead.delivery_city = kunde.getOrtL().Trim();
                        xmlBest.orders.order.orderhead.delivery_postcode = kunde.getPLZL().Trim();
                        if (AI_Einstellungen.ErmittleLandISO_Alpha2(kunde.getLandL().Trim(), out strLand, out strLandInfo))
                        {
                           xmlBest.orders.order.orderhead.delivery_country_iso_code_2 = strLand;
                        }
                     }
                     else // Lieferadresse = Rechnungsadresse
                     {
                        // Same packstation rule as in the delivery branch, applied to the billing
                        // street and suffix. When it matches, delivery_packstation is the only
                        // delivery field exported for this order.
                        string strStrasse = kunde.getStrasse().Trim();
                        if ((strStrasse.ToUpper().IndexOf("PACKSTATION", 0) >= 0)
                         || (strStrasse.ToUpper().IndexOf("POSTFILIALE", 0) >= 0)
                         || (strStrasse.ToUpper().IndexOf("PARCELSHOP", 0) >= 0))
                        {
                           string strZusatz = kunde.getZusatz().Trim();
                           if (strZusatz.Length > 0)
                           {
                              string strPackstation = String.Empty;
                              for (int i = 0; i < strZusatz.Length; i++)
                              {
                                 if (Char.IsDigit(strZusatz[i]))
                                 {
                                    strPackstation += strZusatz[i].ToString();
                                 }
                              }
                              if (strPackstation != String.Empty)
                              {
                                 xmlBest.orders.order.orderhead.delivery_packstation = strPackstation;
                              }
                           }
                        }
                     }
                  }
                  /* Texte
                   */
                  using (DBDatei vst_best_file = new DBDatei("VST_BEST"))
                  {
                     // If VST_BEST can't be opened, head texts are skipped without a protocol line
                     // and the export continues.
                     if (vst_best_file.isValid())
                     {
                        // Kopf
                        vst_best_file.select("VST_BEST");
                        // The seek result is not checked. The loop condition compares BESTNR
                        // itself, so an order without head texts ends the loop at once or on eof.
                        vst_best_file.HISSeek(strBestNr);
                        while (!vst_best_file.eof() && (vst_best_file.GetTrim("BESTNR") == strBestNr))
                        {
                           string strTruncText = vst_best_file.GetTrim("TEXT");
                           if (strTruncText.Length > 0)
                           {
                              string strTextTyp = vst_best_file.GetTrim("TYP");
                              string strKennung = "";
                              // Only the three known text types get a label and are appended.
                              // Empty texts and texts of any other type are dropped. Each kept
                              // text becomes one line of the form "Label: text" followed by CRLF.
                              if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_KUNDE)
                              {
                                 strKennung = "Bemerkung";
                              }
                              else if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_INTERN)
                              {
                                 strKennung = "Intern";
                              }
                              else if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_SHOPMITTEILUNG)
                              {
                                 strKennung = "Shopmitteilung";
                              }
                              if (strKennung.Length > 0)
                              {
                                 xmlBest.orders.order.orderhead.comments += strKennung + ": " + strTruncText + "\r\n";
                              }
                           }
                           // Advances to the next text record. Without this the while condition
                           // would keep seeing the same record.
                           vst_best_file.HISSkip();
                        }
                        // Removes the trailing CRLF of the last line, while comments stays null
                        // when no text was kept. Example: "Bemerkung: A\r\nIntern: B\r\n" becomes
                        // "Bemerkung: A\r\nIntern: B".
                        if (xmlBest.orders.order.orderhead.comments != null)
                        {
                           xmlBest.orders.order.orderhead.comments = xmlBest.orders.order.orderhead.comments.TrimEnd('\n').TrimEnd('\r');
                        }
                        vst_best_file.close();
                     }
                  }
                  /* Positionen
                   */
                  using (var vsp_best_pos_file = new DBDatei("VSP_BEST"))
                  {
                     if (vsp_best_pos_file.isValid())
                     {
                        vsp_best_pos_file.select("VSP_BEST");
                        iFindCode = vsp_best_pos_file.HISSeek(strBestNr);
                        // If VSP_BEST has no record for the order, orderpositions stays null and
                        // the export stops further down with 0.
                        if (iFindCode == DBCode.__r4success)
                        {
                           /* Barcodes
                            */
                           EAN_Code_Datei = new DBDatei("EAN_CODE");
                           EAN_Code_Datei.select("EAN_IART");
                           // Builds a format string whose zero-padding widths equal the IARTNR and
                           // GROESSE field lengths in EAN_CODE, so the seek key matches the index
                           // layout. The doubled braces survive as literal braces. Example:
                           // lengths 8 and 3 give "{0:D08}{1:D03}", and article 1234 with size
                           // position 5 then looks up "00001234005".
                           string strEANLookup = String.Format("{{0:D0{0}}}{{1:D0{1}}}",
                                                                   EAN_Code_Datei.GetFeldLen("IARTNR"),
                                                                   EAN_Code_Datei.GetFeldLen("GROESSE"));
                           /* Positionstexte lesen vorbereiten
                            */
                           vst_bepo_file = new DBDatei("VST_BEPO");
                           // VST_BEPO is opened once and reused for every position. If it is
                           // invalid, position texts are skipped.
                           if (vst_bepo_file.isValid())
                           {
                              vst_bepo_file.select("VST_BEPO");
                           }
                           /* XML-Artikel
                            */
                           List<ValdeZa.SM24XMLBestellung.dataOrdersOrderOrderposition> xmlOrderPos
                                              = new List<ValdeZa.SM24XMLBestellung.dataOrdersOrderOrderposition>();
                           // HISSeek has already placed VSP_BEST on the first position of the
                           // order, so a do-while handles that record before the first check. The
                           // loop ends at eof or when BESTNR changes.
                           do
                           {
                              // POS is read untrimmed. It is used for the filter list, for the
                              // position-text key and for the description lookup, so entries in
                              // listBestPos must match that raw field form.
                              string strBestPos = vsp_best_pos_file.GetStr("POS");
                              /* check "pos
                               */
                              if (!bBestPosLeer && !listBestPos.Contains(strBestPos))
                              {
                                 DBCode.Write_Prot("  Pos " + strBestPos + ": KEIN Export (Pos nicht in listBestPos)", strDebugLog, bDebug);
                                 vsp_best_pos_file.HISSkip();
                                 continue;
                              }
                              // The status filter checks each position's own STATUS, not the
                              // status of the order head.
                              if (!bStatusBestLeer && !listStatus_VSK_BEST.Contains(vsp_best_pos_file.GetInt("STATUS")))
                              {
                                 DBCode.Write_Prot("  Pos " + strBestPos + ": KEIN Export (unpassender Status)", strDebugLog, bDebug);
                                 vsp_best_pos_file.HISSkip();
                                 continue;
                              }
                              DBCode.Write_Prot("  Pos " + strBestPos + " wird exportiert", strDebugLog, bDebug);
                              ValdeZa.SM24XMLBestellung.dataOrdersOrderOrderposition orderPos
                                 = new ValdeZa.SM24XMLBestellung.dataOrdersOrderOrderposition();
                              /* Barcode
                               */
                              int iFindBC = EAN_Code_Datei.HISSeek(String.Format(strEANLookup,
                                                    vsp_best_pos_file.GetInt("IARTNR"),
                                                    vsp_best_pos_file.GetInt("GROEPOS")));
                              // Without an EAN_CODE record for article and size position, ean
                              // stays unset and the position is still exported.
                              if (iFindBC == DBCode.__r4success)
                              {
                                 orderPos.ean = EAN_Code_Datei.GetTrim("CODE");
                              }
                              orderPos.orderposition_id = (uint)vsp_best_pos_file.GetInt("POS");
                              orderPos.products_id = (uint)vsp_best_pos_file.GetInt("IARTNR");
                              orderPos.wws_id = vsp_best_pos_file.GetTrim("ARTIKEL_NR");
                              // The order's description for this position is preferred. If it is
                              // empty and the article loads, the first name line of the article's
                              // supplier is used instead.
                              string strBezeich = vsk_best.getBezeich(strBestPos).Trim();
                              // A single AI_Artikel is created lazily and reloaded for each
                              // position through loadWithIArtNr. It is disposed in finally.
                              if (artikel == null)
                              {
                                 artikel = new AI_Artikel();
                              }
                              if (artikel.loadWithIArtNr(vsp_best_pos_file.GetStr("IARTNR")))
                              {
                                 using (AI_Groessen groessen = AI_Groessen.getObject(artikel.getGroess()))
                                 {
                                    if (groessen != null)
                                    {
                                       // The size name is resolved from the article's size table
                                       // using the position's GROEPOS index. If the article or its
                                       // size table can't be loaded, sizename stays unset.
                                       orderPos.sizename = groessen.getGroesse(vsp_best_pos_file.GetInt("GROEPOS")).Trim();
                                    }
                                 }
                                 if (strBezeich.Length == 0)
                                 {
                                    var lieferant = MiroRo.Basisdaten.AI_Lieferant.getObject(artikel.getLieferant());
                                    if (lieferant != null)
                                    {
                                       strBezeich = lieferant.getName1().Trim();
                                    }
                                 }
                              }
                              // Joins description and size, and Trim cleans the edges when a part
                              // is missing. Example: "Pumps" and size "38" give "Pumps / Gr 38".
                              // An empty description gives "/ Gr 38", and a missing size gives
                              // "Pumps / Gr".
                              orderPos.name = (strBezeich + " / Gr " + orderPos.sizename).Trim();
                              // The quantity is cast to byte, and that byte value, not the raw
                              // field, multiplies the price below.
                              orderPos.count = (byte)vsp_best_pos_file.GetInt("BEST_MENGE");
                              // final_price is the line total, unit price RED_PREIS times count.
                              // Example: 19.99 × 2 gives 39.98. tax is the MWST rate as stored,
                              // and the net amount is derived from these two values through
                              // berechneNettoAusBrutto.
                              orderPos.final_price = (decimal)(vsp_best_pos_file.GetDouble("RED_PREIS") * orderPos.count);
                              orderPos.tax = (decimal)vsp_best_pos_file.GetDouble("MWST");
                              orderPos.final_price_netto = (decimal)berechneNettoAusBrutto((double)orderPos.final_price,
                                                                                            (double)orderPos.tax);
                              orderPos.his_status = vsp_best_pos_file.GetInt("STATUS");
                              /* Texte
                               */
                              if (vst_bepo_file.isValid())
                              {
                                 // Position texts are keyed by order number followed by position
                                 // number. The loop checks both fields, so it stops at the next
                                 // position or the next order.
                                 vst_bepo_file.HISSeek(strBestNr + strBestPos);
                                 while (!vst_bepo_file.eof()
                                         && (vst_bepo_file.GetTrim("BESTNR") == strBestNr)
                                         && (vst_bepo_file.GetTrim("POS") == strBestPos))
                                 {
                                    string strTruncText = vst_bepo_file.GetTrim("TEXT");
                                    if (strTruncText.Length > 0)
                                    {
                                       string strTextTyp = vst_bepo_file.GetTrim("TYP");
                                       string strKennung = "";
                                       // Same labels and dropping rules as for the head texts,
                                       // collected into the position's remark.
                                       if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_KUNDE)
                                       {
                                          strKennung = "Bemerkung";
                                       }
                                       else if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_INTERN)
                                       {
                                          strKennung = "Intern";
                                       }
                                       else if (strTextTyp == AI_VersandBestellungCS.VST_TEXTTYP_SHOPMITTEILUNG)
                                       {
                                          strKennung = "Shopmitteilung";
                                       }
                                       if (strKennung.Length > 0)
                                       {
                                          orderPos.remark += strKennung + ": " + strTruncText + "\r\n";
                                       }
                                    }
                                    vst_bepo_file.HISSkip();
                                 }
                                 if (orderPos.remark != null)
                                 {
                                    // Strips the final CRLF as for the head comments, while remark
                                    // stays null when no text was kept.
                                    orderPos.remark = orderPos.remark.TrimEnd('\n').TrimEnd('\r');
                                 }
                              }
                              /* nach XML
                               */
                              xmlOrderPos.Add(orderPos);
                              /* nächste
                               */
                              vsp_best_pos_file.HISSkip();
                           }
                           while (!vsp_best_pos_file.eof() && (vsp_best_pos_file.GetStr("BESTNR") == strBestNr));
                           /* Speicherung in XML
                            */
                           xmlBest.orders.order.orderpositions = xmlOrderPos.ToArray();
                        }
                     }
                     // Closes the position table only if it was opened, and the using block then
                     // disposes it.
                     if (vsp_best_pos_file.isValid())
                     {
                        vsp_best_pos_file.close();
                     }
                  }
                  /* Bestellung zusammenfassen
                   */
                  double dVS = vsk_best_file.GetDouble("VS_BETRAG");
                  // A shipping total is written only for a positive VS_BETRAG. With 0 or less the
                  // totals element stays null and is left out.
                  if (dVS > 0)
                  {
                     xmlBest.orders.order.totals = new ValdeZa.SM24XMLBestellung.dataOrdersOrderTotals();
                     xmlBest.orders.order.totals.total = new ValdeZa.SM24XMLBestellung.dataOrdersOrderTotalsTotal();
                     xmlBest.orders.order.totals.total.value = (decimal)dVS;
                     // @class escapes the C# keyword for the property that holds the total's class
                     // name.
                     xmlBest.orders.order.totals.total.@class = "ot_shipping";
                  }
                  /* Export
                   */
                  if ((xmlBest.orders.order.orderpositions == null) || (xmlBest.orders.order.orderpositions.Length == 0))
                  {
                     // An order whose positions were all filtered out is not written at all. The
                     // head data built so far is discarded and 0 is returned.
                     DBCode.Write_Prot("  BestNr " + strBestNr + ": KEIN Export (keine Positionen mit passenden Eigenschaften", strDebugLog, bDebug);
                     return 0;
                  }
                  // The return value counts exported positions, not files.
                  iAnzExportiert = xmlBest.orders.order.orderpositions.Length;
                  System.Xml.Serialization.XmlSerializer xmlSer = new System.Xml.Serialization.XmlSerializer(typeof(ValdeZa.SM24XMLBestellung.data));
                  string strExpFile = "order_" + strBestNr + ".xml";
                  // The file is first written to the temp directory as order_<BestNr>.xml. It is
                  // then copied to the target folder, replacing any file of the same name there.
                  string strExpPath = IO.Path.Combine(AI_DruckBasis.getTmpDir(), strExpFile);
                  // With a null encoding XmlTextWriter writes UTF-8. The three settings below
                  // indent with one tab per nesting level.
                  XmlTextWriter xmlOut = new XmlTextWriter(strExpPath, null);
                  xmlOut.Indentation = 1;
                  xmlOut.IndentChar = '\t';
                  xmlOut.Formatting = System.Xml.Formatting.Indented;
                  xmlSer.Serialize(xmlOut, xmlBest);
                  // Closed before the copy so the whole document is flushed to disk when the copy
                  // reads it.
                  xmlOut.Close();
                  // CreateDirectory also creates any missing parent folders of the target path.
                  if (!IO.Directory.Exists(strZielDVZ))
                  {
                     IO.Directory.CreateDirectory(strZielDVZ);
                  }
                  string strZiel = IO.Path.Combine(strZielDVZ, strExpFile);
                  IO.File.Copy(strExpPath, strZiel, true);
               }
               // Closes the order table only when it is still open, and the using block then
               // disposes it.
               if (vsk_best_file.isValid())
               {
                  vsk_best_file.close();
               }
            }
         }
         catch (Exception ex)
         {
            // Any failure is logged with its message and rethrown unchanged, so callers still
            // receive the exception while finally runs the cleanup.
            DBCode.Write_Prot("  Fehler: " + ex.Message, strDebugLog, bDebug);
            throw;
         }
         finally
         {
            // EAN_CODE and VST_BEPO are closed only if still valid and then disposed. The tables
            // opened in using blocks are handled by those blocks.
            if (vsk_best != null)
            {
               vsk_best.Dispose();
            }
            if (artikel != null)
            {
               artikel.Dispose();
            }
            if (EAN_Code_Datei != null)
            {
               if (EAN_Code_Datei.isValid())
               {
                  EAN_Code_Datei.close();
               }
               EAN_Code_Datei.Dispose();
            }
            if (vst_bepo_file != null)
            {
               if (vst_bepo_file.isValid())
               {
                  vst_bepo_file.close();
               }
               vst_bepo_file.Dispose();
            }
         }
         return iAnzExportiert;
      }


      /**
        * garreRel-API: API-Key raus suchen
        */
      public static string garreRel_getAPIKeyZuBestNr(string strBestNr)
      {
         // The default key is the one for an empty firm name. It is replaced only when per-firm
         // keys are enabled and the chain order → selling branch → firm yields a non-empty firm.
         string strAPIKey = AI_VersandParam.garreRelAPIPlattform.getAPIKey("").Trim();
         if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)
         {
            using (AI_VersandBestellung vsk_best = new AI_VersandBestellung(strBestNr))
            {
               // An order that isn't persistent, has no selling branch, or whose branch has no
               // firm keeps the default key.
               if (vsk_best.IstPersistent())
               {
                  string strFilNr = vsk_best.getVerkFil().Trim();
                  if (strFilNr.Length > 0)
                  {
                     using (Basisdaten.AI_Filiale filiale = Basisdaten.AI_Filiale.getObject(strFilNr))
                     {
                        string strFirma = filiale.getFirma().Trim();
                        if (strFirma.Length > 0)
                        {
                           strAPIKey = AI_VersandParam.garreRelAPIPlattform.getAPIKey(strFirma).Trim();
                        }
                     }
                  }
               }
            }
         }
         // The key is trimmed in both paths, so a stored key with surrounding spaces still works
         // as a header value.
         return strAPIKey;
      }
      /// <summary>
      /// garreRelAPI: Verbindungstest
      /// </summary>
      /// <param name="strURL"></param>
      /// <param name="strAPIKey"></param>
      /// <param name="strText"></param>
      /// <returns></returns>
      public static bool garreRelAPI_TestConnection(string strURL, string strAPIKey, out string strText)
      {
         // Tests the given URL and key, independent of the stored settings, by listing
         // marketplaces. It returns true on any successful response, even with no marketplaces,
         // and strText then holds a status message and the list. On an unsuccessful response
         // strText is the formatted API error, and on an exception it is the full exception text.
         strText = "";
         /* Sicherheitsprotokoll setzen (höchste TLS-Version)
            */
         SecurityProtocolType orig_SecurityProtocol = ServicePointManager.SecurityProtocol;
         // The application-wide protocol saved just before the try is restored in finally. The TLS
         // change therefore lasts only for this call, on a normal return as well as after an
         // exception.
         try
         {
            AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);
            /* API-Instance erzeugen
             */
            var apiInstance = new MarketplacesApi(strURL);
            // The JSON debug log file is set only when WriteDebugLogJSON reports it as enabled.
            if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON(false))
            {
               apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
            }
            /* Auth-Key übergeben
             */
            apiInstance.Configuration.AddApiKey("x-api-key", strAPIKey);
            /* API-call GET ... /marketplaces
             */
            var response = apiInstance.MarketplacesGetWithHttpInfo();
            if (response.Success)
            {
               strText += "Verbindung OK" + "\r\n\r" + "\r";
               // A successful response without a data list still returns true, with only the OK
               // line in strText.
               if ((response.Data != null) && (response.Data.Data != null))
               {
                  if (response.Data.Data.Count > 0)
                  {
                     strText += "Für diesen Zugang sind folgende Marktplätze bei garreRel aktiviert:" + "\r\n";
                     foreach (var marketplace in response.Data.Data)
                     {
                        // Entries with a null or empty name are skipped in the listing.
                        if ((marketplace.MarketplaceName != null) && (marketplace.MarketplaceName != String.Empty))
                        {
                           strText += marketplace.MarketplaceName + "\r\n";
                        }
                     }
                     strText += "\r\n";
                  }
                  else
                  {
                     strText += "Es sind für diesen Zugang noch keine Marktplätze aktiviert." + "\r\n" +
                                "Bitte lassen Sie die Einstellungen bei garreRel prüfen!" + "\r\n" +
                                "\r\n";
                  }
               }
               return true;
            }
            // Reached only when the call returned without success. strText is replaced here rather
            // than appended to.
            strText = response.getFehlertext(true); //true: Fehlermeldungszeilen mit " - " einrücken
            return false;
         }
         catch (Exception exc)
         {
            strText = exc.ToString();
         }
         finally
         {
            ServicePointManager.SecurityProtocol = orig_SecurityProtocol;
         }
         // Reached only after a caught exception, whose full text is already in strText.
         return false;
      }
      /// <summary>
      /// Lists marketplace names for the API key of the given shop number. It returns true only
      /// when the call succeeds and returns at least one entry; if every entry has an empty name,
      /// the result is true with an empty list. A successful call with no entries returns false
      /// with an empty error text and a null list, so callers can't tell that case from a failure
      /// by the text alone.
      /// </summary>
      public static bool garreRelAPI_getMarketplaces(int iIShopNr, out List<string> listMarketplaces, out string strFehlerText)
      {
         bool bResult = false;
         listMarketplaces = null;
         strFehlerText = "";
         /* Sicherheitsprotokoll setzen (höchste TLS-Version)
          */
         SecurityProtocolType orig_SecurityProtocol = ServicePointManager.SecurityProtocol;
         try
         {
            AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);
            /* API-Instance erzeugen
             */
            var apiInstance = new MarketplacesApi(AI_VersandParam.garreRelAPIPlattform.URL);
            if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON(false))
            {
               apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
            }
            /* Auth-Key übergeben
             */
            apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr, false));
            /* API-call GET ... /marketplaces
             */
            var response = apiInstance.MarketplacesGetWithHttpInfo();
            if (response.Success)
            {
               // Null or empty data leaves bResult false even though the request itself succeeded.
               if ((response.Data != null) && (response.Data.Data != null) && (response.Data.Data.Count > 0))
               {
                  listMarketplaces = new List<string>();
                  foreach (var marketplace in response.Data.Data)
                  {
                     if ((marketplace.MarketplaceName != null) && (marketplace.MarketplaceName != String.Empty))
                     {
                        listMarketplaces.Add(marketplace.MarketplaceName);
                     }
                  }
                  bResult = true;
               }
            }
            else
            {
               strFehlerText = "Fehler bei Abruf der Marktplätze von garreRel:\n"
                               + response.getFehlertext(true); //true: Fehlermeldungszeilen mit " - " einrücken
            }
            return bResult;
         }
         catch (Exception exc)
         {
            strFehlerText = exc.ToString();
         }
         finally
         {
            ServicePointManager.SecurityProtocol = orig_SecurityProtocol;
         }
         // Reached only after a caught exception. listMarketplaces is then null or partly filled,
         // and strFehlerText holds the exception text.
         return false;
      }
      /// <summary>
      /// Stornogründe holen
      /// </summary>
      /// <param name="strSprache">ISO 2- oder 4-Sellige Sprachcode</param>
      /// <param name="slistCancellationReasons">Map(Code(als String) --> Text in Sprache)</param>
      /// <param name="strFehlerText"></param>
      /// <returns></returns>
      public static bool garreRelAPI_getCancellationReasons(string strSprache,
                                                           out SortedList<string, string> slistCancellationReasons,
                                                           out string strFehlerText)
      {
         // Fetches the line cancellation reasons with the shop-0 key and maps each reason code to
         // its text in the requested language. It returns true only when at least one reason came
         // back. A code that appears twice makes SortedList.Add throw; the catch then returns
         // false with the exception text, while the partly filled list is still handed out.
         bool bResult = false;
         slistCancellationReasons = null;
         strFehlerText = "";
         /* Sicherheitsprotokoll setzen (höchste TLS-Version)
          */
         SecurityProtocolType orig_SecurityProtocol = ServicePointManager.SecurityProtocol;
         try
         {
            AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);
            /* API-Instance erzeugen
             */
            var apiInstance = new LineUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
            if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON(false))
            {
               apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
            }
            /* Auth-Key übergeben
             */
            apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(0, false));
            /* API-call GET ... /line_cancel_reasons
             */
            var response = apiInstance.LineCancelReasonsGetWithHttpInfo();
            if (response.Success)
            {
               if ((response.Data != null) && (response.Data.Data != null) && (response.Data.Data.Count > 0))
               {
                  slistCancellationReasons = new SortedList<string, string>();
                  foreach (var reason in response.Data.Data)
                  {
                     string strTransReason = "";
                     if (reason.Translations != null)
                     {
                        strTransReason = getReasonTranslation(strSprache, reason.Translations);
                     }
                     // Falls back to the code itself when no translation applies. Example: code
                     // "A1" with DE text "Beschädigt" and language "DE" maps to "Beschädigt", and
                     // with an empty DE text it maps to "A1".
                     slistCancellationReasons.Add(reason.Reason, strTransReason != String.Empty ? strTransReason : reason.Reason.ToString());
                  }
                  bResult = true;
               }
            }
            else
            {
               strFehlerText = "Fehler bei Abruf des Rücknahmegründe von garreRel:\n"
                               + response.getFehlertext(true); //true: Fehlermeldungszeilen mit " - " einrücken
            }
            // bResult is false when the call succeeded but returned no reasons, with an empty
            // error text.
            return bResult;
         }
         catch (Exception exc)
         {
            strFehlerText = exc.ToString();
         }
         finally
         {
            ServicePointManager.SecurityProtocol = orig_SecurityProtocol;
         }
         return false;
      }
      /// <summary>
      /// Rücknahmegründe holen
      /// </summary>
      /// <param name="strSprache">ISO 2- oder 4-Sellige Sprachcode</param>
      /// <param name="slistReturnReasons">Map(Code(als String) --> Text in Sprache)</param>
      /// <param name="strFehlerText"></param>
      /// <returns></returns>
      public static bool garreRelAPI_getReturnReasons(string strSprache,
                                                     out SortedList<string, string> slistReturnReasons,
                                                     out string strFehlerText)
      {
         // Same flow as the cancellation reasons, against the line return reasons endpoint and
         // also with the shop-0 key. It uses the same true-only-when-non-empty result, fallback to
         // the code and duplicate-code behavior.
         bool bResult = false;
         slistReturnReasons = null;
         strFehlerText = "";
         /* Sicherheitsprotokoll setzen (höchste TLS-Version)
          */
         SecurityProtocolType orig_SecurityProtocol = ServicePointManager.SecurityProtocol;
         try
         {
            AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);
            /* API-Instance erzeugen
             */
            var apiInstance = new LineUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
            if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON(false))
            {
               apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
            }
            /* Auth-Key übergeben
             */
            apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(0, false));
            /* API-call GET ... /line_return_reasons
             */
            var response = apiInstance.LineReturnReasonsGetWithHttpInfo();
            if (response.Success)
            {
               if ((response.Data != null) && (response.Data.Data != null) && (response.Data.Data.Count > 0))
               {
                  slistReturnReasons = new SortedList<string, string>();
                  foreach (var reason in response.Data.Data)
                  {
                     string strTransReason = "";
                     if (reason.Translations != null)
                     {
                        strTransReason = getReasonTranslation(strSprache, reason.Translations);
                     }
                     // The key is the reason code and the value is the translated text or, without
                     // one, the code, so every returned reason gets an entry.
                     slistReturnReasons.Add(reason.Reason, strTransReason != String.Empty ? strTransReason : reason.Reason.ToString());
                  }
                  bResult = true;
               }
            }
            else
            {
               strFehlerText = "Fehler bei Abruf des Rücknahmegründe von garreRel:\n"
                               + response.getFehlertext(true); //true: Fehlermeldungszeilen mit " - " einrücken
            }
            return bResult;
         }
         catch (Exception exc)
         {
            strFehlerText = exc.ToString();
         }
         finally
         {
            ServicePointManager.SecurityProtocol = orig_SecurityProtocol;
         }
         return false;
      }
      /// <summary>
      /// Picks the translation for an exact, case-sensitive language code. DE, null and every
      /// unlisted code, such as lower-case "en", use the German text. There is no fallback between
      /// languages: an empty chosen entry returns an empty string and the caller then uses the
      /// reason code. Example: "FR_BE" with FR_BE empty but FR set returns "".
      /// </summary>
      private static string getReasonTranslation(string strSprache, GetReasonsResultTranslations oTranslations)
      {
         string strResult = "";
         switch (strSprache)
         {
            case "CH":
               if ((oTranslations.CH != null) && (oTranslations.CH != String.Empty))
               {
                  strResult = oTranslations.CH;
               }
               break;
            case "CH_FR":
               if ((oTranslations.CH_FR != null) && (oTranslations.CH_FR != String.Empty))
               {
                  strResult = oTranslations.CH_FR;
               }
               break;
            case "CH_IT":
               if ((oTranslations.CH_IT != null) && (oTranslations.CH_IT != String.Empty))
               {
                  strResult = oTranslations.CH_IT;
               }
               break;
            case "EN":
               if ((oTranslations.EN != null) && (oTranslations.EN != String.Empty))
               {
                  strResult = oTranslations.EN;
               }
               break;
            case "FR":
               if ((oTranslations.FR != null) && (oTranslations.FR != String.Empty))
               {
                  strResult = oTranslations.FR;
               }
               break;
            case "FR_BE":
               if ((oTranslations.FR_BE != null) && (oTranslations.FR_BE != String.Empty))
               {
                  strResult = oTranslations.FR_BE;
               }
               break;
            case "IT":
               if ((oTranslations.IT != null) && (oTranslations.IT != String.Empty))
               {
                  strResult = oTranslations.IT;
               }
               break;
            case "NL":
               if ((oTranslations.NL != null) && (oTranslations.NL != String.Empty))
               {
                  strResult = oTranslations.NL;
               }
               break;
            case "NL_BE":
               if ((oTranslations.NL_BE != null) && (oTranslations.NL_BE != String.Empty))
               {
                  strResult = oTranslations.NL_BE;
               }
               break;
            case "DE":
            default:
               if ((oTranslations.DE != null) && (oTranslations.DE != String.Empty))
               {
                  strResult = oTranslations.DE;
               }
               break;
         }
         return strResult;
      }
      /// <summary>
      /// PATCH BookingId: Mark Booking as "synchronized into ERP"
      /// </summary>
      /// <param name="iIShopNr"></param>
      /// <param name="lBookingId"></param>
      /// <param name="bExported">false = Markierung löschen</param>
      /// <param name="strFehlerText"></param>
      /// <returns></returns>
      public static bool garreRelAPI_patchBookingId(int iIShopNr, long lBookingId, bool bExported, out string strFehlerText)
      {
         // Sets or clears the exported flag of one booking with the shop's key. Unlike the other
         // API helpers it has no catch, so exceptions reach the caller, though finally still
         // restores the security protocol. False with strFehlerText means the API answered without
         // success.
         bool bResult = false;
         strFehlerText = "";
         /* Sicherheitsprotokoll setzen (höchste TLS-Version)
          */
         SecurityProtocolType orig_SecurityProtocol = ServicePointManager.SecurityProtocol;
         try
         {
            AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);
            /* API-Instance erzeugen
             */
            var apiInstance = new OrdersLinesAndMarketplaceUpdatesApi(AI_VersandParam.garreRelAPIPlattform.URL);
            /* Auth-Key übergeben
             */
            apiInstance.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr, false));
            if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON(false))
            {
               apiInstance.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
            }
            /* DEBUG DEBUG DEBUG */
            apiInstance.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_patchBookingId(false); //false = Debug!
            if (AI_VersandParam.garreRelAPIPlattform.Debug_Execute_patchBookingId(false) == false)
            {
               apiInstance.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_patchBookingId(false);
            }
            /* DEBUG DEBUG DEBUG */
            /* Payload anlegen
             */
            var payload = new BookingIdBody(bExported);
            /* API-call PATCH ... /booking_id/{booking_id}
             */
            var response = apiInstance.BookingIdPatchWithHttpInfo(lBookingId, payload);
            if (response.Success)
            {
               // Success needs only a successful response; the returned body is not inspected.
               bResult = true;
            }
            else
            {
               // The message names the booking and the target flag, followed by the API's error
               // lines. Example: booking 4711 with false gives "...BookingID 4711 auf False in
               // garreRel:".
               strFehlerText = String.Format("Fehler bei Setzen \"exported\" für BookingID {0} auf {1} in garreRel:\n",
                                             lBookingId, bExported)
                               + response.getFehlertext(true); //true: Fehlermeldungszeilen mit " - " einrücken
            }
         }
         finally
         {
            ServicePointManager.SecurityProtocol = orig_SecurityProtocol;
         }
         return bResult;
      }
   }
}
