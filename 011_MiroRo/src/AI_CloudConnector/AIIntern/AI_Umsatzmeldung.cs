/*
 * Collects sale and return records from local DBF tables and reports them, grouped by branch, as
 * JSON to a cloud service. It also reports gaps in the ID sequences of those tables as
 * cancellations. UmsatzmeldungSenden_HIS drives the outgoing path: it fetches parameters from the
 * service, reads the tables, posts the result, repeats while batches come back full, and then
 * handles cancellations the same way. AbrufUmsatz and AbrufStorno reuse the same reading code to
 * answer an incoming request instead. Each run stores its start time in the global ini, and this
 * gates later runs. Every cloud call passes through CloudRequest, which changes the shared
 * HisCloud timeout for the call and then puts back the standard one.
 */
using System;
using System.Data;
using System.Management;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Xml;
using System.Net.Mail;
using System.Collections; 
using System.Collections.Generic; 
using System.ServiceModel;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TaldeVik;
using MiroRo;

using MiroRo.Misc;
using MiroRo.Basisdaten;

using HisCloudLib;
using HisCloudLib.AIIntern.Umsatzmeldung;

namespace MiroRo.AI_CloudConnector.AIIntern {
    public static class AI_Umsatzmeldung {
        
        #region DEBUG

        /// <summary>
        /// True only when the global ini entry Debug_Umsatzmeldung in section Debug is exactly "1".
        /// A missing entry falls back to "0" and gives false.
        /// </summary>
        public static bool getDebug() {
            return MiroRoNET.GetIniGlobal("Debug", "Debug_Umsatzmeldung", "0") == "1";
        }

        #endregion

        #region Meldung Umsatz

        /// <summary>
        /// The stored value must be exactly 14 characters, read as year (4), month, day, hour,
        /// minute and second (2 each). Any other length, and any text that fails to convert or
        /// forms no valid date, leaves DateTime.MinValue. checkUmsatzmeldungSenden treats that
        /// value as "never reported".
        /// </summary>
        public static DateTime getTimestamp_MeldungUmsatz() {
            string strWert = MiroRoNET.GetIniGlobal("Umsatzmeldung", "Timestamp_MeldungUmsatz", "");
            DateTime dtRueckgabe = DateTime.MinValue;
            if (strWert.Length == 14) {
                try {
                    dtRueckgabe = new DateTime(Convert.ToInt32(strWert.Substring(0, 4)), Convert.ToInt32(strWert.Substring(4, 2)), Convert.ToInt32(strWert.Substring(6, 2)), Convert.ToInt32(strWert.Substring(8, 2)), Convert.ToInt32(strWert.Substring(10, 2)), Convert.ToInt32(strWert.Substring(12, 2)));
                } catch {
                }
            }
            return dtRueckgabe;
        }
        /// <summary>
        /// Writes the same 14-character layout that getTimestamp_MeldungUmsatz parses, so a stored
        /// value reads back to the second.
        /// </summary>
        public static void setTimestamp_MeldungUmsatz(DateTime dtTimeStamp) {
            MiroRoNET.SetIniGlobal(dtTimeStamp.ToString("yyyyMMddHHmmss"), "Umsatzmeldung", "Timestamp_MeldungUmsatz");
        }
        /// <summary>
        /// Same layout as the sales timestamp, but under its own key Timestamp_MeldungStorno in the
        /// Umsatzmeldung section.
        /// </summary>
        public static void setTimestamp_MeldungStorno(DateTime dtTimeStamp) {
            MiroRoNET.SetIniGlobal(dtTimeStamp.ToString("yyyyMMddHHmmss"), "Umsatzmeldung", "Timestamp_MeldungStorno");
        }

        /// <summary>
        /// True when no valid timestamp is stored, or when the last report is older than
        /// iMaxStunden hours. Example: with iMaxStunden = 6, a report 8 hours ago is before now
        /// minus 6 hours and gives true; a report 2 hours ago gives false.
        /// </summary>
        public static bool checkUmsatzmeldungSenden(int iMaxStunden) {
            DateTime dtLetzteUmsatzmeldung = getTimestamp_MeldungUmsatz();
            return (dtLetzteUmsatzmeldung == DateTime.MinValue ? true : dtLetzteUmsatzmeldung < DateTime.Now.AddHours(-1 * iMaxStunden));
        }

        /// <summary>
        /// Works in two modes. With an empty path, the table and its index tags are opened by name
        /// through the DBDatei constructor and then checked with isValid and select. With a path,
        /// full .DBF and .NTX file names are built, checked for existence, opened shared, and each
        /// index is selected by its file name. Every failure returns FEHLER_DBF and may leave DATEI
        /// assigned and partly open. For this reason, callers close through closeDBDatei in a
        /// finally block rather than only on success.
        /// </summary>
        private static AIIntern_Fehlercode openDBDatei(ref DBDatei DATEI, string strDateiPfad, string strDBF, string strNTX, string strNTX2 = "") {
            if (strDateiPfad == string.Empty) {
                DATEI = new DBDatei(strDBF);
                // A tag name is selected only when it is non-empty, so callers pass "" for tables
                // that need no index, as GROESSEN does.
                if (!DATEI.isValid() || ((strNTX != string.Empty && DATEI.select(strNTX) != DBCode.__r4success) || (strNTX2 != string.Empty && DATEI.select(strNTX2) != DBCode.__r4success))) {
                    return AIIntern_Fehlercode.FEHLER_DBF;
                }
            } else {
                if (!Directory.Exists(strDateiPfad)) {
                    return AIIntern_Fehlercode.FEHLER_DBF;
                }
                // From here on, strNTX and strNTX2 hold full paths or "". The later checks and the
                // select calls depend on that, and they pass only the bare file name back to
                // select.
                strDBF = Path.Combine(strDateiPfad, strDBF + ".DBF");
                strNTX = (strNTX != string.Empty ? Path.Combine(strDateiPfad, strNTX + ".NTX") : "");
                strNTX2 = (strNTX2 != string.Empty ? Path.Combine(strDateiPfad, strNTX2 + ".NTX") : "");
                if (!File.Exists(strDBF) || (strNTX != string.Empty && !File.Exists(strNTX)) || (strNTX2 != string.Empty && !File.Exists(strNTX2))) {
                    return AIIntern_Fehlercode.FEHLER_DBF;
                }
                DATEI = new DBDatei();
                if (DATEI.OpenDatei(strDBF, DBDatei.SHARED, false, false, true) != DBCode.__r4success) {
                    return AIIntern_Fehlercode.FEHLER_DBF;
                }
                if (strNTX != string.Empty) {
                    DATEI.OpenIndex(strNTX);
                    if (DATEI.select(Path.GetFileNameWithoutExtension(strNTX)) != DBCode.__r4success) {
                        return AIIntern_Fehlercode.FEHLER_DBF;
                    }
                }
                if (strNTX2 != string.Empty) {
                    DATEI.OpenIndex(strNTX2);
                    if (DATEI.select(Path.GetFileNameWithoutExtension(strNTX2)) != DBCode.__r4success) {
                        return AIIntern_Fehlercode.FEHLER_DBF;
                    }
                }
            }
            return AIIntern_Fehlercode.OK;
        }
        /// <summary>
        /// Accepts null and does nothing then. A valid file is closed before Dispose. The reference
        /// is set to null, so a second call on the same variable is harmless.
        /// </summary>
        private static void closeDBDatei(ref DBDatei DATEI) {
            if (DATEI != null) {
                if (DATEI.isValid()) {
                    DATEI.close();
                }
                DATEI.Dispose();
                DATEI = null;
            }
        }

