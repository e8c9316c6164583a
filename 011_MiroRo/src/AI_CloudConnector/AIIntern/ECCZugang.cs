/*
 * Requests an ECC access for an AI customer id and an optional GLN, and maps the outcome to an
 * AIIntern_Fehlercode. getECCZugang validates and trims the inputs, then passes them to
 * getECCZugang_CloudRequest. That method serializes them to JSON, takes the production connection
 * settings and adds the product version and file date of QuabeTra.exe. It sends everything through
 * HisCloud.CloudRequest and deserializes the reply into the out response. Failures are logged with
 * DBCode.Write_Prot, into the caller's protocol file when that file's directory exists.
 */
using System;
using TaldeVik;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO;
using System.Diagnostics;
using HisCloudLib;
using HisCloudLib.AIIntern.ECCZugang;


namespace MiroRo.AI_CloudConnector.AIIntern
{
    public static class ECCZugang
    {
        /// <summary>
        /// oResponse is null after validation, connection or deserialization failures, but holds
        /// the parsed reply whenever one was decoded, even when its errorcode maps to a failure
        /// code.
        /// </summary>
        public static AIIntern_Fehlercode getECCZugang(string strAIKundenkennung, string strGLN, out HisCloudLib.AIIntern.ECCZugang.Response_ECCZugang oResponse,
                                                       string strProtokollDatei = "")
        {
            oResponse = null;

            if (strAIKundenkennung == null)
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;
            strAIKundenkennung = strAIKundenkennung.Trim();
            // The id must be exactly 8 characters after trimming; for example, " 1234567 " trims
            // to 7 characters and is rejected before any request is made.
            if ((strAIKundenkennung == string.Empty) || (strAIKundenkennung.Length != 8))
                return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG;

            // A null GLN becomes empty, and an empty GLN is accepted and sent as is; any other GLN
            // must be exactly 13 characters after trimming.
            strGLN = strGLN != null ? strGLN.Trim() : "";
            if ((strGLN != string.Empty) && (strGLN.Length != 13))
                return AIIntern_Fehlercode.FEHLER_GLN;


            return getECCZugang_CloudRequest(strAIKundenkennung, strGLN, ref oResponse, strProtokollDatei);
        }

        /// <summary>
        /// Fordert einen ECCzugang (Secret-Key) von der AI-Cloud an (Zugang, um mit der AI-Cloud mit Rest-Schnittstelle zu kommunizieren)
        /// </summary>
        private static AIIntern_Fehlercode getECCZugang_CloudRequest(string strAIKundenkennung, string strGLN, ref HisCloudLib.AIIntern.ECCZugang.Response_ECCZugang oResponse,
                                                      string strProtokollDatei)
        {
            string _name = "aiintern_getecczugang";
            bool bQuabeTraPfadOK = false;
            // The caller's file is used only when its path is non-empty and its directory exists;
            // otherwise Write_Prot is called without a file and uses its own default target.
            if ((strProtokollDatei != null) && (strProtokollDatei != string.Empty) && System.IO.Directory.Exists(Path.GetDirectoryName(strProtokollDatei)))
            {
                bQuabeTraPfadOK = true;
            }

            Request_ECCZugang postData = new Request_ECCZugang() { AI_Kundenkennung = strAIKundenkennung, GLN = strGLN };
            string bodyData = JsonConvert.SerializeObject(postData, Newtonsoft.Json.Formatting.None); // JSON serializing/mapping request

            // Always the production settings; neither the TEST nor the _Test overloads are used
            // for this request.
            HisCloudLib.CloudConnection oConnection = AI_CloudConnector_AIIntern.getEinstellungen_CloudConnector_AIIntern();

            // Revision der Gui lesen
            // Datum ist das Datum der Datei
            string strVersion = "";
            // The version is the ProductVersion and the file's last write date as yyyy-MM-dd,
            // joined by " / "; it stays empty when QuabeTra.exe is missing from the
            // DBCode.GetSCHUH() directory.
            string strQuabeTraPfadAndExeName = System.IO.Path.Combine(DBCode.GetSCHUH(), "QuabeTra.exe");
            if (System.IO.File.Exists(strQuabeTraPfadAndExeName))
            {
                strVersion = string.Format("{0} / {1}", FileVersionInfo.GetVersionInfo(strQuabeTraPfadAndExeName).ProductVersion,
                                                        (new System.IO.FileInfo(strQuabeTraPfadAndExeName)).LastWriteTime.ToString("yyyy-MM-dd"));
            }

            string strMessage = ""; string strMessage2 = "";
            // On success, strMessage carries the reply JSON; on failure, strMessage2 carries the
            // error text that is logged below. The body is re-parsed into a JObject because
            // CloudRequest takes a JObject rather than a string.
            if (HisCloud.CloudRequest(oConnection, strAIKundenkennung, strVersion, _name, JObject.Parse(bodyData), ref strMessage, ref strMessage2))
            {
                try
                {
                    oResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<HisCloudLib.AIIntern.ECCZugang.Response_ECCZugang>(strMessage); // strMessage --> Json String
                }
                catch(Exception e)
                {
                    if (bQuabeTraPfadOK)
                    {
                        DBCode.Write_Prot("AI_CloudConnectorIntern.getECCZugang / Fehler bei DeserializeObject: " + e.ToString(), strProtokollDatei, true);
                    }
                    else
                    {
                        DBCode.Write_Prot("AI_CloudConnectorIntern.getECCZugang / Fehler bei DeserializeObject: " + e.ToString());
                    }
                    oResponse = null;
                    return AIIntern_Fehlercode.FEHLER_DESERIALISIERUNG;
                }

                // A reply that deserializes to null, such as the JSON literal null, is reported as
                // a general error.
                if (oResponse != null)
                {
                    // Only server codes 23 and 24 map to specific errors; any other nonzero code
                    // becomes FEHLER.
                    switch (oResponse.errorcode)
                    {
                        case 0: return AIIntern_Fehlercode.OK;
                        case 23: return AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG; // {"errortext":"Angegebene AI-Kundenkennung ist nicht vorhanden","errorcode":23,"errordetail":""}
                        case 24: return AIIntern_Fehlercode.FEHLER_GLN; // {"errortext":"Angegebene GLN bereits von einem anderen Kunden verwendet","errorcode":24,"errordetail":""}
                        default: return AIIntern_Fehlercode.FEHLER;
                    } // switch(oResponse.errorcode)
                }// if (oResponse != null)
                else
                {
                    return AIIntern_Fehlercode.FEHLER;
                }
            }
            else
            {
                if (bQuabeTraPfadOK)
                {
                    DBCode.Write_Prot("AI_CloudConnectorIntern.getECCZugang / Fehler bei CloudRequest: " + strMessage2, strProtokollDatei, true); // strMessage2 == strFehler
                }
                else
                {
                    DBCode.Write_Prot("AI_CloudConnectorIntern.getECCZugang / Fehler bei CloudRequest: " + strMessage2);
                }
                // Every transport failure is reported as FEHLER_VERBINDUNG, whatever the error
                // text says.
                return AIIntern_Fehlercode.FEHLER_VERBINDUNG;
            }
        }

    } // public static class ECCZugang
}
