using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TaldeVik;

using PelbeZo.Model;

namespace MiroRo.DrareFen {
    public partial class AI_VersandBestellungCS : AI_VersandBestellung {

        #region Bestellposition in den internen APIs als lieferbar meldenoder Stornierungsmeldung
        /// <summary>
        /// Bestellungposition in den internen APIs als lieferbar melden
        /// </summary>
        /// <param name="iPlattformAPI">Interne API</param>
        /// <param name="strBestNr">Bestellnummer</param>
        /// <param name="strRechNr">Rechnungsnummer (nur Übergabe Bestellnummer oder Rechnungsnummer notwendig)</param>
        /// <param name="listPos_Shipping">Positionen, welche gemeldet werden sollen (Wenn Übergabe null, dann werden Positionsstatus ausgelesen, im Falle von Rechnung diese, die lieferbar sind im Falle von bestellung alle, die auf lieferbar oder inbearbeitung oder filialanforderung erwartet)</param>
        /// <returns></returns>
        public static Boolean Plattform_setBestellungLieferbar(AI_VersandParam.PlattformAPI iPlattformAPI, String strBestNr, String strRechNr, List<String> listPos_Shipping, Boolean bOnlyOnce = true) {
            Boolean retval = false;
            // At least one of the two numbers is needed; with both null nothing is opened and
            // false is returned.
            if (strBestNr == null && strRechNr == null)
                return retval;

            // All handles start as null so the finally block closes and disposes only the tables
            // that were actually opened on the path taken.
            TaldeVik.DBDatei fileKopf = null;
            TaldeVik.DBDatei filePOS = null;
            TaldeVik.DBDatei fileRKopf = null;
            TaldeVik.DBDatei fileRPOS = null;
            TaldeVik.DBDatei fileAMAZON = null;
            try {
                #region Zu meldende Positionen auslesen wenn nicht übergeben
                // When the caller passes no positions, they are read here. An invoice number takes
                // priority over an order number, so with both given only the invoice positions are
                // used.
                if (listPos_Shipping == null || listPos_Shipping.Count == 0) {
                    if (strRechNr != null) {    //Rechnungsnummer wurde übergeben (bestätigen bei Versandanfrage)
                        listPos_Shipping = new List<string>();
                        if (fileRPOS == null) fileRPOS = new TaldeVik.DBDatei("VSP_RECH");

                        fileRPOS.select("VSP_RNP");
                        // The VSP_RNP index is sought by invoice number, and rows are then read
                        // forward while RECHNR still matches, which walks every position of that
                        // invoice.
                        if (fileRPOS.HISSeek(strRechNr) == DBCode.__r4success) {
                            while (!fileRPOS.eof() && fileRPOS.GetStr("RECHNR") == strRechNr) {
                                if (fileRPOS.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR) {
                                    // Only single-quantity positions can be confirmed; one
                                    // deliverable invoice position with RECH_MENGE 2 or more
                                    // aborts the whole call with an exception before anything is
                                    // reported.
                                    if (fileRPOS.GetInt("RECH_MENGE") > 1) throw new ApplicationException("Die Bestellung kann nicht bestätigt werden.");
                                    listPos_Shipping.Add(fileRPOS.GetStr("POS"));
                                }
                                fileRPOS.HISSkip();
                            }
                        }
                    }
                    else if (strBestNr != null) {   //Bestellnummer wurde übergeben 
                        // An empty list that was passed in is reused here; a null one is replaced.
                        if (listPos_Shipping == null) listPos_Shipping = new List<string>();
                        if (filePOS == null) filePOS = new TaldeVik.DBDatei("VSP_BEST");
                        filePOS.select("VSP_BNP");
                        if (filePOS.HISSeek(strBestNr) == DBCode.__r4success) {
                            while (!filePOS.eof() && filePOS.GetStr("BESTNR") == strBestNr) {
                                Int32 nStatus = filePOS.GetInt("STATUS");
                                // For an order, every position in one of these four states counts
                                // as to be reported, including positions already marked as
                                // shipped.
                                if (nStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET || nStatus == STATUS_BESTPOS_INBERABEITUNG || nStatus == STATUS_BESTPOS_LIEFERBAR || nStatus == STATUS_BESTPOS_VERSANDT) {
                                    // Same rule as for invoices: BEST_MENGE above 1 aborts the
                                    // confirmation.
                                    if (filePOS.GetInt("BEST_MENGE") > 1) throw new ApplicationException("Die Bestellung kann nicht bestätigt werden.");
                                    listPos_Shipping.Add(filePOS.GetStr("POS"));
                                }
                                filePOS.HISSkip();
                            }
                        }
                    }
                }
                #endregion

                #region Bestellnummer auslesen falls nur Reschnungsnummer übergeben
                // The VSAMAZON and VSP_BEST lookups below are keyed by order number, so an
                // invoice-only call first reads BESTNR from the invoice header; an unknown invoice
                // ends the call with false.
                if (strBestNr == null) {
                    if (fileRKopf == null) fileRKopf = new TaldeVik.DBDatei("VSK_RECH");

                    fileRKopf.select("VSK_RN");
                    if (fileRKopf.HISSeek(strRechNr) != DBCode.__r4success) return false;    //Abbruch wenn Rechnung nicht gefunden
                    strBestNr = fileRKopf.GetStr("BESTNR");
                }
                #endregion

                #region Einstellungen zur jeweiligen Plattform holen
                Int64 nFremdId = 0;     //Endverkaufsplatform-interne ID
                String strLabel = "";   //Label der letzten Lieferung (Multi-Piece-Shipment zusammenfassen)
                Int32 nISHOPNR = 0;     //interne ShopId (garreRel-API)
                String strVerkFil = ""; //VerkaufsFilNr mit welcher die Bestellung beim Webhook ankam (garreRel-API)
                SortedList<String, String> lstPos2LineId = null;    //Mapping BestPos -> QB_LINEID für garreRel-API (Stornierung)
                Boolean bAutoStorno = true;
                String strAutoStornoReason = "";
                Boolean bZentralerVersand = false;

                // Only garreRel supplies settings; the other platform values throw here, before
                // any API call or database write.
                switch (iPlattformAPI) {
                    case AI_VersandParam.PlattformAPI.SchuheDe:
                        throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDe");

                    case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                        throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                    case AI_VersandParam.PlattformAPI.garreRel:
                        bAutoStorno = AI_VersandParam.garreRelAPIPlattform.AutoStorno;
                        // The reason read here from the application ini is used as it stands for
                        // automatic cancellations; unlike in Plattform_meldeStornierungen it is
                        // not checked against CancellationReasons.CancellationReasonsList.
                        strAutoStornoReason = MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "AutoStornoReason", CancellationReasons.OutOfStock);
                        bZentralerVersand = AI_VersandParam.garreRelAPIPlattform.ZentralerVersand;
                        break;

                    default:
                        throw new NotImplementedException("Plattform_setBestellungLieferbar: default");
                }

                // lstPos2LineId exists only when automatic cancellation is on; every later use of
                // it is guarded by bAutoStorno.
                if (bAutoStorno) {
                    lstPos2LineId = new SortedList<string, string>();
                }
                #endregion

                // Maps a position to its QB_LINEID and holds only the positions that will really
                // be reported as shipped in this call.
                SortedList<String, String> listPos2Id = new SortedList<String, String>();   //Positionen die gemeldet werden sollen und QB_LINEID

                if (listPos_Shipping.Count > 0) {
                    #region QB_LINEIDs & ShippingID der Positionen holen
                    if (fileAMAZON == null) fileAMAZON = new TaldeVik.DBDatei("VSAMAZON");
                    fileAMAZON.select("VSAMAZON");

                    // The seek puts the cursor on the first VSAMAZON row of the order; the header
                    // reads in the switch below use a separate table, so the row loop that follows
                    // starts from that first row.
                    if (fileAMAZON.HISSeek(strBestNr) == DBCode.__r4success) {
                        switch (iPlattformAPI) {
                            case AI_VersandParam.PlattformAPI.SchuheDe:
                                throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDe");

                            case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                                throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                            case AI_VersandParam.PlattformAPI.garreRel:
                                nFremdId = fileAMAZON.GetInt64("FREMDID");
                                strLabel = fileAMAZON.GetTrim("LABELADDID");

                                // The order header is read only when central shipping or a
                                // per-company API key is configured; otherwise nISHOPNR stays 0
                                // and strVerkFil stays empty.
                                if (!(bZentralerVersand || AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)) break;
                                if (fileKopf == null) fileKopf = new TaldeVik.DBDatei("VSK_BEST");
                                fileKopf.select("VSK_BEST");
                                if (fileKopf.HISSeek(strBestNr) != DBCode.__r4success) break;

                                if (bZentralerVersand) {
                                    strVerkFil = fileKopf.GetTrim("VERKFIL");
                                }
                                if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma) {
                                    nISHOPNR = fileKopf.GetInt("ISHOPNR");
                                }
                                break;

                            default:
                                throw new NotImplementedException("Plattform_setBestellungLieferbar: default");
                        }

                        // Each VSAMAZON row of the order is one position. SortedList.Add throws on
                        // a duplicate key, so each BESTPOS must occur only once per order here.
                        while (!fileAMAZON.eof() && fileAMAZON.GetStr("BESTNR") == strBestNr) {
                            String strBestPos = fileAMAZON.GetStr("BESTPOS");
                            if (listPos_Shipping.Contains(strBestPos)) {
                                // With bOnlyOnce, a row with SHIPPINGID blank is taken and a row
                                // with any stored value, including 0, is skipped; with bOnlyOnce
                                // false every requested row is taken again.
                                if (!bOnlyOnce || fileAMAZON.GetTrim("SHIPPINGID").Length == 0) {   //nur Poisitonen welche noch nicht gemeldet wurden
                                    listPos2Id.Add(strBestPos, fileAMAZON.GetTrim("QB_LINEID"));
                                }
                            }

                            if (bAutoStorno) {
                                #region auch für Positionen, welche noch nicht lieferbar sind die QB_LINEIDs holen
                                // This runs for every unreported row, not only the requested ones,
                                // so positions that are not deliverable also get a line id and can
                                // be cancelled further down.
                                if (!bOnlyOnce || fileAMAZON.GetTrim("SHIPPINGID").Length == 0) {   //nur Poisitonen welche noch nicht gemeldet wurden
                                    lstPos2LineId.Add(strBestPos, fileAMAZON.GetTrim("QB_LINEID"));
                                }
                                #endregion
                            }

                            fileAMAZON.HISSkip();
                        }
                    }
                    #endregion
                }