        /// <summary>
        /// Sends one request and returns an error code. The response text is deserialized twice:
        /// first as Basis.Antwort to read its errorcode, then into ResponseType to fill oResponse.
        /// The result is OK only when both objects are non-null and errorcode is 0. The timeout is
        /// in milliseconds, since callers pass seconds times 1000.
        /// </summary>
        private static AIIntern_Fehlercode CloudRequest(string strAIKundenkennung, string strService, string strSendData, int iTimeOut, ref object oResponse, Type ResponseType, string strProtokollDatei) {
            // The connection settings are chosen by the SysID entry in the CloudConnector_AIIntern
            // section. The program version of QuabeTra.exe, with its file date, is sent along when
            // the file exists.
            HisCloudLib.CloudConnection oCloudConnection = AI_CloudConnector_AIIntern.getEinstellungen_CloudConnector_AIIntern(MiroRoNET.GetIniGlobal("CloudConnector_AIIntern", "SysID_TEST_Umsatzmeldung", ""));
            string strProgVersionQuabeTra = "";
            string strPfadQuabeTra = Path.Combine(TaldeVik.DBCode.GetSCHUH(), "QuabeTra.exe");
            if (File.Exists(strPfadQuabeTra)) {
                strProgVersionQuabeTra = string.Format("{0} / {1}", FileVersionInfo.GetVersionInfo(strPfadQuabeTra).ProductVersion, new FileInfo(strPfadQuabeTra).LastWriteTime.ToString("yyyy-MM-dd"));
            }

            string strResponse = "";
            string strReturnString = "";
            // JObject.Parse throws on invalid send data. That exception is not caught here.
            // The request runs with the given timeout; the standard timeout is put back after it.
            HisCloud.setTimeOut(iTimeOut);
            bool bRueckgabe = HisCloud.CloudRequest(oCloudConnection, strAIKundenkennung, strProgVersionQuabeTra, strService, Newtonsoft.Json.Linq.JObject.Parse(strSendData), ref strResponse, ref strReturnString);
            HisCloud.setStandardTimeOut();
            // A false result means the transport failed. It skips straight to the
            // FEHLER_VERBINDUNG return, with the return string written to the log.
            if (bRueckgabe) {
                HisCloudLib.Basis.Antwort oAntwort = null;
                try {
                    oAntwort = Newtonsoft.Json.JsonConvert.DeserializeObject<HisCloudLib.Basis.Antwort>(strResponse);
                    // If the text deserializes to null, oResponse keeps its incoming value.
                    // Callers pass null here, so the check below then yields FEHLER.
                    if (oAntwort != null) {
                        try {
                            oResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(strResponse, ResponseType);
                        } catch (Exception ex) {
                            schreibeDebug("AI_CloudConnector.AIIntern.Umsatzmeldung.CloudRequest Service " + strService + " / Fehler bei DeserializeObject<Type>: " + ex.ToString(), strProtokollDatei);
                            oResponse = null;
                            return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                        }
                    }
                } catch (Exception ex) {
                    schreibeDebug("AI_CloudConnector.AIIntern.Umsatzmeldung.CloudRequest Service " + strService + " / Fehler bei DeserializeObject<HisCloudLib.Basis.Antwort>: " + ex.ToString(), strProtokollDatei);
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }
                if (oAntwort != null && oResponse != null) {
                    // Service errorcode 23 is the only one mapped to its own local code. Every
                    // other non-zero value becomes the generic FEHLER.
                    switch (oAntwort.errorcode) {
                        case 0:
                            return AIIntern_Fehlercode.OK;
                        case 23:
                            return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
                        default:
                            return AIIntern_Fehlercode.FEHLER;
                    }
                } else {
                    return AIIntern_Fehlercode.FEHLER;
                }
            }
            schreibeDebug("AI_CloudConnector.AIIntern.Umsatzmeldung.CloudRequest Service " + strService + " / Fehler bei CloudRequest: " + strReturnString, strProtokollDatei);
            return AIIntern_Fehlercode.FEHLER_VERBINDUNG;
        }

