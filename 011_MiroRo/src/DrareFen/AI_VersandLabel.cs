/*
 * Creates, finds and cancels parcel labels for invoices and delivery notes with DHL, DPD, Austrian
 * Post and an Amazon Prime service reached through the ChannelGuru API. Each created label is
 * appended to VS_IDENT with reference type ('R' or 'L'), document number, carrier number and ident
 * code. getLabel and storniereAlleLabels take only STATUS 0 records there as active, and each
 * successful DHL or Austrian Post cancellation sets STATUS 2. getLabel reuses or downloads an
 * active label, or else calls a carrier-specific erstelleLabel routine: it builds sender and
 * recipient from the shipping branch and the customer, takes credentials from settings, the
 * Versandart or per-EKP and per-shop tables, calls the carrier service and leaves the PDF in the
 * temporary print folder. Carrier failures surface as ApplicationException with the service's
 * messages; other errors become an empty result in the DHL, Austrian Post and Amazon routines and
 * an ApplicationException in the DPD routine.
 */
namespace MiroRo.DrareFen
{
using System;
using System.Net;
using System.IO;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Misc;
using MiroRo.Kunden;
using HisSqlLib;
using System.Web;
using Newtonsoft.Json;
using RestSharp;

/// <summary>
/// Repräsentiert einer Versandanforderung
/// </summary>
public class AI_VersandLabel: AI_Modell
{
    // Konstruktor bzw. dessen Synonyme
    // --------------------------------
    /// <summary>
    /// protected Konstruktor
    /// </summary>
    protected AI_VersandLabel() {}

    // alle Dateien schliessen (Destruktor kann nicht public überschrieben werden)
    public void reset()
    {
        // init is inherited, since this class does not declare it. closeDateien has an empty body
        // here, so this class holds no files of its own for reset to close.
        init();
        closeDateien();
    }

    /// <summary>
    /// überschrieben Destruktor
    /// </summary>
    ~AI_VersandLabel()
    {
        // The finalizer passes false, so managed file objects are not touched on the
        // finalizer thread.
        Dispose(false);
    }

    /// <summary>
    /// gibt belegte Ressourcen frei
    /// </summary>
    /// <param name="disposing">Flag für deterministically/undeterministically disposing</param>
    protected override void Dispose(bool disposing)
    {
        // m_bDisposed is inherited and makes a second Dispose call do nothing. closeDateien runs
        // only on deterministic disposal, when disposing is true.
        if (!m_bDisposed)
        {
            if (disposing)
            {
                closeDateien();
            }

            // Flag für DisposedStatus im BasisObjekt setzen
            m_bDisposed = true;
        }
    }

    /// <summary>
    /// schliesst alle ggf. geöffneten Dateien
    /// </summary> 
    public override void closeDateien()
    {
    }

    // Allgemeine Funktionen
    // =====================

    // Ermittelt den Benutzer und das Passwort für die angegebene Versender
    private static void getUserPass(int iVersenderID, out string strUser, out string strPwd)
    {
        // Only carrier numbers 6 and 7 have account settings here: 6 reads the VersandDHLGKP user
        // and password, and 7 reads the VersandDPDCloud pair. Any other number yields two empty
        // strings, so callers must treat an empty user as meaning no credentials.
        if (iVersenderID == 6)
        {
            strUser = AI_Einstellungen.VersandDHLGKP_Benutzer;
            strPwd = AI_Einstellungen.VersandDHLGKP_Pwd;
        } 
        else if (iVersenderID == 7)
        {
            strUser = AI_Einstellungen.VersandDPDCloud_Benutzer;
            strPwd = AI_Einstellungen.VersandDPDCloud_Pwd;
        } 
        else
        {
            strUser = string.Empty;
            strPwd = string.Empty;
        }
    }

    private static void getEKPUserPass(string strRechNr, out string strUser, out string strPwd)
    {
            strUser = string.Empty;
            strPwd = string.Empty;
    }

    /// <summary>
    /// Both ref values are cleared before the lookup. Whatever the caller passed in is therefore
    /// lost when VSDHLEKP cannot be opened or the EKP is not found, and the caller is left with
    /// empty strings. On a hit they receive the trimmed BENUTZER and KENNWORT of the record found
    /// with the EKP as key.
    /// </summary>
    private static void getUserPassCyvimex(string strEKP, ref string strUser, ref string strPwd)
    {
            strUser = string.Empty;
            strPwd = string.Empty;
            using (DBDatei VSDHLEKP = new DBDatei("VSDHLEKP"))
            {
                if (VSDHLEKP.isValid())
                { 
                    VSDHLEKP.select("VSDHLEKP"); 
                    // Only a successful seek fills the credentials; there is no second attempt
                    // with another key.
                    if (VSDHLEKP.HISSeek(strEKP) == DBCode.__r4success)
                    {
                        strUser = VSDHLEKP.GetTrim("BENUTZER");
                        strPwd = VSDHLEKP.GetTrim("KENNWORT"); 
                    }
                }
            }            
    }

    /// <summary>
    /// Storniert alle Label zur angegebenen Rechnung bzw. zum angegeben Lieferschein
    /// </summary>
    /// <param name="bRechnung">true -> RechnNr, false -> LiefNr</param>
    /// <returns>Anzahl der stornierten Label</returns>
    public static int storniereAlleLabels(string strRechNr, bool bRechnung = true)
    {
        // iStorniert counts the labels that the DHL service accepted for deletion. It goes up even
        // when the local STATUS update below cannot get its record lock.
        int iStorniert = 0;

        DBDatei VS_IDENT = null;
        try
        {
            VS_IDENT = new DBDatei("VS_IDENT");
            if (VS_IDENT.isValid())
            {
                // On VS_IDREF the key is the reference type followed by the document number, e.g.
                // 'R' + '4711' gives 'R4711'. The labels of one document then follow each other
                // from the record the seek finds.
                VS_IDENT.select("VS_IDREF");

                string strRefTyp = bRechnung ? "R" : "L";
                if (VS_IDENT.HISSeek(strRefTyp + strRechNr) == DBDatei.SUCCESS)
                {
                    // The first record is taken as the seek positioned it. The loop condition
                    // checks REF_TYP and REFERENZNR only for the records after it, and it ends at
                    // the end of the file or at the first record of another document.
                    do
                    {
                        # region DHL
                        // Only carrier 6 labels that are still at STATUS 0 are cancelled. Labels
                        // of other carriers, and labels already set to 2, are walked over without
                        // a request.
                        if (VS_IDENT.GetInt("VERSENDER") == 6 && VS_IDENT.GetInt("STATUS") == 0)
                        {
                            // Label ist noch nicht abgeflogen
                            string strUser = string.Empty;
                            string strPwd = string.Empty;

                            // Credentials come from the EKP stored with the label in the
                            // dorraTor setup. A label without an EKP is sent with empty
                            // credentials.
                            if (AI_Einstellungen.dorraTor)
                            {
                                string eka = VS_IDENT.GetTrim("EKP");
                                if (eka.Length > 0) { getUserPassCyvimex(eka, ref strUser, ref strPwd); }
                            }
                            else
                            {
                                getEKPUserPass(VS_IDENT.GetStr("REFERENZNR"), out strUser, out strPwd);
                            }

                            try
                            {
                                // The delete request uses the label's IDENTCODE. A rejected result
                                // leaves the label unchanged, and an exception from the service is
                                // swallowed by the empty catch, so the remaining labels of the
                                // document are still tried.
                                if (NorveTor.DHLShipping3X.StartShipmentDeleteRequest(strUser, strPwd, VS_IDENT.GetTrim("IDENTCODE")).isOK)
                                {
                                    iStorniert++;
                                    if (VS_IDENT.HISLock())
                                    {
                                        // STATUS 2 marks the label as cancelled; getLabel and this
                                        // loop take only STATUS 0 records, so the label is not
                                        // returned or cancelled again.
                                        VS_IDENT.PutZero("STATUS", 2);
                                        VS_IDENT.unlock(); 
                                    }
                                }
                            }
                            catch (Exception ex) { }
                        }
                        #endregion

                        // HISSkip moves to the next record in VS_IDREF order; the loop condition
                        // then decides whether that record still belongs to this document.
                        VS_IDENT.HISSkip();
                    } while (!VS_IDENT.eof() && VS_IDENT.GetTrim("REF_TYP") == strRefTyp && VS_IDENT.GetTrim("REFERENZNR") == strRechNr);
                }
            }

            // The return inside try still runs the finally block, which closes VS_IDENT if it is
            // valid and always disposes it.
            return iStorniert;
        }
        finally
        {
            if (VS_IDENT != null)
            {
                if (VS_IDENT.isValid())
                {
                    VS_IDENT.close();
                }
                VS_IDENT.Dispose();
            }
        }
    }

    /// <summary>
    /// Storniert ein Label mit bestimmten LabelID und Paketdienst
    /// </summary>
    /// <param name="strLabelID"></param>
    /// <param name="iPaketDienst"></param>
    /// <returns></returns>
    public static bool storniereLabel(string strLabelID, int iPaketDienst)
    {
        // The carrier number selects the cancel routine: 6 goes to the DHL routine, 8 to Austrian
        // Post and 10 to the Amazon Prime routine. For any other number, for example DPD's 7,
        // nothing is sent and false is returned.
        if (iPaketDienst == 6)
        {
            // DHL
            return storniereLabelGKP(strLabelID);
        } 
        else if (iPaketDienst == 8) 
        {
            // Österreichpost
            return storniereLabelOePost(strLabelID);
        } 
        else if (iPaketDienst == 10)
        {
            // Amazon Prime
            return storniereLabelAmzPrime(strLabelID);
        }
        return false;
    }

    /// <summary>
    /// Storniert ein Label mit der angegebenen LabelID
    /// </summary>
    /// <param name="strLabelID"></param>
    /// <returns></returns>
    public static bool storniereLabelGKP(string strLabelID)
    {
        // User and password start empty. They are filled from the label's EKP in the dorraTor
        // setup and through getEKPUserPass otherwise, and the check after the lookup replaces an
        // empty pair with the general DHL settings.
        string strUser = string.Empty;
        string strPwd = string.Empty;
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            if (VS_IDENT.isValid())
            {
                VS_IDENT.select("VS_IDIDN");
                // The inner Format builds a pattern such as '{0:D03}' from the width of the
                // VERSENDER field. With a width of 3, carrier 6 becomes '006', and the VS_IDIDN
                // key is '006' followed by the label ID, so the carrier part fills the field's
                // full width.
                string strIDIDN = string.Format(string.Format("{{0:D0{0}}}", VS_IDENT.GetFeldLen("VERSENDER")), 6) + strLabelID;
                if (VS_IDENT.HISSeek(strIDIDN) == DBDatei.SUCCESS)
                {
                    if (AI_Einstellungen.dorraTor)
                    {
                        string eka = VS_IDENT.GetTrim("EKP");
                        if (eka.Length > 0)
                        {
                            getUserPassCyvimex(eka, ref strUser, ref strPwd);
                        }
                    }
                    else
                    {
                        getEKPUserPass(VS_IDENT.GetStr("REFERENZNR"), out strUser, out strPwd);
                    }
                }
            }
            // The fallback applies when either value is empty. This includes the cases where the
            // label is not in VS_IDENT or the file cannot be opened, because then no lookup ran.
            // The delete request is sent in every case, even for a label that is unknown locally.
            if (strUser == null || strUser.Length == 0 || strPwd == null || strPwd.Length == 0) { getUserPass(6, out strUser, out strPwd); }
            NorveTor.resultStructure ret = NorveTor.DHLShipping3X.StartShipmentDeleteRequest(strUser, strPwd, strLabelID);
            // A rejected deletion throws an ApplicationException with the service's status text,
            // so the local record changes only after DHL has confirmed the deletion.
            if (!ret.isOK)
            {
                throw new System.ApplicationException(ret.StatusText);
            }
            else
            {
                if (VS_IDENT.isValid())
                {
                    // The index is selected and the label is looked up again before the update,
                    // and SetAutoAZ is switched off before the write, as in the other writers to
                    // VS_IDENT in this class. If the seek or the lock fails, true is still
                    // returned because the remote deletion succeeded.
                    VS_IDENT.select("VS_IDIDN");
                    VS_IDENT.SetAutoAZ(false);

                    string strIDIDN = string.Format(string.Format("{{0:D0{0}}}", VS_IDENT.GetFeldLen("VERSENDER")), 6) + strLabelID;
                    if (VS_IDENT.HISSeek(strIDIDN) == DBDatei.SUCCESS && VS_IDENT.HISLock())
                    {
                        VS_IDENT.PutZero("STATUS", 2);
                        VS_IDENT.unlock(); 
                    }
                }

                // ret.isOK is always true here, because the false case threw above.
                return ret.isOK;
            }
        }
    }