                // With bOnlyOnce and nothing new to report, the method ends here with true, so no
                // cancellations are sent either. With bOnlyOnce false it goes on even with an
                // empty list.
                if (listPos2Id.Count == 0 && bOnlyOnce) return true;    //nix zu tun, Abbruch

                #region Positionen die zur gleichen Filiale geliefert werden ermitteln und Stornierungsmeldungen vorbereiten
                // lstStornoBestPos collects cancellation candidates; listPos_Filiale maps position
                // to store key; dicBestPos_FilLine groups position and line id pairs per store key
                // so that one ship call is made per store.
                List<String> lstStornoBestPos = null;
                SortedList<String, String> listPos_Filiale = new SortedList<string, string>();
                SortedList<String, List<KeyValuePair<String, int>>> dicBestPos_FilLine = new SortedList<String, List<KeyValuePair<string, int>>>();
                if (listPos_Shipping.Count > 0) {
                    if (bAutoStorno) {
                        lstStornoBestPos = new List<string>();
                    }
                    if (filePOS == null) filePOS = new TaldeVik.DBDatei("VSP_BEST");
                    filePOS.select("VSP_BNP");
                    // The order positions are walked again to read FILIALE and STATUS, which
                    // VSAMAZON does not provide.
                    if (filePOS.HISSeek(strBestNr) == DBCode.__r4success) {
                        while (!filePOS.eof() && filePOS.GetStr("BESTNR") == strBestNr) {
                            String strPos = filePOS.GetStr("POS");
                            if (listPos2Id.ContainsKey(strPos)) {
                                String strFiliale = filePOS.GetTrim("FILIALE");
                                // With central shipping and a known sale store, every position is
                                // grouped under that store, giving a single ship call; otherwise
                                // positions in FILIALE 3 and 5 end up in two groups and two calls.
                                String strKey = (bZentralerVersand && strVerkFil != string.Empty) ? strVerkFil : strFiliale;
                                listPos_Filiale.Add(strPos, strKey);
                                if (!dicBestPos_FilLine.ContainsKey(strKey)) dicBestPos_FilLine.Add(strKey, new List<KeyValuePair<string, int>>());
                                // The stored QB_LINEID text is converted to an integer here; an
                                // empty or non-numeric value makes Convert.ToInt32 throw before
                                // any report is sent.
                                dicBestPos_FilLine[strKey].Add(new KeyValuePair<string, int>(strPos, Convert.ToInt32(listPos2Id[strPos])));
                            }
                            else if (bAutoStorno) { //ggf. Positionen ohne LIne ID für Stornierungsmeldung vorbereiten, bestimmte Positionen ohne Line ID stornieren
                                Int32 nStatus = filePOS.GetInt("STATUS");
                                if (nStatus == STATUS_BESTPOS_NICHTMEHR_LIEFERBAR || nStatus == STATUS_BESTPOS_STORNIERT) {
                                    if (filePOS.GetInt("BEST_MENGE") == 1) {
                                        lstStornoBestPos.Add(filePOS.GetStr("POS"));
                                    }
                                }
                            }
                            filePOS.HISSkip();
                        }
                    }
                }
                #endregion