        /// <summary>
        /// With iMaxStunden at 0 or below, the time check is skipped and the report always runs.
        /// The sales part and the cancellation part are independent. A failed sales loop still lets
        /// cancellations be sent, and only each part's own success writes its timestamp.
        /// </summary>
        public static void UmsatzmeldungSenden_HIS(int iMaxStunden = 0, bool bStornosSenden = true, string strProtokollDatei = "") {
            strProtokollDatei = checkProtokollDatei(strProtokollDatei);
            schreibeDebug("START - UmsatzSenden_HIS (" + (bStornosSenden ? "MIT Stornos" : "OHNE Stornos") + ")", strProtokollDatei);

            // Stops when the last successful sales report is younger than iMaxStunden hours.
            // Cancellations are then not sent either.
            if (iMaxStunden > 0 && !checkUmsatzmeldungSenden(iMaxStunden)) {
                schreibeDebug("ENDE - UmsatzSenden_HIS / !checkUmsatzmeldungSenden( iMaxStunden )", strProtokollDatei);
                return;
            }

            string strAIKundenkennung = "";
            // The customer key comes from the main mandant. An invalid mandant leaves it empty,
            // and the run ends before any cloud call.
            using (AI_Mandant oMandant = AI_Mandant.getObject(AI_Mandant.getHauptMandant())) {
                if (oMandant.isValid()) {
                    strAIKundenkennung = oMandant.getAIKundKenn();
                }
            }
            if (strAIKundenkennung == string.Empty) {
                schreibeDebug("ENDE - UmsatzSenden_HIS / Fehler strAIKundenkennung == string.Empty", strProtokollDatei);
                return;
            }

            DateTime dtStart;
            AIIntern_Fehlercode iFehlercode;

            //Umsätze senden
            dtStart = DateTime.Now;
            bool bWieder = true;
            bool bFehler = false;
            while (bWieder) {
                Basis_UmsatzParameter oUmsatzParameter = null;
                iFehlercode = getUmsatzParameter(strAIKundenkennung, out oUmsatzParameter, strProtokollDatei);
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    schreibeDebug("getUmsatzParameter -> FehlerCode = " + iFehlercode.ToString(), strProtokollDatei);
                    bFehler = true;
                    break;
                }
                if (oUmsatzParameter != null) {
                    schreibeDebug(oUmsatzParameter.toProtokollText(), strProtokollDatei);
                }
                // A missing or empty branch list is treated as an error. This also keeps the sales
                // timestamp from being updated.
                if (oUmsatzParameter == null || oUmsatzParameter.ListeFilialen == null) {
                    schreibeDebug("getUmsatzParameter -> oUmsatzParameter == null || oUmsatzParameter.ListeFilialen == null", strProtokollDatei);
                    bFehler = true;
                    break;
                }
                if (oUmsatzParameter.ListeFilialen.Count == 0) {
                    schreibeDebug("getUmsatzParameter -> oUmsatzParameter.ListeFilialen.Count == 0", strProtokollDatei);
                    bFehler = true;
                    break;
                }

                Response_MeldungUmsatz oResponse_MeldungUmsatz = null;
                iFehlercode = MeldungUmsatz(strAIKundenkennung, oUmsatzParameter, out oResponse_MeldungUmsatz, strProtokollDatei);
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    schreibeDebug("MeldungUmsatz -> FehlerCode = " + iFehlercode.ToString(), strProtokollDatei);
                    bFehler = true;
                    break;
                }
                schreibeDebug(oResponse_MeldungUmsatz.toProtokollText(), strProtokollDatei);

                // Another batch is requested only when the limit is positive and the last
                // report reached it. A short batch means everything has been sent. Each round
                // fetches the parameters again, so the service supplies the new starting IDs.
                bWieder = (oUmsatzParameter.SendenAnzahlMax > 0 && oResponse_MeldungUmsatz.AnzahlGesamt >= oUmsatzParameter.SendenAnzahlMax);
            }
            // bFehler is set only by the break paths. A run ends without error only when the last
            // batch came back short or no limit applies.
            if (!bFehler) {
                setTimestamp_MeldungUmsatz(dtStart);
            }

            // The sales timestamp is already written at this point, so skipping cancellations does
            // not affect the next time check.
            if (!bStornosSenden) {
                schreibeDebug(" ENDE - UmsatzSenden_HIS", strProtokollDatei);
                return;
            }

