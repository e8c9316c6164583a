/*
 * Fetches shipping PDFs for a sales platform's orders and prints them, reports returned positions
 * and uploads invoice PDFs to that platform, and exports orders for an external ERP system.
 * Plattform_druckeVSPapiere calls Plattform_holeVSPapiere, which picks positions from the invoice
 * or order position tables, marks them deliverable on the platform, gathers shipping IDs from
 * VSAMAZON and downloads one invoice/label pair per ID, retrying failed downloads. The printer
 * then pairs the two returned lists by index. Every platform method opens its own DBDatei tables
 * on demand and closes them in a finally block; in each switch, only the garreRel case does work
 * and the other cases throw NotImplementedException. MELDEZAExportXMLBestellung reads its settings
 * from the ini file, walks VSK_BEST by date, and hands each qualifying order to an overload that
 * takes the order number.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.IO;

using TaldeVik;
using HisUsr;
using MiroRo.Drucken;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellungCS: MiroRo.DrareFen.AI_VersandBestellung
    {

        #region Bearbeiten Plattform

        /// <summary>
        /// Returns true only when at least one position was selected, the platform accepted them as
        /// deliverable, at least one shipping ID was found and every ID's documents were
        /// downloaded. It returns false if both numbers are null, the invoice header is missing, no
        /// positions qualify, the platform call fails or no shipping ID exists. It throws if a
        /// position's quantity exceeds 1, if a shipping ID is not numeric or if an ID's download
        /// still fails after its retries.
        /// </summary>
        public static bool Plattform_holeVSPapiere(AI_VersandParam.PlattformAPI iPlattformAPI, string strBestNr, string strRechNr, string strDir,
                                                    out List<string> listLieferscheine,
                                                    out List<string> listLabel,
                                                    List<string> listPos,
                                                    bool bShowWaiter, System.Windows.Forms.Form frmParentForm)
        {
            // Alle Pdf der Webservice-Auftraege fuer die Bestellung oder Rechnung abholen
            // saveDir = Verzeichnis in welches die PDF-Dateien kommen
            // listLieferscheine = Liste der erzeugten Lieferschein-PDFs
            // listLabel = Liste der erzeugten Label-PDFs
            // listPos = Liste der einzelnen Positionen (wenn != null ist nur diese(n) Position(en) zu verarbeiten). Status= Geliefert
            bool brtn = false;
            // The out lists are created before the first return, so callers always get non-null
            // lists, which stay empty on every false result.
            listLieferscheine = new List<string>();
            listLabel = new List<string>();
            // At least one of the two numbers is needed: the order number can be derived from the
            // invoice, but not the reverse.
            if (strBestNr == null && strRechNr == null)
            {
                return false;
            }
            // Each table handle starts as null, is opened only where it is needed, and is closed
            // in the finally block whether the method returns, fails or throws.
            DBDatei dbpos_best = null;
            DBDatei dbpos_rech = null;
            DBDatei dbkopf_best = null;
            DBDatei dbkopf_rech = null;
            DBDatei dbvsamazon = null;
            HISForm.Tools.AI_Waiter aiWtr = null;
            try
            {
                // A null position list becomes an empty one, which the steps below then fill. A
                // non-empty list from the caller is used as given, and an empty list passed by the
                // caller is filled in place.
                if (listPos == null) { listPos = new List<string>(); }
                // The order number is read from the invoice header (VSK_RECH, index VSK_RN); a
                // missing header ends the method with false.
                if (strBestNr == null)
                {
                    // Dann aus der Rechnung ermitteln
                    if (dbkopf_rech == null) { dbkopf_rech = new DBDatei("VSK_RECH"); }
                    dbkopf_rech.select("VSK_RN");
                    if (dbkopf_rech.HISSeek(strRechNr) != DBCode.__r4success)
                    {
                        return false;
                    }
                    strBestNr = dbkopf_rech.GetStr("BESTNR");
                }
                // When both numbers are given, the positions come from the invoice and the order
                // table is not read.
                if (listPos.Count == 0)
                {
                    if (strRechNr != null)
                    {
                        // Dann die zu Bearbeiten Positionen aus der Rechnung
                        if (dbpos_rech == null) { dbpos_rech = new DBDatei("VSP_RECH"); }
                        dbpos_rech.select("VSP_RNP");
                        // The seek lands on the first position row of the invoice; the loop then
                        // walks rows while RECHNR still matches.
                        if (dbpos_rech.HISSeek(strRechNr) == DBCode.__r4success)
                        {
                            while (!dbpos_rech.eof() && dbpos_rech.GetStr("RECHNR") == strRechNr)
                            {
                                // Only invoice positions in the deliverable status are taken;
                                // positions in other statuses are skipped.
                                if (dbpos_rech.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR)
                                {
                                    // A quantity of 2 or more throws before any platform call, so
                                    // nothing is marked or downloaded for that invoice.
                                    if (dbpos_rech.GetInt("RECH_MENGE") > 1) { throw new ApplicationException("Die Bestellung kann nicht bearbeitet werden."); }
                                    listPos.Add(dbpos_rech.GetStr("POS"));
                                }
                                dbpos_rech.HISSkip();
                            }
                        }
                    }
                    else if(strBestNr != null)
                    {
                        // Dann die zu Bearbeiten Positionen aus der Bestellung
                        if (dbpos_best == null) { dbpos_best = new DBDatei("VSP_BEST"); }
                        dbpos_best.select("VSP_BNP");
                        if (dbpos_best.HISSeek(strBestNr) == DBCode.__r4success)
                        {
                            while (!dbpos_best.eof() && dbpos_best.GetStr("BESTNR") == strBestNr)
                            {
                                int iStatus = dbpos_best.GetInt("STATUS");
                                // From the order, positions in any of these four statuses are
                                // taken, including ones already marked shipped, which lets their
                                // documents be fetched again.
                                if (iStatus == STATUS_BESTPOS_FILIALANFORDERUNG_ERWARTET ||
                                    iStatus == STATUS_BESTPOS_INBERABEITUNG ||
                                    iStatus == STATUS_BESTPOS_LIEFERBAR ||
                                    iStatus == STATUS_BESTPOS_VERSANDT)
                                {
                                    // As for invoices, a position quantity above 1 aborts the
                                    // whole order with an exception.
                                    if (dbpos_best.GetInt("BEST_MENGE") > 1) { throw new ApplicationException("Die Bestellung kann nicht bearbeitet werden."); }
                                    listPos.Add(dbpos_best.GetStr("POS"));
                                }
                                dbpos_best.HISSkip();
                            }
                        }
                    }
                }
                // With no qualifying positions, brtn stays false and the method returns false
                // without calling the platform.
                if (listPos.Count > 0)
                {
                    // Bestellung als "Lieferbar" kennzeichen
                    switch (iPlattformAPI)
                    {
                        case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDe");
                        case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                        case AI_VersandParam.PlattformAPI.garreRel: 
                            // The platform must accept the positions as deliverable before their
                            // documents are requested; a refusal returns false and no files are
                            // written.
                            if (!Plattform_setBestellungLieferbar(iPlattformAPI, strBestNr, strRechNr, listPos, true))
                            {
                                return false;
                            }
                            break;
                        default: throw new NotImplementedException("Plattform_holeVSPapiere: default");
                    }
                    // Shipping IDs are collected from VSAMAZON for the selected positions only,
                    // without duplicates or empty values. For example, positions 1 and 2 that
                    // share one ID yield a single entry and therefore one pair of PDFs.
                    List<string> listShippingID = new List<string>();
                    if (dbvsamazon == null) { dbvsamazon = new DBDatei("VSAMAZON"); }
                    dbvsamazon.select("VSAMAZON");   // INDEX BESTNR
                    if (dbvsamazon.HISSeek(strBestNr) == DBCode.__r4success)
                    {
                        while (!dbvsamazon.eof() && dbvsamazon.GetStr("BESTNR") == strBestNr)
                        {
                            string strBestPos = dbvsamazon.GetStr("BESTPOS");
                            if (listPos.Contains(strBestPos))
                            {
                                string strShippingID = dbvsamazon.GetTrim("SHIPPINGID");
                                if (strShippingID != string.Empty && !listShippingID.Contains(strShippingID))
                                {
                                    listShippingID.Add(strShippingID);
                                }
                            }
                            dbvsamazon.HISSkip();
                        }
                    }
                    // If none of the selected positions has a shipping ID, the method returns
                    // false even though the positions were already marked deliverable.
                    if (listShippingID.Count > 0)
                    {
                        // The shop number stays 0 unless the platform uses an API key per company,
                        // in which case it is read from the order header.
                        int iShopNr = 0;
                        int i = 0;
                        string strFilePdf_Invoice;
                        string strFilePdf_Label;
                        int iWaitMilliSec;
                        string strMeldExt = "";
                        switch (iPlattformAPI)
                        {
                            case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDe");
                            case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                            case AI_VersandParam.PlattformAPI.garreRel:
                                // The {0} placeholder is filled in later with the running number
                                // of each shipping ID.
                                strFilePdf_Invoice = System.IO.Path.Combine(strDir, "garreRelDocuments{0}.pdf");
                                strFilePdf_Label = System.IO.Path.Combine(strDir, "garreRelLabel{0}.pdf");
                                // The wait time between download attempts comes from the platform
                                // settings.
                                iWaitMilliSec = AI_VersandParam.garreRelAPIPlattform.WaitMilliSec;
                                strMeldExt = "garreRel (API)";
                                if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)
                                {
                                    if (dbkopf_best == null) { dbkopf_best = new DBDatei("VSK_BEST"); }
                                    dbkopf_best.select("VSK_BEST");   // Index VSK_BEST
                                    if (dbkopf_best.HISSeek(strBestNr) == DBCode.__r4success)
                                    {
                                        iShopNr = dbkopf_best.GetInt("ISHOPNR");
                                    }
                                }
                                break;
                            default: throw new NotImplementedException("Plattform_holeVSPapiere: default");
                        }
                        // The waiter shows, for example, "BestellNr A / RechNr B" when both
                        // numbers are known; it is closed again in the finally block.
                        if (bShowWaiter)
                        {
                            aiWtr = new HISForm.Tools.AI_Waiter(true, false, false, frmParentForm, true, false);
                            aiWtr.TitelText = strMeldExt;
                            aiWtr.MeldText = "Abruf Versandpapiere/-labels";
                            string strInfo = "";
                            if (strBestNr != null)
                            {
                                strInfo = "BestellNr " + strBestNr;
                            }
                            if (strRechNr != null)
                            {
                                if (strInfo != string.Empty)
                                {
                                    strInfo += " / ";
                                }
                                strInfo = strInfo + "RechNr " + strRechNr;
                            }
                            aiWtr.InfoText = strInfo;
                            aiWtr.BeginWait();
                        }
                        foreach (string strShippingID in listShippingID)
                        {
                            i++;
                            // Convert.ToInt64 throws for a non-numeric shipping ID, which aborts
                            // the remaining IDs.
                            long iShippingID = Convert.ToInt64(strShippingID);
                            string strHinweis;
                            // The running number i keeps each shipping ID's files apart. For
                            // example, the second ID writes garreRelDocuments2.pdf and
                            // garreRelLabel2.pdf into strDir.
                            string strOutFilePdf_Invoice = string.Format(strFilePdf_Invoice, i);
                            string strOutFilePdf_Label = string.Format(strFilePdf_Label, i);
                            string strWebserviceTxt = null;
                            int iMaxWebserviceTry = 5;
                            int iWebserviceTry = 0;
                            bool bWebserviceOK = false;
                            bool? tryRechnungAgain = null;
                            bool? tryLabelAgain = null;
                            // The loop stops after five failed attempts. A failure reported as
                            // INVOICE_UNAVAILABLE is retried within that limit. A failure reported as LABEL_UNAVAILABLE
                            // ends the loop at once, without any wait.
                            while (iWebserviceTry < iMaxWebserviceTry)
                            {
                                // The error text is reset on each attempt, so the logged message
                                // always comes from the latest failure.
                                strHinweis = string.Empty;

                                // Alle Versanddokumente (Lieferschein, Label)
                                switch (iPlattformAPI)
                                {
                                    case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDe");
                                    case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_holeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                                    case AI_VersandParam.PlattformAPI.garreRel:
                                        // The retry flags are reset on each attempt so that a
                                        // status from an earlier failure cannot decide the current
                                        // one.
                                        tryRechnungAgain = null;
                                        tryLabelAgain = null;
                                        PelbeZo.Model.DocumentsResultData.StatusEnum? enumStatus = null;
                                        // The two paths are passed by ref, so the list entries
                                        // added below hold whatever values the call leaves in
                                        // them.
                                        bWebserviceOK = garreRelAPI_getShippingIdDocuments(iShopNr, (int)iShippingID, ref strOutFilePdf_Invoice, ref strOutFilePdf_Label,
                                                                                            out enumStatus, out strHinweis);
                                        // The status is used only when the download failed and the
                                        // service actually returned one; otherwise both flags stay
                                        // null and the normal retry applies.
                                        if (!bWebserviceOK && enumStatus != null) {
                                            tryRechnungAgain = (enumStatus == PelbeZo.Model.DocumentsResultData.StatusEnum.INVOICE_UNAVAILABLE);
                                            tryLabelAgain = (enumStatus == PelbeZo.Model.DocumentsResultData.StatusEnum.LABEL_UNAVAILABLE);
                                        }
                                        break;
                                    default: throw new NotImplementedException("Plattform_holeVSPapiere: default");
                                }
                                if (bWebserviceOK)
                                {
                                    break;
                                }
                                // Each failed attempt writes two log lines: the error text with
                                // the order number, then the attempt number.
                                strWebserviceTxt = string.Format("Fehler Webservice. BestNr.{0}\nFehlertext: ", strBestNr) + strHinweis;
                                DBCode.Write_Prot(strWebserviceTxt);
                                DBCode.Write_Prot(string.Format("Erneuter Versuch Nr. {0}.", (iWebserviceTry + 1).ToString()));
                                if (tryLabelAgain != null && (bool)tryLabelAgain) { break; }
                                iWebserviceTry++;
                                // The calling thread sleeps for the configured time before the
                                // next attempt; after the fifth failure the loop ends.
                                System.Threading.Thread.Sleep(iWaitMilliSec);
                            }

                            // A download that still fails ends the whole method with an exception,
                            // so IDs after it are not processed.
                            if (!bWebserviceOK)
                            {
                                // The "busy" text is used only when no failure message was
                                // recorded.
                                if (strWebserviceTxt != null && strWebserviceTxt.Length > 0)
                                {
                                    throw new System.ApplicationException(strWebserviceTxt);
                                }
                                else
                                {
                                    throw new System.ApplicationException("Webservice is busy.");
                                }
                            }
                            // The label and invoice of one shipping ID are added together, so both
                            // lists always keep the same index for the same ID, and the printing
                            // method relies on this.
                            listLabel.Add(strOutFilePdf_Label);
                            listLieferscheine.Add(strOutFilePdf_Invoice);
                        }
                        // True is set only after every shipping ID has its documents.
                        brtn = true;
                    }
                }
                return brtn;
            }
            finally
            {
                // The wait display ends first, then every table that was opened is closed and
                // disposed.
                if (aiWtr != null) { aiWtr.EndWait(); }
                if (dbpos_best != null) { if (dbpos_best.isValid()) { dbpos_best.close(); } dbpos_best.Dispose(); }
                if (dbkopf_best != null) { if (dbkopf_best.isValid()) { dbkopf_best.close(); } dbkopf_best.Dispose(); }
                if (dbpos_rech != null) { if (dbpos_rech.isValid()) { dbpos_rech.close(); } dbpos_rech.Dispose(); }
                if (dbkopf_rech != null) { if (dbkopf_rech.isValid()) { dbkopf_rech.close(); } dbkopf_rech.Dispose(); }
                if (dbvsamazon != null) { if (dbvsamazon.isValid()) { dbvsamazon.close(); } dbvsamazon.Dispose(); }
            }
        }

        /// <summary>
        /// The order number is passed as null, so Plattform_holeVSPapiere derives it from the
        /// invoice header.
        /// </summary>
        public static bool Plattform_druckeVSPapiere(AI_VersandParam.PlattformAPI iPlattformAPI, string strRechNr, bool bSofortDruck, bool bShowWaiter, System.Windows.Forms.Form frmParentForm)
        {
            return Plattform_druckeVSPapiere(iPlattformAPI, null, strRechNr, bSofortDruck, bShowWaiter, frmParentForm);
        }

        /// <summary>
        /// Downloads the shipping documents into the temporary print folder and prints each
        /// delivery note and its label on the printers configured for the platform. Returns false
        /// if the download returns false or if any print fails.
        /// </summary>
        public static bool Plattform_druckeVSPapiere(AI_VersandParam.PlattformAPI iPlattformAPI, string strBestNr, string strRechNr, bool bSofortDruck, bool bShowWaiter, System.Windows.Forms.Form frmParentForm)
        {
            List<string> listLieferscheine = null;
            List<string> listLabel = null;
            string strDir = AI_DruckBasis.getTmpDir();
            bool brtn = false;
            string strDrucker4LS = "";
            string strDrucker4Label = "";
            switch (iPlattformAPI)
            {
                case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_druckeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDe");
                case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_druckeVSPapiere: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                case AI_VersandParam.PlattformAPI.garreRel:
                    // Delivery notes and labels go to two separate configured printers.
                    strDrucker4LS = Printer4LiefGarreRel;
                    strDrucker4Label = Printer4LabelGarreRel;
                    // A null position list lets the download select the positions itself from the
                    // invoice or the order.
                    brtn = Plattform_holeVSPapiere(iPlattformAPI, strBestNr, strRechNr, strDir,
                                                  out listLieferscheine, out listLabel, null, bShowWaiter, frmParentForm);
                    break;
                default: throw new NotImplementedException("Plattform_druckeVSPapiere: default");
            }
            // Both lists are checked as well, so printing starts only when the download succeeded.
            brtn = brtn && listLieferscheine != null && listLabel != null;
            if (brtn)
            {
                // Delivery note i and label i belong to the same shipping ID. An empty label path
                // is skipped, and the third argument passed to druckePDF is the negation of
                // bSofortDruck.
                for (int i = 0; i < listLieferscheine.Count; i++)
                {
                    // If a delivery note fails to print, the short-circuit skips its label. The
                    // loop still goes on with the next pair, and the result becomes false.
                    if (!AI_DruckBasis.druckePDF(listLieferscheine[i], strDrucker4LS, !bSofortDruck) ||
                        (listLabel[i] != string.Empty && !AI_DruckBasis.druckePDF(listLabel[i], strDrucker4Label, !bSofortDruck)))
                    {
                        brtn = false;
                    }
                }
            }
            return brtn;
        }

        /// <summary>
        /// For each given position, finds its VSAMAZON row and, if the shipping and order IDs and
        /// the line ID are valid positive numbers, reports that line as returned with the given
        /// reason, then stamps the row with the return date and time. Positions with no row or with
        /// invalid IDs are skipped without error. A failed report throws, and on normal completion
        /// the method returns true.
        /// </summary>
        public static bool Plattform_meldeRetouren(AI_VersandParam.PlattformAPI iPlattformAPI, string strBestNr, List<string> listPos, int iMenge, string strReason)
        {
            bool bRtn = true;
            DBDatei devsamazon = null;
            DBDatei dekopfbest = null;
            try
            {
                if (devsamazon == null) { devsamazon = new DBDatei("VSAMAZON"); }
                devsamazon.select("VSAMAZON");   // INDEX BESTNR
                foreach (string strBestPos in listPos)
                {
                    bool bFound = false;
                    // The seek is repeated for each position because the previous scan moved the
                    // cursor past the rows of the order.
                    if (devsamazon.HISSeek(strBestNr) == DBCode.__r4success)
                    {
                        while (!devsamazon.eof() && devsamazon.GetStr("BESTNR") == strBestNr)
                        {
                            if (devsamazon.GetStr("BESTPOS") == strBestPos)
                            {
                                // The break leaves the cursor on the matching row, which the
                                // reads, the lock and the writes below use.
                                bFound = true; break;
                            }
                            devsamazon.HISSkip();
                        }
                    }
                    if (bFound)
                    {
                        string strShippingId = devsamazon.GetTrim("FREMDID");
                        string strOrderId = devsamazon.GetTrim("FREMDIDPOS");
                        switch (iPlattformAPI)
                        {
                            case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_meldeRetoure: case AI_VersandParam.PlattformAPI.SchuheDe");
                            case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_meldeRetoure: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                            case AI_VersandParam.PlattformAPI.garreRel:
                                long iShippingId = 0;
                                long iOrderId = 0;
                                // Both IDs must parse as positive numbers. Here they act only as a
                                // gate, because the platform call below uses the line ID.
                                if (long.TryParse(strShippingId, out iShippingId) && long.TryParse(strOrderId, out iOrderId) && 
                                    iShippingId > 0 && iOrderId > 0)
                                {
                                    switch (iPlattformAPI)
                                    {
                                        case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_meldeRetoure: case AI_VersandParam.PlattformAPI.SchuheDe");
                                        case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_meldeRetoure: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                                        case AI_VersandParam.PlattformAPI.garreRel:
                                            long lLineId = 0;
                                            // A missing, non-numeric or zero line ID skips the
                                            // position silently.
                                            if (long.TryParse(devsamazon.GetTrim("QB_LINEID"), out lLineId) && lLineId > 0)
                                            {
                                                int iShopNr = 0;
                                                // As in the download, the shop number is read from
                                                // the order header only when the platform uses an
                                                // API key per company.
                                                if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)
                                                {
                                                    if (dekopfbest == null) { dekopfbest = new DBDatei("VSK_BEST"); }
                                                    dekopfbest.select("VSK_BEST");   // Index VSK_BEST
                                                    if (dekopfbest.HISSeek(strBestNr) == DBCode.__r4success)
                                                    {
                                                        iShopNr = dekopfbest.GetInt("ISHOPNR");
                                                    }
                                                }
                                                string strFehler;
                                                // A failed report stops the loop at this position,
                                                // so positions earlier in the list stay reported and
                                                // stamped, and later ones are not sent.
                                                if (!garreRelAPI_returnLineId(iShopNr, (int)lLineId, strReason, out strFehler))
                                                {
                                                    bRtn = false;
                                                    throw new ApplicationException(strFehler);
                                                }
                                                else
                                                {
                                                    // RetDate, RetTime
                                                    if (devsamazon.HISLock())
                                                    {
                                                        devsamazon.PutDatum("STATRETDAT", DateTime.Now);
                                                        // The time is stored as six digits HHmmss; for
                                                        // example, 14:05:09 becomes "140509".
                                                        devsamazon.Put("STATRETTME", string.Format("{0:HH}{0:mm}{0:ss}", DateTime.Now));
                                                        devsamazon.unlock();
                                                    }
                                                }
                                            }
                                            break;
                                        default: throw new NotImplementedException("Plattform_meldeRetoure: default");
                                    }
                                }
                                break;
                            default: throw new NotImplementedException("Plattform_meldeRetoure: default");
                        }
                    }
                }
                return bRtn;
            }
            finally
            {
                // Both tables are closed and disposed even when a report throws.
                if (devsamazon != null) { if (devsamazon.isValid()) { devsamazon.close(); } devsamazon.Dispose(); }
                if (dekopfbest != null) { if (dekopfbest.isValid()) { dekopfbest.close(); } dekopfbest.Dispose(); }
            }
        }

        /// <summary>
        /// Uploads the invoice PDF for the lines of an invoice. It returns false if the invoice,
        /// its positions, the order's shipping row, the line IDs or the PDF are missing, and
        /// throws with the platform's error text if the upload fails.
        /// </summary>
        public static bool Plattform_sendeRechnung(AI_VersandParam.PlattformAPI iPlattformAPI, string strRechNr)
        {
            // A null or empty invoice number returns false before any table is opened.
            if (strRechNr == null || strRechNr == string.Empty)
            {
                return false;
            }
            // listLineID collects the invoice's position numbers, and listShippingID collects the
            // distinct QB_LINEID values of those positions.
            List<string> listLineID = new List<string>();
            List<long> listShippingID = new List<long>();
            DBDatei dekopfbest = null;
            DBDatei devsp = null;
            DBDatei dekopfrech = null;
            DBDatei devsamazon = null;

            try
            {
                if (dekopfrech == null) { dekopfrech = new DBDatei("VSK_RECH"); }
                dekopfrech.select("VSK_RN");
                // The order number comes from the invoice header; a missing header returns false.
                if (dekopfrech.HISSeek(strRechNr) != DBCode.__r4success)
                {
                    return false;
                }
                string strBestellNr = dekopfrech.GetStr("BESTNR");
                if (devsp == null) { devsp = new DBDatei("VSP_RECH"); }
                devsp.select("VSP_RNP");
                if (devsp.HISSeek(strRechNr) != DBCode.__r4success)
                {
                    return false;
                }
                // Every position of the invoice is taken, whatever its status.
                while (!devsp.eof() && devsp.GetStr("RECHNR") == strRechNr)
                {
                    listLineID.Add(devsp.GetStr("POS"));
                    devsp.HISSkip();
                }

                if (devsamazon == null) { devsamazon = new DBDatei("VSAMAZON"); }
                devsamazon.select("VSAMAZON");   // INDEX BESTNR
                // The seek lands on the first VSAMAZON row of the order; if the order has no row,
                // the method returns false.
                if (devsamazon.HISSeek(strBestellNr) != DBCode.__r4success)
                {
                    return false;
                }
                // FREMDID is read from that first row only and serves as the shipping ID for the
                // whole upload; zero returns false.
                long lShippingId = devsamazon.GetInt64("FREMDID");
                if (lShippingId == 0)
                {
                    return false;
                }
                // The walk continues from that same first row, so it also gets checked for a
                // matching position.
                while (!devsamazon.eof() && devsamazon.GetStr("BESTNR") == strBestellNr)
                {
                    if (listLineID.Contains(devsamazon.GetStr("BESTPOS")))
                    {
                        long lLineId = devsamazon.GetInt64("QB_LINEID");
                        // Only positive line IDs are kept, each once. If none of the invoice's
                        // positions has one, the method returns false.
                        if (lLineId > 0 && !listShippingID.Contains(lLineId))
                        {
                            listShippingID.Add(lLineId);
                        }
                    }
                    devsamazon.HISSkip();
                }
                if (listShippingID.Count == 0)
                {
                    return false;
                }
                // Without an invoice PDF path the upload is not attempted and the method returns
                // false.
                string strDoku = AI_VersandBestellung.getPDFFilePathRech(strRechNr, true);
                if (strDoku == null || strDoku.Length == 0)
                {
                    return false;
                }
                switch (iPlattformAPI)
                {
                    case AI_VersandParam.PlattformAPI.SchuheDe: throw new NotImplementedException("Plattform_sendeRechnung: case AI_VersandParam.PlattformAPI.SchuheDe");
                    case AI_VersandParam.PlattformAPI.SchuheDeQB2: throw new NotImplementedException("Plattform_sendeRechnung: case AI_VersandParam.PlattformAPI.SchuheDeQB2");
                    case AI_VersandParam.PlattformAPI.garreRel:
                        int iShopNr = 0;
                        // The shop number follows the same rule as in the other platform calls: it
                        // stays 0 unless keys are kept per company.
                        if (AI_VersandParam.garreRelAPIPlattform.hatAPIKeyProFirma)
                        {
                            if (dekopfbest == null) { dekopfbest = new DBDatei("VSK_BEST"); }
                            dekopfbest.select("VSK_BEST");   // Index VSK_BEST
                            if (dekopfbest.HISSeek(strBestellNr) == DBCode.__r4success)
                            {
                                iShopNr = dekopfbest.GetInt("ISHOPNR");
                            }
                        }
                        string strFehler = "";
                        // A failed upload throws with the platform's error text, as a failed
                        // return report does.
                        if (!garreRelAPI_uploadInvoiceOrderId(iShopNr, lShippingId, listShippingID, strRechNr, strDoku, out strFehler))
                        {
                            throw new ApplicationException(strFehler);
                        }
                        break;
                    default: throw new NotImplementedException("Plattform_sendeRechnung: default");
                }
                // True means the upload call reported success.
                return true;
            }
            finally
            {
                // All four tables are closed in the finally block, including on the early false
                // returns.
                if (dekopfbest != null) { if (dekopfbest.isValid()) { dekopfbest.close(); } dekopfbest.Dispose(); }
                if (devsp != null) { if (devsp.isValid()) { devsp.close(); } devsp.Dispose(); }
                if (dekopfrech != null) { if (dekopfrech.isValid()) { dekopfrech.close(); } dekopfrech.Dispose(); }
                if (devsamazon != null) { if (devsamazon.isValid()) { devsamazon.close(); } devsamazon.Dispose(); }
            }
        }

        #endregion Bearbeiten Plattform

        #region HIS-ERP Export XML

        /// <summary>
        /// Walks the order headers from an optional start date and exports each order that passes
        /// the status and BESTRESR filters, through the overload that takes the order number.
        /// iAnzahlBest counts orders for which that overload reports more than zero positions, and
        /// iAnzahlPos adds up those position counts.
        /// </summary>
        public static void MELDEZAExportXMLBestellung(string strDebugLog, ref int iAnzahlBest, ref int iAnzahlPos)
        {
            // Debug logging is on only when a file name is given whose folder exists; a bare name
            // such as "export.log" has an empty folder part and is accepted.
            bool bDebugLog = ((strDebugLog != null) && (strDebugLog != String.Empty) &&
                              (System.IO.Path.GetDirectoryName(strDebugLog) == String.Empty || System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strDebugLog))));
            if (!bDebugLog)
            {
                strDebugLog = "";
            }
            // Both counters are reset, so the values the caller passes in are discarded.
            iAnzahlBest = 0;
            iAnzahlPos = 0;

            #region ini laden

            DBCode.Write_Prot(new String('#', 80), strDebugLog, bDebugLog);
            DBCode.Write_Prot("HIS::ERP Export Bestellung - START", strDebugLog, bDebugLog);

            // The export target path comes from the ini file and is passed unchanged to the export
            // overload.
            string strISErpPath = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "Pfad", String.Empty).Trim();

            DateTime datBestellDatumAb = DateTime.MinValue;
            // The start date is expected as eight digits, year-month-day. A value that cannot be
            // parsed ends the method at once, without the end log line.
            string strBestellDatumAb = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "BestellDatumAb", String.Empty).Trim();
            if (strBestellDatumAb.Length > 0)
            {
                try
                {
                    datBestellDatumAb = new DateTime(Convert.ToInt32(strBestellDatumAb.Substring(0, 4)),
                                                     Convert.ToInt32(strBestellDatumAb.Substring(4, 2)),
                                                     Convert.ToInt32(strBestellDatumAb.Substring(6, 2)));
                }
                catch { return; }
            }


            // An empty status filter exports orders in any status. For example, "3, 5,x,-1,5"
            // gives [3, 5]: spaces are tolerated, and non-numbers, non-positive values and
            // duplicates are dropped.
            List<int> listStatusBest = new List<int>();
            string strStatus_best = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "Status_VSK_BEST", String.Empty).Trim();
            if (strStatus_best.Length > 0)
            {
                int i;
                foreach (string strStatus in strStatus_best.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    i = 0;
                    if (int.TryParse(strStatus, out i))
                    {
                        if (i > 0)
                        {
                            if (!listStatusBest.Contains(i)) { listStatusBest.Add(i); }
                        }
                    }
                }
            }

            // The position status filter is parsed by the same rules and handed to the export
            // overload.
            List<int> listStatusPos = new List<int>();
            string strStatus_pos = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "Status_VSP_BEST", String.Empty).Trim();
            if (strStatus_pos.Length > 0)
            {
                int i;
                foreach (string strStatus in strStatus_pos.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    i = 0;
                    if (int.TryParse(strStatus, out i))
                    {
                        if (i > 0)
                        {
                            if (!listStatusPos.Contains(i)) { listStatusPos.Add(i); }
                        }
                    }
                }
            }

            // Only the exact value "1" turns on the BESTRESR requirement.
            bool bNurBestellungMitBESTRESR = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "NurBESTRESR", String.Empty).Trim() == "1";



            // Maps payment codes to the target system's payment types, and key -1 holds the
            // default from the ini file. An entry "3:7" maps 3 to 7. Entries with a second colon,
            // an empty side, or a zero or negative value are ignored, and for a repeated code the
            // first entry wins.
            SortedList<int, uint> sortZahlarten = new SortedList<int, uint>();
            sortZahlarten.Add(-1, (uint)MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "StandardZahlart", 0));
            string strMappingZahlarten = MiroRoNET.GetIniApp("HIS::ERP_ExportBestellXML", "MappingZahlarten", String.Empty).Trim();
            if (strMappingZahlarten.Length > 0)
            {
                foreach (string strMapping in strMappingZahlarten.Replace(" ", "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int iPosDP = strMapping.IndexOf(":");
                    if (iPosDP > 0 && iPosDP < strMapping.Length - 1 && iPosDP == strMapping.LastIndexOf(":"))
                    {
                        int iCode = 0;
                        uint iMELDEZAZahlart = 0;
                        if (int.TryParse(strMapping.Substring(0, iPosDP), out iCode) && iCode > 0 &&
                            uint.TryParse(strMapping.Substring(iPosDP + 1), out iMELDEZAZahlart) && iMELDEZAZahlart > 0)
                        {
                            if (!sortZahlarten.ContainsKey(iCode))
                            {
                                sortZahlarten.Add(iCode, iMELDEZAZahlart);
                            }
                        }

                    }
                }
            }
            // Codes 1 to 11 that the ini file does not map are mapped to themselves.
            for (int i = 1; i <= 11; i++)
            {
                if (!sortZahlarten.ContainsKey(i))
                {
                    sortZahlarten.Add(i, (uint)i);
                }
            }
            // Because ini entries need a code above zero, code 0 is never mapped by the ini file
            // and here always gets 11.
            if (!sortZahlarten.ContainsKey(0))
            {
                sortZahlarten.Add(0, 11);
            }

            #endregion ini laden

            DBDatei dbBESTRESR = null;
            // An exception in the walk ends it; the catch below discards it, the end line is still
            // written and the counters keep what they had reached.
            try
            {
                List<string> listBeastpos = null;

                // When the BESTRESR requirement is on, that table is opened on index BESTKUND; if
                // it cannot be opened, the method returns without the end log line.
                if (bNurBestellungMitBESTRESR)
                {
                    dbBESTRESR = new DBDatei("BESTRESR");
                    if (!dbBESTRESR.isValid())
                    {
                        DBCode.Write_Prot("  Fehler: Datei BESTRESR konnte nicht geoeffnet werden", strDebugLog, bDebugLog);
                        return;
                    }
                    dbBESTRESR.select("BESTKUND");
                    // One position list is reused for every order and cleared before each order is
                    // filled.
                    listBeastpos = new List<string>();
                }
                using (DBDatei dbdatei = new DBDatei("VSK_BEST"))
                {
                    if (!dbdatei.isValid())
                    {
                        DBCode.Write_Prot(" Fehler: Datei VSK_BEST konnte nicht geoeffnet werden", strDebugLog, bDebugLog);
                        return;
                    }
                    // Alle Bestellungen beachten
                    dbdatei.select("VSK_BDDA");
                    // The seek result is not checked; the walk starts wherever the seek leaves the
                    // cursor. Without a start date it starts at the first row, and no end date
                    // limits it.
                    if (datBestellDatumAb > DateTime.MinValue)
                    {
                        dbdatei.HISSeek(datBestellDatumAb.ToString("yyyyMMdd"));
                    }
                    else
                    {
                        dbdatei.HISTop();
                    }
                    while (!dbdatei.eof())
                    {
                        string strBestNrVSK_BEST = dbdatei.GetTrim("BESTNR");
                        // Orders whose status is not in the filter are logged as skipped and
                        // passed over.
                        if (listStatusBest.Count > 0 && !listStatusBest.Contains(dbdatei.GetInt("STATUS")))
                        {
                            DBCode.Write_Prot("BestNr " + strBestNrVSK_BEST + ": KEIN Export (unpassender Status)", strDebugLog, bDebugLog);
                            dbdatei.HISSkip();
                            continue;
                        }

                        if (bNurBestellungMitBESTRESR)
                        {
                            // The order's reserved positions are collected without empty values or
                            // duplicates; an order with no BESTRESR row is logged and skipped.
                            if (dbBESTRESR.HISSeek(strBestNrVSK_BEST) == DBCode.__r4success)
                            {
                                listBeastpos.Clear();
                                while (!dbBESTRESR.eof() && (dbBESTRESR.GetTrim("BESTNR") == strBestNrVSK_BEST))
                                {
                                    string strPos = dbBESTRESR.GetTrim("BESTPOS");
                                    if (strPos.Length > 0)
                                    {
                                        if (!listBeastpos.Contains(strPos))
                                        {
                                            listBeastpos.Add(strPos);
                                        }
                                    }
                                    dbBESTRESR.HISSkip();
                                }
                                // weiter in MELDEZAExportXML...
                            }
                            else
                            {
                                DBCode.Write_Prot("BestNr " + strBestNrVSK_BEST + ": KEIN Export (kein Datensatz in BESTRESR)", strDebugLog, bDebugLog);
                                dbdatei.HISSkip();
                                continue;
                            }
                        }
                        // When the BESTRESR requirement is off, the position list is null.
                        int iPos = MELDEZAExportXMLBestellung(strBestNrVSK_BEST, listBeastpos, listStatusPos, sortZahlarten,
                                                             strISErpPath, strDebugLog);
                        if (iPos > 0)
                        {
                            iAnzahlBest++;
                            iAnzahlPos += iPos;
                        }
                        dbdatei.HISSkip();
                    }
                    // The table is closed explicitly before the using block disposes it.
                    if (dbdatei.isValid()) { dbdatei.close(); }
                }
            }
            catch { ;}
            finally
            {
                // The BESTRESR table is closed and disposed even after an early return or a
                // discarded exception.
                if (dbBESTRESR != null) { if (dbBESTRESR.isValid()) { dbBESTRESR.close(); } dbBESTRESR.Dispose(); }
            }
            // The end line is written only when the method did not return earlier, such as when a
            // table could not be opened.
            DBCode.Write_Prot("HIS::ERP Export Bestellungen - ENDE", strDebugLog, bDebugLog);
        }

        #endregion HIS-ERP Export XML
    }
}