                // Collects line id text to shipping id for both shipped lines and cancelled lines
                // (which get 0); the recording step at the end reads it.
                SortedList<String, long> listPos2Shipping = new SortedList<string, long>(); //rückgemeldete Positionen mit ShippingID

                #region Meldung in den internen APIs
                // Without any grouped position no ship call is made and retval stays false, even
                // if cancellations follow.
                if (dicBestPos_FilLine.Count > 0) {
                    switch (iPlattformAPI) {
                        case AI_VersandParam.PlattformAPI.SchuheDe:
                            throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDe");

                        case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                            throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                        case AI_VersandParam.PlattformAPI.garreRel:
                            foreach (KeyValuePair<string, List<KeyValuePair<string, int>>> kvpStore in dicBestPos_FilLine) {
                                String strVerkaufsFilNr = kvpStore.Key;
                                List<ShippingorderIdLines> lstIdLines = new List<ShippingorderIdLines>();
                                foreach (KeyValuePair<String, int> kvpBestPos_FilLine in kvpStore.Value) {
                                    // Each line is sent with its integer line id and the order
                                    // number followed by the position, e.g. order A100 and
                                    // position 02 give A10002.
                                    lstIdLines.Add(new ShippingorderIdLines(kvpBestPos_FilLine.Value, strBestNr + kvpBestPos_FilLine.Key));      //Line ID, Bestellnummer + Position
                                }
                                String strErrorMessage = "";
                                Int64? nShipRetval = 0;
                                // A true result is still treated as failure when no shipping id
                                // comes back. Any failure throws, so groups already reported in
                                // earlier iterations are not recorded in VSAMAZON.
                                if (garreRelAPI_shipOrderIdErpStoreId(nISHOPNR, (Int32)nFremdId, strVerkaufsFilNr, strLabel, lstIdLines, null, out nShipRetval, out strErrorMessage)) {
                                    if (nShipRetval == null || nShipRetval == 0) {
                                        throw new ApplicationException(strErrorMessage);
                                    }
                                    foreach (ShippingorderIdLines idLine in lstIdLines) {
                                        // Every line of the group gets the same shipping id, keyed
                                        // by the entry's LineId as text so it can be matched
                                        // against the trimmed QB_LINEID column when recording.
                                        listPos2Shipping.Add(idLine.LineId.ToString(), nShipRetval.Value);
                                    }
                                }
                                else {
                                    throw new ApplicationException(strErrorMessage);
                                }
                            }
                            break;

                        default:
                            throw new NotImplementedException("Plattform_setBestellungLieferbar: default");
                    }
                    // true means at least one ship call succeeded; the cancellations below do not
                    // change the return value.
                    retval = true;
                }
                #endregion