            //Stornos senden
            dtStart = DateTime.Now;
            Basis_StornoParameter oStornoParameter = null;
            iFehlercode = getStornoParameter(strAIKundenkennung, out oStornoParameter, strProtokollDatei);
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                schreibeDebug("getStornoParameter -> FehlerCode = " + iFehlercode.ToString(), strProtokollDatei);
                return;
            }
            if (oStornoParameter != null) {
                schreibeDebug(oStornoParameter.toProtokollText(), strProtokollDatei);
            }
            if (oStornoParameter == null) {
                schreibeDebug("getStornoParameter -> oStornoParameter == null", strProtokollDatei);
                return;
            }
            // When both start IDs are 0, nothing is read or sent, and the cancellation timestamp
            // stays unchanged.
            if (oStornoParameter.Verkauf_StornoIDVon == 0 && oStornoParameter.Ruecknahme_StornoIDVon == 0) {
                schreibeDebug("getStornoParameter -> oStornoParameter.Verkauf_StornoIDVon == 0 && oStornoParameter.Ruecknahme_StornoIDVon == 0", strProtokollDatei);
                return;
            }

            Response_MeldungStorno oResponse_MeldungStorno = null;
            iFehlercode = MeldungStorno(strAIKundenkennung, oStornoParameter, out oResponse_MeldungStorno, strProtokollDatei);
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                schreibeDebug("MeldungStorno -> FehlerCode = " + iFehlercode.ToString(), strProtokollDatei);
                return;
            }
            schreibeDebug(oResponse_MeldungStorno.toProtokollText(), strProtokollDatei);
            
            // Written only after MeldungStorno returned OK. Every earlier return leaves the
            // previous value.
            setTimestamp_MeldungStorno(dtStart);

            schreibeDebug("ENDE - UmsatzSenden_HIS", strProtokollDatei);
        }

        #region Abrufe

        /// <summary>
        /// The customer key must be non-null and exactly 8 characters after trimming; otherwise no
        /// request is made. The returned code comes from the request, and oUmsatzParameter is
        /// filled only when that code is OK and the response carries a parameter object. OK with a
        /// null result is possible, and UmsatzmeldungSenden_HIS checks for it.
        /// </summary>
        public static AIIntern_Fehlercode getUmsatzParameter(string strAIKundenkennung, out Basis_UmsatzParameter oUmsatzParameter, string strProtokollDatei = "") {
            oUmsatzParameter = null;

            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            if (strAIKundenkennung == null) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            strAIKundenkennung = strAIKundenkennung.Trim();

            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            Response_ParameterUmsatz oResponse_ParameterUmsatz = null;
            AIIntern_Fehlercode iFehlercode = getUmsatzParameter_CloudRequest(strAIKundenkennung, ref oResponse_ParameterUmsatz, strProtokollDatei);

            if (iFehlercode == AIIntern_Fehlercode.OK && oResponse_ParameterUmsatz != null && oResponse_ParameterUmsatz.UmsatzParameter != null) {
                oUmsatzParameter = oResponse_ParameterUmsatz.UmsatzParameter;
            }

            return iFehlercode;
        }
        /// <summary>
        /// The request carries only the customer key and uses the standard timeout. CloudRequest
        /// has already deserialized into Response_ParameterUmsatz, so the cast below is guarded
        /// only in case the object has another type.
        /// </summary>
        private static AIIntern_Fehlercode getUmsatzParameter_CloudRequest(string strAIKundenkennung, ref Response_ParameterUmsatz oResponse, string strProtokollDatei) {
            string strService = "aiintern_umsatzmeldung_parameterumsatz";

            Request_ParameterUmsatz oRequest = new Request_ParameterUmsatz();
            oRequest.AI_Kundenkennung = strAIKundenkennung;

            string strSendData = Newtonsoft.Json.JsonConvert.SerializeObject(oRequest, Newtonsoft.Json.Formatting.None);

            object oResponseRueckgabe = null;
            AIIntern_Fehlercode iFehlercode = CloudRequest(strAIKundenkennung, strService, strSendData, HisCloud.getStandardTimeOut(), ref oResponseRueckgabe, typeof(Response_ParameterUmsatz), strProtokollDatei);
            if (iFehlercode == AIIntern_Fehlercode.OK) {
                try {
                    oResponse = (Response_ParameterUmsatz)oResponseRueckgabe;
                } catch (Exception ex) {
                    schreibeDebug("AI_CloudConnector.AIIntern.AI_Umsatzmeldung.getUmsatzParameter_CloudRequest / Fehler bei DeserializeObject: " + ex.ToString(), strProtokollDatei);
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }
            }
            return iFehlercode;
        }

        /// <summary>
        /// The same 8-character key check as getUmsatzParameter. The data is read from the live
        /// tables, since no path is passed, and sent with the timeout given by the parameters. The
        /// count filled by ermittleUmsatz is not sent. The service reports its own count in the
        /// response.
        /// </summary>
        public static AIIntern_Fehlercode MeldungUmsatz(string strAIKundenkennung, Basis_UmsatzParameter oUmsatzParameter, out Response_MeldungUmsatz oResponse, string strProtokollDatei = "") {
            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            oResponse = null;
            if (strAIKundenkennung == null) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            strAIKundenkennung = strAIKundenkennung.Trim();
            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }
            
            List<Basis_Umsatz.FilialUmsatz> listFilialUmsaetze = null;
            int iSendenAnzahl = 0;

            AIIntern_Fehlercode iFehlercode = ermittleUmsatz(oUmsatzParameter, ref listFilialUmsaetze, ref iSendenAnzahl);
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                return iFehlercode;
            }
            // Reached only when ermittleUmsatz returned OK, which implies oUmsatzParameter was
            // non-null.
            return MeldungUmsatz_CloudRequest(strAIKundenkennung, listFilialUmsaetze, oUmsatzParameter.TimeOutSekundenMeldung, ref oResponse, strProtokollDatei);
        }
        private static AIIntern_Fehlercode MeldungUmsatz_CloudRequest(string strAIKundenkennung, List<Basis_Umsatz.FilialUmsatz> listFilialUmsaetze, int iTimeOutSekunden, ref Response_MeldungUmsatz oResponse, string strProtokollDatei) {
            string strService = "aiintern_umsatzmeldung_meldungumsatz";

            Request_MeldungUmsatz oRequest = new Request_MeldungUmsatz();
            oRequest.AI_Kundenkennung = strAIKundenkennung;
            oRequest.Umsatz = new Basis_Umsatz();
            oRequest.Umsatz.ListeFilialUmsatz = listFilialUmsaetze;
            
            string strSendData = Newtonsoft.Json.JsonConvert.SerializeObject(oRequest, Newtonsoft.Json.Formatting.None);

            object oResponseRueckgabe = null;
            // TimeOutSekundenMeldung is in seconds. For example, 120 becomes 120000 ms. A value of
            // 0 or below falls back to the standard timeout.
            AIIntern_Fehlercode iFehlercode = CloudRequest(strAIKundenkennung, strService, strSendData, (iTimeOutSekunden > 0 ? iTimeOutSekunden * 1000 : HisCloud.getStandardTimeOut()), ref oResponseRueckgabe, typeof(Response_MeldungUmsatz), strProtokollDatei);
            if (iFehlercode == AIIntern_Fehlercode.OK) {
                try {
                    oResponse = (Response_MeldungUmsatz)oResponseRueckgabe;
                } catch (Exception ex) {
                    schreibeDebug("AI_CloudConnector.AIIntern.AI_Umsatzmeldung.getUmsatzParameter_CloudRequest / Fehler bei DeserializeObject: " + ex.ToString(), strProtokollDatei);
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }
            }
            return iFehlercode;
        }
        /// <summary>
        /// Opens ARTIKEL, then GROESSEN (path mode only), VERKAUF, RCKNAHME, VSP_BVKA and KUNDEN in
        /// that order. The first open that fails returns its code, and the finally block closes
        /// whatever was opened. iSendenAnzahl continues from the value passed in, and the callers
        /// here pass 0. Any exception while reading gives a null list, a count of 0 and
        /// FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN.
        /// </summary>
        public static AIIntern_Fehlercode ermittleUmsatz(Basis_UmsatzParameter oUmsatzParameter, ref List<Basis_Umsatz.FilialUmsatz> listFilialUmsaetze, ref int iSendenAnzahl, string strDateipfad = "", string strProtokollDatei = "") {
            AIIntern_Fehlercode iFehlercode = AIIntern_Fehlercode.UNBEKANNT;
            listFilialUmsaetze = null;

            DBDatei ARTIKEL = null;
            DBDatei GROESSEN = null;
            DBDatei VERKAUF = null;
            DBDatei RCKNAHME = null;
            DBDatei VSP_BVKA = null;
            DBDatei KUNDEN = null;

            // 19 is the size limit used in path mode when GROESSEN has no GR40 field. In live mode
            // it is replaced by AI_Einstellungen.MaxGroesse.
            int iMaxGr = 19;
            int iMaxRecNoVERKAUF = 0;
            int iMaxRecNoRUECKNAHME = 0;
            try {
                //ARTIKEL
                iFehlercode = openDBDatei(ref ARTIKEL, strDateipfad, "ARTIKEL", "ARTIKEL");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                // In live mode GROESSEN stays null. ermittleFilialUmsatz checks that null and then
                // looks up size texts through AI_Groessen.
                if (strDateipfad == string.Empty) {
                    iMaxGr = AI_Einstellungen.MaxGroesse;
                } else {
                    //GROESSEN
                    iFehlercode = openDBDatei(ref GROESSEN, strDateipfad, "GROESSEN", "");
                    if (iFehlercode != AIIntern_Fehlercode.OK) {
                        return iFehlercode;
                    }
                    // The limit becomes 40 only when GetFeldPos finds GR40. If GetFeldPos throws,
                    // the limit stays at 19.
                    try {
                        GROESSEN.GetFeldPos("GR40");
                        iMaxGr = 40;
                    } catch { }
                }
                //VERKAUF
                iFehlercode = openDBDatei(ref VERKAUF, strDateipfad, "VERKAUF", "VERK_FID");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                // The record count is taken once at open time. Records appended while scanning
                // have higher record numbers and are left for a later run by the recNo check in
                // the loop.
                iMaxRecNoVERKAUF = VERKAUF.recCount();
                //RÜCKNAHME
                iFehlercode = openDBDatei(ref RCKNAHME, strDateipfad, "RCKNAHME", "RCK_FID");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                iMaxRecNoRUECKNAHME = RCKNAHME.recCount();
                //VSP_BVKA
                iFehlercode = openDBDatei(ref VSP_BVKA, strDateipfad, "VSP_BVKA", "VSP_BVID", "VSP_BRID");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                //KUNDEN
                iFehlercode = openDBDatei(ref KUNDEN, strDateipfad, "KUNDEN", "KUNDMAND");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }

                // Keyed by branch number. The result comes out ordered by that string, and a
                // branch listed twice still gets only one entry.
                SortedList<string, Basis_Umsatz.FilialUmsatz> slistFilialUmsaetze = new SortedList<string, Basis_Umsatz.FilialUmsatz>();

                // Sales are read before returns for each branch, and both passes share one cap.
                // Example: with a cap of 100, and 80 sales and 30 returns in the first branch,
                // only 20 returns are taken and later branches add nothing.
                foreach (Filiale oFiliale in oUmsatzParameter.ListeFilialen) {
                    VSP_BVKA.select("VSP_BVID");
                    ermittleFilialUmsatz(ref ARTIKEL, ref GROESSEN, iMaxGr, ref VERKAUF, iMaxRecNoVERKAUF, ref VSP_BVKA, ref KUNDEN, false, oFiliale, oUmsatzParameter.SendenAnzahlMax, ref slistFilialUmsaetze, ref iSendenAnzahl, strProtokollDatei);
                    VSP_BVKA.select("VSP_BRID");
                    ermittleFilialUmsatz(ref ARTIKEL, ref GROESSEN, iMaxGr, ref RCKNAHME, iMaxRecNoRUECKNAHME, ref VSP_BVKA, ref KUNDEN, true, oFiliale, oUmsatzParameter.SendenAnzahlMax, ref slistFilialUmsaetze, ref iSendenAnzahl, strProtokollDatei);
                }

                listFilialUmsaetze = new List<Basis_Umsatz.FilialUmsatz>(slistFilialUmsaetze.Values);

                return AIIntern_Fehlercode.OK;
            } catch {
                listFilialUmsaetze = null;
                iSendenAnzahl = 0;
                return AIIntern_Fehlercode.FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN;
            } finally {
                //ARTIKEL
                closeDBDatei(ref ARTIKEL);
                //GROESSEN
                closeDBDatei(ref GROESSEN);
                //VERKAUF
                closeDBDatei(ref VERKAUF);
                //RÜCKNAHME
                closeDBDatei(ref RCKNAHME);
                //VSP_BVKA 
                closeDBDatei(ref VSP_BVKA);
                //KUNDEN
                closeDBDatei(ref KUNDEN);
            }
        }
        /// <summary>
        /// Walks one table, sales or returns, for a single branch from its start ID and start date.
        /// Each usable record is appended as an Umsatz to that branch's entry and counted toward
        /// the shared cap. Any exception here is not caught locally. It ends the whole
        /// ermittleUmsatz call.
        /// </summary>
        private static void ermittleFilialUmsatz(ref DBDatei ARTIKEL, ref DBDatei GROESSEN, int iMaxGr, ref DBDatei VERKAUF_RCKNAHME, int iMaxRecNo, ref DBDatei VSP_BVKA, ref DBDatei KUNDEN, bool bRuecknahme, Filiale oFiliale, int iSendenAnzahlMax, ref SortedList<string, Basis_Umsatz.FilialUmsatz> slistFilialUmsaetze, ref int iSendenAnzahl, string strProtokollDatei) {

            // Builds a format string whose zero-padding width is the length of the VERKID or RCKID
            // field text. Example: a length of 8 gives "{0:D08}", so ID 123 becomes "00000123"
            // when VSP_BVKA is searched below.
            string strUmsatzID = string.Format("{{0:D0{0}}}", VSP_BVKA.GetStr(bRuecknahme ? "RCKID" : "VERKID").Length);

            string strFilialNr = oFiliale.FilialNr;
            // Added before reading, so a branch with no matching records still appears in the
            // result with an empty list.
            if (!slistFilialUmsaetze.ContainsKey(strFilialNr)) {
                slistFilialUmsaetze.Add(strFilialNr, new Basis_Umsatz.FilialUmsatz(strFilialNr));
            }

            int iUmsatzIDVon = 0;
            int iUmsatzID;
            DateTime dtDatumZeit = DateTime.MinValue;

            if (bRuecknahme) {
                iUmsatzIDVon = oFiliale.Ruecknahme_IDVon;
                dtDatumZeit = oFiliale.Ruecknahme_DatumVon;
            } else {
                iUmsatzIDVon = oFiliale.Verkauf_IDVon;
                dtDatumZeit = oFiliale.Verkauf_DatumVon;
            }

            // The seek key is the branch number, followed by the start ID padded to the ID field
            // width when that ID is positive. Example: branch "01", an ID field 6 wide and start
            // ID 4711 give "01004711". A start ID of 0 seeks to the branch number alone.
            VERKAUF_RCKNAHME.HISSeek(strFilialNr + (iUmsatzIDVon > 0 ? String.Format(string.Format("{{0:D0{0}}}", VERKAUF_RCKNAHME.GetStr("ID").Length), iUmsatzIDVon) : ""));
            // The walk ends at end of file, past the record count taken at open, at the first
            // record of another branch, or once the cap is reached. A cap of 0 or below means no
            // limit.
            while (!VERKAUF_RCKNAHME.eof() && VERKAUF_RCKNAHME.recNo() <= iMaxRecNo && VERKAUF_RCKNAHME.GetStr("FILIALE") == strFilialNr && (iSendenAnzahlMax <= 0 || iSendenAnzahl < iSendenAnzahlMax)) {
                // Records with a non-numeric or non-positive ID are skipped without counting.
                if (!int.TryParse(VERKAUF_RCKNAHME.GetStr("ID"), out iUmsatzID) || iUmsatzID <= 0) {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }
                // Filters records below the start ID in case the seek landed on an earlier key of
                // the same branch.
                if ((iUmsatzIDVon > 0 && iUmsatzID < iUmsatzIDVon)) {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }
                DateTime dtTMP;
                try {
                    // ZEIT is read as hour at positions 0–1 and minute at 3–4. A blank value
                    // counts as midnight. A short text or an invalid date throws and skips the
                    // record.
                    string strZeit = VERKAUF_RCKNAHME.GetStr("ZEIT");
                    if (strZeit.Trim() == string.Empty) {
                        strZeit = "00:00";
                    }
                    dtTMP = new DateTime(VERKAUF_RCKNAHME.GetInt("JAHR"), VERKAUF_RCKNAHME.GetInt("MONAT"), VERKAUF_RCKNAHME.GetInt("TAG"), Convert.ToInt32(strZeit.Substring(0, 2)), Convert.ToInt32(strZeit.Substring(3, 2)), 0);
                } catch {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }
                // Only the date part is compared. A record from an earlier day is skipped, while
                // one from the start day at any time is kept.
                if (dtDatumZeit != DateTime.MinValue && dtTMP.Date < dtDatumZeit.Date) {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }

                Basis_Umsatz.Umsatz oUmsatz = new Basis_Umsatz.Umsatz();
                // "V" marks a sale and "R" marks a return. MeldungStorno uses the same letters.
                oUmsatz.Typ = (bRuecknahme ? "R" : "V");
                oUmsatz.ID = iUmsatzID;
                oUmsatz.DatumZeit = dtTMP;

                oUmsatz.IArtNr = VERKAUF_RCKNAHME.GetStr("IARTNR");
                oUmsatz.GroessePosition = VERKAUF_RCKNAHME.GetStr("GROESSE");

                //Variablen außerhalb der if-Blocks belassen, da sie weiter unten überprüft werden
                int iGroessNr = VERKAUF_RCKNAHME.GetInt("GROESSE");

                // Records with a real article number must find that article. If the lookup fails,
                // the record is skipped and not counted.
                if (oUmsatz.IArtNr != "000000") {
                    if (ARTIKEL.HISSeek(oUmsatz.IArtNr) == DBCode.__r4success) {
                        int iGroessNrArtikel = ARTIKEL.GetInt("GROESS");
                        oUmsatz.ArtikelNr = ARTIKEL.GetTrim("ARTIKEL_NR");

                        // A size text is set only for size positions from 1 to iMaxGr. In live
                        // mode it comes from AI_Groessen for the article's size table. In path
                        // mode the GROESSEN record number is the article's GROESS value, and the
                        // field is GR plus the position. Example: GROESS 12 and position 5 read
                        // field GR5 of record 12.
                        if (iGroessNr > 0 && iGroessNr <= iMaxGr) {
                            if (GROESSEN == null) {
                                using (AI_Groessen oGroessen = AI_Groessen.getObject(iGroessNrArtikel)) {
                                    oUmsatz.GroesseText = oGroessen.getGroesse(iGroessNr);
                                }
                            } else {
                                // Guards go() against record numbers outside the table. When it
                                // fails, GroesseText is left unset.
                                if (iGroessNrArtikel > 0 && iGroessNrArtikel <= GROESSEN.recCount()) {
                                    GROESSEN.go(iGroessNrArtikel);
                                    oUmsatz.GroesseText = GROESSEN.GetTrim(string.Format("GR{0}", iGroessNr));
                                }
                            }
                        }
                    } else {
                        //ARTIKEL nicht vorhanden -> nächste
                        VERKAUF_RCKNAHME.HISSkip();
                        continue;
                    }
                } else {
                    // The text comes padded to its field width; a kind without a record gives "",
                    // and then Substring(0, 20) throws and the catch in ermittleUmsatz ends the
                    // whole run with FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN.
                    oUmsatz.ArtikelNr = AI_ArtikelArt.getText(iGroessNr).Substring(0, 20).TrimEnd();
                }

                // Returns are made negative so they can be summed with sales. For example, PREIS
                // 49.95 on a return becomes -49.95.
                oUmsatz.Preis = (bRuecknahme ? -1 : 1) * (decimal)VERKAUF_RCKNAHME.GetDouble("PREIS");
                oUmsatz.Waehrung = VERKAUF_RCKNAHME.GetTrim("WAEHRUNG");

                // The padded ID is searched under whichever VSP_BVKA tag ermittleUmsatz selected
                // for this pass. With no match, the order fields stay unset.
                if (VSP_BVKA.HISSeek(string.Format(strUmsatzID, iUmsatzID)) == DBCode.__r4success) {
                    oUmsatz.VSBestNr = VSP_BVKA.GetTrim("BESTNR");
                    oUmsatz.VSBestPos = VSP_BVKA.GetTrim("POS");
                }

                // MANDANT and KUND_NR are joined untrimmed to form the KUNDMAND key. A blank
                // customer number leaves KundeName unset.
                string strMandant = VERKAUF_RCKNAHME.GetStr("MANDANT");
                string strKundeNr = VERKAUF_RCKNAHME.GetStr("KUND_NR");
                if (strKundeNr.Trim() != string.Empty) {
                    if (KUNDEN.HISSeek(strMandant + strKundeNr) == DBCode.__r4success) {
                        // The name is built as "NAME2, NAME1 " with a trailing space. An unknown
                        // customer gives "KundenNr " plus the number instead.
                        oUmsatz.KundeName = string.Format("{0}, {1} ", KUNDEN.GetTrim("NAME2"), KUNDEN.GetTrim("NAME1"));
                    } else {
                        oUmsatz.KundeName = string.Format("KundenNr {0} ", strKundeNr);
                    }
                }

                // The counter rises only for records that are actually added. Skipped records
                // never use up the cap.
                slistFilialUmsaetze[strFilialNr].ListeFilialUmsatz.Add(oUmsatz);
                iSendenAnzahl++;

                VERKAUF_RCKNAHME.HISSkip();
            }
        }

        /// <summary>
        /// Answers an incoming request using the parameters the request brings. The trimmed key of
        /// the main mandant must be exactly 8 characters and equal to the request's key as sent. If
        /// it does not match, a fresh response carrying FEHLER_AI_KUNDENKENNUNG is returned. A
        /// reading failure of any kind is reported as FEHLER_UNBEKANNT. strProtokollDatei is
        /// normalized here but not passed on to ermittleUmsatz.
        /// </summary>
        public static void AbrufUmsatz(Request_AbrufUmsatz oRequest, out Response_AbrufUmsatz oResponse, string strProtokollDatei = "") {
            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            oResponse = new Response_AbrufUmsatz();

            string strAIKundenkennung = "";
            using (AI_Mandant oMandant = AI_Mandant.getObject(AI_Mandant.getHauptMandant())) {
                if (oMandant.isValid()) {
                    strAIKundenkennung = oMandant.getAIKundKenn().Trim();
                }
            }
            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8 || strAIKundenkennung != oRequest.AI_Kundenkennung) {
                oResponse.errorcode = (int)HisCloud.Errorcode.FEHLER_AI_KUNDENKENNUNG;
                return;
            }

            List<Basis_Umsatz.FilialUmsatz> listFilialUmsaetze = null;
            int iSendenAnzahl = 0;
            AIIntern_Fehlercode iFehlercode = ermittleUmsatz(oRequest.UmsatzParameter, ref listFilialUmsaetze, ref iSendenAnzahl, "");
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                oResponse.errorcode = (int)HisCloud.Errorcode.FEHLER_UNBEKANNT;
                return;
            }
            Basis_Umsatz oUmsatz = new Basis_Umsatz();
            oUmsatz.ListeFilialUmsatz = listFilialUmsaetze;

            // On success the response created at the start is replaced by a new object holding the
            // key and the data.
            oResponse = new Response_AbrufUmsatz();
            oResponse.AI_Kundenkennung = strAIKundenkennung;
            oResponse.Umsatz = oUmsatz;
        }

        /// <summary>
        /// Follows the same rules as getUmsatzParameter: an 8-character key after trimming, and a
        /// null result unless the request succeeds and carries a StornoParameter.
        /// </summary>
        public static AIIntern_Fehlercode getStornoParameter(string strAIKundenkennung, out Basis_StornoParameter oStornoParameter, string strProtokollDatei = "") {
            oStornoParameter = null;

            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            if (strAIKundenkennung == null) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            strAIKundenkennung = strAIKundenkennung.Trim();

            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            Response_ParameterStorno oResponse_ParameterStorno = null;
            AIIntern_Fehlercode iFehlercode = getStornoParameter_CloudRequest(strAIKundenkennung, ref oResponse_ParameterStorno, strProtokollDatei);

            if (iFehlercode == AIIntern_Fehlercode.OK && oResponse_ParameterStorno != null && oResponse_ParameterStorno.StornoParameter != null) {
                oStornoParameter = oResponse_ParameterStorno.StornoParameter;
            }

            return iFehlercode;
        }
        /// <summary>
        /// Sends only the customer key with the standard timeout. The response is cast from the
        /// type CloudRequest deserialized into.
        /// </summary>
        private static AIIntern_Fehlercode getStornoParameter_CloudRequest(string strAIKundenkennung, ref Response_ParameterStorno oResponse, string strProtokollDatei) {
            string strService = "aiintern_umsatzmeldung_parameterstorno";

            Request_ParameterStorno oRequest = new Request_ParameterStorno();
            oRequest.AI_Kundenkennung = strAIKundenkennung;

            string strSendData = Newtonsoft.Json.JsonConvert.SerializeObject(oRequest, Newtonsoft.Json.Formatting.None);

            object oResponseRueckgabe = null;
            AIIntern_Fehlercode iFehlercode = CloudRequest(strAIKundenkennung, strService, strSendData, HisCloud.getStandardTimeOut(), ref oResponseRueckgabe, typeof(Response_ParameterStorno), strProtokollDatei);
            if (iFehlercode == AIIntern_Fehlercode.OK) {
                try {
                    oResponse = (Response_ParameterStorno)oResponseRueckgabe;
                } catch (Exception ex) {
                    schreibeDebug("AI_CloudConnector.AIIntern.AI_Umsatzmeldung.getStornoParameter_CloudRequest / Fehler bei DeserializeObject: " + ex.ToString(), strProtokollDatei);
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }
            }
            return iFehlercode;
        }

        /// <summary>
        /// Validates the key, builds the list of cancelled IDs from the live tables, and sends it
        /// with the timeout from the parameters. If oStornoParameter is null, the exception is
        /// caught inside ermittleStorno and the call returns FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN.
        /// </summary>
        public static AIIntern_Fehlercode MeldungStorno(string strAIKundenkennung, Basis_StornoParameter oStornoParameter, out Response_MeldungStorno oResponse, string strProtokollDatei = "") {
            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            oResponse = null;
            if (strAIKundenkennung == null) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            strAIKundenkennung = strAIKundenkennung.Trim();
            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8) {
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            }

            List<Basis_Storno.Storno> listStornos = null;
            AIIntern_Fehlercode iFehlercode = ermittleStorno(oStornoParameter, ref listStornos);
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                return iFehlercode;
            }

            return MeldungStorno_CloudRequest(strAIKundenkennung, listStornos, oStornoParameter.TimeOutSekundenMeldung, ref oResponse, strProtokollDatei);
        }
        private static AIIntern_Fehlercode MeldungStorno_CloudRequest(string strAIKundenkennung, List<Basis_Storno.Storno> listStornos, int iTimeOutSekunden, ref Response_MeldungStorno oResponse, string strProtokollDatei) {
            string strService = "aiintern_umsatzmeldung_meldungstorno";

            Request_MeldungStorno oRequest = new Request_MeldungStorno();
            oRequest.AI_Kundenkennung = strAIKundenkennung;
            oRequest.Storno = new Basis_Storno();
            oRequest.Storno.ListeStorno = listStornos;

            string strSendData = Newtonsoft.Json.JsonConvert.SerializeObject(oRequest, Newtonsoft.Json.Formatting.None);

            object oResponseRueckgabe = null;
            // The seconds are converted to milliseconds. A value of 0 or below uses the standard
            // timeout, as in MeldungUmsatz_CloudRequest.
            AIIntern_Fehlercode iFehlercode = CloudRequest(strAIKundenkennung, strService, strSendData, (iTimeOutSekunden > 0 ? iTimeOutSekunden * 1000 : HisCloud.getStandardTimeOut()), ref oResponseRueckgabe, typeof(Response_MeldungStorno), strProtokollDatei);
            if (iFehlercode == AIIntern_Fehlercode.OK) {
                try {
                    oResponse = (Response_MeldungStorno)oResponseRueckgabe;
                } catch (Exception ex) {
                    schreibeDebug("AI_CloudConnector.AIIntern.AI_Umsatzmeldung.getUmsatzParameter_CloudRequest / Fehler bei DeserializeObject: " + ex.ToString(), strProtokollDatei);
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }
            }
            return iFehlercode;
        }
        /// <summary>
        /// Uses the plain ID tags VERK_ID and RCK_ID rather than the branch-based ones, so IDs are
        /// checked across all branches. Sale gaps are added to the list first, then return gaps. As
        /// in ermittleUmsatz, any exception gives a null list and
        /// FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN, and the finally block closes both tables.
        /// </summary>
        public static AIIntern_Fehlercode ermittleStorno(Basis_StornoParameter oStornoParameter, ref List<Basis_Storno.Storno> listStornos, string strDateipfad = "", string strProtokollDatei = "") {
            AIIntern_Fehlercode iFehlercode = AIIntern_Fehlercode.UNBEKANNT;
            listStornos = null;

            DBDatei VERKAUF = null;
            DBDatei RCKNAHME = null;

            int iMaxRecNoVERKAUF = 0;
            int iMaxRecNoRUECKNAHME = 0;
            try {
                iFehlercode = openDBDatei(ref VERKAUF, strDateipfad, "VERKAUF", "VERK_ID");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                iMaxRecNoVERKAUF = VERKAUF.recCount();

                iFehlercode = openDBDatei(ref RCKNAHME, strDateipfad, "RCKNAHME", "RCK_ID");
                if (iFehlercode != AIIntern_Fehlercode.OK) {
                    return iFehlercode;
                }
                iMaxRecNoRUECKNAHME = RCKNAHME.recCount();

                listStornos = new List<Basis_Storno.Storno>();

                VERKAUF.select("VERK_ID");
                ermittleStorno(ref VERKAUF, iMaxRecNoVERKAUF, false, oStornoParameter.Verkauf_StornoIDVon, ref listStornos, strProtokollDatei);
                RCKNAHME.select("RCK_ID");
                ermittleStorno(ref RCKNAHME, iMaxRecNoRUECKNAHME, true, oStornoParameter.Ruecknahme_StornoIDVon, ref listStornos, strProtokollDatei);

                return AIIntern_Fehlercode.OK;
            } catch {
                listStornos = null;
                return AIIntern_Fehlercode.FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN;
            } finally {
                //VERKAUF
                closeDBDatei(ref VERKAUF);
                //RÜCKNAHME
                closeDBDatei(ref RCKNAHME);
            }
        }
        /// <summary>
        /// Walks IDs in index order from iIDVon and reports every ID missing between two present
        /// ones as a cancellation. Starting the predecessor at iIDVon - 1 makes a gap directly at
        /// the start count too. Example: with iIDVon 100 and present IDs 103, 104 and 107, the IDs
        /// 100–102 and 105–106 are reported. IDs above the last present one are never reported, and
        /// a repeated ID adds nothing.
        /// </summary>
        private static void ermittleStorno(ref DBDatei VERKAUF_RCKNAHME, int iMaxRecNo, bool bRuecknahme, int iIDVon, ref List<Basis_Storno.Storno> slistStornos, string strProtokollDatei) {
            int iID;
            int iIDVorgaenger = iIDVon - 1;

            // The start ID is padded to the width of the ID field text so that it matches the
            // index key.
            VERKAUF_RCKNAHME.HISSeek(string.Format(string.Format("{{0:D0{0}}}", VERKAUF_RCKNAHME.GetStr("ID").Length), iIDVon));
            // Records added after the table was opened are excluded by the record count, in the
            // same way as in ermittleFilialUmsatz.
            while (!VERKAUF_RCKNAHME.eof() && VERKAUF_RCKNAHME.recNo() <= iMaxRecNo) {
                if (!int.TryParse(VERKAUF_RCKNAHME.GetStr("ID"), out iID) || iID <= 0) {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }
                if ((iID < iIDVon)) {
                    VERKAUF_RCKNAHME.HISSkip();
                    continue;
                }

                if (iID > iIDVorgaenger + 1) {
                    for (int i = iIDVorgaenger + 1; i < iID; i++) {
                        Basis_Storno.Storno oStorno = new Basis_Storno.Storno();
                        oStorno.Typ = (bRuecknahme ? "R" : "V");
                        oStorno.ID = i;
                        slistStornos.Add(oStorno);
                    }
                }

                iIDVorgaenger = iID;

                VERKAUF_RCKNAHME.HISSkip();
            }
        }

        /// <summary>
        /// Mirrors AbrufUmsatz. It applies the same key check against the main mandant and the same
        /// error codes, but fills a list of cancellations from the request's StornoParameter.
        /// </summary>
        public static void AbrufStorno(Request_AbrufStorno oRequest, out Response_AbrufStorno oResponse, string strProtokollDatei = "") {
            strProtokollDatei = checkProtokollDatei(strProtokollDatei);

            oResponse = new Response_AbrufStorno();

            string strAIKundenkennung = "";
            using (AI_Mandant oMandant = AI_Mandant.getObject(AI_Mandant.getHauptMandant())) {
                if (oMandant.isValid()) {
                    strAIKundenkennung = oMandant.getAIKundKenn().Trim();
                }
            }
            if (strAIKundenkennung == string.Empty || strAIKundenkennung.Length != 8 || strAIKundenkennung != oRequest.AI_Kundenkennung) {
                oResponse.errorcode = (int)HisCloud.Errorcode.FEHLER_AI_KUNDENKENNUNG;
                return;
            }

            List<Basis_Storno.Storno> listStornos = null;
            AIIntern_Fehlercode iFehlercode = ermittleStorno(oRequest.StornoParameter, ref listStornos, "");
            if (iFehlercode != AIIntern_Fehlercode.OK) {
                oResponse.errorcode = (int)HisCloud.Errorcode.FEHLER_UNBEKANNT;
                return;
            }
            Basis_Storno oStorno = new Basis_Storno();
            oStorno.ListeStorno = listStornos;

            oResponse = new Response_AbrufStorno();
            oResponse.AI_Kundenkennung = strAIKundenkennung;
            oResponse.Storno = oStorno;
        }

        #endregion

        #endregion

        /// <summary>
        /// Returns "" for null or empty input and when the directory part does not exist. A bare
        /// file name has an empty directory part, fails Directory.Exists, and is therefore dropped
        /// as well.
        /// </summary>
        private static string checkProtokollDatei(string strProtokollDatei) {
            if (strProtokollDatei == null || strProtokollDatei == string.Empty || !Directory.Exists(Path.GetDirectoryName(strProtokollDatei))) {
                strProtokollDatei = "";
            }
            return strProtokollDatei;
        }
        /// <summary>
        /// Writes to the given log file when its directory exists. Otherwise it uses the Write_Prot
        /// overload that takes only the text.
        /// </summary>
        private static void schreibeDebug(string strText, string strProkolldatei = "") {
            if (strProkolldatei != string.Empty && Directory.Exists(Path.GetDirectoryName(strProkolldatei))) {
                TaldeVik.DBCode.Write_Prot(strText, strProkolldatei, true);
            } else {
                TaldeVik.DBCode.Write_Prot(strText);
            }
        }


    }
}