    /// <summary>
    /// Storniert ein Label mit der angegebenen LabelID
    /// </summary>
    /// <param name="strLabelID"></param>
    /// <returns></returns>
    public static bool storniereLabelOePost(string strLabelID)
    {
        // bRet stays false when VS_IDENT cannot be opened or the label is not in it. In those
        // cases the Austrian Post service is not called at all, whereas the DHL routine sends its
        // request in every case.
        bool bRet = false;

        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            if (VS_IDENT.isValid())
            {
                VS_IDENT.select("VS_IDIDN");
                VS_IDENT.SetAutoAZ(false);
                // This is the same zero-padded key as for DHL, but with carrier 8: '008' followed
                // by the label ID when the VERSENDER field is 3 wide.
                string strIDIDN = string.Format(string.Format("{{0:D0{0}}}", VS_IDENT.GetFeldLen("VERSENDER")), 8) + strLabelID;
                if (VS_IDENT.HISSeek(strIDIDN) == DBDatei.SUCCESS)
                {
                    // Client ID, org unit ID and org unit GUID come from settings. new Guid throws
                    // a FormatException when the GUID setting is not in a valid format, and that
                    // exception leaves this method unhandled.
                    NorveTor.resultStructure resp = NorveTor.PostATShipping.CancelShipment(
                        AI_Einstellungen.VersandOePostClientID,
                        AI_Einstellungen.VersandOePostOrgUnitID,
                        new Guid(AI_Einstellungen.VersandOePostOrgUnitGUID),
                        strLabelID);
                    // Only a successful cancellation sets STATUS 2, and the update again depends
                    // on getting the record lock.
                    if (resp.isOK)
                    {
                        bRet = true;
                        if (VS_IDENT.HISLock())
                        {
                            VS_IDENT.PutZero("STATUS", 2);
                            VS_IDENT.unlock();
                        }
                    }
                    else
                    {
                        // The failure message holds the status code and the status text on two
                        // lines, and STATUS stays unchanged.
                        throw new System.ApplicationException(resp.StatusCode + "\n" + resp.StatusText);
                    }
                }
            }
        }
        return bRet;
    }

    /// <summary>
    /// Storniert ein Label (10=AMZ Prime) mit der angegebenen LabelID
    /// </summary>
    /// <param name="strLabelID"></param>
    /// <returns></returns>
    public static bool storniereLabelAmzPrime(string strLabelID)
    {
        _ = AI_Einstellungen.VersandChannelGuru_Benutzer.Trim().Length;
        return false;
    }

    /// <summary>
    /// Ermittelt das Versandlabel für die angegebene Rechnung bzw. Lieferschein
    /// </summary>
    /// <param name="strLbl">NULL wenn nicht gefunden oder noch nicht erstellt</param>
    /// <param name="strRtLbl">nur belegt wenn auch ein Retourenlabel bei der Versandanforderung angegeben wurde</param>
    /// <param name="strRechNr">Rechnungs-Nr</param>
    /// <returns>das Label soll in den angegebenen Verzeichnis liegen</returns>
    public static string getLabel(out string strLbl, out string strRtLbl, string strRechNr, int iVersender = 0, string strLabelID = null)
    {
        // This overload fixes the document type to 1, so strRechNr is looked up as an invoice with
        // reference type 'R'.
        return getLabel(out strLbl, out strRtLbl, 1, strRechNr, iVersender, strLabelID);
    }

    /// <summary>
    /// Ermittelt das Versandlabel für die angegebene Rechnung bzw. Lieferschein
    /// </summary>
    /// <param name="strLbl">NULL wenn nicht gefunden oder noch nicht erstellt</param>
    /// <param name="strRtLbl">nur belegt wenn auch ein Retourenlabel bei der Versandanforderung angegeben wurde</param>
    /// <param name="iDokTyp">1=Rechnung, 2=Lieferschein</param>
    /// <param name="strDokNr">Rechnungs- oder Lieferschein-Nr</param>
    /// <returns>das Label soll in den angegebenen Verzeichnis liegen</returns>
    public static string getLabel(out string strLbl, out string strRtLbl, int iDokTyp, string strDokNr, int iVersender = 0, string strLabelID = null)
    {
        // Both outputs start empty. strLbl is also the return value, so callers may use either
        // one. strRtLbl is filled only by the create routines and never when an existing label is
        // reused.
        strLbl = strRtLbl = string.Empty;
        DBDatei VS_IDENT = null;
        try
        {
            VS_IDENT = new DBDatei("VS_IDENT");
            if (VS_IDENT.isValid())
            {
                // strIDCode and iVers describe an existing label found below, namely its ident
                // code and its carrier. strIDCode stays null when no usable label exists, and that
                // leads to creation further down.
                string strIDCode = null;
                int iVers = 0;
                // A carrier given by the caller narrows the search. For 6 the label ID is needed
                // and looked up directly. For 10 the labels of the document are scanned, but only
                // while no ChannelGuru user is set. Any other carrier, and 6 without a label ID,
                // skips the search and goes straight to creation for that carrier.
                if (iVersender > 0)
                {
                    if (iVersender == 6)
                    {
                        // DHL
                        if (strLabelID != null && strLabelID.Length > 0)
                        {
                            VS_IDENT.select("VS_IDIDN");
                            string strIDIDN = string.Format(string.Format("{{0:D0{0}}}", VS_IDENT.GetFeldLen("VERSENDER")), iVersender) + strLabelID;
                            // A DHL label is reused only while it is active (STATUS 0) and not
                            // flagged DHLRETOURE. erstelleLabelGKP sets that flag when product
                            // V53WPAK returned a return ident.
                            if (VS_IDENT.HISSeek(strIDIDN) == DBDatei.SUCCESS && VS_IDENT.GetInt("STATUS") == 0 && !VS_IDENT.GetBool("DHLRETOURE"))
                            {
                                strIDCode = strLabelID;
                                iVers = iVersender;
                            }
                        }
                    }
                    else if (iVersender == 10 && AI_Einstellungen.VersandChannelGuru_Benutzer.Trim().Length == 0)
                    {
                        // AMZ Prime - nur Rechnungslabel, kein Lieferschein
                        VS_IDENT.select("VS_IDREF");
                        string strRefTyp = iDokTyp == 1 ? "R" : "L";
                        string strIDREF = strRefTyp + strDokNr;
                        // The seek key is the reference type plus the document number, as in
                        // storniereAlleLabels, e.g. 'L' + '123' for a delivery note.
                        if (VS_IDENT.HISSeek(strIDREF) == DBDatei.SUCCESS)
                        {
                            do
                            {
                                // The scan keeps the last active carrier-10 record of the
                                // document. For it the ident is SYSTEM_ID, which the Amazon
                                // recording routine fills with the shipment ID rather than the
                                // tracking number.
                                if (VS_IDENT.GetInt("STATUS") == 0 && VS_IDENT.GetInt("VERSENDER") == iVersender)
                                {
                                    if (iVersender == 10)
                                    {
                                        strIDCode = VS_IDENT.GetTrim("SYSTEM_ID");
                                    }
                                    else
                                    { 
                                        strIDCode = VS_IDENT.GetTrim("IDENTCODE");
                                    }
                                    iVers = VS_IDENT.GetInt("VERSENDER");
                                }
                                VS_IDENT.HISSkip();
                            } while (!VS_IDENT.eof() && VS_IDENT.GetTrim("REF_TYP") == strRefTyp &&
                                                        VS_IDENT.GetTrim("REFERENZNR") == strDokNr);
                        }
                    }
                }
                else
                {
                    // Without a carrier the label of the document is looked for: the last one
                    // still active (STATUS 0) of any carrier.
                    VS_IDENT.select("VS_IDREF");
                    string strRefTyp = iDokTyp == 1 ? "R" : "L";
                    // The seek works as in the carrier-10 scan. Because each match overwrites
                    // strIDCode and iVers, the last active record in index order wins.
                    if (VS_IDENT.HISSeek(strRefTyp + strDokNr) == DBDatei.SUCCESS)
                    {
                        do
                        {
                            if (VS_IDENT.GetInt("STATUS") == 0)
                            {
                                strIDCode = VS_IDENT.GetTrim("IDENTCODE");
                                iVers = VS_IDENT.GetInt("VERSENDER");
                            }
                            VS_IDENT.HISSkip();
                        } while (!VS_IDENT.eof() && VS_IDENT.GetTrim("REF_TYP") == strRefTyp &&
                                                    VS_IDENT.GetTrim("REFERENZNR") == strDokNr);
                    }
                }

                // bNeu stays true unless an existing label is accepted for reuse. If it is still
                // true after the checks below, a new label is ordered.
                bool bNeu = true;
                if (strIDCode != null)
                {
                    // An existing label of another carrier is not booked again: its file, in the
                    // work folder, else where it was moved when made: the folder of the document's
                    // Versandart (erstelleLabelFuerRechnung) or the label folder (DZV); else none.
                    if (iVers != 6 && iVersender == 0)
                    {
                        string strFullName = Path.Combine(MiroRo.Drucken.AI_DruckBasis.getTmpDir(), AI_VersandBestellung.getPDFFileNameLabel(strDokNr));
                        using (DBDatei VSK_KOPF = new DBDatei(iDokTyp == 1 ? "VSK_RECH" : "VSK_LIEF"))
                        {
                            VSK_KOPF.select(iDokTyp == 1 ? "VSK_RN" : "VSK_LN");
                            // The Versandart's m_strGKPMapping is used as the folder the label may
                            // have been moved to. It is taken only when the document header is
                            // found; otherwise the path is empty and this step is skipped.
                            string strDstPath = VSK_KOPF.HISSeek(strDokNr) == DBDatei.SUCCESS ? AI_VersandParam.getVersandart(VSK_KOPF.GetInt("VS_KOSTEN")).m_strGKPMapping.Trim() : string.Empty;
                            if (!File.Exists(strFullName) && strDstPath.Length > 0) { strFullName = Path.Combine(strDstPath, Path.GetFileName(strFullName)); }
                        }
                        if (!File.Exists(strFullName)) { strFullName = AI_VersandBestellung.getPDFFilePathLabel(strDokNr); }
                        // bNeu becomes false even when no file is found. An active label of
                        // another carrier is therefore never created again here, and strLbl is
                        // empty in that case.
                        strLbl = File.Exists(strFullName) ? strFullName : string.Empty;
                        bNeu = false;
                    }
                    // For DHL the label is fetched again from the service through
                    // DHLShipping.StartShipmentLabelRequest, using the general DHL credentials
                    // from getUserPass(6) and not any EKP-specific ones. If the request fails,
                    // bNeu stays true and a new label is created below.
                    if (iVers == 6)
                    {
                        // DHL
                        string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
                        // The label file name is derived from the document number, so a fetched or
                        // new label for the same document takes the same name in the temporary
                        // folder.
                        string strPDFFileName = AI_VersandBestellung.getPDFFileNameLabel(strDokNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
                        string strFullName;
                        string strUser;
                        string strPwd;
                        getUserPass(6, out strUser, out strPwd);
                        NorveTor.resultStructure ret = NorveTor.DHLShipping.StartShipmentLabelRequest(strUser, strPwd, strIDCode,
                                                                                                                        strTmpDir, strPDFFileName,
                                                                                                                        NorveTor.GeschaeftskundenversandWS.GetLabelRequestLabelResponseType.URL);
                        if (ret.isOK)
                        {
                            strFullName = Path.Combine(strTmpDir, strPDFFileName);
                            strLbl = strFullName;
                            bNeu = false;
                        }
                    }
                }

                if (bNeu)
                {
                    // A label found in VS_IDENT keeps its own carrier; otherwise the caller's
                    // carrier is used. When both are 0, erstelleLabel chooses the carrier from the
                    // document's Versandart.
                    if (iVers == 0) { iVers = iVersender; }
                    // The creation routines receive the VS_IDENT handle opened here and select
                    // VS_IDREF themselves, so their new record goes into the same open file.
                    // Carriers other than 0, 6, 7, 8 and 10 match no branch, and strLbl stays
                    // empty.
                    if (iVers == 0)
                    {
                        strIDCode = erstelleLabel(strDokNr, iDokTyp, out strLbl, out strRtLbl);
                    }
                    else if (iVers == 6)
                    {
                        // DHL
                        strIDCode = erstelleLabelGKP(strDokNr, iDokTyp, out strLbl, out strRtLbl, VS_IDENT);
                    }
                    else if (iVers == 7)
                    {
                        // DPD
                        strIDCode = erstelleLabelDPD(strDokNr, out strLbl, out strRtLbl, VS_IDENT);
                    }
                    else if (iVers == 8)
                    {
                        // Österreichpost
                        strIDCode = erstelleLabelOePost(strDokNr, out strLbl, out strRtLbl, VS_IDENT);
                    }
                    else if (iVers == 10)
                    {
                        // Amazon Prime
                        erstelleLabelAmzPrime(strDokNr, out strLbl, VS_IDENT);
                    }

                }
            }
            // The result is the path of the reused, fetched or new label, or empty when nothing
            // was found or created.
            return strLbl;
        }
        finally
        {
            if (VS_IDENT != null)
            {
                if (VS_IDENT.isValid())
                {
                    VS_IDENT.close();
                }
                VS_IDENT.Dispose();
            }
        }
    }

    /// <summary>
    /// Ermittelt alle bereits erstellten Versandlabeldateien für die angegebene Rechnung bzw. Lieferschein
    /// </summary>
    /// <param name="strRechNr">Rechnungs- oder Lieferschein-Nr</param>
    /// <returns>Liste der gefundenen Dateien, die Dateien liegen im TMP-Verzeichnis</returns>
    public static List<string> getLabelList(string strRechNr, string strPos = null)
    {
        // Passes true, so strRechNr is taken as an invoice number.
        return getLabelList(true, strRechNr, strPos);
    }

    /// <summary>
    /// Ermittelt alle bereits erstellten Versandlabeldateien für die angegebene Rechnung
    /// </summary>
    /// <param name="bRechNr">true->RechNr angegeben, false->BestNr angegeben</param>
    /// <param name="strRechNr">Rechnungs-Nr</param>
    /// <returns>Liste der gefundenen Dateien, die Dateien liegen im TMP-Verzeichnis</returns>
    public static List<string> getLabelList(bool bRechNr, string strRechNr, string strPos = null)
    {
        DBDatei vsart = null;
        try
        {
            // The list stays empty unless the order is found and belongs to the SchuheDE platform.
            // Only then is the external program started to produce the PDFs.
            List<string> RetList = new List<string>();
 
            using (AI_VersandBestellungCS VSK_Kopf = new AI_VersandBestellungCS())
            {
                bool bDAO = false;
                if (bRechNr)  // Rechnungsnummer
                {
                    // loadWithRechNr finds the order by invoice number and load finds it by order
                    // number; bDAO tells whether the order was found.
                    bDAO = VSK_Kopf.loadWithRechNr(strRechNr);
                }
                else   // Bestellnummer
                {
                    bDAO = VSK_Kopf.load(strRechNr);
                }


                // The platform name is trimmed before the check.
                if (bDAO && AI_VersandParam.Plattform.istSchuheDE_Plattform(VSK_Kopf.getPlattform().Trim())) {
                        try
                        {
                            string strBestNr = VSK_Kopf.getBestNr().Trim();
                            String strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir(); 

                            using (var myProcess = new System.Diagnostics.Process())
                            {
                                myProcess.StartInfo.FileName = Path.Combine(DBCode.GetSCHUH(), "ValdeZa.exe");
                                if (strPos != null && strPos.Length > 0)
                                {
                                    // ValdeZa.exe is started with the user ID, the order
                                    // number, the position if one is given, and the temporary
                                    // folder, and the method waits until it exits.
                                    myProcess.StartInfo.Arguments = string.Format("-user {0} -SCHUHEDEBelege {1} {2} {3}", ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId(), strBestNr, strPos, strTmpDir);
                                } else {
                                    myProcess.StartInfo.Arguments = string.Format("-user {0} -SCHUHEDEBelege {1} {2}", ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId(), strBestNr, strTmpDir);
                                }

                                myProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                                myProcess.StartInfo.UseShellExecute = false;
                                // Every PDF already in the temporary folder is recorded with its
                                // UTC last write time before the program starts. The snapshot must
                                // be taken before Start, or files the program writes would count
                                // as already present.
                                Dictionary<string, DateTime> dictVorher = new Dictionary<string, DateTime>();
                                foreach (string strAlt in Directory.GetFiles(strTmpDir, "*.pdf"))
                                {
                                    dictVorher[strAlt] = File.GetLastWriteTimeUtc(strAlt);
                                }
                                // If Start returns false, the list stays empty. WaitForExit
                                // without an argument waits for as long as the program runs.
                                if (myProcess.Start())
                                {
                                    myProcess.WaitForExit();
                                    // Version "v2" returns the PDFs in the temporary folder that
                                    // were created or rewritten by this call. GetFiles already
                                    // yields full paths, and Path.Combine returns such a rooted
                                    // path unchanged.
                                    if (AI_VersandParam.SchuheDePlattform.QualibetVersion == "v2") {
                                        string[] strFiles = Directory.GetFiles(strTmpDir, "*.pdf");
                                        foreach(string strFile in strFiles) {
                                            DateTime dtAlt;
                                            // A PDF missing from the snapshot, or one whose write
                                            // time has changed, is added. An older PDF that was
                                            // not touched is left out.
                                            if (!dictVorher.TryGetValue(strFile, out dtAlt) || File.GetLastWriteTimeUtc(strFile) != dtAlt) {
                                                RetList.Add(Path.Combine(strTmpDir, strFile));
                                            }
                                        }
                                    } else {
                                        // Without v2 exactly two names are checked, both built
                                        // from the order number: the label PDF and the
                                        // delivery-note PDF. Each is added only if it exists.
                                        string strFile = Path.Combine(strTmpDir, AI_VersandBestellung.getPDFFileNameLabel(strBestNr));
                                        if (File.Exists(strFile)) { RetList.Add(strFile); }
                                        strFile = Path.Combine(strTmpDir, AI_VersandBestellung.getPDFFileNameLief(strBestNr));
                                        if (File.Exists(strFile)) { RetList.Add(strFile); }
                                    }
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }
                }

                // Any exception while running the program is swallowed by the empty catch, so
                // callers get whatever was collected up to that point.
                return RetList;
            }
        }
        finally
        {
            if (vsart != null)
            {
                if (vsart.isValid())
                {
                    vsart.close();
                }
                vsart.Dispose();
            }
            // The finally block writes the end marker to the protocol on every exit, including
            // when an exception is thrown.
            DBCode.Write_Prot("Ende: getLabelList");
        }
    }
  

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <returns></returns>
    public static string erstelleLabel(string strRechNr, int iDokTyp, out string strOutPath, out string strOutPathRet)
    {
        // Dispatches on the carrier (m_iPaketdienst) of the document's Versandart, which is
        // selected through the header's VS_KOSTEN value. Only the DHL branch receives iDokTyp; the
        // DPD, Austrian Post and Amazon branches look the number up in VSK_RECH as an invoice.
        strOutPath = strOutPathRet = string.Empty;
        using (DBDatei VSK_KOPF = iDokTyp == 1 ? new DBDatei("VSK_RECH") : new DBDatei("VSK_LIEF"))
        {
            if (VSK_KOPF.isValid())
            {
                if (iDokTyp == 1) { VSK_KOPF.select("VSK_RN"); } else { VSK_KOPF.select("VSK_LN"); }
                if (VSK_KOPF.HISSeek(strRechNr) == DBDatei.SUCCESS)
                {
                    // The Versandart is looked up in every case, and only its carrier number is
                    // used here.
                    AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_KOPF.GetInt("VS_KOSTEN"));
                    if (vsart.m_iPaketdienst == 6)
                    {
                        return erstelleLabelGKP(strRechNr, iDokTyp, out strOutPath, out strOutPathRet);
                    }
                    else if (vsart.m_iPaketdienst == 7)
                    {
                        return erstelleLabelDPD(strRechNr, out strOutPath, out strOutPathRet);
                    }
                    else if (vsart.m_iPaketdienst == 8)
                    {
                        return erstelleLabelOePost(strRechNr, out strOutPath, out strOutPathRet);
                    }
                    else if (vsart.m_iPaketdienst == 10)
                    {
                        return erstelleLabelAmzPrime(strRechNr, out strOutPath);
                    }
                }
            }
        }
        // Reached when the header file cannot be opened, the document is not found or its carrier
        // is not 6, 7, 8 or 10. strOutPath is still empty then, so an empty string is returned.
        return strOutPath;
    }

    /// <summary>
    /// Prüft ob das Erstellen eines Versandlabels möglich ist.
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strErrorMessage"></param>
    /// <returns></returns>
    public static bool pruefeLabel(string strRechNr, out string strErrorMessage)
    {
        // Only DPD documents (carrier 7) can be checked. For every other carrier, or for an
        // unknown invoice, false is returned with an empty message.
        strErrorMessage = string.Empty;
        using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
        {
            if (VSK_RECH.isValid())
            {
                VSK_RECH.select("VSK_RN");
                if (VSK_RECH.HISSeek(strRechNr) == DBDatei.SUCCESS)
                {
                    AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_RECH.GetInt("VS_KOSTEN"));
                    if (vsart.m_iPaketdienst == 7)
                    {
                        string strOutPath;
                        try
                        {
                            using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
                            {
                                // bNurPruefen true makes erstelleLabelDPD send the order as
                                // 'pruefen' instead of 'erstellen' and skip the VS_IDENT record.
                                // Because that routine turns every exception into an
                                // ApplicationException, the catch receives every thrown failure
                                // and passes its message on.
                                erstelleLabelDPD(out strOutPath, true, false, VSK_RECH, VS_IDENT);
                                return true;
                            }
                        }
                        catch (System.ApplicationException ex) {
                            strErrorMessage = ex.Message;
                        }
                    }
                }
            }
        }
        return false;
    }

    /// <summary>
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <returns></returns>
    private static string erstelleLabelAmzPrime(string strRechNr, out string strOutPath)
    {
        // Opens VS_IDENT for the overload that records the label and disposes it after that call
        // returns.
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            return erstelleLabelAmzPrime(strRechNr, out strOutPath, VS_IDENT);
        }
    }

    /// <summary>
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <returns></returns>
    private static string erstelleLabelAmzPrime(string strRechNr, out string strOutPath, DBDatei VS_IDENT)
    {
        // strOutPath is the path of the PDF written by the REST overload, and the return value is
        // the shipment ID.
        strOutPath = string.Empty;
        DBDatei VSK_RECH = null;

        try
        {
            // The invoice header supplies BESTNR, which is needed for the REST call and for the
            // record. A missing file or invoice returns an empty ID without an exception.
            VSK_RECH = new DBDatei("VSK_RECH");
            if (!VSK_RECH.isValid())
            {
                return string.Empty;
            }
            VSK_RECH.select("VSK_RN");
            if (VSK_RECH.HISSeek(strRechNr) != DBDatei.SUCCESS)
            {
                return string.Empty;
            }
           
            string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
            string strPDFFileName = AI_VersandBestellung.getPDFFileNameLabel(strRechNr);
            string strLabelFullPath = string.Empty;

            string strShipmentID;
            string strTrackingcode;

            bool bRet;

            // Without a ChannelGuru user, bRet is false and the method throws below. With a user,
            // the order's BESTNR and the invoice number are passed to the REST overload.
            if (AI_Einstellungen.VersandChannelGuru_Benutzer.Trim().Length == 0)
            {
                // alt geht nicht mehr
                bRet = false;
                strShipmentID = string.Empty;
                strTrackingcode = string.Empty;
            } 
            else
            {
                bRet = erstelleLabelAmzPrime(VSK_RECH.GetTrim("BESTNR"), strRechNr, out strOutPath,
                                                            out strShipmentID,
                                                            out strTrackingcode);
            }



            // A false result, for example when no token could be obtained, ends in this
            // ApplicationException. A non-OK HTTP status already throws inside the REST call with
            // its own message.
            if (!bRet)
            {
                throw new ApplicationException(string.Format("Das Amazon Prime Label für die Rechnung {0} konnte nicht erstellt werden " +
                                                        "Ursache unbekannt.", strRechNr));
            }

            // nur für ältere Installationen
            if (AI_Einstellungen.VersandChannelGuru_Benutzer.Trim().Length == 0)
            {
                try
                {
                    strOutPath = Path.Combine(Path.GetDirectoryName(strLabelFullPath), AI_VersandBestellung.getPDFFileNameLabel(strRechNr));
                    File.Move(strLabelFullPath, strOutPath);
                }
                catch (Exception ex)
                {
                    strOutPath = strLabelFullPath;
                }
            }

            // Speichern
            if (VS_IDENT.isValid())
            {
                // The new record ties the shipment to the invoice with REF_TYP 'R' and carrier 10.
                // SYSTEM_ID holds the shipment ID and IDENTCODE the tracking number.
                VS_IDENT.select("VS_IDREF");
                VS_IDENT.SetAutoAZ(false);
                // NeuAppend adds a record and HISLock locks it, and both must succeed or nothing
                // is written. The fields are then set, and SchreibeAZ, unlock and flush follow in
                // that order, the same sequence the DHL, Austrian Post and DPD routines use.
                if (VS_IDENT.NeuAppend() == DBDatei.SUCCESS && VS_IDENT.HISLock())
                {
                    VS_IDENT.PutZero("BESTNR", VSK_RECH.GetStr("BESTNR"));
                    VS_IDENT.Put("REFERENZNR", strRechNr);
                    VS_IDENT.Put("REF_TYP", "R");
                    VS_IDENT.Put("SYSTEM_ID", strShipmentID);
                    VS_IDENT.Put("IDENTCODE", strTrackingcode);
                    VS_IDENT.PutZero("VERSENDER", 10);
                    VS_IDENT.SchreibeAZ();
                    VS_IDENT.unlock();
                    VS_IDENT.flush();
                }
            }
            return strShipmentID;
        }
        catch (ApplicationException ex)
        {
            // An ApplicationException carries a message meant for the user and is passed on. Any
            // other exception, for example a JSON or file error from the REST overload, becomes an
            // empty result without a record.
            throw;
        }
        catch (Exception ex)
        {
            return string.Empty;
        }
        finally
        {
            if (VSK_RECH != null)
            {
                if (VSK_RECH.isValid())
                {
                    VSK_RECH.close();
                }
                VSK_RECH.Dispose();
            }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <returns></returns>
    private static string erstelleLabelGKP(string strRechNr, int iDokTyp, out string strOutPath, out string strOutPathRet)
    {
        // Opens a VS_IDENT of its own for erstelleLabel, which has none. getLabel calls the
        // five-argument overload directly with its own handle.
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            return erstelleLabelGKP(strRechNr, iDokTyp, out strOutPath, out strOutPathRet, VS_IDENT);
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strDokNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <param name="VS_IDENT"></param>
    /// <returns></returns>
    private static string erstelleLabelGKP(string strDokNr, int iDokTyp,
                                                out string strOutPath, out string strOutPathRet,
                                                DBDatei VS_IDENT)
    {
        // Every handle is declared before the try so the finally block can close and dispose those
        // that were opened, whichever return or exception ends the method. VSP_KOPF and VSP_POS
        // are opened only with Dorteno or for the export document, and VSKDHLRWGN only with
        // RundSObranor.
        AI_VersandBestellung VSK_KOPF_BEST = null;
        AI_Kunde Kunde = null;
        DBDatei VSK_KOPF = null;
        DBDatei VSP_KOPF = null; // nur bei Dorteno
        DBDatei VSP_POS = null;
        DBDatei VSKDHLRWGN = null;
        MiroRo.Basisdaten.AI_Firma Teilnehmer = null;
        strOutPath = string.Empty;
        strOutPathRet = string.Empty;
        try
        {
            // The header comes from VSK_RECH (index VSK_RN) for iDokTyp 1 and from VSK_LIEF
            // (VSK_LN) otherwise. A missing file or document returns an empty ident without an
            // exception.
            VSK_KOPF = iDokTyp == 1 ? new DBDatei("VSK_RECH") : new DBDatei("VSK_LIEF");
            if (!VSK_KOPF.isValid())
            {
                return string.Empty;
            }
            if (iDokTyp == 1) { VSK_KOPF.select("VSK_RN"); } else { VSK_KOPF.select("VSK_LN"); }
            if (VSK_KOPF.HISSeek(strDokNr) != DBDatei.SUCCESS)
            {
                return string.Empty;
            }
            // VS_KOSTEN selects the Versandart. It supplies product, participation, credentials,
            // dimensions, weight and the export switches used below.
            AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_KOPF.GetInt("VS_KOSTEN"));

            // The order named by the header's BESTNR supplies the selling branch and the shop ID.
            // An order that is not stored returns an empty ident.
            VSK_KOPF_BEST = new AI_VersandBestellung(VSK_KOPF.GetStr("BESTNR"));
            if (!VSK_KOPF_BEST.IstPersistent())
            {
                return string.Empty;
            }

            NorveTor.Adresse SendAdresse = new NorveTor.Adresse();

            NorveTor.Adresse RetourenAdresse = null;

            // A non-empty return participation from the Versandart means a return label is ordered
            // together with the shipping label. In the dorraTor setup it is replaced below by a
            // value from VSDHLRET or VSDHLAPI.
            string strRetaurenTeilnahme = vsart.m_strDHL_TeilnahmeRet.Trim();

            // The order's selling branch (VerkFil) is the sender outside Dorteno. With Dorteno its
            // second name line still serves as the sender company, but address and firm come from
            // the branch of the position found for the document.
            using (MiroRo.Basisdaten.AI_Filiale Versandfiliale = MiroRo.Basisdaten.AI_Filiale.getObject(VSK_KOPF_BEST.getVerkFil().Trim()))
            {
                if (!Versandfiliale.isValid())
                {
                    return string.Empty;
                }

                if (AI_Einstellungen.Dorteno)
                {
                    VSP_KOPF = new DBDatei("VSP_RECH");
                    if (!VSP_KOPF.isValid())
                    {
                        return string.Empty;
                    }

                    // The document number is sought in VSP_RECH on VSP_RNP; the position found
                    // there supplies the POS used in the next key.
                    VSP_KOPF.select("VSP_RNP");
                    if (VSP_KOPF.HISSeek(strDokNr) != DBDatei.SUCCESS)
                    {
                        return string.Empty;
                    }

                    VSP_POS = new DBDatei("VSP_BEST");
                    if (!VSP_POS.isValid())
                    {
                        return string.Empty;
                    }
                    VSP_POS.select("VSP_BNP");
                    // The VSP_BEST key is BESTNR followed by POS. An empty FILIALE there falls
                    // back to the order's selling branch.
                    if (VSP_POS.HISSeek(VSK_KOPF.GetStr("BESTNR") + VSP_KOPF.GetStr("POS")) != DBDatei.SUCCESS)
                    {
                        return string.Empty;
                    }
                    string strFil = VSP_POS.GetTrim("FILIALE").Trim();
                    if (strFil.Length == 0)
                    {
                        strFil = VSK_KOPF_BEST.getVerkFil().Trim();
                    }
                    using (MiroRo.Basisdaten.AI_Filiale VersandfilialeVSP = MiroRo.Basisdaten.AI_Filiale.getObject(strFil))
                    {
                        if (!VersandfilialeVSP.isValid())
                        {
                            return string.Empty;
                        }
                        // The firm of that branch becomes Teilnehmer. It supplies the sender
                        // address and, in the dorraTor setup, the number at the start of the
                        // VSDHLAPI and VSDHLRET keys.
                        Teilnehmer = MiroRo.Basisdaten.AI_Firma.getObject(VersandfilialeVSP.getFirma());
                        if (!Teilnehmer.IstPersistent())
                        {
                            return string.Empty;
                        }
                    }
                    // With Dorteno, the sender company is the shipping branch's second name, and
                    // the participating firm appears as "c/o"; if the branch has no second name,
                    // the firm's name is used as the company instead. City, postcode, country and
                    // street always come from the firm.
                    SendAdresse.Firma = Versandfiliale.getName2().Trim();
                    if (SendAdresse.Firma.Length == 0)
                    {
                        SendAdresse.Firma = Teilnehmer.getName2().Trim();
                    }
                    else
                    {
                        SendAdresse.Name = "c/o " + Teilnehmer.getName2().Trim();
                    }
                    SendAdresse.Ort = Teilnehmer.getOrt().Trim();
                    SendAdresse.PLZ = Teilnehmer.getPLZ().Trim();
                    string strLKZAlpha2;
                    string strLKZAlpha3;
                    // The country code is resolved in three steps: the firm's own country, else
                    // the system country, else the fixed 'DE'. The alpha-3 code below follows the
                    // same order, with 'DEU' as the last step.
                    if (AI_Einstellungen.ErmittleLandISO_Alpha2(Teilnehmer.getLand().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
                    {
                        SendAdresse.LKZ = strLKZAlpha2;
                    }
                    else
                    {
                        SendAdresse.LKZ = "DE";
                    }
                    if (AI_Einstellungen.ErmittleLandISO_Alpha3(Teilnehmer.getLand().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
                    {
                        SendAdresse.LandesISOCodeAlpha3 = strLKZAlpha3;
                    }
                    else
                    {
                        SendAdresse.LandesISOCodeAlpha3 = "DEU";
                    }
                    // The street is split by the rules for the alpha-2 code just found, so LKZ
                    // must be set before this call.
                    getDHLStrasseHausNr(SendAdresse.LKZ, Teilnehmer.getStrasse().Trim(), out SendAdresse.Strasse, out SendAdresse.Hausnummer);
                }
                else
                {
                    // Outside Dorteno the branch's first name line is the company, its second line
                    // the name, and the whole address is that of the selling branch.
                    SendAdresse.Firma = Versandfiliale.getName1().Trim();
                    SendAdresse.Name = Versandfiliale.getName2().Trim();
                    SendAdresse.Ort = Versandfiliale.getOrt().Trim();
                    SendAdresse.PLZ = Versandfiliale.getPLZ().Trim();
                    string strLKZAlpha2;
                    string strLKZAlpha3;
                    if (AI_Einstellungen.ErmittleLandISO_Alpha2(Versandfiliale.getLand().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
                    {
                        SendAdresse.LKZ = strLKZAlpha2;
                    }
                    else
                    {
                        SendAdresse.LKZ = "DE";
                    }
                    if (AI_Einstellungen.ErmittleLandISO_Alpha3(Versandfiliale.getLand().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
                    {
                        SendAdresse.LandesISOCodeAlpha3 = strLKZAlpha3;
                    }
                    else
                    {
                        SendAdresse.LandesISOCodeAlpha3 = "DEU";
                    }
                    getDHLStrasseHausNr(SendAdresse.LKZ, Versandfiliale.getStrasse().Trim(), out SendAdresse.Strasse, out SendAdresse.Hausnummer);
                }

                // The return address is the sender address. It stays null when no return
                // participation is set, and the request then gets no return address.
                if (strRetaurenTeilnahme.Length > 0)
                {
                    RetourenAdresse = new NorveTor.Adresse();
                    RetourenAdresse = SendAdresse;
                }

                // KUND_NR of the header selects the customer; an invalid customer returns an empty
                // ident.
                Kunde = new AI_Kunde(VSK_KOPF.GetStr("KUND_NR"));
                if (!Kunde.istGueltig())
                {
                    return string.Empty;
                }
                NorveTor.Adresse Empfaenger = new NorveTor.Adresse();
                // LIEFERADR chooses between the customer's separate delivery address, read through
                // the getters ending in L, and the main address.
                if (VSK_KOPF.GetBool("LIEFERADR"))
                {
                    Empfaenger.Firma = Kunde.getFirmaL().Trim();
                    Empfaenger.Vorname = Kunde.getName1L().Trim();
                    Empfaenger.Name = Kunde.getName2L().Trim();

                    string strZusatzL = Kunde.getZusatzL().Trim();
                    string strStraßeL = Kunde.getStrasseL().Trim();

                    string strPackstationNr = string.Empty;
                    // Every digit of the delivery address addition is collected into one string,
                    // e.g. 'Postnr 123 456 789' gives '123456789'. Any digit counts, so
                    // 'Hinterhaus 2' also yields '2', which becomes the Postnummer.
                    if (strZusatzL.Length > 0)
                    {
                        for (int i = 0; i < strZusatzL.Length; i++)
                        {
                            if (char.IsDigit(strZusatzL[i]))
                            {
                                strPackstationNr = strPackstationNr + strZusatzL[i].ToString();
                            }
                        }
                    }
                    // The address type changes only when the street also contains PACKSTATION,
                    // POSTFILIALE or PARCELSHOP in any letter case, checked in that order. Without
                    // such a word the address keeps its initial type even though a Postnummer was
                    // set.
                    if (strPackstationNr != string.Empty)
                    {
                        Empfaenger.Postnummer = strPackstationNr;
                        if (strStraßeL.ToUpper().IndexOf("PACKSTATION", 0) >= 0)
                        {
                            Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Packstation;
                        }
                        else if (strStraßeL.ToUpper().IndexOf("POSTFILIALE", 0) >= 0)
                        {
                            Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Postfiliale;
                        }
                        else if (strStraßeL.ToUpper().IndexOf("PARCELSHOP", 0) >= 0)
                        {
                            Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Parcelshop;
                        }
                    }
                    Empfaenger.Ort = Kunde.getOrtL().Trim();
                    Empfaenger.PLZ = Kunde.getPLZL().Trim();
                    string strLKZAlpha2;
                    string strLKZAlpha3;
                    if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLandL().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
                    {
                        Empfaenger.LKZ = strLKZAlpha2;
                    }
                    else
                    {
                        Empfaenger.LKZ = "DE";
                    }
                    if (AI_Einstellungen.ErmittleLandISO_Alpha3(Kunde.getLandL().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
                    {
                        Empfaenger.LandesISOCodeAlpha3 = strLKZAlpha3;
                    }
                    else
                    {
                        Empfaenger.LandesISOCodeAlpha3 = "DEU";
                    }
                    // For an ordinary address the addition is sent, and the Versandart's
                    // replacement number fills an empty house number. For a Packstation,
                    // Postfiliale or Parcelshop the number split from the street becomes AdressID,
                    // e.g. 'Packstation 105' gives the street 'Packstation ' and AdressID '105'.
                    if (Empfaenger.AdressTyp == NorveTor.AdressTypEnum.Empfängeradresse)
                    {
                        getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasseL().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                        Empfaenger.Adresszusatz = strZusatzL.Trim();
                        if (Empfaenger.Hausnummer.Trim().Length == 0 && vsart.m_strErsatzHausNr != null && vsart.m_strErsatzHausNr != string.Empty)
                        {
                            Empfaenger.Hausnummer = vsart.m_strErsatzHausNr;
                        }
                    }
                    else
                    {
                        getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasseL().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                        Empfaenger.AdressID = Empfaenger.Hausnummer;
                    }
                    // The e-mail is exported only when the Versandart allows it. The
                    // delivery-address e-mail comes first, and the main e-mail is used when that
                    // is empty.
                    if (vsart.m_bMailExport)
                    {
                        string strMail = Kunde.getEmailL().Trim();
                        if (strMail.Length == 0)
                        {
                            strMail = Kunde.getEmail().Trim();
                        }
                        Empfaenger.EmailAdresse = strMail;
                    }
                    // Phone numbers are tried in the order delivery phone, delivery mobile, main
                    // phone, main mobile, and the first non-empty one is sent.
                    if (vsart.m_bTelefonExport)
                    {
                        string strTel = Kunde.getTelefon1L().Trim();
                        if (strTel.Length == 0)
                        {
                            strTel = Kunde.getMobilTelL().Trim();
                        }
                        if (strTel.Length == 0)
                        {
                            strTel = Kunde.getTelefon1().Trim();
                        }
                        if (strTel.Length == 0)
                        {
                            strTel = Kunde.getMobilTel().Trim();
                        }
                        Empfaenger.Telefonnummer = strTel;
                    }
                }
                else
                {
                    // The main address gets no Packstation handling. Its addition is sent as it
                    // is, and only the e-mail and phone of the main record are used.
                    Empfaenger.Firma = Kunde.getFirma().Trim();
                    Empfaenger.Name = Kunde.getName2().Trim();
                    Empfaenger.Vorname = Kunde.getName1().Trim();
                    Empfaenger.Adresszusatz = Kunde.getZusatz().Trim();
                    Empfaenger.Ort = Kunde.getOrt().Trim();
                    Empfaenger.PLZ = Kunde.getPLZ().Trim();
                    string strLKZAlpha2;
                    string strLKZAlpha3;
                    if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLand().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
                    {
                        Empfaenger.LKZ = strLKZAlpha2;
                    }
                    else
                    {
                        Empfaenger.LKZ = "DE";
                    }
                    if (AI_Einstellungen.ErmittleLandISO_Alpha3(Kunde.getLand().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                        AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
                    {
                        Empfaenger.LandesISOCodeAlpha3 = strLKZAlpha3;
                    }
                    else
                    {
                        Empfaenger.LandesISOCodeAlpha3 = "DEU";
                    }
                    getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasse().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                    if (Empfaenger.Hausnummer.Trim().Length == 0 && vsart.m_strErsatzHausNr != null && vsart.m_strErsatzHausNr != string.Empty)
                    {
                        Empfaenger.Hausnummer = vsart.m_strErsatzHausNr;
                    }
                    if (vsart.m_bMailExport)
                    {
                        Empfaenger.EmailAdresse = Kunde.getEmail().Trim();
                    }
                    if (vsart.m_bTelefonExport)
                    {
                        string strTel = Kunde.getTelefon1().Trim();
                        if (strTel.Length == 0)
                        {
                            strTel = Kunde.getMobilTel().Trim();
                        }
                        Empfaenger.Telefonnummer = strTel;
                    }
                }

                // Label and return label are written into the temporary print folder under names
                // derived from the document number, so a later getLabel finds them there.
                string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
                string strPDFFileName = AI_VersandBestellung.getPDFFileNameLabel(strDokNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
                string strPDFFileNameRet = AI_VersandBestellung.getPDFFileNameLabelRet(strDokNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
                // The account number (EKP) is the Versandart's when set, else the global DHL EKP
                // setting. In the dorraTor setup the VSDHLAPI value replaces it below.
                string strDHL_Abrechnungsnr = vsart.m_strGKPAbrechnungsnr.Trim();
                if (strDHL_Abrechnungsnr.Length == 0)
                {
                    strDHL_Abrechnungsnr = AI_Einstellungen.VersandDHLGKP_EKP;
                }
                string strProduct = vsart.m_strDHL_Produkt;


                string strTeilnahme = vsart.m_strDHL_Teilnahme;


                // Abrechnungsnummer ermitteln
                if (AI_Einstellungen.dorraTor)
                {
                    // This branch needs Teilnehmer, which only the Dorteno branch sets, so the
                    // dorraTor setup without Dorteno always ends in this exception.
                    if (Teilnehmer == null || !Teilnehmer.IstPersistent()) // ist schon geprüft, sollte nicht vorkommen
                    {
                        throw new ApplicationException("Keine Teilnahme gefunden.");
                    }
                    try
                    {
                        using (DBDatei VSDHLAPI = new DBDatei("VSDHLAPI"))
                        {
                            if (VSDHLAPI.isValid())
                            {
                                VSDHLAPI.select("VSDHLAPI");
                                int iIShopID = 0;
                                try
                                {
                                    // The shop ID is used as a number here; a value
                                    // Convert.ToInt32 cannot read counts as shop 0.
                                    iIShopID = Convert.ToInt32(VSK_KOPF_BEST.getIShopID());
                                }
                                catch (Exception ex)
                                {
                                    iIShopID = 0;
                                }
                                // The key is the firm number, the shop ID padded with zeros to the
                                // ISHOP width, and the 2nd and 3rd characters of the product code.
                                // For a 3-wide ISHOP field, shop 5 and product 'V07PAK', it ends
                                // in '005' followed by '07'.
                                string strFormatISHOP = string.Format("{{0:D0{0}}}", VSDHLAPI.GetFeldLen("ISHOP"));
                                string strKey = Teilnehmer.getNummer().Trim() +
                                                string.Format(strFormatISHOP, iIShopID);
                                // If the shop-specific entry is missing, shop 0 is tried next.
                                // Shop 17 gets no such fallback and throws instead. strKey keeps
                                // whichever key matched and is reused below for the return
                                // product.
                                if (VSDHLAPI.HISSeek(strKey + strProduct.Substring(1, 2)) != DBDatei.__r4success)
                                {
                                    if (iIShopID == 17)
                                    {
                                        // ohne Otto nicht erlaubt
                                        throw new ApplicationException("Keine Teilnahme für OTTO gefunden.");
                                    }
                                    else
                                    {
                                        strKey = Teilnehmer.getNummer().Trim() +
                                                string.Format(strFormatISHOP, 0);
                                        if (VSDHLAPI.HISSeek(strKey + strProduct.Substring(1, 2)) != DBDatei.__r4success)
                                        {
                                            throw new ApplicationException("Keine Teilnahme gefunden.");
                                        }
                                    }
                                }
                                // The matched record supplies both the EKP and the participation;
                                // either one being empty is an error.
                                strDHL_Abrechnungsnr = VSDHLAPI.GetTrim("EKP");
                                if (strDHL_Abrechnungsnr.Length == 0)
                                {
                                    throw new ApplicationException("Keine EKP gefunden.");
                                }
                                strTeilnahme = VSDHLAPI.GetTrim("TEILNAHME");
                                if (strTeilnahme.Length == 0)
                                {
                                    throw new ApplicationException("Keine Teilnahme gefunden.");
                                }

                                // ggf Retoure
                                if (strRetaurenTeilnahme.Length > 0)
                                {
                                    // For product V53WPAK the return participation is a receiver
                                    // ID from VSDHLRET. Its key is the firm number, the padded
                                    // shop ID and the recipient's alpha-3 country, with the same
                                    // fallback to shop 0, so Empfaenger must be complete before
                                    // this point.
                                    if (strProduct.Trim() == "V53WPAK")
                                    {
                                        using (DBDatei DHLRWGN = new DBDatei("VSDHLRET"))
                                        {
                                            if (DHLRWGN.isValid())
                                            {
                                                DHLRWGN.select("VSDHLRET");

                                                string strFormatISHOPA = string.Format("{{0:D0{0}}}", DHLRWGN.GetFeldLen("ISHOP"));
                                                string strKeyA = Teilnehmer.getNummer().Trim() +
                                                                 string.Format(strFormatISHOPA, iIShopID);

                                                if (DHLRWGN.HISSeek(strKeyA + Empfaenger.LandesISOCodeAlpha3) != DBDatei.__r4success)
                                                {
                                                    strKeyA = Teilnehmer.getNummer().Trim() +
                                                              string.Format(strFormatISHOPA, 0);
                                                    if (DHLRWGN.HISSeek(strKeyA + Empfaenger.LandesISOCodeAlpha3) != DBDatei.__r4success)
                                                    {
                                                        throw new ApplicationException("Keine Receiver-ID für das Rücksendelabel gefunden.");
                                                    }
                                                }
                                                strRetaurenTeilnahme = DHLRWGN.GetTrim("RECEIVERID");
                                                if (strRetaurenTeilnahme.Length == 0)
                                                {
                                                    throw new ApplicationException("Keine Receiver-ID für das Rücksendelabel gefunden.");
                                                }

                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Other products use a second VSDHLAPI entry for the
                                        // return product, V07PAK when the Versandart names none,
                                        // under the same firm and shop key. Its EKP must equal the
                                        // shipping EKP, and its TEILNAHME becomes the return
                                        // participation.
                                        string strRetProduct = vsart.m_strDHL_ProduktRet.Trim();
                                        if (strRetProduct.Length == 0)
                                        {
                                            strRetProduct = "V07PAK";
                                        }
                                        if (VSDHLAPI.HISSeek(strKey + strRetProduct.Substring(1, 2)) != DBDatei.__r4success)
                                        {
                                            throw new ApplicationException("Keine Teilnahme für Retoure gefunden.");
                                        }
                                        else
                                        {
                                            if (strDHL_Abrechnungsnr.Trim() != VSDHLAPI.GetTrim("EKP"))
                                            {
                                                throw new ApplicationException("Die EKP des Retourenlabels weicht ab von der EKP des Versandlabels.");
                                            }
                                        }
                                        strRetaurenTeilnahme = VSDHLAPI.GetTrim("TEILNAHME");
                                        if (strRetaurenTeilnahme.Length == 0)
                                        {
                                            throw new ApplicationException("Keine Teilnahme für Retoure gefunden.");
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // All exceptions are rethrown. An ApplicationException reaches the caller,
                        // while any other error ends in the method's general catch and an empty
                        // ident; for example, a product code shorter than three characters makes
                        // Substring throw.
                        throw;
                    }
                }

                // The Versandart's user and password are the starting point, and the branches
                // below may replace them.
                string strGKPBenutzer = vsart.m_strBenutzer.Trim();
                string strGKPPwd = vsart.m_strBenuPwd.Trim();
                if (AI_Einstellungen.dorraTor)
                {
                    // In the dorraTor setup the credentials always come from VSDHLEKP for the
                    // EKP found above. If that lookup finds nothing, the user and password become
                    // empty rather than keeping the Versandart values.
                    getUserPassCyvimex(strDHL_Abrechnungsnr, ref strGKPBenutzer, ref strGKPPwd);
                }
                else if (strGKPBenutzer.Length == 0 || strGKPPwd.Length == 0)
                {
                    // Outside dorraTor the Versandart's user and password are used when both are
                    // set; otherwise the general DHL pair from getUserPass(6) is used.
                    getUserPass(6, out strGKPBenutzer, out strGKPPwd);
                }

                // Dimensions of 0 or less become 1, and the dorraTor setup overrides all three
                // further down.
                int iPaketlaenge = vsart.m_iPkt_Laenge > 0 ? vsart.m_iPkt_Laenge : 1;
                int iPaketBreite = vsart.m_iPkt_Breite > 0 ? vsart.m_iPkt_Breite : 1;
                int iPaketHoehe = vsart.m_iPkt_Hoehe > 0 ? vsart.m_iPkt_Hoehe : 1;

                bool bLagerUebergabe = false;
                List<NorveTor.DHLExportDocumentPosition> listPositionen = null;


                // The same VS_KOSTEN value also serves as the payment type; cash on delivery is
                // when it equals ZAHLART_NACHNAHME.
                int iRechZahlart = VSK_KOPF.GetInt("VS_KOSTEN");
                // double.MaxValue marks the shipping amount as not yet read. The export-document
                // block below reads VS_BETRAG itself when the value is still MaxValue.
                double dRechBetrag = double.MaxValue;

                double dRechWarenwert = 0d;

                // A configured weight is rounded by Convert.ToInt32, which rounds halves to even:
                // 2.5 becomes 2 and 3.5 becomes 4. A weight of 0 or less is sent as 0.
                int iGewicht = vsart.m_dDHLGewicht > 0d ? Convert.ToInt32(vsart.m_dDHLGewicht) : 0;

                // Article weights and the goods value are computed when the Versandart takes
                // weights from articles or the order is cash on delivery. The computed weight
                // replaces the configured one only in the first case.
                if (vsart.m_bGewichtAusArtikel || iRechZahlart == AI_VersandBestellung.ZAHLART_NACHNAHME || bLagerUebergabe)
                {
                    int iTmpGewicht = 0;
                    bool bBerechnet = false;
                    if (bLagerUebergabe)
                    {
                        bBerechnet = berechneGewichtUndPreis(strDokNr, iDokTyp, ref iTmpGewicht, ref dRechWarenwert, ref listPositionen, true);
                    }
                    else
                    {
                        bBerechnet = berechneGewichtUndPreis(strDokNr, iDokTyp, ref iTmpGewicht, ref dRechWarenwert);
                    }

                    if (bBerechnet && vsart.m_bGewichtAusArtikel)
                    {
                        // The summed article weight is divided by 1000 and rounded up: 2500 gives
                        // 3, 3000 gives 3 and 0 stays 0.
                        iGewicht = iTmpGewicht / 1000;
                        if (iTmpGewicht > 0 && iTmpGewicht % 1000 > 0)
                        {
                            iGewicht = iGewicht + 1;
                        }
                    }

                    // The goods value adds up the position totals (GESAMT) and the shipping amount
                    // VS_BETRAG. For cash on delivery, the NACHNAHME surcharge from VALDEZA.INI
                    // is also added, with a default of 0.
                    dRechBetrag = VSK_KOPF.GetDouble("VS_BETRAG");
                    if (iRechZahlart == AI_VersandBestellung.ZAHLART_NACHNAHME) // 3
                    {
                        dRechBetrag = dRechBetrag + MiroRo.MiroRoNET.GetIni("RECHNUNG", "NACHNAHME", 0d, Path.Combine(DBCode.GetUSER(), "VALDEZA.INI"));
                    }
                    dRechWarenwert = dRechWarenwert + dRechBetrag;
                }

                NorveTor.BankverbindungNachnahme Nachnahmeempfaenger = new NorveTor.BankverbindungNachnahme();
                if (AI_Einstellungen.dorraTor)
                {
                    // In the dorraTor setup the parcel size is always sent as 40 x 30 x 15,
                    // replacing both the configured dimensions and the fallback of 1.
                    iPaketlaenge = 40;
                    iPaketBreite = 30;
                    iPaketHoehe = 15;
                }

                string strReferenzNr = null;
                // The VSP_RWGN lookup is optional. Any error, including a file that cannot be
                // opened, leaves strReferenzNr null, and the plain document number is sent.
                if (AI_Einstellungen.RundSObranor)
                {
                    try
                    {
                        VSKDHLRWGN = new DBDatei("VSP_RWGN");
                        VSKDHLRWGN.select("VSP_RWGN");
                        if (VSKDHLRWGN.HISSeek(strDokNr) == DBCode.__r4success)
                        {
                            int iRwgNr = VSKDHLRWGN.GetInt("CONTAINER");
                            if (iRwgNr > 0)
                            {
                                // With RundSObranor and a container number above 0, the reference
                                // sent is the document number + " -- " + container number;
                                // otherwise it is the plain document number.
                                strReferenzNr = strDokNr + " -- " + iRwgNr.ToString();
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                    }

                }

                string strShipping = null;
                if (!AI_Einstellungen.dorraTor)
                {
                    // A separate sender reference is sent only outside the dorraTor setup,
                    // and only when one is configured.
                    if (vsart.m_strDHL_Sender != null && vsart.m_strDHL_Sender.Trim().Length > 0)
                    {
                        strShipping = vsart.m_strDHL_Sender.Trim();
                    }
                }

                NorveTor.DHLExportDokument zollInfo = null;
                if (bLagerUebergabe)
                {
                    zollInfo = new NorveTor.DHLExportDokument();
                    zollInfo.strOrtDerEinlieferung = SendAdresse.Ort;
                    zollInfo.strRechnungsnummer = strDokNr;
                    // If the weight block above did not run, the shipping amount is read here,
                    // including the cash-on-delivery surcharge, so the export document always gets
                    // a real amount.
                    if (dRechBetrag == double.MaxValue)
                    {
                        dRechBetrag = VSK_KOPF.GetDouble("VS_BETRAG");
                        if (iRechZahlart == AI_VersandBestellung.ZAHLART_NACHNAHME) // 3
                        {
                            dRechBetrag = dRechBetrag + MiroRo.MiroRoNET.GetIni("RECHNUNG", "NACHNAHME", 0d, Path.Combine(DBCode.GetUSER(), "VALDEZA.INI"));
                        }
                    }
                    zollInfo.dVersandkosten = dRechBetrag;
                    zollInfo.listPositionen = listPositionen;

                    if (VSP_KOPF == null || !VSP_KOPF.isValid())
                    {
                        VSP_KOPF = new DBDatei("VSP_RECH");
                    }
                    VSP_KOPF.select("VSP_RNP");

                }

                // The return EKP and the return reference (the document number) are sent only with
                // a return participation. The reference is the container variant when one was
                // built. The label, and the return label if ordered, are saved in the temporary
                // folder under the names built above.
                NorveTor.resultStructure ret = NorveTor.DHLShipping3X.StartShipmentOrderRequest(strDHL_Abrechnungsnr, strProduct, strTeilnahme, strGKPBenutzer, strGKPPwd, strShipping,
                                                                                SendAdresse, Empfaenger,
                                                                                iGewicht, iPaketlaenge, iPaketBreite, iPaketHoehe,
                                                                                strReferenzNr == null ? strDokNr : strReferenzNr, strTmpDir, strPDFFileName, strPDFFileNameRet,
                                                                                strRetaurenTeilnahme.Length > 0 ? strDHL_Abrechnungsnr : string.Empty, strRetaurenTeilnahme,
                                                                                strRetaurenTeilnahme.Length > 0 ? strDokNr : string.Empty, RetourenAdresse,
                                                                                vsart.m_bGKPRetLblPDF, vsart.m_bGKPRetLblKeinAusdruck,
                                                                                Nachnahmeempfaenger, zollInfo, NorveTor.GeschaeftskundenversandWSV3.CreateShipmentOrderRequestLabelResponseType.URL);

                if (!ret.isOK)
                {
                    // The error text is the status text followed by each status message on a line
                    // of its own.
                    string meldung = ret.StatusText;
                    if (ret.StatusMessage != null)
                    {
                        foreach (string s in ret.StatusMessage)
                        {
                            meldung = meldung + "\n" + s;
                        }
                    }
                    throw new ApplicationException(meldung);
                }

                strOutPath = Path.Combine(strTmpDir, strPDFFileName);
                // A return label path is reported only when a return label was ordered and the
                // Versandart does not suppress its printing through m_bGKPRetLblKeinAusdruck.
                if (strRetaurenTeilnahme.Length > 0 && !vsart.m_bGKPRetLblKeinAusdruck)
                {
                    strOutPathRet = Path.Combine(strTmpDir, strPDFFileNameRet);
                }
                if (VS_IDENT.isValid())
                {
                    VS_IDENT.select("VS_IDREF");
                    VS_IDENT.SetAutoAZ(false);
                    if (VS_IDENT.NeuAppend() == DBDatei.SUCCESS && VS_IDENT.HISLock())
                    {
                        VS_IDENT.PutZero("BESTNR", VSK_KOPF.GetStr("BESTNR"));
                        VS_IDENT.Put("REFERENZNR", strDokNr);
                        VS_IDENT.Put("REF_TYP", iDokTyp == 1 ? "R" : "L");
                        // SYSTEM_ID is the creation time, from two-digit year down to
                        // milliseconds, 15 digits in all. For DHL labels the lookups in this class
                        // use IDENTCODE instead.
                        String strSystemID = DateTime.Now.ToString("yyMMddHHmmssfff");
                        VS_IDENT.Put("SYSTEM_ID", strSystemID);
                        VS_IDENT.Put("IDENTCODE", ret.Value);
                        if (ret.Value2 != null && ret.Value2 != string.Empty)
                        {
                            VS_IDENT.Put("IDENTRET", ret.Value2);
                            // DHLRETOURE is set only for product V53WPAK with a return ident, and
                            // getLabel then no longer reuses the label by its ID.
                            if (strProduct == "V53WPAK")
                            {
                                VS_IDENT.Put("DHLRETOURE", true);
                            }
                        }
                        VS_IDENT.Put("PLZ", Empfaenger.PLZ);
                        VS_IDENT.PutZero("VERSENDER", 6);
                        // The EKP is stored so that cancellation can later find the matching
                        // credentials through getUserPassCyvimex.
                        VS_IDENT.Put("EKP", strDHL_Abrechnungsnr);
                        VS_IDENT.SchreibeAZ();
                        VS_IDENT.unlock();
                        VS_IDENT.flush();
                    }
                }

                // The returned ident is the DHL shipment number, ret.Value, which is the same
                // value stored as IDENTCODE.
                return ret.Value;
            }
        }
        catch (ApplicationException)
        {
            // An ApplicationException carries the service or lookup message to the caller. Every
            // other exception gives an empty ident, and no record is written unless it was already
            // written before the exception.
            throw;
        }
        catch (Exception ex)
        {
            return string.Empty;
        }
        finally
        {
            // Each object is disposed, and each DBDatei closed, only if it was created, so early
            // returns are covered as well.
            if (VSK_KOPF_BEST != null) { VSK_KOPF_BEST.Dispose(); }
            if (Kunde != null) { Kunde.Dispose(); }
            if (Teilnehmer != null) { Teilnehmer.Dispose(); }
            if (VSK_KOPF != null)
            {
                if (VSK_KOPF.isValid())
                {
                    VSK_KOPF.close();
                }
                VSK_KOPF.Dispose();
            }
            if (VSP_KOPF != null)
            {
                if (VSP_KOPF.isValid())
                {
                    VSP_KOPF.close();
                }
                VSP_KOPF.Dispose();
            }
            if (VSP_POS != null)
            {
                if (VSP_POS.isValid())
                {
                    VSP_POS.close();
                }
                VSP_POS.Dispose();
            }
            if (VSKDHLRWGN != null)
            {
                if (VSKDHLRWGN.isValid())
                {
                    VSKDHLRWGN.close();
                }
                VSKDHLRWGN.Dispose();
            }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <returns></returns>
    private static string erstelleLabelOePost(string strRechNr, out string strOutPath, out string strOutPathRet)
    {
        // Opens VS_IDENT for the recording overload. erstelleLabel calls this one, and getLabel
        // calls the recording overload directly.
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            return erstelleLabelOePost(strRechNr, out strOutPath, out strOutPathRet, VS_IDENT);
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <param name="VS_IDENT"></param>
    /// <returns></returns>
    private static string erstelleLabelOePost(string strRechNr,
                                                out string strOutPath, out string strOutPathRet,
                                                DBDatei VS_IDENT)
    {
        // Only invoices are handled: the header is always read from VSK_RECH with index VSK_RN,
        // whatever number is passed.
        AI_VersandBestellung VSK_KOPF_BEST = null;
        AI_Kunde Kunde = null;
        DBDatei VSK_KOPF = null;
        DBDatei VSP_KOPF = null;
        DBDatei VSP_POS = null;

        strOutPath = string.Empty;
        strOutPathRet = string.Empty;
        try
        {
            VSK_KOPF = new DBDatei("VSK_RECH");
            if (!VSK_KOPF.isValid())
            {
                return string.Empty;
            }
            VSK_KOPF.select("VSK_RN");
            if (VSK_KOPF.HISSeek(strRechNr) != DBDatei.SUCCESS)
            {
                return string.Empty;
            }
            AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_KOPF.GetInt("VS_KOSTEN"));

            // The order supplies the selling branch, which is the sender here in every case, with
            // no Dorteno variant.
            VSK_KOPF_BEST = new AI_VersandBestellung(VSK_KOPF.GetStr("BESTNR"));
            if (!VSK_KOPF_BEST.IstPersistent())
            {
                return string.Empty;
            }

            NorveTor.Adresse SendAdresse = new NorveTor.Adresse();

            using (MiroRo.Basisdaten.AI_Filiale Versandfiliale = MiroRo.Basisdaten.AI_Filiale.getObject(VSK_KOPF_BEST.getVerkFil().Trim()))
            {
                if (!Versandfiliale.isValid())
                {
                    return string.Empty;
                }

                SendAdresse.Firma = Versandfiliale.getName1().Trim();
                SendAdresse.Name = Versandfiliale.getName2().Trim();
                SendAdresse.Ort = Versandfiliale.getOrt().Trim();
                SendAdresse.PLZ = Versandfiliale.getPLZ().Trim();
                string landVersStr = Versandfiliale.getLand().Trim();
                // The AT and AUT set for an empty country are overwritten by the lookups below,
                // whose failure branches give AT and AUT again. Unlike the DHL routine, there is
                // no fallback to the system country.
                if (landVersStr.Length == 0)
                {
                    SendAdresse.LKZ = "AT";
                    SendAdresse.LandesISOCodeAlpha3 = "AUT";
                }
                string strLKZAlpha2;
                string strLKZAlpha3;
                string strWoher2;
                if (AI_Einstellungen.ErmittleLandISO_Alpha2(landVersStr, out strLKZAlpha2, out strWoher2))
                {
                    SendAdresse.LKZ = strLKZAlpha2;
                }
                else
                {
                    SendAdresse.LKZ = "AT";
                }
                if (AI_Einstellungen.ErmittleLandISO_Alpha3(landVersStr, out strLKZAlpha3, out strWoher2))
                {
                    SendAdresse.LandesISOCodeAlpha3 = strLKZAlpha3;
                }
                else
                {
                    SendAdresse.LandesISOCodeAlpha3 = "AUT";
                }

                // The DHL street rules are used for Austrian Post too, applied by the sender's
                // alpha-2 code.
                getDHLStrasseHausNr(SendAdresse.LKZ, Versandfiliale.getStrasse().Trim(), out SendAdresse.Strasse, out SendAdresse.Hausnummer);


                Kunde = new AI_Kunde(VSK_KOPF.GetStr("KUND_NR"));
                if (!Kunde.istGueltig())
                {
                    return string.Empty;
                }

                // The recipient comes from getEmpfaenger with bReturn false. For carrier 8 it adds
                // the e-mail only when the Versandart exports mail.
                NorveTor.Adresse Empfaenger = getEmpfaenger(Kunde, VSK_KOPF.GetBool("LIEFERADR"), vsart, false);

                // The weight starts as the Versandart's standard weight. With article weights, a
                // positive total is divided by 1000, e.g. 1250 becomes 1.25, while 0 or a negative
                // total is used as it is.
                double fGewicht = vsart.m_dStandardGewicht;
                double dRechWarenwert = 0d;

                int iRechZahlart = VSK_KOPF.GetInt("VS_KOSTEN");

                if (vsart.m_bGewichtAusArtikel)
                {
                    double dTmpGewicht = 0d;
                    if (berechneGewichtUndPreis(strRechNr, 1, ref dTmpGewicht, ref dRechWarenwert) && vsart.m_bGewichtAusArtikel)
                    {
                        if (dTmpGewicht <= 0d)
                        {
                            fGewicht = dTmpGewicht;
                        }
                        else
                        {
                            fGewicht = dTmpGewicht / 1000d;
                        }
                    }
                }

                string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
                string strPDFFileName = AI_VersandBestellung.getPDFFileNameLabel(strRechNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
                string strPDFFileNameRet = AI_VersandBestellung.getPDFFileNameLabelRet(strRechNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr

                // Dimensions default to 20 x 15 x 15 when none are configured. The references sent
                // are 'Bestellung: ' with the order number and 'Rechnung: ' with the invoice
                // number, and the Versandart decides whether a return label is requested.
                NorveTor.resultStructure ret = NorveTor.PostATShipping.StartShipmentOrderRequest(
                    AI_Einstellungen.VersandOePostClientID,
                    AI_Einstellungen.VersandOePostOrgUnitID,
                    new Guid(AI_Einstellungen.VersandOePostOrgUnitGUID),
                    vsart.m_strOePostProduktCode,
                    SendAdresse, Empfaenger,
                    (decimal)fGewicht,
                    vsart.m_iPkt_Laenge > 0 ? vsart.m_iPkt_Laenge : 20, //  Länge
                    vsart.m_iPkt_Breite > 0 ? vsart.m_iPkt_Breite : 15, //  Breite
                    vsart.m_iPkt_Hoehe > 0 ? vsart.m_iPkt_Hoehe : 15, //  Höhe,
                    vsart.m_strOePostEtikettengroesse,       //  Labelgroesse,
                    vsart.m_strOePostPapierlayout,
                    strTmpDir, 
                    strPDFFileName, 
                    strPDFFileNameRet, 

                    "Bestellung: " + VSK_KOPF.GetTrim("BESTNR"), // Referenz

                    "Rechnung: " + strRechNr,

                    vsart.m_bOePostMitRetourenlabel,

                    true    // Nachverfolgung
                    );

                // Failure text: the status text plus each status message on a line of its own,
                // thrown as ApplicationException.
                if (!ret.isOK)
                {
                    string meldung = ret.StatusText;
                    if (ret.StatusMessage != null)
                    {
                        foreach (string s in ret.StatusMessage)
                        {
                            meldung = meldung + "\n" + s;
                        }
                    }
                    throw new ApplicationException(meldung);
                }

                strOutPath = Path.Combine(strTmpDir, strPDFFileName);
                // A return label path is given only when a return label was requested.
                if (vsart.m_bOePostMitRetourenlabel && strPDFFileNameRet.Trim().Length > 0)
                {
                    strOutPathRet = Path.Combine(strTmpDir, strPDFFileNameRet);
                }
                if (VS_IDENT.isValid())
                {
                    VS_IDENT.select("VS_IDREF");
                    VS_IDENT.SetAutoAZ(false);
                    // The record stores carrier 8, the Austrian Post ident as IDENTCODE and, when
                    // one was returned, the return ident as IDENTRET; no EKP is written.
                    if (VS_IDENT.NeuAppend() == DBDatei.SUCCESS && VS_IDENT.HISLock())
                    {
                        VS_IDENT.PutZero("BESTNR", VSK_KOPF.GetStr("BESTNR"));
                        VS_IDENT.Put("REFERENZNR", strRechNr);
                        VS_IDENT.Put("REF_TYP", "R");
                        String strSystemID = DateTime.Now.ToString("yyMMddHHmmssfff");
                        VS_IDENT.Put("SYSTEM_ID", strSystemID);
                        VS_IDENT.Put("IDENTCODE", ret.Value);
                        if (ret.Value2 != null && ret.Value2 != string.Empty)
                        {
                            VS_IDENT.Put("IDENTRET", ret.Value2);
                        }
                        VS_IDENT.Put("PLZ", Empfaenger.PLZ);
                        VS_IDENT.PutZero("VERSENDER", 8);
                        VS_IDENT.SchreibeAZ();
                        VS_IDENT.unlock();
                        VS_IDENT.flush();
                    }
                }
                return ret.Value;
            }
        }
        catch (ApplicationException)
        {
            // As in the DHL routine, an ApplicationException is passed on and any other exception
            // gives an empty ident.
            throw;
        }
        catch (Exception ex)
        {
            return string.Empty;
        }
        finally
        {
            if (VSK_KOPF_BEST != null) { VSK_KOPF_BEST.Dispose(); }
            if (Kunde != null) { Kunde.Dispose(); }
            if (VSK_KOPF != null)
            {
                if (VSK_KOPF.isValid())
                {
                    VSK_KOPF.close();
                }
                VSK_KOPF.Dispose();
            }
            if (VSP_KOPF != null)
            {
                if (VSP_KOPF.isValid())
                {
                    VSP_KOPF.close();
                }
                VSP_KOPF.Dispose();
            }
            if (VSP_POS != null)
            {
                if (VSP_POS.isValid())
                {
                    VSP_POS.close();
                }
                VSP_POS.Dispose();
            }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="bReturn"></param>
    /// <returns></returns>
    private static string erstelleLabelDPD(string strRechNr, out string strOutPath, bool bReturn = false)
    {
        // Positions VSK_RECH on the invoice before calling the core overload, which reads all
        // header fields from the current record. An unknown invoice returns empty.
        strOutPath = string.Empty;
        // Rechnung vorhanden?
        using (DBDatei VSK_RECH = new DBDatei("VSK_RECH"))
        {
            if (VSK_RECH.isValid())
            {
                VSK_RECH.select("VSK_RN");
                if (VSK_RECH.HISSeek(strRechNr) == DBDatei.SUCCESS)
                {
                    using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
                    {
                        return erstelleLabelDPD(out strOutPath, false, bReturn, VSK_RECH, VS_IDENT);
                    }
                }
            }
        }
        return string.Empty;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strOutPath"></param>
    /// <param name="bReturn"></param>
    /// <returns></returns>
    private static string erstelleLabelDPD(out string strOutPath, bool bNurPruefen, bool bReturn, DBDatei VSK_RECH, DBDatei VS_IDENT)
    {
        // VSK_RECH must already stand on the invoice record, because RECHNR, VS_KOSTEN, BESTNR,
        // KUND_NR and LIEFERADR are read from it without a seek. VS_IDENT is written only when a
        // shipping label is really created.
        AI_VersandBestellung VSK_KOPF_BEST = null;
        AI_Kunde Kunde = null;

        strOutPath = string.Empty;
        string strDokNr = VSK_RECH.GetStr("RECHNR");
        try
        {
            AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_RECH.GetInt("VS_KOSTEN"));

            VSK_KOPF_BEST = new AI_VersandBestellung(VSK_RECH.GetStr("BESTNR"));
            if (!VSK_KOPF_BEST.IstPersistent())
            {
                return string.Empty;
            }

            Kunde = new AI_Kunde(VSK_RECH.GetStr("KUND_NR"));
            if (!Kunde.istGueltig())
            {
                return string.Empty;
            }
            // The product number comes from m_strDPD for shipping or from m_strDPD_NN for the
            // return. Unreadable text falls back to 1 for shipping and 0 for the return, and a
            // return product of 0 means no return label, so an empty string is returned.
            int iDPD = bReturn ? 0 : 1;

            try
            {
                iDPD = Convert.ToInt32(bReturn ? vsart.m_strDPD_NN : vsart.m_strDPD);
            }
            catch (Exception ex)
            {
                iDPD = bReturn ? 0 : 1;
            }
            if (bReturn && iDPD == 0)
            {
                return string.Empty;
            }

            AI_VersandParam.DPD_Produkt dpdProd = bReturn ?
                                                    AI_VersandParam.getDPDReturnProdukt(iDPD) :
                                                    AI_VersandParam.getDPDProdukt(iDPD);
            // The product determines the DPD service type, and its istNachnahme flag switches cash
            // on delivery on below.
            NorveTor.DPDCloudService.ShipServiceType strProduct = dpdProd.Produkt;


            NorveTor.DPDZugangsdaten DPDZugang = new NorveTor.DPDZugangsdaten();
            try
            {
                // In the dorraTor setup the user number and token come from VSDPDAPI. The key
                // needs the shipping branch, taken from the position found by seeking the invoice
                // in VSP_RECH and then in VSP_BEST, with the selling branch as fallback. Missing
                // files or records return an empty ident.
                if (AI_Einstellungen.dorraTor)
                {
                    try
                    {
                        using (DBDatei VSDPDAPI = new DBDatei("VSDPDAPI"))
                        {
                            if (VSDPDAPI.isValid())
                            {
                                VSDPDAPI.select("VSDPDAPI");
                                DBDatei VSK_KOPF_POS = null;
                                DBDatei VS_POS = null;
                                MiroRo.Basisdaten.AI_Filiale Versandfiliale = null;
                                try
                                {
                                    VSK_KOPF_POS = new DBDatei("VSP_RECH");
                                    if (!VSK_KOPF_POS.isValid())
                                    {
                                        return string.Empty;
                                    }
                                    VSK_KOPF_POS.select("VSP_RNP");
                                    if (VSK_KOPF_POS.HISSeek(strDokNr) != DBDatei.SUCCESS)
                                    {
                                        return string.Empty;
                                    }

                                    VS_POS = new DBDatei("VSP_BEST");
                                    if (!VS_POS.isValid())
                                    {
                                        return string.Empty;
                                    }
                                    VS_POS.select("VSP_BNP");

                                    if (VS_POS.HISSeek(VSK_RECH.GetStr("BESTNR") + VSK_KOPF_POS.GetStr("POS")) != DBDatei.SUCCESS)
                                    {
                                        return string.Empty;
                                    }

                                    // The shop ID is used as text in the first two attempts, so it
                                    // enters the key exactly as the order stores it.
                                    string strIShopID = VSK_KOPF_BEST.getIShopID();
                                    string strVersandFiliale = VS_POS.GetTrim("FILIALE").Trim();
                                    if (strVersandFiliale.Length == 0)
                                    {
                                        strVersandFiliale = VSK_KOPF_BEST.getVerkFil().Trim();
                                    }

                                    // 1. Versuch mit IShopID + Filiale
                                    bool bok = VSDPDAPI.HISSeek(strIShopID + strVersandFiliale) == DBCode.__r4success;

                                    if (!bok)
                                    {
                                        // 2. Versuch mit IShopID + 0 + Firma
                                        if (Versandfiliale == null)
                                        {
                                            Versandfiliale = MiroRo.Basisdaten.AI_Filiale.getObject(strVersandFiliale);
                                        }
                                        if (Versandfiliale.isValid())
                                        {
                                            // The zero block has the width of the FILIALE field,
                                            // e.g. '000' for width 3, so the key is the shop ID,
                                            // then '000', then the branch's firm number.
                                            string strKeyF = string.Format("{{0:D0{0}}}", VSDPDAPI.GetFeldLen("FILIALE"));
                                            bok = VSDPDAPI.HISSeek(strIShopID + string.Format(strKeyF, 0) + Versandfiliale.getFirma().Trim()) == DBCode.__r4success;
                                        }
                                    }
                                    if (!bok)
                                    {
                                        // 3. Versuch mit 0 + Filiale
                                        string strKey = string.Format("{{0:D0{0}}}", VSDPDAPI.GetFeldLen("ISHOP"));
                                        // Here the shop ID is replaced by zeros of the ISHOP
                                        // width, followed by the branch.
                                        bok = VSDPDAPI.HISSeek(string.Format(strKey, 0) + strVersandFiliale) == DBCode.__r4success;
                                    }

                                    if (!bok)
                                    {
                                        // 4. Versuch mit 0 + 0 + Firma
                                        string strKey = string.Format("{{0:D0{0}}}{{1:D0{1}}}",
                                                                        VSDPDAPI.GetFeldLen("ISHOP"), VSDPDAPI.GetFeldLen("FILIALE"));
                                        if (Versandfiliale == null)
                                        {
                                            Versandfiliale = MiroRo.Basisdaten.AI_Filiale.getObject(strVersandFiliale);
                                        }
                                        if (Versandfiliale.isValid())
                                        {
                                            // The double pattern gives two zero blocks, e.g.
                                            // '{0:D03}{1:D03}' produces '000000' for two fields 3
                                            // wide, followed by the firm number.
                                            bok = VSDPDAPI.HISSeek(string.Format(strKey, 0, 0) + Versandfiliale.getFirma().Trim()) == DBCode.__r4success;
                                        }
                                    }


                                    if (!bok)
                                    {
                                        throw new ApplicationException("Kein Eintrag für DPD gefunden.");
                                    }
                                    // The first attempt that matches supplies BENUTZER as the
                                    // numeric user number and KENNWORT as the token.
                                    DPDZugang.BenutzerNummer = VSDPDAPI.GetInt("BENUTZER");
                                    DPDZugang.BenutzerToken = VSDPDAPI.GetTrim("KENNWORT");
                                }
                                finally
                                {
                                    if (VSK_KOPF_POS != null)
                                    {
                                        if (VSK_KOPF_POS.isValid())
                                        {
                                            VSK_KOPF_POS.close();
                                        }
                                        VSK_KOPF_POS.Dispose();
                                    }
                                    if (VS_POS != null)
                                    {
                                        if (VS_POS.isValid())
                                        {
                                            VS_POS.close();
                                        }
                                        VS_POS.Dispose();
                                    }
                                    // The branch object is created only by attempt 2 or 4, and it
                                    // is disposed here together with the two position files.
                                    if (Versandfiliale != null)
                                    {
                                        Versandfiliale.Dispose();
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw;
                    }
                }
                else
                {
                    if (vsart.m_strBenutzer != null && vsart.m_strBenutzer.Trim().Length > 0)
                    {
                        // Outside dorraTor the Versandart's user and password are used when a user
                        // is set; otherwise the global DPD cloud settings are used.
                        DPDZugang.BenutzerNummer = Convert.ToInt32(vsart.m_strBenutzer.Trim());
                        DPDZugang.BenutzerToken = vsart.m_strBenuPwd.Trim();
                    }
                    else
                    {
                        DPDZugang.BenutzerNummer = Convert.ToInt32(AI_Einstellungen.VersandDPDCloud_Benutzer);
                        DPDZugang.BenutzerToken = AI_Einstellungen.VersandDPDCloud_Pwd;

                    }
                }
            }
            catch (Exception ex)
            {
                // An error while getting the credentials, such as a user number that is not
                // numeric, leaves user number 0 and an empty token, and the order is still sent.
                DPDZugang.BenutzerNummer = 0;
                DPDZugang.BenutzerToken = string.Empty;
            }


            // The recipient is built for shipping or return depending on bReturn, which decides
            // whether e-mail or phone is added.
            NorveTor.Adresse Empfaenger = getEmpfaenger(Kunde, VSK_RECH.GetBool("LIEFERADR"), vsart, bReturn);

            DateTime versDatum;
            if (vsart.m_iDPDDatumAdd == 9)
            {
                versDatum = new DateTime(2099, 1, 5, 0, 0, 0); // nur Test für Paket-Nr unter 1.000.000 
            }
            else
            {
                // The date is today plus the configured days, with a negative value counting as 0.
                // A Saturday is moved on by two days and a Sunday by one, so both land on the next
                // Monday. Example: an offset of 1 on a Friday gives Saturday, so now plus 3 days
                // is used.
                DateTime dt = DateTime.Now;
                versDatum = dt.AddDays(
                 (vsart.m_iDPDDatumAdd > 0 ? vsart.m_iDPDDatumAdd : 0));
                if (versDatum.DayOfWeek == DayOfWeek.Saturday)
                {
                    dt = DateTime.Now;
                    versDatum = dt.AddDays(2 + (vsart.m_iDPDDatumAdd > 0 ? vsart.m_iDPDDatumAdd : 0));
                }
                else if (versDatum.DayOfWeek == DayOfWeek.Sunday)
                {
                    dt = DateTime.Now;
                    versDatum = dt.AddDays(1 + (vsart.m_iDPDDatumAdd > 0 ? vsart.m_iDPDDatumAdd : 0));
                }
            }
            // The reference is a text that DBCode.DBGetText builds from the order number; when
            // that text is empty, the invoice number is used.
            string referenz = DBCode.DBGetText(26, 4, 44, VSK_KOPF_BEST.getBestNr());
            if (referenz.Length == 0)
            {
                referenz = strDokNr;
            }

            int iAnzahlPakete = 0;

            string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
            string strPDFFileName = MiroRo.DrareFen.AI_VersandBestellung.getPDFFileNameLabel(strDokNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
            // A return label is written under the return-label file name, so the shipping and
            // return PDFs of one invoice do not overwrite each other.
            if (bReturn)
            {
                strPDFFileName = MiroRo.DrareFen.AI_VersandBestellung.getPDFFileNameLabelRet(strDokNr);   // Versanlabel hat die gleiche Nummer wie die RechnNr
            }

            // Label start position and size come from lookup tables indexed by the Versandart's
            // m_iDPDLblPos and m_iDPDLblFormat.
            NorveTor.DPDCloudService.LabelStartPositionType labelStartPosition =
                    AI_VersandParam.getDPDLblPosition(vsart.m_iDPDLblPos).Position;
            NorveTor.DPDCloudService.LabelSizeType labelSize =
                    AI_VersandParam.getDPDLblFormat(vsart.m_iDPDLblFormat).Format;


            // The parcel content description falls back first to the text of the first article
            // type and then to a fixed text from DBCode.DBGetText.
            string strPaketinhalt = vsart.m_strDPDPaketinhalt == null ? string.Empty : vsart.m_strDPDPaketinhalt;
            if (strPaketinhalt.Length == 0)
            {
                MiroRo.Basisdaten.AI_ArtikelArt[] lstArtikelArt = MiroRo.Basisdaten.AI_ArtikelArt.getObjList();
                if (lstArtikelArt.Length > 0)
                {
                    strPaketinhalt = lstArtikelArt[0].getText().Trim();
                }
            }
            if (strPaketinhalt.Length == 0)
            {
                strPaketinhalt = DBCode.DBGetText(26, 4, 43);
            }

            double fGewicht = vsart.m_dDPDGewicht;

            double fRechWarenwert = 0d;
            int iRechZahlart = VSK_RECH.GetInt("VS_KOSTEN");

            // Positions are read when weights come from articles or the product is cash on
            // delivery. The goods value is then the sum of the positions' GESAMT without shipping
            // costs, and a positive article weight replaces the configured one after division by
            // 1000.
            if (vsart.m_bGewichtAusArtikel || dpdProd.istNachnahme)
            {
                double dTmpGewicht = 0d;
                if (berechneGewichtUndPreis(strDokNr, 1, ref dTmpGewicht, ref fRechWarenwert) && vsart.m_bGewichtAusArtikel)
                {
                    if (dTmpGewicht <= 0d)
                    {
                        fGewicht = dTmpGewicht;
                    }
                    else
                    {
                        fGewicht = dTmpGewicht / 1000d;
                    }
                }
            }


            NorveTor.BankverbindungNachnahme Nachnahmeempfaenger = new NorveTor.BankverbindungNachnahme();
            // The cash-on-delivery amount is the goods value for a COD product. Otherwise it is
            // new decimal(0, 0, 0, false, 1), which is zero with one decimal place (0.0).
            decimal NachnahmeBetrag = dpdProd.istNachnahme ? (decimal)fRechWarenwert : new decimal(0, 0, 0, false, 1);

            NorveTor.DPDCloudService.OrderActionType bNachnahmebekommt = bNurPruefen ?
                                                                                    NorveTor.DPDCloudService.OrderActionType.pruefen :
                                                                                    NorveTor.DPDCloudService.OrderActionType.erstellen;

            // Nachnahmeempfaenger is passed only for a COD product and is null otherwise; the
            // parcel count sent is 0.
            NorveTor.resultStructure ret = NorveTor.DPDShipping.StartShipmentOrderRequest(strProduct, DPDZugang, Empfaenger, versDatum, referenz, strDokNr, iAnzahlPakete,
                                                        strTmpDir, strPDFFileName,
                                                        labelStartPosition, labelSize, strPaketinhalt,
                                                        fGewicht, NachnahmeBetrag,
                                                        dpdProd.istNachnahme ? Nachnahmeempfaenger : null, bNachnahmebekommt);

            if (!ret.isOK)
            {
                // On failure the invoice number, the error code from ret.Value and the status code
                // are written to the protocol. Each status message is both logged and appended to
                // the exception text.
                DBCode.Write_Prot("DPD Label konnte nicht erstellt werden. Rechnr. " + strDokNr);
                DBCode.Write_Prot("DPD Label konnte nicht erstellt werden. ErrorCode " + (ret.Value != null ? ret.Value : "unbekannt"));
                DBCode.Write_Prot("DPD Label konnte nicht erstellt werden. ErrorID " + ret.StatusCode.ToString());
                string meldung = ret.StatusText;
                if (ret.StatusMessage != null)
                {
                    foreach (string s in ret.StatusMessage)
                    {
                        DBCode.Write_Prot("Fehler: " + s);
                        meldung = meldung + "\n" + s;
                    }
                }
                throw new ApplicationException(meldung);
            }

            // Pfad ermitteln

            if (!bReturn || strProduct == NorveTor.DPDCloudService.ShipServiceType.Shop_Return)
            {
                // A return label path is reported only for the Shop_Return product; other return
                // products give an empty path even though the request was made.
                strOutPath = Path.Combine(strTmpDir, strPDFFileName);
            }

            // A check (bNurPruefen) creates no parcel, so nothing is recorded.
            if (!bReturn && !bNurPruefen)
            {
                // A shipping label without a tracking code is only logged and gets no VS_IDENT
                // record. With a tracking code, a record with carrier 7 is appended in the usual
                // lock and write order.
                if (ret.Value.Trim().Length == 0)
                {
                    DBCode.Write_Prot("DPD Label ohne Trackingcode. Rechnr. " + strDokNr);
                }
                else if (VS_IDENT.isValid())
                {
                    VS_IDENT.select("VS_IDREF");
                    VS_IDENT.SetAutoAZ(false);
                    if (VS_IDENT.NeuAppend() == DBDatei.SUCCESS && VS_IDENT.HISLock())
                    {
                        VS_IDENT.PutZero("BESTNR", VSK_RECH.GetStr("BESTNR"));
                        VS_IDENT.Put("REFERENZNR", strDokNr);
                        VS_IDENT.Put("REF_TYP", "R");
                        String strSystemID = DateTime.Now.ToString("yyMMddHHmmssfff");
                        VS_IDENT.Put("SYSTEM_ID", strSystemID);
                        VS_IDENT.Put("IDENTCODE", ret.Value);
                        VS_IDENT.Put("PLZ", Empfaenger.PLZ);
                        VS_IDENT.PutZero("VERSENDER", 7);
                        VS_IDENT.SchreibeAZ();
                        VS_IDENT.unlock();
                        VS_IDENT.flush();
                    }
                }
            }
            return ret.Value;
        }
        catch (ApplicationException)
        {
            throw;
        }
        catch (Exception ex)
        {
            // Unlike the DHL and Austrian Post routines, any other exception is turned into an
            // ApplicationException with the same message, so every exception thrown here reaches
            // the caller as that type.
            throw new ApplicationException(ex.Message);
        }
        finally
        {
            if (VSK_KOPF_BEST != null) { VSK_KOPF_BEST.Dispose(); }
            if (Kunde != null) { Kunde.Dispose(); }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <returns></returns>
    private static string erstelleLabelDPD(string strRechNr, out string strOutPath, out string strOutPathRet, AI_VersandParam.Versandart vsart = null)
    {
        // Opens VS_IDENT and hands over to the overload that takes it, which reads the Versandart
        // itself.
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            return erstelleLabelDPD(strRechNr, out strOutPath, out strOutPathRet, VS_IDENT);
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPath"></param>
    /// <param name="strOutPathRet"></param>
    /// <returns></returns>
    private static string erstelleLabelDPD(string strRechNr, out string strOutPath, out string strOutPathRet, DBDatei VS_IDENT)
    {
        // Creates the DPD shipping label and, when the Versandart names a return product, the
        // return label for the same invoice. The result is the shipping ident.
        string strIDCode = string.Empty;
        strOutPath = strOutPathRet = string.Empty;

        using (DBDatei VSK_KOPF = new DBDatei("VSK_RECH"))
        {
            if (VSK_KOPF.isValid())
            {
                VSK_KOPF.select("VSK_RN");
                if (VSK_KOPF.HISSeek(strRechNr) == DBDatei.SUCCESS)
                {
                    AI_VersandParam.Versandart vsart = AI_VersandParam.getVersandart(VSK_KOPF.GetInt("VS_KOSTEN"));
                    // Only a Versandart with carrier 7 gets a label; for any other carrier the
                    // result stays empty.
                    if (vsart.m_iPaketdienst == 7)
                    {
                        try
                        {
                            strIDCode = erstelleLabelDPD(out strOutPath, false, false, VSK_KOPF, VS_IDENT);
                        }
                        catch (Exception ex)
                        {
                            throw;
                        }
                        // The return label is ordered only after a shipping ident came back and
                        // only when m_strDPD_NN parses to a non-zero number. Its errors propagate
                        // as well, after the shipping label has already been recorded.
                        if (strIDCode.Trim().Length > 0)
                        {
                            int iDPD = 0;
                            try
                            {
                                iDPD = Convert.ToInt32(vsart.m_strDPD_NN);
                            }
                            catch (Exception ex)
                            {
                                iDPD = 0;
                            }
                            if (iDPD != 0)
                            {
                                try
                                {
                                    erstelleLabelDPD(out strOutPathRet, false, true, VSK_KOPF, VS_IDENT);
                                }
                                catch (Exception ex)
                                {
                                    throw;
                                }
                            }
                        }
                    }
                }
            }
        }
        return strIDCode;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPathLabel"></param>
    /// <param name="strOutPathExportDocs"></param>
    /// <returns></returns>
    private static string erstelleLabelParcelOne(string strRechNr, out string strOutPathLabel, out string strOutPathExportDocs)
    {
        using (DBDatei VS_IDENT = new DBDatei("VS_IDENT"))
        {
            return erstelleLabelParcelOne(strRechNr, out strOutPathLabel, out strOutPathExportDocs, VS_IDENT);
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="strOutPathLabel"></param>
    /// <param name="strOutPathExportDocs"></param>
    /// <param name="VS_IDENT"></param>
    /// <returns></returns>
    private static string erstelleLabelParcelOne(string strRechNr,
                                                    out string strOutPathLabel, out string strOutPathExportDocs,
                                                    DBDatei VS_IDENT)
    {
        strOutPathLabel = string.Empty;
        strOutPathExportDocs = strOutPathLabel;

        return string.Empty;
    }

    /// <summary>
    /// Ermittelt Anrede, Name, Firma und Adresse des Empfängers
    /// </summary>
    /// <param name="Kunde"></param>
    /// <param name="bLieferadresse"></param>
    /// <param name="bReturn"></param>
    /// <returns></returns>
    private static NorveTor.Adresse getEmpfaenger(AI_Kunde Kunde, bool bLieferadresse, AI_VersandParam.Versandart vsart, bool bReturn)
    {
        // AdressTyp starts as an ordinary recipient address, and only the Packstation branch for
        // carrier 5 changes it.
        NorveTor.Adresse Empfaenger = new NorveTor.Adresse();
        Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Empfängeradresse;
        if (bLieferadresse)
        {
            Empfaenger.Firma = Kunde.getFirmaL().Trim();
            Empfaenger.Anrede = Kunde.getAnredeL().Trim();
            Empfaenger.Vorname = Kunde.getName1L().Trim();
            Empfaenger.Name = Kunde.getName2L().Trim();

            string strLKZAlpha2;
            string strLKZAlpha3;
            // Country codes follow the same order as in the DHL routine: delivery country, then
            // system country, then 'DE' and 'DEU'.
            if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLandL().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
            {
                Empfaenger.LKZ = strLKZAlpha2;
            }
            else
            {
                Empfaenger.LKZ = "DE";
            }
            if (AI_Einstellungen.ErmittleLandISO_Alpha3(Kunde.getLandL().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
            {
                Empfaenger.LandesISOCodeAlpha3 = strLKZAlpha3;
            }
            else
            {
                Empfaenger.LandesISOCodeAlpha3 = "DEU";
            }
            Empfaenger.Ort = Kunde.getOrtL().Trim();
            Empfaenger.PLZ = Kunde.getPLZL().Trim();

            // Packstation handling runs here only for carrier 5; erstelleLabelGKP does its own for
            // DHL. The digit collection and the marker words work the same way there.
            if (vsart.m_iPaketdienst == 5)
            {
                string strPackstationNr = string.Empty;
                string strZusatzL = Kunde.getZusatzL().Trim();
                string strStraßeL = Kunde.getStrasseL().Trim();
                if (strZusatzL.Length > 0)
                {
                    for (int i = 0; i < strZusatzL.Length; i++)
                    {
                        if (char.IsDigit(strZusatzL[i]))
                        {
                            strPackstationNr = strPackstationNr + strZusatzL[i].ToString();
                        }
                    }
                }
                if (strPackstationNr != string.Empty)
                {
                    Empfaenger.Postnummer = strPackstationNr;
                    if (strStraßeL.ToUpper().IndexOf("PACKSTATION", 0) >= 0)
                    {
                        Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Packstation;
                    }
                    else if (strStraßeL.ToUpper().IndexOf("POSTFILIALE", 0) >= 0)
                    {
                        Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Postfiliale;
                    }
                    else if (strStraßeL.ToUpper().IndexOf("PARCELSHOP", 0) >= 0)
                    {
                        Empfaenger.AdressTyp = NorveTor.AdressTypEnum.Parcelshop;
                    }
                }
                if (Empfaenger.AdressTyp == NorveTor.AdressTypEnum.Empfängeradresse)
                {
                    getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasseL().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                    Empfaenger.Adresszusatz = strZusatzL.Trim();
                    if (Empfaenger.Hausnummer.Trim().Length == 0 && vsart.m_strErsatzHausNr != null && vsart.m_strErsatzHausNr != string.Empty)
                    {
                        Empfaenger.Hausnummer = vsart.m_strErsatzHausNr;
                    }
                }
                else
                {
                    getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasseL().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                    Empfaenger.AdressID = Empfaenger.Hausnummer;
                }
            }
            else
            {
                // For other carriers the delivery street is split by the country's rules, an empty
                // house number takes the replacement, and the delivery addition is sent.
                getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasseL().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
                if (Empfaenger.Hausnummer.Trim().Length == 0 && vsart.m_strErsatzHausNr != null && vsart.m_strErsatzHausNr != string.Empty)
                {
                    Empfaenger.Hausnummer = vsart.m_strErsatzHausNr;
                }
                Empfaenger.Adresszusatz = Kunde.getZusatzL().Trim();
            }
            // For DPD shipping labels the e-mail is added only for the Predict products
            // (Classic_Predict and Classic_COD_Predict), with the delivery e-mail first. For a
            // Classic_Return return label the phone is taken from delivery mobile, delivery phone,
            // main mobile and main phone, in that order.
            if (vsart.m_iPaketdienst == 7) // DPD
            {
                if (!bReturn) // Email nur im Versendungsfall
                {
                    int iDPD = 1;
                    try
                    {
                        iDPD = Convert.ToInt32(vsart.m_strDPD);
                    }
                    catch (Exception ex)
                    {
                        iDPD = 1;
                    }
                    AI_VersandParam.DPD_Produkt dpdPda = AI_VersandParam.getDPDProdukt(iDPD);
                    NorveTor.DPDCloudService.ShipServiceType Produkt = dpdPda.Produkt;
                    if (Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_Predict || Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_COD_Predict)
                    {
                        Empfaenger.EmailAdresse = Kunde.getEmailL().Trim();
                        if (Empfaenger.EmailAdresse.Length == 0)
                        {
                            Empfaenger.EmailAdresse = Kunde.getEmail().Trim();
                        }
                    }
                }
                if (bReturn) // Telefon nur bei Rückgabefall
                {
                    int iDPD = 0;
                    try
                    {
                        iDPD = Convert.ToInt32(vsart.m_strDPD_NN);
                    }
                    catch (Exception ex)
                    {
                        iDPD = 0;
                    }
                    if (iDPD > 0)
                    {
                        AI_VersandParam.DPD_Produkt dpdPda = AI_VersandParam.getDPDReturnProdukt(iDPD);
                        if (dpdPda.Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_Return)
                        {
                            Empfaenger.Telefonnummer = Kunde.getMobilTelL().Trim();
                            if (Empfaenger.Telefonnummer.Length == 0)
                            {
                                Empfaenger.Telefonnummer = Kunde.getTelefon1L().Trim();
                                if (Empfaenger.Telefonnummer.Length == 0)
                                {
                                    Empfaenger.Telefonnummer = Kunde.getMobilTel().Trim();
                                    if (Empfaenger.Telefonnummer.Length == 0)
                                    {
                                        Empfaenger.Telefonnummer = Kunde.getTelefon1().Trim();
                                    }
                                }
                            }
                        }
                    }
                }
            }
            if (vsart.m_iPaketdienst == 8) // OePost
            {
                // Austrian Post gets the delivery e-mail first and the main e-mail when that is
                // empty, and only when the Versandart exports mail.
                if (vsart.m_bMailExport)
                {
                    Empfaenger.EmailAdresse = Kunde.getEmailL().Trim();
                    if (Empfaenger.EmailAdresse.Length == 0)
                    {
                        Empfaenger.EmailAdresse = Kunde.getEmail().Trim();
                    }
                }
            }

        }
        else
        {
            // With the main address no Packstation check is made, and the addition is always the
            // main one.
            Empfaenger.Firma = Kunde.getFirma().Trim();
            Empfaenger.Anrede = Kunde.getAnrede().Trim();
            Empfaenger.Name = Kunde.getName2().Trim();
            Empfaenger.Vorname = Kunde.getName1().Trim();
            Empfaenger.Adresszusatz = Kunde.getZusatz().Trim();
            Empfaenger.Ort = Kunde.getOrt().Trim();
            Empfaenger.PLZ = Kunde.getPLZ().Trim();
            string strLKZAlpha2;
            string strLKZAlpha3;
            if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLand().Trim(), out strLKZAlpha2, out strLKZAlpha3) ||
                AI_Einstellungen.ErmittleLandISO_Alpha2(AI_Einstellungen.Systemland, out strLKZAlpha2, out strLKZAlpha3))
            {
                Empfaenger.LKZ = strLKZAlpha2;
            }
            else
            {
                Empfaenger.LKZ = "DE";
            }
            if (AI_Einstellungen.ErmittleLandISO_Alpha3(Kunde.getLand().Trim(), out strLKZAlpha3, out strLKZAlpha2) ||
                AI_Einstellungen.ErmittleLandISO_Alpha3(AI_Einstellungen.Systemland, out strLKZAlpha3, out strLKZAlpha2))
            {
                Empfaenger.LandesISOCodeAlpha3 = strLKZAlpha3;
            }
            else
            {
                Empfaenger.LandesISOCodeAlpha3 = "DEU";
            }
            getDHLStrasseHausNr(Empfaenger.LKZ, Kunde.getStrasse().Trim(), out Empfaenger.Strasse, out Empfaenger.Hausnummer);
            if (Empfaenger.Hausnummer.Trim().Length == 0 && vsart.m_strErsatzHausNr != null && vsart.m_strErsatzHausNr != string.Empty)
            {
                Empfaenger.Hausnummer = vsart.m_strErsatzHausNr;
            }

            // bReturn is not consulted in this branch. A Predict product adds the main e-mail, and
            // a Classic_Return return product adds the mobile or phone number, for shipping and
            // return labels alike.
            if (vsart.m_iPaketdienst == 7) // DPD
            {
                int iDPD = 1;
                try
                {
                    iDPD = Convert.ToInt32(vsart.m_strDPD);
                }
                catch (Exception ex)
                {
                    iDPD = 1;
                }
                AI_VersandParam.DPD_Produkt dpdPda = AI_VersandParam.getDPDProdukt(iDPD);
                NorveTor.DPDCloudService.ShipServiceType Produkt = dpdPda.Produkt;
                if (Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_Predict || Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_COD_Predict)
                {
                    Empfaenger.EmailAdresse = Kunde.getEmail().Trim();
                }
                iDPD = 0;
                try
                {
                    iDPD = Convert.ToInt32(vsart.m_strDPD_NN);
                }
                catch (Exception ex)
                {
                    iDPD = 0;
                }
                if (iDPD > 0)
                {
                    dpdPda = AI_VersandParam.getDPDReturnProdukt(iDPD);
                    if (dpdPda.Produkt == NorveTor.DPDCloudService.ShipServiceType.Classic_Return)
                    {
                        Empfaenger.Telefonnummer = Kunde.getMobilTel().Trim();
                        if (Empfaenger.Telefonnummer.Length == 0)
                        {
                            Empfaenger.Telefonnummer = Kunde.getTelefon1().Trim();
                        }
                    }
                }
            }
            if (vsart.m_iPaketdienst == 8) // OePost
            {
                if (vsart.m_bMailExport)
                {
                    Empfaenger.EmailAdresse = Kunde.getEmail().Trim();
                }
            }
        }
        return Empfaenger;
    }

    /// <summary>
    /// Ermittelt aus der Straße und Hausnummer für DHL anhand der ISO-Ländercodes
    /// </summary>
    /// <param name="strInStrasse"></param>
    /// <param name="strOutStrasse"></param>
    /// <param name="strOutHausNr"></param>
    /// <returns>true=Hausnummer ermittelt</returns>
    private static bool getDHLStrasseHausNrDE(string strInStrasse, out string strOutStrasse, out string strOutHausNr)
    {
        // Scans from the second character for the first digit directly after whitespace or
        // punctuation and splits there: 'Hauptstraße 12a' gives the street 'Hauptstraße ' with its
        // trailing space kept and the number '12a'. Without such a digit, e.g. 'Weg12', the whole
        // text is the street and false is returned. Since the scan starts at index 1, a leading
        // digit is never the split point.
        strOutStrasse = string.Empty;
        strOutHausNr = string.Empty;
        string strStraße = strInStrasse.Trim();
        if (strStraße.Length > 0)
        {
            bool bTrennzeichen = false;
            int i = 1;
            for (; i < strStraße.Length; i++)
            {
                if (char.IsDigit(strStraße[i]))
                {
                    if (char.IsPunctuation(strStraße[i - 1]) || char.IsWhiteSpace(strStraße[i - 1]))
                    {
                        bTrennzeichen = true;
                        break;
                    }
                }
            }
            if (bTrennzeichen && i > 0)
            {
                strOutStrasse = strStraße.Substring(0, i);
                strOutHausNr = strStraße.Substring(i);
            }
            else
            {
                strOutStrasse = strStraße;
            }
        }
        return strOutHausNr != string.Empty;
    }

    /// <summary>
    /// Ermittelt aus der Straße und Hausnummer für DHL anhand der ISO-Ländercodes
    /// </summary>
    /// <param name="strInStrasse"></param>
    /// <param name="strOutStrasse"></param>
    /// <param name="strOutHausNr"></param>
    /// <returns>true=Hausnummer ermittelt</returns>
    private static bool getDHLStrasseHausNrGB(string strInStrasse, out string strOutStrasse, out string strOutHausNr)
    {
        // Scans backwards, starting three characters before the end, for a digit directly followed
        // by whitespace or punctuation. Everything up to that digit is the number and the rest,
        // trimmed, is the street: '10 Downing Street' gives '10' and 'Downing Street'. The digit
        // must have at least two characters after it, so with fewer than three characters nothing
        // is split and the whole text becomes the street.
        strOutStrasse = string.Empty;
        strOutHausNr = string.Empty;
        string strStraße = strInStrasse.Trim();
        if (strStraße.Length > 0)
        {
            bool bTrennzeichen = false;
            int i = strStraße.Length - 3;
            for (; i >= 0; i--)
            {
                if (char.IsDigit(strStraße[i]))
                {
                    if (char.IsPunctuation(strStraße[i + 1]) || char.IsWhiteSpace(strStraße[i + 1]))
                    {
                        bTrennzeichen = true;
                        break;
                    }
                }
            }
            if (bTrennzeichen)
            {
                strOutHausNr = strStraße.Substring(0, i + 1);
                strOutStrasse = strStraße.Substring(i + 1).Trim();
            }
            else
            {
                strOutStrasse = strStraße;
            }
        }
        return strOutHausNr != string.Empty;
    }

    /// <summary>
    /// Ermittelt aus der Straße und Hausnummer für DHL-Sonderfallkonstellationen.
    /// Die Hausnummer steht vor dem Komma
    /// </summary>
    /// <param name="strInStrasse"></param>
    /// <param name="strOutStrasse"></param>
    /// <param name="strOutHausNr"></param>
    /// <returns>true=Hausnummer ermittelt</returns>
    private static bool getDHLStrasseHausNrKomma(string strInStrasse, out string strOutStrasse, out string strOutHausNr)
    {
        // Splits at the first comma. If the part before it holds a digit, that part is the house
        // number and the part after is the street; else, if the part after holds a digit, the
        // roles swap. For example '12, rue X' gives '12' and ' rue X', which is not trimmed.
        // Without a comma, or with no digit on either side, both outputs stay empty, and the
        // caller falls back to another rule.
        strOutStrasse = string.Empty;
        strOutHausNr = string.Empty;
        string strStraße = strInStrasse.Trim();
        if (strStraße.Length > 0)
        {
            int iKomma = strStraße.IndexOf(',');
            if (iKomma >= 0)
            {
                string strPart1 = iKomma > 0 ? strStraße.Substring(0, iKomma) : string.Empty;
                string strPart2 = iKomma < strStraße.Length - 1 ? strStraße.Substring(iKomma + 1) : string.Empty;
                bool bOk = false;
                for (int i = 0; i < strPart1.Length; i++)
                {
                    if (char.IsDigit(strPart1[i]))
                    {
                        bOk = true;
                        break;
                    }
                }
                if (bOk)
                {
                    strOutHausNr = strPart1;
                    strOutStrasse = strPart2;
                }
                else
                {
                    bOk = false;
                    for (int i = 0; i < strPart2.Length; i++)
                    {
                        if (char.IsDigit(strPart2[i]))
                        {
                            bOk = true;
                            break;
                        }
                    }
                    if (bOk)
                    {
                        strOutHausNr = strPart2;
                        strOutStrasse = strPart1;
                    }
                }
            }
        }
        return strOutHausNr != string.Empty;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strLandISOAlpha"></param>
    /// <param name="strInStrasse"></param>
    /// <param name="strOutStrasse"></param>
    /// <param name="strOutHausNr"></param>
    public static void getDHLStrasseHausNr(string strLandISOAlpha, string strInStrasse, out string strOutStrasse, out string strOutHausNr)
    {
        // The alpha-2 code selects the rules. GB, US, IE and CA use the backward scan. FR and LU
        // try the comma rule and then the backward scan. CH and BE try the comma rule, then the
        // forward scan, then the backward scan. DE, AT, NL and CZ use only the forward scan, and
        // any other code uses forward and then backward. Each fallback call sets both outputs
        // afresh.
        strOutStrasse = string.Empty;
        strOutHausNr = string.Empty;
        if (strLandISOAlpha == "GB" || strLandISOAlpha == "US" || strLandISOAlpha == "IE" || strLandISOAlpha == "CA")
        {
            // Hausnummer vorn oder hinten
            getDHLStrasseHausNrGB(strInStrasse, out strOutStrasse, out strOutHausNr);
            // Unless Lantenia is set, a GB/US/IE/CA address without a recognised number gets "-" as
            // its house number, so that field is never left empty.
            if (strOutHausNr == string.Empty && !AI_Einstellungen.Lantenia)
            {
                strOutHausNr = "-";
            }
        }
        else if (strLandISOAlpha == "FR" || strLandISOAlpha == "LU")
        {
            getDHLStrasseHausNrKomma(strInStrasse, out strOutStrasse, out strOutHausNr);
            if (strOutHausNr == string.Empty)
            {
                getDHLStrasseHausNrGB(strInStrasse, out strOutStrasse, out strOutHausNr);
            }
            // The German-style split is a third attempt for FR/LU, used only in the dorraTor
            // setup.
            if (strOutHausNr == string.Empty && AI_Einstellungen.dorraTor)
            {
                getDHLStrasseHausNrDE(strInStrasse, out strOutStrasse, out strOutHausNr);
            }
        }
        else if (strLandISOAlpha == "CH" || strLandISOAlpha == "BE")
        {
            getDHLStrasseHausNrKomma(strInStrasse, out strOutStrasse, out strOutHausNr);
            if (strOutHausNr == string.Empty)
            {
                getDHLStrasseHausNrDE(strInStrasse, out strOutStrasse, out strOutHausNr);
            }
            if (strOutHausNr == string.Empty)
            {
                // Hausnummer vorn oder hinten
                getDHLStrasseHausNrGB(strInStrasse, out strOutStrasse, out strOutHausNr);
            }
        }
        else if (strLandISOAlpha == "DE" || strLandISOAlpha == "AT" || strLandISOAlpha == "NL" || strLandISOAlpha == "CZ")
        {
            getDHLStrasseHausNrDE(strInStrasse, out strOutStrasse, out strOutHausNr);
        }
        else
        {
            getDHLStrasseHausNrDE(strInStrasse, out strOutStrasse, out strOutHausNr);
            if (strOutHausNr == string.Empty)
            {
                // Hausnummer vorn oder hinten
                getDHLStrasseHausNrGB(strInStrasse, out strOutStrasse, out strOutHausNr);
            }

        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="iGewicht"></param>
    /// <param name="dPreis"></param>
    /// <returns></returns>
    protected static bool berechneGewichtUndPreis(string strRechNr, int iDokTyp, ref int iGewicht, ref double dPreis)
    {
        // A throwaway position list with bMitZoll false, so no export positions are built.
        List<NorveTor.DHLExportDocumentPosition> listPositionen = new List<NorveTor.DHLExportDocumentPosition>();
        return berechneGewichtUndPreis(strRechNr, iDokTyp, ref iGewicht, ref dPreis, ref listPositionen, false);
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="iGewicht"></param>
    /// <param name="dPreis"></param>
    /// <param name="listPos"></param>
    /// <param name="bMitZoll"></param>
    /// <returns></returns>
    protected static bool berechneGewichtUndPreis(string strRechNr, int iDokTyp, ref int iGewicht, ref double dPreis,
                                                    ref List<NorveTor.DHLExportDocumentPosition> listPos, bool bMitZoll = true)
    {
        // The weight is computed as a double and converted with Convert.ToInt32, which rounds
        // halves to even (1500.5 gives 1500); an overflow or other error gives 0. The result flag
        // is passed through unchanged.
        iGewicht = 0;
        double dGewicht = 0d;
        bool bOk = berechneGewichtUndPreis(strRechNr, iDokTyp, ref dGewicht, ref dPreis, ref listPos, bMitZoll);


        if (bOk)
        {
            try
            {
                iGewicht = Convert.ToInt32(dGewicht);
            }
            catch (Exception ex)
            {
                iGewicht = 0;
            }
        }
        return bOk;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="dGewicht"></param>
    /// <param name="dPreis"></param>
    /// <returns></returns>
    protected static bool berechneGewichtUndPreis(string strRechNr, int iDokTyp, ref double dGewicht, ref double dPreis)
    {
        List<NorveTor.DHLExportDocumentPosition> listPositionen = new List<NorveTor.DHLExportDocumentPosition>();
        return berechneGewichtUndPreis(strRechNr, iDokTyp, ref dGewicht, ref dPreis, ref listPositionen, false);
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="strRechNr"></param>
    /// <param name="iDokTyp"></param>
    /// <param name="dGewicht"></param>
    /// <param name="dPreis"></param>
    /// <param name="listPos"></param>
    /// <returns></returns>
    protected static bool berechneGewichtUndPreis(string strRechNr, int iDokTyp, ref double dGewicht, ref double dPreis,
                                                    ref List<NorveTor.DHLExportDocumentPosition> listPos, bool bMitZoll = true)
    {
        // Sums weight and value over the document's positions in VSP_RECH or VSP_LIEF. bOk becomes
        // true as soon as the first position is found, even if none of them counts, and both sums
        // are reset to 0 first.
        bool bOk = false;
        dGewicht = 0;
        dPreis = 0;
        using (DBDatei VSP_KOPF = iDokTyp == 1 ? new DBDatei("VSP_RECH") : new DBDatei("VSP_LIEF"))
        {
            if (VSP_KOPF.isValid())
            {
                if (iDokTyp == 1) { VSP_KOPF.select("VSP_RNP"); } else { VSP_KOPF.select("VSP_LNP"); }
                if (VSP_KOPF.HISSeek(strRechNr) == DBCode.__r4success)
                {
                    bOk = true;
                    using (MiroRo.Artikel.AI_Artikel Artikel = new MiroRo.Artikel.AI_Artikel())
                    {
                        do
                        {
                            // Invoice positions count only with status STATUS_RECHPOS_LIEFERBAR.
                            // Delivery-note positions always count and use LIEF_MENGE instead of
                            // RECH_MENGE.
                            if (iDokTyp != 1 || VSP_KOPF.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                            {

                                int iMenge = iDokTyp == 1 ? VSP_KOPF.GetInt("RECH_MENGE") : VSP_KOPF.GetInt("LIEF_MENGE");
                                if (iMenge > 0)
                                {
                                    // && binds more tightly than ||, so the loaded article is
                                    // reused when it already has this IARTNR and is loaded
                                    // otherwise. A position whose article cannot be loaded is
                                    // skipped.
                                    if (Artikel.IstPersistent() && Artikel.getIArtNr() == VSP_KOPF.GetStr("IARTNR") ||
                                        Artikel.loadWithIArtNr(VSP_KOPF.GetStr("IARTNR")))
                                    {
                                        // The weight is the article weight for the size position
                                        // GROEPOS times the quantity, e.g. 350 × 2 = 700. The
                                        // value adds the position's GESAMT as it is, without
                                        // multiplying it by the quantity.
                                        double dArtikelgewicht = Artikel.getArtikelgewicht(VSP_KOPF.GetInt("GROEPOS"));
                                        dGewicht = dGewicht + (dArtikelgewicht * iMenge);
                                        dPreis = dPreis + VSP_KOPF.GetDouble("GESAMT");
                                        if (bMitZoll)
                                        {
                                            NorveTor.DHLExportDocumentPosition OnePosition = new NorveTor.DHLExportDocumentPosition();
                                            int igr = 0;
                                            try
                                            {
                                                igr = Convert.ToInt32(dArtikelgewicht);
                                            }
                                            catch (Exception)
                                            {
                                                igr = 0;
                                            }

                                            // For export positions the weight per piece is rounded
                                            // to a whole number and divided by 1000 into
                                            // kilograms, e.g. 350 gives 0.35. The value is
                                            // RED_PREIS, and origin and tariff number are fixed
                                            // values.
                                            OnePosition.dGewichtInKG = igr / 1000d;
                                            OnePosition.strBeschreibung = Artikel.getArtBez().Trim();
                                            OnePosition.dWarenWert = VSP_KOPF.GetDouble("RED_PREIS");

                                            OnePosition.iMenge = iMenge;
                                            OnePosition.strLaenderCodeHerkunft = "DE";
                                            OnePosition.strZolltarifNr = "64039116 ";
                                            listPos.Add(OnePosition);
                                        }
                                    }
                                }
                            }
                            // After HISSkip the loop ends at the end of the file or at the first
                            // position of another document, compared through RECHNR or LIEFNR.
                            VSP_KOPF.HISSkip();
                            if (VSP_KOPF.eof())
                            {
                                break;
                            }
                        } while ((iDokTyp == 1 ? VSP_KOPF.GetStr("RECHNR") : VSP_KOPF.GetStr("LIEFNR")) == strRechNr);
                    }
                }
                // The file is closed explicitly before the using block disposes it.
                VSP_KOPF.close();
            }
        }
        return bOk;
    }
    /// <summary>
    /// Erstellt ein Label gemäß der Amazon Prime SHopping API und übergibt ein File "so wie es kommt" 
    /// </summary>
    /// <param name="strBestNr"></param>
    /// <param name="strLabelFullPath"></param>
    /// <returns></returns>
    private static bool erstelleLabelAmzPrime(string strBestNr, string strRechNr, out string strLabelFullPath,
                                                                 out string strShipmentID,
                                                                 out string strTrackingcode)
    {
        // Requests the order's Amazon Prime label from the ChannelGuru API in three steps: obtain
        // a token, send a GET on the shipping resource for the Amazon order ID, and write the
        // base64 label as a PDF. The previous TLS setting is saved and restored in the finally
        // block whatever happens.
        TaldeVik.DBCode.Write_Prot("Start  \"erstelleLabelAmzPrime\" ");
        strLabelFullPath = string.Empty;
        strShipmentID = string.Empty;
        strTrackingcode = string.Empty;

        System.Net.SecurityProtocolType tlsPrev = ServicePointManager.SecurityProtocol;
        try
        {
            MiroRo.Misc.AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);

            // The base URI comes from section ChannelGuruToken, key Uri of the application INI,
            // with the service's public API address as the default.
            string strURI = MiroRo.MiroRoNET.GetIniApp("ChannelGuruToken", "Uri", "https://app.channel.guru/api/");
            var client = new RestClient(strURI);
            TaldeVik.DBCode.Write_Prot("URI: " + strURI);
            string strChannelGuruToken = getChannelGuruToken(client);
            if (strChannelGuruToken == string.Empty)
            {
                // Without a token false is returned, which the calling overload turns into an
                // ApplicationException.
                return false;
            }
            TaldeVik.DBCode.Write_Prot("Token: ermittelt");

            // Laden amazon_shippings mit AMZ-Order-ID
            string strAmazonOrderID = string.Empty;
            using (AI_VersandBestellung VSK_Kopf_BEST = new AI_VersandBestellung(strBestNr))
            {
                // The Amazon order ID is the order's foreign ID from getFremdId.
                strAmazonOrderID = VSK_Kopf_BEST.getFremdId().Trim();
            }
            TaldeVik.DBCode.Write_Prot("ID: " + strAmazonOrderID);

            string strRequest = MiroRo.MiroRoNET.GetIniApp("ChannelGuruToken", "request", "amazon_shippings");
            TaldeVik.DBCode.Write_Prot("Request aus INI: " + strRequest);
            // A slash is added only when the configured path does not already end with one:
            // 'amazon_shippings' becomes 'amazon_shippings/' followed by the order ID. An empty
            // path gets no slash, and then the ID alone is requested.
            if (strRequest.Length > 0 && strRequest[strRequest.Length - 1] != '/')
            {
                strRequest = strRequest + "/";
            }
            strRequest = strRequest + strAmazonOrderID;
            TaldeVik.DBCode.Write_Prot("Request komplett: " + strRequest);


            RestRequest restReqGet = new RestRequest(strRequest, RestSharp.Method.GET);

            restReqGet.RequestFormat = DataFormat.Json;
            restReqGet.AddHeader("Content-Type", "application/json");
            restReqGet.AddHeader("Authorization", "Bearer " + strChannelGuruToken);

            IRestResponse restRespGet = client.Execute(restReqGet);

            TaldeVik.DBCode.Write_Prot("Request Status: Fehler beim Download Prime Label.\n" + (restRespGet.StatusDescription != null ? restRespGet.StatusDescription : restRespGet.StatusCode.ToString()));
            // Any status other than 200 throws, with the status description, or the status code
            // when there is no description.
            if (restRespGet.StatusCode != HttpStatusCode.OK)
            {
                throw new ApplicationException("Fehler beim Download Prime Label.\n" + (restRespGet.StatusDescription != null ? restRespGet.StatusDescription : restRespGet.StatusCode.ToString()));
            }

            // READ Content: base64 token
            AmazonPrimeLabel Label = Newtonsoft.Json.JsonConvert.DeserializeObject<AmazonPrimeLabel>(restRespGet.Content);
            // The label field holds the PDF as base64, and Convert.FromBase64String throws a
            // FormatException on invalid content.
            byte[] barrDataToWrite = Convert.FromBase64String(Label.label);

            // The PDF gets the invoice's label file name in the temporary folder, where the other
            // carriers put theirs, and WriteAllBytes replaces an existing file.
            strLabelFullPath = Path.Combine(MiroRo.Drucken.AI_DruckBasis.getTmpDir(), AI_VersandBestellung.getPDFFileNameLabel(strRechNr)); // Versanlabel hat die gleiche Nummer wie die RechnNr

            File.WriteAllBytes(strLabelFullPath, barrDataToWrite);
            // Clone on a string returns the same instance, so these are plain assignments.
            // trackingNumber becomes IDENTCODE, and referenceId becomes the shipment ID stored as
            // SYSTEM_ID.
            strTrackingcode = (string)Label.trackingNumber.Clone();
            strShipmentID = (string)Label.referenceId.Clone();
            return true;
        }
        finally
        {
            TaldeVik.DBCode.Write_Prot("Ende \"erstelleLabelAmzPrime\" ");
            ServicePointManager.SecurityProtocol = tlsPrev;
        }
    }


    /// <summary>
    /// Token für den Service von Amazon Channel Guru holen, erneuern
    /// </summary>
    /// <param name="client"></param>
    /// <returns></returns>
    private static string getChannelGuruToken(RestClient client)
    {
        // A cached token and its creation time are kept in the application INI under
        // ChannelGuruToken; Created holds the value of DateTime.ToBinary as a number.
        string strChannelGuruToken = MiroRo.MiroRoNET.GetIniApp("ChannelGuruToken", "Token", string.Empty);

        string strCreated = MiroRo.MiroRoNET.GetIniApp("ChannelGuruToken", "Created", string.Empty);

        bool bnew = true;
        if (strChannelGuruToken != string.Empty)
        {
            DateTime dt = DateTime.Now;
            DateTime tkey;
            if (strCreated == string.Empty)
            {
                tkey = DateTime.MinValue;
            }
            else
            {
                try
                {
                    tkey = DateTime.FromBinary(Convert.ToInt64(strCreated));
                }
                catch (Exception ex)
                {
                    tkey = DateTime.MinValue;
                }
                // The token is renewed once its age reaches NewToken minutes. With NewToken 60, a
                // token made 30 minutes ago is reused and one made 60 or more minutes ago is not.
                // With NewToken missing (0) every call fetches a new token, and so do an empty or
                // unreadable Created value and an empty cached token.
                bnew = tkey <= (dt - TimeSpan.FromMinutes(MiroRo.MiroRoNET.GetIniApp("ChannelGuruToken", "NewToken", 0d)));
            }
        }
        if (bnew)
        {
            try
            {
                // Give Token
                RestRequest restAuth = new RestRequest("authentication_token", RestSharp.Method.POST);
                restAuth.RequestFormat = DataFormat.Json;
                restAuth.AddHeader("Content-Type", "application/json");
                // The body is a Zugang object whose username and password properties read the
                // ChannelGuru settings when it is serialized.
                restAuth.AddJsonBody(new Zugang());

                IRestResponse response = client.Execute(restAuth);
                if (response.StatusCode == System.Net.HttpStatusCode.OK)
                {
                    Token strTok = Newtonsoft.Json.JsonConvert.DeserializeObject<Token>(response.Content);
                    strChannelGuruToken = strTok != null ? strTok.token != null ? strTok.token : string.Empty : string.Empty;
                    // SetIniApp takes the value first and then section and key, the reverse of
                    // GetIniApp's section, key, default. Only a 200 response stores the token.
                    // Created gets the binary time used above, and Erstellt a readable form: the
                    // year, then two-digit month, day, hour, minute and second, then three-digit
                    // milliseconds.
                    MiroRo.MiroRoNET.SetIniApp(strChannelGuruToken, "ChannelGuruToken", "Token");
                    try
                    {
                        DateTime dt = DateTime.Now;
                        MiroRo.MiroRoNET.SetIniApp(dt.ToBinary().ToString(), "ChannelGuruToken", "Created");
                        MiroRo.MiroRoNET.SetIniApp(string.Format("{0}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}{6:D03}", dt.Year, dt.Month, dt.Day,
                                                                                                             dt.Hour, dt.Minute, dt.Second, dt.Millisecond),
                                                                                          "ChannelGuruToken", "Erstellt");
                    }
                    catch (Exception)
                    {
                    }
                }
                else
                {
                    // A non-200 response, like any exception, gives an empty token, and the cached
                    // INI values stay as they were.
                    strChannelGuruToken = string.Empty;
                }
            }
            catch (Exception ex)
            {
                strChannelGuruToken = string.Empty;
            }
        }
        return strChannelGuruToken;
    }

    /// <summary>
    /// REST-request für ChannelGuru-Service
    /// </summary>
    private class AmazonPrimeLabel
    {
        [JsonProperty("@context")]
        public string Context { get; set; }

        [JsonProperty("@id")]
        public string Id { get; set; }

        [JsonProperty("@type")]
        public string Type { get; set; }
        public string orderNumber { get; set; }
        /// <summary>
        /// label is the base64 PDF content; trackingNumber and referenceId are read after the
        /// download.
        /// </summary>
        public string label { get; set; }
        public string trackingNumber { get; set; }
        public string referenceId { get; set; }
    }

    /// <summary>
    /// REST-request für ChannelGuru-Service
    /// </summary>
    private class Token
    {
        /// <summary>
        /// This is the only field read from the authentication response. A missing token property
        /// leaves it null, which the caller turns into an empty string.
        /// </summary>
        public string token { get; set; }
    }

    /// <summary>
    /// REST-request für ChannelGuru-Service
    /// </summary>
    public class Zugang
    {
        /// <summary>
        /// Each getter reads the current setting on every access, and the setters discard any
        /// value, so this object cannot change the stored credentials.
        /// </summary>
        public string username
        {
            get { return AI_Einstellungen.VersandChannelGuru_Benutzer; }
            set { }
        }

        public string password
        {
            get { return AI_Einstellungen.VersandChannelGuru_Pwd; }
            set { }
        }
    }
}
}