                #region Meldung der Stornierung für die als nicht mehr lieferbar gemeldeten Positonen und sonstige Storinierungen ohne Line ID die in QB nicht mehr angezeigt werden
                // Any exception while cancelling ends the cancellation loop but is caught here, so
                // the shipping ids collected so far are still recorded below.
                if (bAutoStorno && lstStornoBestPos != null && lstStornoBestPos.Count > 0) {
                    try {
                        foreach (string strPos in lstStornoBestPos) {
                            // Only candidates that got a line id earlier (i.e. not yet reported,
                            // or all when bOnlyOnce is false) are cancelled.
                            if (lstPos2LineId.ContainsKey(strPos)) {
                                String strErrorMessage = "";
                                switch (iPlattformAPI) {
                                    case AI_VersandParam.PlattformAPI.SchuheDe:
                                        throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDe");

                                    case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                                        throw new NotImplementedException("Plattform_setBestellungLieferbar: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                                    case AI_VersandParam.PlattformAPI.garreRel:
                                        if (garreRelAPI_cancelLineId(nISHOPNR, Convert.ToInt32(lstPos2LineId[strPos]), strAutoStornoReason, out strErrorMessage)) {
                                            // A successful cancellation is stored with shipping id
                                            // 0 so the row is no longer blank and, with bOnlyOnce,
                                            // is not reported again.
                                            listPos2Shipping.Add(lstPos2LineId[strPos], 0);     //Storno auch intern dokumentiert damit nach der Storno in QB noch für den ersten PUll dieses Shippingorder als gemeldet erkannt wird
                                        }
                                        break;

                                    default:
                                        throw new NotImplementedException("Plattform_setBestellungLieferbar: default");
                                }
                            }
                        }
                    }
                    catch (Exception) {

                    }
                }
                #endregion

                #region Intern die ShippingIDs dokumentieren
                // A second pass over the order's VSAMAZON rows writes the collected shipping ids;
                // rows without a line id or without a match keep their values.
                if (listPos2Shipping.Count > 0 && fileAMAZON.HISSeek(strBestNr) == DBCode.__r4success) {
                    while (!fileAMAZON.eof() && fileAMAZON.GetStr("BESTNR") == strBestNr) {
                        long nShipId;
                        String strLineId = fileAMAZON.GetTrim("QB_LINEID");
                        if (strLineId.Length > 0 && listPos2Shipping.TryGetValue(strLineId, out nShipId)) {
                            // A row that cannot be locked is left unchanged and the loop moves on
                            // without an error.
                            if (fileAMAZON.HISLock()) {
                                fileAMAZON.Put("SHIPPINGID", nShipId.ToString());
                                // The time is stored as HHmmss text, e.g. 14:05:09 becomes 140509,
                                // next to the date written into STATBSTDAT.
                                String strTime = String.Format("{0:HH}{0:mm}{0:ss}", DateTime.Now);
                                fileAMAZON.PutDatum("STATBSTDAT", DateTime.Now);
                                fileAMAZON.Put("STATBSTTME", strTime);
                                fileAMAZON.unlock();
                            }
                        }
                        fileAMAZON.HISSkip();
                    }
                }
                #endregion
                return retval;
            }
            finally {
                // Each handle is closed only if still valid and is disposed in every case, also
                // when an exception or an early return left the method.
                if (fileKopf != null) {
                    if (fileKopf.isValid()) fileKopf.close();
                    fileKopf.Dispose();
                }
                if (filePOS != null) {
                    if (filePOS.isValid()) filePOS.close();
                    filePOS.Dispose();
                }
                if (fileRKopf != null) {
                    if (fileRKopf.isValid()) fileRKopf.close();
                    fileRKopf.Dispose();
                }
                if (fileRPOS != null) {
                    if (fileRPOS.isValid()) fileRPOS.close();
                    fileRPOS.Dispose();
                }
                if (fileAMAZON != null) {
                    if (fileAMAZON.isValid()) fileAMAZON.close();
                    fileAMAZON.Dispose();
                }
            }
        }

