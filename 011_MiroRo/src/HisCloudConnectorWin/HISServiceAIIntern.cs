/*
 * Answers cloud requests for five actions. It deserialises the request parameters, checks them,
 * and runs one database routine per action against tables that hold ECC access data, branch report
 * parameters, and reported sales and returns. getAntwortCloud is the entry point: it validates in
 * two passes, then calls the matching getAntwortCloud_getecczugang or getResponse_* method and
 * serialises that method's typed response into the data field of the cloud answer. Each database
 * routine opens its own connection through openConnection and releases readers, commands and the
 * connection in a finally block, using one of the chained closeConnection overloads. The report
 * limit and the storno day count are read from the ini file once and then kept in static fields
 * shared by all instances.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using HisCloudLib;
using HisCloudLib.AIIntern;
using AIIntern = HisCloudLib.AIIntern;
using Basis = HisCloudLib.Basis;
using Errorcode = HisCloudLib.Basis.Errorcode;

namespace HisCloudConnectorWin
{
    /// <summary>
    /// Holds the SQL server handle, the log path and the ini path per instance. The static fields
    /// below cache configuration across all instances for the life of the process.
    /// </summary>
    public class HISServiceAIIntern
    {
        /// <summary>
        /// Substitute start date for branch rows whose stored date has year 1000. As initialised
        /// here it is DateTime.MinValue, so such rows report the date part of DateTime.MinValue.
        /// </summary>
        private static DateTime s_dtUmsatzMeldung_DatumVon = DateTime.MinValue;
        /// <summary>
        /// Cached report limit, where 0 means not yet loaded. The first call to
        /// getResponse_umsatzmeldung_parameterumsatz without an explicit limit fills it from the
        /// ini file, and every later caller in the process then reuses it.
        /// </summary>
        private static int s_iUmsatzMeldung_SendenAnzahlMax = 0;
        /// <summary>
        /// Fallback limit, used both as the GetIni default and when the ini value is zero or
        /// negative.
        /// </summary>
        private static int s_iUmsatzMeldung_SendenAnzahlMax_Standard = 500;
        /// <summary>
        /// Cached number of days to look back when finding the first storno IDs, where 0 means not
        /// yet loaded.
        /// </summary>
        private static int s_iUmsatzMeldung_StornoTage = 0;
        /// <summary>
        /// Fallback day count, used both as the GetIni default and when the configured value is
        /// zero or negative.
        /// </summary>
        private static int s_iUmsatzMeldung_StornoTage_Standard = 14;

        /// <summary>
        /// Shared server handle. Each database routine builds a fresh HisConnection from it, and a
        /// null handle makes every routine answer kDBKeineVerbindung.
        /// </summary>
        private HisSqlLib.HisServer m_oSQLServer = null;
        private string m_strSysID = "";
        private string m_strSysSubID = "";
        private string m_strConnectionNr = "";
        private string m_strRequestID = "";
        private string m_strLogFile = "";
        /// <summary>
        /// Ini file path passed to every GetIni lookup in this class, both for default access
        /// fields and for the cached limits.
        /// </summary>
        private string m_strIniDatei = "";

        /// <summary>
        /// Logging is switched off by clearing the path when the path's directory doesn't exist.
        /// For a bare file name such as "log.txt", GetDirectoryName returns an empty string, which
        /// Directory.Exists rejects, so such a path is cleared as well.
        /// </summary>
        public HISServiceAIIntern(string strLogFile, ref HisSqlLib.HisServer oSQLServer)
        {
            m_strLogFile = strLogFile;
            m_oSQLServer = oSQLServer;

            if (m_strLogFile != string.Empty && !System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(m_strLogFile)))
            {
                m_strLogFile = "";
            }
        }

        /// <summary>
        /// Runs the two-argument constructor first, then stores the request context values and the
        /// ini path used for configuration lookups.
        /// </summary>
        public HISServiceAIIntern(string strSysID, string strSysSubID, string strConnectionNr, string strRequestID,
            string strLogFile, string strIniDatei, ref HisSqlLib.HisServer oSQLServer)
            : this(strLogFile, ref oSQLServer)
        {
            m_strSysID = strSysID;
            m_strSysSubID = strSysSubID;
            m_strConnectionNr = strConnectionNr;
            m_strRequestID = strRequestID;
            m_strLogFile = strLogFile;
            m_strIniDatei = strIniDatei;
        }

        /// <summary>
        /// Aufbereitung der Antwort für die Cloud
        /// </summary>
        public AnwortCloud getAntwortCloud(AnfrageCloud oAnfrageCloud)
        {
            // Handles one request in three passes over the lowered action name. The first pass
            // deserialises the request and checks its fields. The second turns a missing object
            // into kParameterNichtVorhanden and incomplete fields into
            // kParameterNichtVollstaendig. The third runs the action. success is set to true on
            // every path, so callers must read errorcode inside data to detect a failure. The
            // action must not be null, because ToLower on null throws outside any try block.
            bool blParameterVorhanden = true;
            // Stays false unless the deserialised request passes the field checks of its case, so
            // an exception raised during those checks also leaves the request marked incomplete.
            bool blParameterGefuellt = false;

            AnwortCloud oAntwortCloud = new AnwortCloud();
            // Copies the request id into the answer so the caller can match the answer to the
            // request.
            oAntwortCloud.reqestid = oAnfrageCloud.reqestid;
            oAntwortCloud.data = null;

            AIIntern.ECCZugang.Request_ECCZugang oRequest_ECCZugang = null;

            AIIntern.Umsatzmeldung.Request_ParameterUmsatz oRequest_ParameterUmsatz = null;
            AIIntern.Umsatzmeldung.Request_MeldungUmsatz oRequest_MeldungUmsatz = null;
            AIIntern.Umsatzmeldung.Request_ParameterStorno oRequest_ParameterStorno = null;
            AIIntern.Umsatzmeldung.Request_MeldungStorno oRequest_MeldungStorno = null;

            string strGLN = "";

            switch (oAnfrageCloud.action.ToLower())
            {
                case "aiintern_getecczugang":
                    {
                        oAntwortCloud.success = true;

                        try
                        {
                            // The cast throws if parameter isn't a JToken, and Trim throws if
                            // AI_Kundenkennung or GLN is null. In either case the catch nulls the
                            // request, and the second pass reports it as kParameterNichtVorhanden
                            // rather than as incomplete.
                            oRequest_ECCZugang = ((Newtonsoft.Json.Linq.JToken)oAnfrageCloud.parameter).ToObject<AIIntern.ECCZugang.Request_ECCZugang>();

                            string strAI_Kundenkennung = oRequest_ECCZugang.AI_Kundenkennung.Trim();
                            strGLN = oRequest_ECCZugang.GLN.Trim();
                            // The customer key must be non-empty, and the GLN must be either empty
                            // or exactly 13 characters after trimming. For example, a 12-character
                            // GLN marks the request incomplete, while an empty one means no GLN
                            // filter later.
                            blParameterGefuellt = (strAI_Kundenkennung != string.Empty && (strGLN == string.Empty || strGLN.Length == 13));
                        }
                        catch
                        {
                            oRequest_ECCZugang = null;
                        }
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterumsatz":
                    {
                        oAntwortCloud.success = true;

                        try
                        {
                            oRequest_ParameterUmsatz = ((Newtonsoft.Json.Linq.JToken)oAnfrageCloud.parameter).ToObject<AIIntern.Umsatzmeldung.Request_ParameterUmsatz>();

                            // Only the customer key is required; a whitespace-only key counts as
                            // empty because of the Trim.
                            blParameterGefuellt = (oRequest_ParameterUmsatz.AI_Kundenkennung.Trim() != string.Empty);
                        }
                        catch
                        {
                            oRequest_ParameterUmsatz = null;

                        }
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungumsatz":
                    {
                        oAntwortCloud.success = true;

                        try
                        {
                            oRequest_MeldungUmsatz = ((Newtonsoft.Json.Linq.JToken)oAnfrageCloud.parameter).ToObject<AIIntern.Umsatzmeldung.Request_MeldungUmsatz>();

                            // Requires a non-empty customer key and at least one branch entry.
                            // Branch entries whose own item lists are empty still pass this check.
                            blParameterGefuellt = (
                                oRequest_MeldungUmsatz.AI_Kundenkennung.Trim() != string.Empty &&
                                oRequest_MeldungUmsatz.Umsatz != null &&
                                oRequest_MeldungUmsatz.Umsatz.ListeFilialUmsatz != null && oRequest_MeldungUmsatz.Umsatz.ListeFilialUmsatz.Count > 0
                                );
                        }
                        catch
                        {
                            oRequest_MeldungUmsatz = null;
                        }
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterstorno":
                    {
                        oAntwortCloud.success = true;

                        try
                        {
                            oRequest_ParameterStorno = ((Newtonsoft.Json.Linq.JToken)oAnfrageCloud.parameter).ToObject<AIIntern.Umsatzmeldung.Request_ParameterStorno>();

                            // As with the sales parameters, only a non-empty trimmed customer key
                            // is required.
                            blParameterGefuellt = (oRequest_ParameterStorno.AI_Kundenkennung.Trim() != string.Empty);
                        }
                        catch
                        {
                            oRequest_ParameterStorno = null;

                        }
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungstorno":
                    {
                        oAntwortCloud.success = true;

                        try
                        {
                            oRequest_MeldungStorno = ((Newtonsoft.Json.Linq.JToken)oAnfrageCloud.parameter).ToObject<AIIntern.Umsatzmeldung.Request_MeldungStorno>();

                            // Only Storno itself is checked here. A null ListeStorno passes and
                            // fails later inside the database routine as kDBAbfrageFehler.
                            blParameterGefuellt = (oRequest_MeldungStorno.AI_Kundenkennung.Trim() != string.Empty && oRequest_MeldungStorno.Storno != null);
                        }
                        catch
                        {
                            oRequest_MeldungStorno = null;
                        }
                    }
                    break;

                // Unknown actions return at once with a Basis.Antwort error payload, so the later
                // passes only ever see the five known names.
                default:
                    {
                        oAntwortCloud.success = true;
                        oAntwortCloud.message = "Service \"" + oAnfrageCloud.action + "\" nicht vorhanden!";
                        setFehlerAntwortCloud(ref oAntwortCloud, oAnfrageCloud.action.ToLower(), Errorcode.kServiceNichtVorhanden);
                    }
                    return oAntwortCloud;
            }

            // Maps each action to whether its request object survived deserialisation. The request
            // variables of the other actions stay null and are not consulted.
            switch (oAnfrageCloud.action.ToLower())
            {
                case "aiintern_getecczugang":
                    {
                        blParameterVorhanden = (oRequest_ECCZugang != null);
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterumsatz":
                    {
                        blParameterVorhanden = (oRequest_ParameterUmsatz != null);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungumsatz":
                    {
                        blParameterVorhanden = (oRequest_MeldungUmsatz != null);
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterstorno":
                    {
                        blParameterVorhanden = (oRequest_ParameterStorno != null);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungstorno":
                    {
                        blParameterVorhanden = (oRequest_MeldungStorno != null);
                    }
                    break;
            }
            // Missing parameters are checked before completeness, so a request that failed to
            // deserialise is never reported as merely incomplete.
            if (!blParameterVorhanden)
            {
                setFehlerAntwortCloud(ref oAntwortCloud, oAnfrageCloud.action.ToLower(), Errorcode.kParameterNichtVorhanden);
                return oAntwortCloud;
            }
            if (!blParameterGefuellt)
            {
                setFehlerAntwortCloud(ref oAntwortCloud, oAnfrageCloud.action.ToLower(), Errorcode.kParameterNichtVollstaendig);
                return oAntwortCloud;
            }
            switch (oAnfrageCloud.action.ToLower())
            {
                case "aiintern_getecczugang":
                    {
                        oAntwortCloud.success = true;

                        AIIntern.ECCZugang.Response_ECCZugang oResponse_ECCZugang = getAntwortCloud_getecczugang(oRequest_ECCZugang);

                        // A routine that stopped early without an error is reported to the cloud
                        // as kKeinFehler. Every action case below applies the same mapping before
                        // serialising.
                        if (oResponse_ECCZugang.errorcode == (int)Errorcode.kBearbeitungAbgebrochenAberKeinFehler)
                        {
                            oResponse_ECCZugang.errorcode = (int)Errorcode.kKeinFehler;
                        }
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResponse_ECCZugang);
                    }

                    break;

                case "aiintern_umsatzmeldung_parameterumsatz":
                    {
                        oAntwortCloud.success = true;

                        // Passes the cached static limit. While that value is still 0, the called
                        // method loads it from the ini file and stores it in the static field.
                        AIIntern.Umsatzmeldung.Response_ParameterUmsatz oResponse_ParameterUmsatz = getResponse_umsatzmeldung_parameterumsatz(oRequest_ParameterUmsatz, s_iUmsatzMeldung_SendenAnzahlMax);

                        if (oResponse_ParameterUmsatz.errorcode == (int)Errorcode.kBearbeitungAbgebrochenAberKeinFehler)
                        {
                            oResponse_ParameterUmsatz.errorcode = (int)Errorcode.kKeinFehler;
                        }
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResponse_ParameterUmsatz);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungumsatz":
                    {
                        oAntwortCloud.success = true;

                        // The routine writes the reported items; the counts it returns go to the
                        // cloud even when its errorcode is set.
                        AIIntern.Umsatzmeldung.Response_MeldungUmsatz oResponse_MeldungUmsatz = getResponse_umsatzmeldung_meldungumsatz(oRequest_MeldungUmsatz);

                        if (oResponse_MeldungUmsatz.errorcode == (int)Errorcode.kBearbeitungAbgebrochenAberKeinFehler)
                        {
                            oResponse_MeldungUmsatz.errorcode = (int)Errorcode.kKeinFehler;
                        }
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResponse_MeldungUmsatz);
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterstorno":
                    {
                        oAntwortCloud.success = true;

                        // No day count is passed, so the called method falls back to the cached or
                        // configured value.
                        AIIntern.Umsatzmeldung.Response_ParameterStorno oResponse_ParameterStorno = getResponse_umsatzmeldung_parameterstorno(oRequest_ParameterStorno);

                        if (oResponse_ParameterStorno.errorcode == (int)Errorcode.kBearbeitungAbgebrochenAberKeinFehler)
                        {
                            oResponse_ParameterStorno.errorcode = (int)Errorcode.kKeinFehler;
                        }
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResponse_ParameterStorno);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungstorno":
                    {
                        oAntwortCloud.success = true;

                        // Storno marking runs only after the request passed both checks above.
                        AIIntern.Umsatzmeldung.Response_MeldungStorno oResponse_MeldungStorno = getResponse_umsatzmeldung_meldungstorno(oRequest_MeldungStorno);

                        if (oResponse_MeldungStorno.errorcode == (int)Errorcode.kBearbeitungAbgebrochenAberKeinFehler)
                        {
                            oResponse_MeldungStorno.errorcode = (int)Errorcode.kKeinFehler;
                        }
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResponse_MeldungStorno);
                    }
                    break;

                default:
                    {
                        oAntwortCloud.success = true;
                        oAntwortCloud.message = "Service \"" + oAnfrageCloud.action + "\" nicht vorhanden!";
                        setFehlerAntwortCloud(ref oAntwortCloud, oAnfrageCloud.action.ToLower(), Errorcode.kServiceNichtVorhanden);
                    }
                    return oAntwortCloud;
            }
            return oAntwortCloud;
        }

        /// <summary>
        /// Builds an empty response of the type that belongs to the action, sets only its
        /// errorcode, and serialises it into data, replacing whatever data held. Callers pass the
        /// lowered action so the case labels match; any other name gets a Basis.Antwort.
        /// </summary>
        private void setFehlerAntwortCloud(ref AnwortCloud oAntwortCloud, string strAction, Errorcode iErrorcode)
        {
            switch (strAction)
            {
                case "aiintern_getecczugang":
                    {
                        AIIntern.ECCZugang.Response_ECCZugang oResult = new AIIntern.ECCZugang.Response_ECCZugang();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterumsatz":
                    {
                        AIIntern.Umsatzmeldung.Response_ParameterUmsatz oResult = new AIIntern.Umsatzmeldung.Response_ParameterUmsatz();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungumsatz":
                    {
                        AIIntern.Umsatzmeldung.Response_MeldungUmsatz oResult = new AIIntern.Umsatzmeldung.Response_MeldungUmsatz();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;

                case "aiintern_umsatzmeldung_parameterstorno":
                    {
                        AIIntern.Umsatzmeldung.Response_ParameterStorno oResult = new AIIntern.Umsatzmeldung.Response_ParameterStorno();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;

                case "aiintern_umsatzmeldung_meldungstorno":
                    {
                        AIIntern.Umsatzmeldung.Response_MeldungStorno oResult = new AIIntern.Umsatzmeldung.Response_MeldungStorno();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;

                default:
                    {
                        Basis.Antwort oResult = new Basis.Antwort();
                        oResult.errorcode = (int)iErrorcode;
                        oAntwortCloud.data = Newtonsoft.Json.Linq.JObject.FromObject(oResult);
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns true only when m_oSQLServer is set, open doesn't throw, and the state afterwards
        /// is Open. oSQLConnection is assigned whenever the server handle exists, even when the
        /// result is false.
        /// </summary>
        private bool openConnection(ref HisSqlLib.HisConnection oSQLConnection)
        {
            bool blReturn = false;
            if (m_oSQLServer != null)
            {
                oSQLConnection = new HisSqlLib.HisConnection(m_oSQLServer);
                try
                {
                    oSQLConnection.open();
                    if (oSQLConnection.State == System.Data.ConnectionState.Open)
                    {
                        blReturn = true;
                    }
                }
                catch
                {
                }
            }
            return blReturn;
        }

        /// <summary>
        /// Entry overload for callers that use no reader; it supplies a null reader and delegates.
        /// </summary>
        private void closeConnection(ref HisSqlLib.HisConnection oSQLConnection, ref HisSqlLib.HisCommand oSQLCommand)
        {
            HisSqlLib.HisDataReader oSQLDataReader = null;

            closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader);
        }

        /// <summary>
        /// Each shorter overload fills the missing slots with null locals and forwards to the next,
        /// so all cleanup happens in the seven-argument version.
        /// </summary>
        private void closeConnection(ref HisSqlLib.HisConnection oSQLConnection, ref HisSqlLib.HisCommand oSQLCommand, ref HisSqlLib.HisDataReader oSQLDataReader)
        {
            HisSqlLib.HisCommand oSQLCommand2 = null;
            HisSqlLib.HisDataReader oSQLDataReader2 = null;
            closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader, ref oSQLCommand2, ref oSQLDataReader2);
        }

        /// <summary>
        /// Adds the null third command and reader, then calls the overload that does the actual
        /// release.
        /// </summary>
        private void closeConnection(ref HisSqlLib.HisConnection oSQLConnection, ref HisSqlLib.HisCommand oSQLCommand, ref HisSqlLib.HisDataReader oSQLDataReader, ref HisSqlLib.HisCommand oSQLCommand2, ref HisSqlLib.HisDataReader oSQLDataReader2)
        {
            HisSqlLib.HisCommand oSQLCommand3 = null;
            HisSqlLib.HisDataReader oSQLDataReader3 = null;

            closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader, ref oSQLCommand2, ref oSQLDataReader2, ref oSQLCommand3, ref oSQLDataReader3);

        }

        /// <summary>
        /// Releases readers first (third, second, first), then commands in the same order, then the
        /// connection, so nothing is disposed while something that uses it is still open. Each step
        /// sits in its own empty catch so that one failing close doesn't skip the rest, and null
        /// slots are passed over. A reader is closed only if it is not already closed, and the
        /// connection only if its state is Open, before each is disposed.
        /// </summary>
        private void closeConnection(ref HisSqlLib.HisConnection oSQLConnection, ref HisSqlLib.HisCommand oSQLCommand, ref HisSqlLib.HisDataReader oSQLDataReader, ref HisSqlLib.HisCommand oSQLCommand2, ref HisSqlLib.HisDataReader oSQLDataReader2, ref HisSqlLib.HisCommand oSQLCommand3, ref HisSqlLib.HisDataReader oSQLDataReader3)
        {
            try
            {
                if (oSQLDataReader3 != null)
                {
                    if (!oSQLDataReader3.IsClosed)
                    {
                        oSQLDataReader3.close();
                    }
                    oSQLDataReader3.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLDataReader2 != null)
                {
                    if (!oSQLDataReader2.IsClosed)
                    {
                        oSQLDataReader2.close();
                    }
                    oSQLDataReader2.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLDataReader != null)
                {
                    if (!oSQLDataReader.IsClosed)
                    {
                        oSQLDataReader.close();
                    }
                    oSQLDataReader.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLCommand3 != null)
                {
                    oSQLCommand3.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLCommand2 != null)
                {
                    oSQLCommand2.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLCommand != null)
                {
                    oSQLCommand.Dispose();
                }
            }
            catch
            {
            }
            try
            {
                if (oSQLConnection != null)
                {
                    if (oSQLConnection.State == System.Data.ConnectionState.Open)
                    {
                        oSQLConnection.close();
                    }
                    oSQLConnection.Dispose();
                }
            }
            catch
            {
            }
        }

        // ----------------------------------------------------------------------------- aiintern_getecczugang
        private AIIntern.ECCZugang.Response_ECCZugang getAntwortCloud_getecczugang(AIIntern.ECCZugang.Request_ECCZugang oRequest_ECCZugang)
        {
            // Reads all access rows for the customer key, optionally keeps only the requested GLN,
            // and fills empty fields with ini defaults or with values derived from other columns.
            // With no rows at all, the list stays null and the error is
            // kKeineDatenFuerDieBeding_oNr_oSubNr. With rows but none matching the GLN filter, the
            // list is empty and the error is kKeineDatenFuerDieBedingung. Any exception, including
            // one from a malformed API key, turns the whole answer into kDBAbfrageFehler.
            AIIntern.ECCZugang.Response_ECCZugang oAntwortCloud = new AIIntern.ECCZugang.Response_ECCZugang();

            HisSqlLib.HisConnection oSQLConnection = null;
            if (!openConnection(ref oSQLConnection))
            {
                oAntwortCloud.errorcode = (int)Errorcode.kDBKeineVerbindung;
                return oAntwortCloud;
            }

            HisSqlLib.HisCommand oSQLCommand = null;
            HisSqlLib.HisDataReader oSQLDataReader = null;
            try
            {
                List<AIIntern.ECCZugang.Response_ECCZugang_GLN> oAnswerListeGLN = null;

                string strSQLCommandText = "select * from ecc_zugang where aikundenkennung = @aikundenkennung";

                // An empty string here means no GLN filter. getAntwortCloud has already ensured
                // that a non-empty GLN has 13 characters.
                string strFilterGLN = (oRequest_ECCZugang.GLN.Trim() != null && oRequest_ECCZugang.GLN.Trim() != string.Empty ? oRequest_ECCZugang.GLN.Trim() : "");

                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                oSQLCommand.CommandTimeout = 5;
                oSQLCommand.CommandText = strSQLCommandText;
                // The customer key is bound as a parameter rather than concatenated into the SQL
                // text.
                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_ECCZugang.AI_Kundenkennung);

                oSQLDataReader = oSQLCommand.ExecuteReader();
                if (oSQLDataReader.hasRows)
                {
                    oAnswerListeGLN = new List<AIIntern.ECCZugang.Response_ECCZugang_GLN>();
                    while (oSQLDataReader.read())
                    {
                        // The GLN filter is applied row by row in code rather than in the SQL, so
                        // the query always reads every row of the customer.
                        if (strFilterGLN != string.Empty && oSQLDataReader.getString("gln") != strFilterGLN)
                        {
                            continue;
                        }
                        AIIntern.ECCZugang.Response_ECCZugang_GLN oResponse_ECCZugang_GLN = new AIIntern.ECCZugang.Response_ECCZugang_GLN();
                        oResponse_ECCZugang_GLN.GLN = oSQLDataReader.getString("gln");
                        oResponse_ECCZugang_GLN.FTP_SERVER_URL = oSQLDataReader.getString("ftp_server_url");
                        oResponse_ECCZugang_GLN.FTP_SERVER_USERNAME = oSQLDataReader.getString("ftp_server_username");
                        oResponse_ECCZugang_GLN.FTP_SERVER_PASSWORD = oSQLDataReader.getString("ftp_server_password");
                        oResponse_ECCZugang_GLN.WS_URL = oSQLDataReader.getString("ws_url");
                        oResponse_ECCZugang_GLN.WS_APIKEY = oSQLDataReader.getString("ws_apikey");
                        oResponse_ECCZugang_GLN.WS_USERNAME_ECC = oSQLDataReader.getString("ws_username_ecc");
                        oResponse_ECCZugang_GLN.WS_USERNAME_GLOBALSTOCK = oSQLDataReader.getString("ws_username_globalstock");
                        oResponse_ECCZugang_GLN.WS_PASSWORD = oSQLDataReader.getString("ws_password");
                        oResponse_ECCZugang_GLN.WS_RETAILERID = oSQLDataReader.getString("ws_retailerid");

                        // Each empty field falls back independently to its own key in section
                        // HisServiceAIIntern of m_strIniDatei, and gets an empty string if that
                        // key is missing as well.
                        if (oResponse_ECCZugang_GLN.FTP_SERVER_URL == string.Empty)
                        {
                            oResponse_ECCZugang_GLN.FTP_SERVER_URL = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "ECCZugang_FTP_SERVER_URL", string.Empty, m_strIniDatei);
                        }
                        if (oResponse_ECCZugang_GLN.WS_URL == string.Empty)
                        {
                            oResponse_ECCZugang_GLN.WS_URL = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "ECCZugang_WS_URL", string.Empty, m_strIniDatei);
                        }
                        if (oResponse_ECCZugang_GLN.WS_USERNAME_GLOBALSTOCK == string.Empty)
                        {
                            oResponse_ECCZugang_GLN.WS_USERNAME_GLOBALSTOCK = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "ECCZugang_WS_USERNAME_GLOBALSTOCK", string.Empty, m_strIniDatei);
                        }
                        if (oResponse_ECCZugang_GLN.WS_USERNAME_ECC == string.Empty)
                        {
                            oResponse_ECCZugang_GLN.WS_USERNAME_ECC = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "ECCZugang_WS_USERNAME_ECC", string.Empty, m_strIniDatei);
                        }
                        // When no password is stored but an API key is, the key is Base64-decoded
                        // as UTF-8, and everything after the first colon becomes the password. For
                        // a decoded value "user:secret", the password is "secret". A decoded value
                        // without a colon leaves the password empty, and invalid Base64 throws
                        // into the catch below.
                        if (oResponse_ECCZugang_GLN.WS_PASSWORD == string.Empty && oResponse_ECCZugang_GLN.WS_APIKEY != string.Empty)
                        {
                            string strToDecode = Encoding.UTF8.GetString(Convert.FromBase64String(oResponse_ECCZugang_GLN.WS_APIKEY));
                            if (strToDecode.Contains(":"))
                            {
                                oResponse_ECCZugang_GLN.WS_PASSWORD = strToDecode.Substring(strToDecode.IndexOf(":") + 1);
                            }
                        }

                        // An empty retailer ID is taken from the FTP user name minus its first
                        // character when that name starts with "e" or "E". For example, "e12345"
                        // gives "12345", and any other name leaves the retailer ID empty.
                        if (oResponse_ECCZugang_GLN.WS_RETAILERID == string.Empty)
                        {
                            if (oResponse_ECCZugang_GLN.FTP_SERVER_USERNAME.StartsWith("e") || oResponse_ECCZugang_GLN.FTP_SERVER_USERNAME.StartsWith("E"))
                            {
                                oResponse_ECCZugang_GLN.WS_RETAILERID = oResponse_ECCZugang_GLN.FTP_SERVER_USERNAME.Substring(1);
                            }
                        }
                        oAnswerListeGLN.Add(oResponse_ECCZugang_GLN);
                    }
                    // An empty result is reported as an error only when a GLN was requested.
                    // Without a filter, a non-empty result leaves errorcode as the response was
                    // created.
                    if (strFilterGLN != string.Empty)
                    {
                        if (oAnswerListeGLN.Count == 0)
                        {
                            oAntwortCloud.errorcode = (int)Errorcode.kKeineDatenFuerDieBedingung;
                        }
                    }
                }
                else
                {
                    oAntwortCloud.errorcode = (int)Errorcode.kKeineDatenFuerDieBeding_oNr_oSubNr;
                }
                // The reader is closed here and again handed to closeConnection in finally, which
                // skips closing a reader that is already closed.
                oSQLDataReader.close();

                oAntwortCloud.ListeECCZugangGLN = oAnswerListeGLN;
                return oAntwortCloud;
            }
            catch (Exception ex)
            {
                ex.ToString();
                oAntwortCloud.errorcode = (int)Errorcode.kDBAbfrageFehler;
                return oAntwortCloud;
            }
            finally
            {
                closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader);
            }
        }

        // ----------------------------------------------------------------------------- aiintern_umsatzmeldung_parameterumsatz

        public AIIntern.Umsatzmeldung.Response_ParameterUmsatz getResponse_umsatzmeldung_parameterumsatz(AIIntern.Umsatzmeldung.Request_ParameterUmsatz oRequest_ParameterUmsatz, int iSendenAnzahlMax = 0)
        {
            // Wenn der Parameter SendenAnzahlMax nicht gesetzt wurde, dann den Wert von der Konfiguration bereitstellen. Wenn auch dort kein Wert existiert, dann den Standard verwenden!
            if (iSendenAnzahlMax <= 0)
            {
                // An explicit positive limit wins. Otherwise the static cache is loaded once
                // through GetIni, whose default is 500, so a missing key yields 500 and a
                // configured 0 or negative value is also replaced by 500. Once the cache is
                // positive it is not reread, so later changes to the ini file are not seen by
                // later calls.
                if (s_iUmsatzMeldung_SendenAnzahlMax <= 0)
                {
                    s_iUmsatzMeldung_SendenAnzahlMax = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "UmsatzMeldung_SendenAnzahlMax", s_iUmsatzMeldung_SendenAnzahlMax_Standard, m_strIniDatei);
                    if (s_iUmsatzMeldung_SendenAnzahlMax <= 0)
                    {
                        s_iUmsatzMeldung_SendenAnzahlMax = s_iUmsatzMeldung_SendenAnzahlMax_Standard;
                    }
                }
                iSendenAnzahlMax = s_iUmsatzMeldung_SendenAnzahlMax;
            }

            AIIntern.Umsatzmeldung.Response_ParameterUmsatz oAntwortCloud = new AIIntern.Umsatzmeldung.Response_ParameterUmsatz();
            oAntwortCloud.UmsatzParameter = new AIIntern.Umsatzmeldung.Basis_UmsatzParameter();
            // The limit is placed in the response before the database is touched, so it is
            // returned even when the connection fails.
            oAntwortCloud.UmsatzParameter.SendenAnzahlMax = iSendenAnzahlMax;

            HisSqlLib.HisConnection oSQLConnection = null;
            if (!openConnection(ref oSQLConnection))
            {
                oAntwortCloud.errorcode = (int)Errorcode.kDBKeineVerbindung;
                return oAntwortCloud;
            }

            // Bereitstellung der Sendedaten für die Filialen

            string strSQLCommandText;

            HisSqlLib.HisCommand oSQLCommand = null;
            HisSqlLib.HisDataReader oSQLDataReader = null;
            try
            {
                List<AIIntern.Umsatzmeldung.Filiale> oAnswerListeFilialen = null;

                // Reads the per-branch start IDs and start dates for the customer. Because of the
                // backquotes, MySQL treats the name as one table identifier that contains a dot.
                strSQLCommandText = "select * from `umsatzmeldung.filialen` where aikundenkennung = @aikundenkennung";

                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                oSQLCommand.CommandTimeout = 5;
                oSQLCommand.CommandText = strSQLCommandText;
                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_ParameterUmsatz.AI_Kundenkennung);

                oSQLDataReader = oSQLCommand.ExecuteReader();
                if (oSQLDataReader.hasRows)
                {
                    oAnswerListeFilialen = new List<AIIntern.Umsatzmeldung.Filiale>();
                    while (oSQLDataReader.read())
                    {
                        AIIntern.Umsatzmeldung.Filiale oFilial = new AIIntern.Umsatzmeldung.Filiale();
                        // Each row becomes one Filiale carrying the sales and return start IDs and
                        // dates that the caller reports from.
                        oFilial.FilialNr = oSQLDataReader.getString("filialnr");
                        oFilial.Verkauf_IDVon = oSQLDataReader.getInt("verkauf_id_von");
                        oFilial.Verkauf_DatumVon = oSQLDataReader.getDate("verkauf_datum_von");
                        oFilial.Ruecknahme_IDVon = oSQLDataReader.getInt("ruecknahme_id_von");
                        oFilial.Ruecknahme_DatumVon = oSQLDataReader.getDate("ruecknahme_datum_von");

                        // A stored date whose year is 1000 is replaced by the date part of
                        // s_dtUmsatzMeldung_DatumVon; dates with any other year pass through
                        // unchanged.
                        if (oFilial.Verkauf_DatumVon.Year == 1000)
                        {
                            oFilial.Verkauf_DatumVon = s_dtUmsatzMeldung_DatumVon.Date;
                        }
                        if (oFilial.Ruecknahme_DatumVon.Year == 1000)
                        {
                            oFilial.Ruecknahme_DatumVon = s_dtUmsatzMeldung_DatumVon.Date;
                        }

                        oAnswerListeFilialen.Add(oFilial);
                    }
                    oAntwortCloud.errorcode = (int)Errorcode.kKeinFehler;
                }
                else
                {
                    // With no branch rows, ListeFilialen stays null while SendenAnzahlMax is still
                    // filled.
                    oAntwortCloud.errorcode = (int)Errorcode.kKeineDatenFuerDieBeding_oNr_oSubNr;
                }
                oSQLDataReader.close();

                oAntwortCloud.UmsatzParameter.ListeFilialen = oAnswerListeFilialen;
                return oAntwortCloud;
            }
            catch (Exception exc)
            {
                // Write_Prot receives the message, the log path, and whether that path is
                // non-empty.
                TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_parameterumsatz: " + exc.ToString(), m_strLogFile, m_strLogFile != string.Empty);
                oAntwortCloud.errorcode = (int)Errorcode.kDBAbfrageFehler;
                return oAntwortCloud;
            }
            finally
            {
                closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader);
            }
        }

        // ----------------------------------------------------------------------------- aiintern_umsatzmeldung_meldungumsatz

        public AIIntern.Umsatzmeldung.Response_MeldungUmsatz getResponse_umsatzmeldung_meldungumsatz(AIIntern.Umsatzmeldung.Request_MeldungUmsatz oRequest_MeldungUmsatz)
        {
            // Stores reported sales and returns per branch, then advances that branch's start IDs
            // in the branch table so that the next parameter request begins after the highest
            // stored ID. Each branch's items run in their own transaction, which is committed
            // before the branch table update. An exception therefore rolls back only the branch in
            // progress: earlier branches stay stored even though the answer carries
            // kDBAbfrageFehler. AnzahlGesamt counts every item, while AnzahlInsert and
            // AnzahlUpdate count rows changed by the INSERT or by the fallback UPDATE.
            AIIntern.Umsatzmeldung.Response_MeldungUmsatz oAntwortCloud = new AIIntern.Umsatzmeldung.Response_MeldungUmsatz();

            HisSqlLib.HisConnection oSQLConnection = null;
            if (!openConnection(ref oSQLConnection))
            {
                oAntwortCloud.errorcode = (int)Errorcode.kDBKeineVerbindung;
                return oAntwortCloud;
            }

            HisSqlLib.HisCommand oSQLCommand = null;
            HisSqlLib.HisTransaction oSQLDBTransaktion = null;
            try
            {
                // INSERT IGNORE affects no row when the key already exists, which is the signal
                // below to try the UPDATE instead.
                string strSQLCommandText_INSERT = "INSERT IGNORE INTO `umsatzmeldung.umsatz` "
                    + "( aikundenkennung, filialnr, typ, id, datumzeit, iartnr, artikelnr, groesse_pos, groesse_text, preis, waehrung,"
                    + " kunde_name, bestnrpos, timestamp_insert, timestamp_update) "
                    + "values ( @aikundenkennung, @filialnr, @typ, @id, @datumzeit, @iartnr, @artikelnr, @groesse_pos, @groesse_text, @preis, @waehrung,"
                    + " @kunde_name, @bestnrpos, @timestamp, @timestamp)";

                // Only rows without an abrechnung_id are overwritten, and timestamp_delete is
                // reset to the fixed literal, so re-reporting an item undoes a storno mark written
                // by getResponse_umsatzmeldung_meldungstorno. An existing row that has an
                // abrechnung_id is neither inserted nor updated, and it counts only in
                // AnzahlGesamt.
                string strSQLCommandText_UPDATE = "UPDATE `umsatzmeldung.umsatz` "
                    + "SET filialnr =  @filialnr, datumzeit = @datumzeit, iartnr = @iartnr, artikelnr = @artikelnr, groesse_pos = @groesse_pos, groesse_text = @groesse_text, preis =  @preis, waehrung = @waehrung,"
                    + " kunde_name = @kunde_name, bestnrpos = @bestnrpos, timestamp_update = @timestamp, timestamp_delete = '1000-01-01 00:00:00' "
                    + "WHERE  abrechnung_id IS NULL AND aikundenkennung = @aikundenkennung AND typ = @typ AND id = @id";

                int intResultNonQuery;

                int intHighestIDVerkauf = 0;
                int intHighestIDRuecknahme = 0;

                // One command is reused for every statement of every branch, which is why each use
                // clears and rebuilds its parameters.
                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                foreach (AIIntern.Umsatzmeldung.Basis_Umsatz.FilialUmsatz oFilialUmsatz in oRequest_MeldungUmsatz.Umsatz.ListeFilialUmsatz)
                {
                    // Reset for each branch so that each branch's update of the branch table uses
                    // only its own IDs.
                    intHighestIDVerkauf = 0;
                    intHighestIDRuecknahme = 0;

                    if (oRequest_MeldungUmsatz.Umsatz.ListeFilialUmsatz.Count > 0)
                    {
                        // A new transaction is begun for each branch and committed after that
                        // branch's items.
                        oSQLDBTransaktion = oSQLConnection.BeginTransaction();
                        {
                            foreach (AIIntern.Umsatzmeldung.Basis_Umsatz.Umsatz oUmsatz in oFilialUmsatz.ListeFilialUmsatz)
                            {
                                oAntwortCloud.AnzahlGesamt++;

                                oSQLCommand.CommandText = strSQLCommandText_INSERT;
                                oSQLCommand.Parameters.Clear();
                                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_MeldungUmsatz.AI_Kundenkennung);
                                oSQLCommand.Parameters.Add("@filialnr", oFilialUmsatz.FilialNr);
                                oSQLCommand.Parameters.Add("@typ", oUmsatz.Typ);
                                oSQLCommand.Parameters.Add("@id", oUmsatz.ID);
                                oSQLCommand.Parameters.Add("@datumzeit", oUmsatz.DatumZeit);
                                oSQLCommand.Parameters.Add("@iartnr", oUmsatz.IArtNr);
                                oSQLCommand.Parameters.Add("@artikelnr", oUmsatz.ArtikelNr);
                                oSQLCommand.Parameters.Add("@groesse_pos", oUmsatz.GroessePosition);
                                oSQLCommand.Parameters.Add("@groesse_text", oUmsatz.GroesseText);
                                oSQLCommand.Parameters.Add("@preis", oUmsatz.Preis);
                                oSQLCommand.Parameters.Add("@waehrung", oUmsatz.Waehrung);
                                oSQLCommand.Parameters.Add("@kunde_name", oUmsatz.KundeName);
                                // Order number and position are stored combined as
                                // "number/position"; for example, "A12" and 3 give "A12/3". A null
                                // or empty order number stores an empty string.
                                oSQLCommand.Parameters.Add("@bestnrpos", oUmsatz.VSBestNr != null && oUmsatz.VSBestNr != string.Empty ? oUmsatz.VSBestNr + "/" + oUmsatz.VSBestPos : "");
                                // One timestamp value feeds both timestamp_insert and
                                // timestamp_update in the INSERT, and timestamp_update in the
                                // UPDATE.
                                oSQLCommand.Parameters.Add("@timestamp", DateTime.Now);

                                intResultNonQuery = oSQLCommand.ExecuteNonQuery();
                                if (intResultNonQuery > 0)
                                {
                                    oAntwortCloud.AnzahlInsert++;
                                }
                                else
                                {
                                    // The UPDATE runs with the parameters already added for the
                                    // INSERT, since both statements use the same parameter names.
                                    oSQLCommand.CommandText = strSQLCommandText_UPDATE;
                                    intResultNonQuery = oSQLCommand.ExecuteNonQuery();
                                    if (intResultNonQuery > 0)
                                    {
                                        oAntwortCloud.AnzahlUpdate++;
                                    }
                                }

                                // Only items actually stored raise the branch high marks. Types
                                // other than "V" and "R", non-positive IDs, and rows rejected by
                                // both statements leave the marks unchanged.
                                if (intResultNonQuery > 0)
                                {
                                    switch (oUmsatz.Typ)
                                    {
                                        case "V":
                                            {
                                                if (oUmsatz.ID > 0 && oUmsatz.ID > intHighestIDVerkauf)
                                                {
                                                    intHighestIDVerkauf = oUmsatz.ID;
                                                }
                                            }
                                            break;

                                        case "R":
                                            {
                                                if (oUmsatz.ID > 0 && oUmsatz.ID > intHighestIDRuecknahme)
                                                {
                                                    intHighestIDRuecknahme = oUmsatz.ID;
                                                }
                                            }
                                            break;
                                    }
                                }
                            }
                            // Commits this branch's rows before the branch table update, so the
                            // stored items no longer depend on that update succeeding.
                            oSQLDBTransaktion.Commit();

                            if (intHighestIDVerkauf > 0 || intHighestIDRuecknahme > 0)
                            {
                                // The next start ID is the highest stored ID plus one, or 0 to
                                // leave that column untouched. For example, stored sales 10, 12
                                // and 11 and a stored return 5 give 13 and 6.
                                int iWertVerkauf = (intHighestIDVerkauf > 0 ? intHighestIDVerkauf + 1 : 0);
                                int iWertRuecknahme = (intHighestIDRuecknahme > 0 ? intHighestIDRuecknahme + 1 : 0);

                                //Nur den größten Wert updaten (Funktion greatest ist bei mysql Version 5.1.12 nicht vorhanden und der Aufwand den Wert zu übergeben, ist zu hoch und somit würde es in einem zusätzlichen Multi-Insert enden

                                oSQLCommand.CommandText = "UPDATE `umsatzmeldung.filialen`"
                                    + " SET" + (iWertVerkauf > 0 ? " verkauf_id_von = IF(@verkauf_id_von > verkauf_id_von, @verkauf_id_von, verkauf_id_von)" : "") + (iWertVerkauf > 0 && iWertRuecknahme > 0 ? "," : "") + (iWertRuecknahme > 0 ? " ruecknahme_id_von = IF(@ruecknahme_id_von > ruecknahme_id_von, @ruecknahme_id_von, ruecknahme_id_von)" : "")
                                    + ", timestamp_update = @timestamp"
                                    + " WHERE  aikundenkennung = @aikundenkennung AND filialnr = @filialnr";

                                // The statement built just above includes only the columns whose
                                // value is positive, with a comma between them when both are
                                // present. With 13 and 6 it sets verkauf_id_von to 13 only if the
                                // stored value is smaller: a stored 20 stays 20, so start IDs
                                // never move backwards. This update runs after the commit, outside
                                // the branch's transaction.
                                oSQLCommand.Parameters.Clear();
                                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_MeldungUmsatz.AI_Kundenkennung);
                                oSQLCommand.Parameters.Add("@filialnr", oFilialUmsatz.FilialNr);
                                oSQLCommand.Parameters.Add("@timestamp", DateTime.Now);
                                if (iWertVerkauf > 0)
                                {
                                    oSQLCommand.Parameters.Add("@verkauf_id_von", iWertVerkauf);
                                }
                                if (iWertRuecknahme > 0)
                                {
                                    oSQLCommand.Parameters.Add("@ruecknahme_id_von", iWertRuecknahme);
                                }
                                // The number of affected rows is not checked, so a branch without
                                // a row in the branch table is silently left without start IDs.
                                intResultNonQuery = oSQLCommand.ExecuteNonQuery();
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // Rolls back the transaction of the branch being processed when the exception
                // occurred; branches already committed are not affected.
                if (oSQLDBTransaktion != null)
                {
                    TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_meldungumsatz: RollBack wegen Exception", m_strLogFile, m_strLogFile != string.Empty);
                    oSQLDBTransaktion.Rollback();
                }
                TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_meldungumsatz: " + exc.ToString(), m_strLogFile, m_strLogFile != string.Empty);

                oAntwortCloud.errorcode = (int)Errorcode.kDBAbfrageFehler;
                return oAntwortCloud;
            }
            finally
            {
                if (oSQLDBTransaktion != null)
                {
                    oSQLDBTransaktion.Dispose();
                }
                closeConnection(ref oSQLConnection, ref oSQLCommand);
            }
            // On success, errorcode keeps the value the response was created with, and only the
            // counts are filled.
            return oAntwortCloud;
        }

        // ----------------------------------------------------------------------------- aiintern_umsatzmeldung_parameterstorno
        public AIIntern.Umsatzmeldung.Response_ParameterStorno getResponse_umsatzmeldung_parameterstorno(AIIntern.Umsatzmeldung.Request_ParameterStorno oRequest_ParameterStorno, int iStornoTage = 0)
        {
            // Uses the same once-per-process loading as the report limit. An explicit positive day
            // count wins; otherwise the cached value is used; otherwise GetIni is called with
            // default 14, and a configured 0 or negative value also becomes 14.
            if (iStornoTage <= 0)
            {
                if (s_iUmsatzMeldung_StornoTage <= 0)
                {
                    s_iUmsatzMeldung_StornoTage = MiroRo.MiroRoNET.GetIni("HisServiceAIIntern", "UmsatzMeldung_StornoTage", s_iUmsatzMeldung_StornoTage_Standard, m_strIniDatei);
                    if (s_iUmsatzMeldung_StornoTage <= 0)
                    {
                        s_iUmsatzMeldung_StornoTage = s_iUmsatzMeldung_StornoTage_Standard;
                    }
                }
                iStornoTage = s_iUmsatzMeldung_StornoTage;
            }

            AIIntern.Umsatzmeldung.Response_ParameterStorno oAntwortCloud = new AIIntern.Umsatzmeldung.Response_ParameterStorno();
            // StornoParameter is created up front, so even an error answer carries an empty
            // parameter object.
            oAntwortCloud.StornoParameter = new AIIntern.Umsatzmeldung.Basis_StornoParameter();

            HisSqlLib.HisConnection oSQLConnection = null;
            if (!openConnection(ref oSQLConnection))
            {
                oAntwortCloud.errorcode = (int)Errorcode.kDBKeineVerbindung;
                return oAntwortCloud;
            }

            string strSQLCommandText;

            HisSqlLib.HisCommand oSQLCommand = null;
            HisSqlLib.HisDataReader oSQLDataReader = null;
            try
            {
                DateTime dtJahrMonat = DateTime.Now;
                // The cutoff is today at midnight minus the day count, sent as text in yyyy-MM-dd
                // form. With 14 days, only rows dated on or after the day fourteen days before
                // today qualify.
                DateTime dtDatumVon = new DateTime(dtJahrMonat.Year, dtJahrMonat.Month, dtJahrMonat.Day);

                dtDatumVon = dtDatumVon.AddDays(-1 * iStornoTage);

                string strSQLSelectDatumVon = dtDatumVon.ToString("yyyy-MM-dd");

                // Selects the smallest ID of one type dated on or after the cutoff. The same text
                // is run once for "V" and once for "R".
                strSQLCommandText = "select id from `umsatzmeldung.umsatz`";
                strSQLCommandText += " where aikundenkennung = @aikundenkennung";
                strSQLCommandText += " and typ = @typ";
                strSQLCommandText += " and datumzeit >= @datumzeit";
                strSQLCommandText += " order by id";
                strSQLCommandText += " LIMIT 1";

                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                oSQLCommand.CommandTimeout = 5;
                oSQLCommand.CommandText = strSQLCommandText;
                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_ParameterStorno.AI_Kundenkennung);
                oSQLCommand.Parameters.Add("@typ", "V");
                oSQLCommand.Parameters.Add("@datumzeit", strSQLSelectDatumVon);

                oSQLDataReader = oSQLCommand.ExecuteReader();
                if (oSQLDataReader.hasRows)
                {
                    oSQLDataReader.read();
                    oAntwortCloud.StornoParameter.Verkauf_StornoIDVon = oSQLDataReader.getInt("id");
                }
                else
                {
                    // When no row of the type is on or after the cutoff, 999999999 is returned in
                    // place of an ID.
                    oAntwortCloud.StornoParameter.Verkauf_StornoIDVon = 999999999;
                }
                oSQLDataReader.close();

                // The second query reuses the SQL text with type "R" on a new command. oSQLCommand
                // now refers to this new command, so finally disposes this one.
                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                oSQLCommand.CommandTimeout = 5;
                oSQLCommand.CommandText = strSQLCommandText;
                oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_ParameterStorno.AI_Kundenkennung);
                oSQLCommand.Parameters.Add("@typ", "R");
                oSQLCommand.Parameters.Add("@datumzeit", strSQLSelectDatumVon);

                oSQLDataReader = oSQLCommand.ExecuteReader();
                if (oSQLDataReader.hasRows)
                {
                    oSQLDataReader.read();
                    oAntwortCloud.StornoParameter.Ruecknahme_StornoIDVon = oSQLDataReader.getInt("id");
                }
                else
                {
                    oAntwortCloud.StornoParameter.Ruecknahme_StornoIDVon = 999999999;
                }
                oSQLDataReader.close();

                // Both IDs are set on every successful path, either from a row or from the fixed
                // value.
                oAntwortCloud.errorcode = (int)Errorcode.kKeinFehler;
                return oAntwortCloud;
            }
            catch (Exception exc)
            {
                TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_parameterstorno: " + exc.ToString(), m_strLogFile, m_strLogFile != string.Empty);
                oAntwortCloud.errorcode = (int)Errorcode.kDBAbfrageFehler;
                return oAntwortCloud;
            }
            finally
            {
                closeConnection(ref oSQLConnection, ref oSQLCommand, ref oSQLDataReader);
            }
        }

        // ----------------------------------------------------------------------------- aiintern_umsatzmeldung_meldungstorno
        public AIIntern.Umsatzmeldung.Response_MeldungStorno getResponse_umsatzmeldung_meldungstorno(AIIntern.Umsatzmeldung.Request_MeldungStorno oRequest_MeldungStorno)
        {
            // Marks reported stornos by writing the current time into timestamp_delete of each
            // matching row instead of deleting it, and counts affected rows in AnzahlDelete. All
            // items of the request share one transaction, so an exception rolls back every mark of
            // the request. An empty list skips the transaction and returns both counts at zero.
            AIIntern.Umsatzmeldung.Response_MeldungStorno oAntwortCloud = new AIIntern.Umsatzmeldung.Response_MeldungStorno();

            HisSqlLib.HisConnection oSQLConnection = null;
            if (!openConnection(ref oSQLConnection))
            {
                oAntwortCloud.errorcode = (int)Errorcode.kDBKeineVerbindung;
                return oAntwortCloud;
            }

            HisSqlLib.HisCommand oSQLCommand = null;
            HisSqlLib.HisTransaction oSQLDBTransaktion = null;
            try
            {
                // Matches rows on customer key, type and ID only, so a storno for an ID that was
                // never reported affects no row and is counted only in AnzahlGesamt.
                string strSQLCommandText_DELETE = "UPDATE `umsatzmeldung.umsatz` "
                        + "SET timestamp_delete = @timestamp "
                        + "WHERE  aikundenkennung = @aikundenkennung AND typ = @typ AND id = @id";

                oSQLCommand = new HisSqlLib.HisCommand(ref oSQLConnection);
                // A null ListeStorno throws here and comes back as kDBAbfrageFehler.
                if (oRequest_MeldungStorno.Storno.ListeStorno.Count > 0)
                {
                    oSQLDBTransaktion = oSQLConnection.BeginTransaction();
                    {
                        foreach (AIIntern.Umsatzmeldung.Basis_Storno.Storno oStorno in oRequest_MeldungStorno.Storno.ListeStorno)
                        {

                            oAntwortCloud.AnzahlGesamt++;

                            oSQLCommand.CommandText = strSQLCommandText_DELETE;
                            oSQLCommand.Parameters.Clear();
                            oSQLCommand.Parameters.Add("@aikundenkennung", oRequest_MeldungStorno.AI_Kundenkennung);
                            oSQLCommand.Parameters.Add("@typ", oStorno.Typ);
                            oSQLCommand.Parameters.Add("@id", oStorno.ID);
                            oSQLCommand.Parameters.Add("@timestamp", DateTime.Now);

                            // Each row marked here can be reset by a later re-report through the
                            // UPDATE in getResponse_umsatzmeldung_meldungumsatz.
                            if (oSQLCommand.ExecuteNonQuery() > 0)
                            {
                                oAntwortCloud.AnzahlDelete++;
                            }
                        }

                        oSQLDBTransaktion.Commit();
                    }
                }
            }
            catch (Exception exc)
            {
                if (oSQLDBTransaktion != null)
                {
                    TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_meldungstorno: RollBack wegen Exception", m_strLogFile, m_strLogFile != string.Empty);
                    oSQLDBTransaktion.Rollback();
                }
                TaldeVik.DBCode.Write_Prot("HISServiceAIIntern.getResponse_umsatzmeldung_meldungstorno: " + exc.ToString(), m_strLogFile, m_strLogFile != string.Empty);

                oAntwortCloud.errorcode = (int)Errorcode.kDBAbfrageFehler;
                return oAntwortCloud;
            }
            finally
            {
                if (oSQLDBTransaktion != null)
                {
                    oSQLDBTransaktion.Dispose();
                }
                closeConnection(ref oSQLConnection, ref oSQLCommand);
            }
            // On success, errorcode keeps its initial value, and only AnzahlGesamt and
            // AnzahlDelete carry results.
            return oAntwortCloud;
        }

    }
}