        /// <summary>
        /// Rechungsposition in den internen APIs als lieferbar melden
        /// </summary>
        /// <param name="iPlattformAPI">Schuhe.de Web-Service of QB2</param>
        /// <param name="strRechNr">Rechnungsnummer</param>
        /// <returns></returns>
        public static Boolean Plattform_setRechnungLieferbar(AI_VersandParam.PlattformAPI iPlattformAPI, String strRechNr, Boolean bOnlyOnce = true) {
            // Without an invoice number nothing is opened and false is returned.
            if (strRechNr == null)
                return false;

            TaldeVik.DBDatei fileRechPOS = null;
            try {
                // Collects the invoice positions that are deliverable, using the same
                // single-quantity rule as the main method.
                List<String> listRechPos = new List<string>();

                fileRechPOS = new TaldeVik.DBDatei("VSP_RECH");
                fileRechPOS.select("VSP_RNP");
                if (fileRechPOS.HISSeek(strRechNr) == DBCode.__r4success) {
                    while (!fileRechPOS.eof() && fileRechPOS.GetStr("RECHNR") == strRechNr) {
                        if (fileRechPOS.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR) {
                            // One deliverable position with a quantity above 1 aborts before
                            // anything is reported.
                            if (fileRechPOS.GetInt("RECH_MENGE") > 1) throw new ApplicationException("Die Bestellung kann nicht bestätigt werden.");
                            listRechPos.Add(fileRechPOS.GetStr("POS"));
                        }
                        fileRechPOS.HISSkip();
                    }
                }
                // The list is passed even when empty; the main method then reads the deliverable
                // invoice positions again itself.
                return Plattform_setBestellungLieferbar(iPlattformAPI, null, strRechNr, listRechPos, bOnlyOnce);
            }
            finally {
                if (fileRechPOS != null) {
                    if (fileRechPOS.isValid()) fileRechPOS.close();
                    fileRechPOS.Dispose();
                }
            }
        }
        #endregion

        #region INT-SOAP Webservice: Nichtverfügbarkeit melden
        /// <summary>
        /// Cancels the listed positions of an order on the platform and marks each cancelled
        /// VSAMAZON row with SHIPPINGID 0. Returns true if at least one cancellation was sent,
        /// false if none was needed or no order number was given; any failed cancellation throws.
        /// listPos must not be null.
        /// </summary>
        public static Boolean Plattform_meldeStornierungen(AI_VersandParam.PlattformAPI iPlattformAPI, String strBestNr, List<string> listPos, string strCancellationReason, Boolean bOnlyOnce = true) {
            if (strBestNr == null) return false;
            TaldeVik.DBDatei fileAMAZON = null;
            TaldeVik.DBDatei fileKopf = null;
            try {
                Boolean bretval = false;
                Int32 nISHOPNR = 0;     //interne ShopId (garreRel-API)
                
                #region Einstellungen zur jeweiligen Plattform holen
                switch (iPlattformAPI) {
                    case AI_VersandParam.PlattformAPI.SchuheDe:
                        throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDe");

                    case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                        throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                    case AI_VersandParam.PlattformAPI.garreRel:
                        // An empty reason falls back to the ini value; a value not found in
                        // CancellationReasonsList is replaced by OutOfStock.
                        if (strCancellationReason == null || strCancellationReason == string.Empty) {
                            strCancellationReason = MiroRo.MiroRoNET.GetIniApp("garreRelAPI", "AutoStornoReason", CancellationReasons.OutOfStock);
                            if (!CancellationReasons.CancellationReasonsList.Contains(strCancellationReason)) {
                                strCancellationReason = CancellationReasons.OutOfStock;     //Back-Up, falls PROFILE.INI falsch
                            }
                        }
                        break;

                    default:
                        throw new NotImplementedException("Plattform_meldeStornierungen: default");
                }
                #endregion

                #region Positionsdaten + ggf. QB_LINEID holen
                if (fileAMAZON == null) fileAMAZON = new TaldeVik.DBDatei("VSAMAZON");
                fileAMAZON.select("VSAMAZON");

                // Without any VSAMAZON row for the order no line id is known, so the call throws.
                if (fileAMAZON.HISSeek(strBestNr) != DBCode.__r4success) throw new ApplicationException("Positionen ohne Line ID können nicht storniert werden.");

                switch (iPlattformAPI) {
                    case AI_VersandParam.PlattformAPI.SchuheDe:
                        throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDe");

                    case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                        throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                    case AI_VersandParam.PlattformAPI.garreRel:
                            Int64 nFremdId = fileAMAZON.GetInt64("FREMDID");

                            // nISHOPNR is filled only with a per-company API key and an existing
                            // order header; otherwise the cancellation is sent with 0.
                            if (!AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma) break;
                            if (fileKopf == null) fileKopf = new TaldeVik.DBDatei("VSK_BEST");
                            fileKopf.select("VSK_BEST");
                            if (fileKopf.HISSeek(strBestNr) != DBCode.__r4success) break;

                            nISHOPNR = fileKopf.GetInt("ISHOPNR");
                        break;

                    default:
                        throw new NotImplementedException("Plattform_meldeStornierungen: default");
                }

                while (!fileAMAZON.eof() && fileAMAZON.GetStr("BESTNR") == strBestNr) {
                    String strBestPos = fileAMAZON.GetStr("BESTPOS");
                    if (listPos.Contains(strBestPos)) {
                        Boolean bDoIt = false;
                        String strShipment_Ref = fileAMAZON.GetTrim("SHIPPINGID");
                        Int64 iShipment_Ref = fileAMAZON.GetInt64("SHIPPINGID");
                        // Blank SHIPPINGID always cancels; a stored 0 cancels again only when
                        // bOnlyOnce is false; any other value means the line was already reported
                        // and is skipped.
                        if (strShipment_Ref.Length == 0) bDoIt = true;                  //muss bestätigt werden
                        else if (iShipment_Ref == 0 && !bOnlyOnce) bDoIt = true;        //muss zumindest einmal bestätigt werden

                        if (bDoIt) {
                            Int64 iLineId = fileAMAZON.GetInt64("QB_LINEID");
                            // A row with line id 0 stops the whole run with an exception; rows
                            // cancelled before it stay cancelled and recorded.
                            if (iLineId == 0) throw new ApplicationException("Positionen ohne Line ID können nicht storniert werden.");
                            Boolean bRet = false;
                            String strErrorMessage = "";
                            switch (iPlattformAPI) {
                                case AI_VersandParam.PlattformAPI.SchuheDe:
                                    throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDe");

                                case AI_VersandParam.PlattformAPI.SchuheDeQB2:
                                    throw new NotImplementedException("Plattform_meldeStornierungen: case AI_VersandParam.PlattformAPI.SchuheDeQB2");

                                case AI_VersandParam.PlattformAPI.garreRel:
                                    bRet = garreRelAPI_cancelLineId(nISHOPNR, Convert.ToInt32(iLineId), strCancellationReason, out strErrorMessage);
                                    break;

                                default:
                                    throw new NotImplementedException("Plattform_meldeStornierungen: default");
                            }
                            // A failed cancellation throws with the message from the API call,
                            // ending the loop.
                            if (!bRet) throw new ApplicationException(strErrorMessage);
                            if (fileAMAZON.HISLock()) {
                                // 0 marks the row as cancelled so later shipping reports treat it
                                // as already handled.
                                fileAMAZON.Put("SHIPPINGID", 0);    //damit nach der Storno in QB noch für den ersten PUll dieses Shippingorder als gemeldet erkannt wird
                                String strTime = String.Format("{0:HH}{0:mm}{0:ss}", DateTime.Now);
                                fileAMAZON.PutDatum("STATBSTDAT", DateTime.Now);
                                fileAMAZON.Put("STATBSTTME", strTime);
                                fileAMAZON.unlock();
                            }
                            // Set only after a successful cancel call, whether or not the row
                            // could be locked and updated.
                            bretval = true;
                        }
                    }
                    fileAMAZON.HISSkip();
                }
                #endregion
                return bretval;

            }
            finally {
                if (fileAMAZON != null) {
                    if (fileAMAZON.isValid()) fileAMAZON.close();
                    fileAMAZON.Dispose();
                }
                if (fileKopf != null) {
                    if (fileKopf.isValid()) fileKopf.close();
                    fileKopf.Dispose();
                }
            }
        }
        #endregion

        #region PDF-Papiere(Label und Lieferschein) holen
        /// <summary>
        /// Gets the delivery note and label PDF for one order position. Other positions of the same
        /// store in an open or shipped state are added so the list-based overload can fetch them
        /// together, and only the first file of each list is returned.
        /// </summary>
        public static Boolean Plattform_holeVSPapiere(AI_VersandParam.PlattformAPI iPlattformAPI, String strBestNr, String strPos, String strDir, out String strLieferscheinPDF, out String strLabelPDF, Boolean bShowWaiter, Form frmParentForm) {
            List<String> listLieferscheinPDF = new List<String>();
            List<String> listLabelPDF = new List<String>();
            List<String> listBestPos = new List<string>();
            listBestPos.Add(strPos);

            #region ShippingOrderID ermitteln, wenn vorhanden mehrere Positionen holen
            using (TaldeVik.DBDatei filePOS = new TaldeVik.DBDatei("VSP_BEST")) {
                filePOS.select("VSP_BNP");
                String strFiliale = String.Empty;
                // The VSP_BNP index is sought with order number plus position to find the given
                // position; order number alone then gives the first position of the order.
                if (filePOS.HISSeek(strBestNr + strPos) == DBCode.__r4success) {
                    strFiliale = filePOS.GetTrim("FILIALE");
                    // With no store on the given position, only that position is passed on.
                    if (strFiliale != String.Empty) {
                        if (filePOS.HISSeek(strBestNr) == DBCode.__r4success) {
                            while (!filePOS.eof() && filePOS.GetStr("BESTNR") == strBestNr) {
                                // Both sides are trimmed here, so padding in POS or FILIALE does
                                // not stop a match.
                                if (filePOS.GetTrim("POS") != strPos.Trim() && filePOS.GetTrim("FILIALE") == strFiliale.Trim()) {
                                    Int32 nStatus = filePOS.GetInt("STATUS");
                                    if (nStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET || nStatus == STATUS_BESTPOS_INBERABEITUNG || nStatus == STATUS_BESTPOS_LIEFERBAR || nStatus == STATUS_BESTPOS_VERSANDT) {
                                        listBestPos.Add(filePOS.GetStr("POS"));
                                    }
                                }
                                filePOS.HISSkip();
                            }
                        }
                    }
                }
            }
            #endregion

            // The list-based overload is called without an invoice number and fills both PDF
            // lists.
            if (Plattform_holeVSPapiere(iPlattformAPI, strBestNr, null, strDir, out listLieferscheinPDF, out listLabelPDF, listBestPos, bShowWaiter, frmParentForm)) {
                // Success needs at least one delivery note and at least one label; otherwise both
                // outputs are set to empty strings and false is returned.
                if (listLieferscheinPDF != null && listLieferscheinPDF.Count > 0 && listLabelPDF != null && listLabelPDF.Count > 0) {
                    strLieferscheinPDF = listLieferscheinPDF[0];
                    strLabelPDF = listLabelPDF[0];
                    return true;
                }
            }
            strLieferscheinPDF = String.Empty;
            strLabelPDF = String.Empty;
            return false;
        }
        /// <summary>
        /// Collects the positions that share the given position's store and passes them, with the
        /// order or invoice number, to the list-based Plattform_holeVSPapiere overload, which fills
        /// both output lists.
        /// </summary>
        public static Boolean Plattform_holeVSPapiere4EMail(AI_VersandParam.PlattformAPI iPlattformAPI, String strBestNr, String strRechNr, String strDir, out List<String> listLieferscheine, out List<String> listLabel, String strPos, Boolean bShowWaiter, Form frmParentForm) {
            List<String> listBestPos = null;

            #region restliche Positionen der gleichen Filiale ermitteln (strPos darf nicht null oder leer sein)
            // With no position given, listBestPos stays null and everything is left to the
            // overload, with the numbers as passed in.
            if (strPos != null && strPos != string.Empty) {
                // The out lists are set before the early returns below, since an out parameter
                // must be assigned on every path.
                listLieferscheine = new List<String>();
                listLabel = new List<String>();

                if (strBestNr == null && strRechNr == null) return false;
                TaldeVik.DBDatei filePOS = null;
                TaldeVik.DBDatei fileRPOS = null;
                TaldeVik.DBDatei fileRKopf = null;
                try {
                    listBestPos = new List<String>();

                    // Only an invoice number was passed, so the order number is taken from the
                    // invoice header; an unknown invoice returns false.
                    if (strBestNr == null) {    //Rechnungnummer wurde übergeben (bei Mail-Versand bzw. manueller VS-ERstellung aus Rechnung)
                        if (fileRKopf == null) fileRKopf = new TaldeVik.DBDatei("VSK_RECH");

                        fileRKopf.select("VSK_RN");
                        if (fileRKopf.HISSeek(strRechNr) != DBCode.__r4success) return false;    //Abbruch wenn Rechnung nicht gefunden
                        strBestNr = fileRKopf.GetStr("BESTNR");
                    }

                    String strFiliale = "";
                    if (filePOS == null) filePOS = new TaldeVik.DBDatei("VSP_BEST");

                    filePOS.select("VSP_BEST");
                    // Order number plus position locates the given position and its FILIALE; an
                    // unknown position returns false.
                    if (filePOS.HISSeek(strBestNr + strPos) != DBCode.__r4success) return false;   //Position nicht gefunden  
                    strFiliale = filePOS.GetStr("FILIALE");

                    if (strRechNr != null) {    //Rechnungsnummer wurde übergeben (bei Mail-Versand bzw. manueller VS-ERstellung aus Rechnung)
                        if (fileRPOS == null) fileRPOS = new TaldeVik.DBDatei("VSP_RECH");

                        fileRPOS.select("VSP_RNP");
                        if (fileRPOS.HISSeek(strRechNr) == DBCode.__r4success) {
                            while (!fileRPOS.eof() && fileRPOS.GetStr("RECHNR") == strRechNr) {
                                // For each deliverable invoice position, filePOS is moved onto the
                                // matching order position to compare its untrimmed FILIALE; the
                                // invoice loop moves fileRPOS only, so these seeks do not disturb
                                // it.
                                if (fileRPOS.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR && filePOS.HISSeek(strBestNr + fileRPOS.GetStr("POS")) == DBCode.__r4success && filePOS.GetStr("FILIALE") == strFiliale) {
                                    listBestPos.Add(fileRPOS.GetStr("POS"));
                                }
                                fileRPOS.HISSkip();
                            }
                        }
                    }
                    else if (strBestNr != null) {   //Bestellnummer wurde übergeben 
                        // filePOS is already open at this point; only the index is switched to
                        // VSP_BNP so the order number alone finds the first position.
                        if (filePOS == null) filePOS = new TaldeVik.DBDatei("VSP_BEST");
                        filePOS.select("VSP_BNP");
                        if (filePOS.HISSeek(strBestNr) == DBCode.__r4success) {
                            while (!filePOS.eof() && filePOS.GetStr("BESTNR") == strBestNr) {
                                if (filePOS.GetStr("FILIALE") == strFiliale) {
                                    Int32 nStatus = filePOS.GetInt("STATUS");
                                    if (nStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET || nStatus == STATUS_BESTPOS_INBERABEITUNG || nStatus == STATUS_BESTPOS_LIEFERBAR || nStatus == STATUS_BESTPOS_VERSANDT) {
                                        // A position of this store with a quantity above 1 aborts
                                        // with an exception.
                                        if (filePOS.GetInt("BEST_MENGE") > 1) throw new ApplicationException("Die Bestellung kann nicht bearbeitet werden.");
                                        listBestPos.Add(filePOS.GetStr("POS"));
                                    }
                                }
                                filePOS.HISSkip();
                            }
                        }
                    }
                }
                finally {
                    // Handles are closed and disposed here before the overload is called.
                    if (filePOS != null) {
                        if (filePOS.isValid()) filePOS.close();
                        filePOS.Dispose();
                    }
                    if (fileRPOS != null) {
                        if (fileRPOS.isValid()) fileRPOS.close();
                        fileRPOS.Dispose();
                    }
                    if (fileRKopf != null) {
                        if (fileRKopf.isValid()) fileRKopf.close();
                        fileRKopf.Dispose();
                    }
                }
            }
            #endregion

            // Runs for both paths; when a position was given, listBestPos holds the same-store
            // positions and strBestNr may have been filled from the invoice.
            return Plattform_holeVSPapiere(iPlattformAPI, strBestNr, strRechNr, strDir, out listLieferscheine, out listLabel, listBestPos, bShowWaiter, frmParentForm);
        }
        #endregion
    }
}
