/*
 * Uploads an invoice for an order to the garreRel platform through a generated API client. It also
 * applies order-position state changes (accept, reject, confirm shipment, mark documents printed)
 * directly to the bestellungen and bestellpositionen tables. The upload method switches the
 * process-wide TLS setting and restores the previous value in a finally block, whether the call
 * succeeds or throws. The public DZV methods of AI_VersandBestellungCS_DummySZ all route through
 * one private writeSQLPos overload, which picks the database server from the connector ini file.
 * It opens a separate connection per call, runs the chosen statements in one transaction keyed by
 * the function name, and reports ErrNone or ErrCancel. DZVholeDokumente first resolves up to three
 * document files from an ini-configured directory, then marks the order's ready positions as
 * printed.
 */
using System;
using System.Web;
using System.Net;
using System.Linq;
using Newtonsoft.Json;
using System.Data;
using System.Collections.Generic;
using System.IO;

using HisCloudLib;
using HisCloudLib.Basis;
using HisSqlLib;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// Groups the shipping order helpers that talk to the garreRel order platform, along with the
    /// row shape used for central-warehouse positions.
    /// </summary>
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Discount entry that extends AI_VersandParam.Nachlassart with a numeric value and the
        /// invoice number it belongs to.
        /// </summary>
        public class Nachlass : AI_VersandParam.Nachlassart
        {
            public double m_dWert;
            public string m_strRechNr;

            private int m_iChanged;
            private string m_strName;

            /// <summary>
            /// Starts a new discount with value 0.0 and an empty invoice number, so neither public
            /// field is null or unset. The private fields keep their language defaults.
            /// </summary>
            public Nachlass()
            {
                m_dWert = 0.0;
                m_strRechNr = string.Empty;
            }
        }

        /// <summary>
        /// Returns true only when the client reports response.Success. Otherwise it returns false
        /// and fills strFehlerText with a German message plus the client's error text. Exceptions
        /// thrown by the client are not caught here and reach the caller, but the TLS setting is
        /// still restored first.
        /// </summary>
        public static bool garreRelAPI_uploadInvoiceOrderId(int iIShopNr, long lOrderId, List<long> listLineIds, string strRechnungNr, string strRechnungPDF, out string strFehlerText)
        {
            bool bSend = false;
            strFehlerText = "";

            // ServicePointManager.SecurityProtocol is process-wide and affects every later HTTP
            // call in the application, so the current value is saved and written back in finally.
            SecurityProtocolType prevSecProv = ServicePointManager.SecurityProtocol;

            try
            {
                // The protocol must be switched before the client is created and the request is
                // sent, otherwise the upload would run with whatever setting was active before.
                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

                PelbeZo.Api.UploadApi api = new PelbeZo.Api.UploadApi(AI_VersandParam.garreRelAPIPlattform.URL);
                // The key is looked up per shop number, so the same order id is sent with a
                // different x-api-key header depending on iIShopNr.
                api.Configuration.AddApiKey("x-api-key", AI_VersandParam.garreRelAPIPlattform.getAPIKeyIShop(iIShopNr));

                if (AI_VersandParam.garreRelAPIPlattform.WriteDebugLogJSON())
                {
                    // A debug log file is only attached when JSON debug logging is switched on in
                    // the platform settings.
                    api.Configuration.DebugLogFile = getDebugDatei(AI_VersandParam.garreRelAPIPlattform.BaseNameDebugLogJSON);
                }
                // ExecuteRequest comes from a debug switch. When it is off, the next block hands
                // the client a response file taken from the same debug settings.
                api.Configuration.ExecuteRequest = AI_VersandParam.garreRelAPIPlattform.Debug_Execute_uploadInvoiceOrderId();
                if (!AI_VersandParam.garreRelAPIPlattform.Debug_Execute_uploadInvoiceOrderId())
                {
                    api.Configuration.ResponseFile = AI_VersandParam.garreRelAPIPlattform.Debug_ReponseFile_uploadInvoiceOrderId();
                }

                // Sends order id, invoice number, the affected line ids and the PDF string in one
                // call; the response carries both the success flag and the error details.
                PelbeZo.Client.ApiResponse<object> response = api.UploadInvoiceOrderIdPostWithHttpInfo(lOrderId, strRechnungNr, listLineIds, strRechnungPDF);

                if (response.Success)
                {
                    bSend = true;
                }
                else
                {
                    // For invoice "R1" and order 42 the text begins "Fehler bei upload Rechnung R1
                    // zu OrderId 42 in garreRel:" followed by a newline and
                    // response.getFehlertext(true).
                    strFehlerText = string.Format("Fehler bei upload Rechnung {0} zu OrderId {1} in garreRel:\n", strRechnungNr, lOrderId) + response.getFehlertext(true);
                }
            }
            finally
            {
                // Runs on success, failure and exceptions alike, so the earlier protocol setting
                // is always put back.
                ServicePointManager.SecurityProtocol = prevSecProv;
            }


            return bSend;
        }

        /// <summary>
        /// Value type describing one order position. The five DateTime fields correspond to the
        /// pos_angenommen, pos_abgelehnt, pos_storniert, pos_zstorniert and pos_ausgeliefert
        /// columns that writeSQLPos sets. Being a struct, an assignment copies all fields.
        /// </summary>
        public struct DZV_DB_Set
        {
            public string m_strBestNr;
            public string m_strPos;
            public string m_strMasterFiliale;
            public DateTime m_dtErstelldatum;
            public int m_iMengeSoll;
            public int m_iMengeIst;
            public DateTime m_dtPos_angenommen;
            public DateTime m_dtPos_abgelehnt;
            public DateTime m_dtPos_storniert;
            public DateTime m_dtPos_zstorniert;
            public DateTime m_dtPos_ausgeliefert;
        }
    }

    /// <summary>
    /// Static entry points that change position states in the order database, each returning
    /// Errorcode.ErrNone or Errorcode.ErrCancel from writeSQLPos.
    /// </summary>
    public class AI_VersandBestellungCS_DummySZ
    {
        /// <summary>
        /// slistPosMenge maps position number to the accepted quantity. Each listed position that
        /// is still open gets that quantity as mengeist and an acceptance timestamp.
        /// </summary>
        public static Errorcode DZVannehmenPos(string strBestNr, SortedList<int, int> slistPosMenge)
        {
            return writeSQLPos("DZVannehmenPos", strBestNr, slistPosMenge);
        }

        /// <summary>
        /// slistPosMenge maps position number to the quantity that remains. A value of 0 rejects or
        /// cancels the whole position, and a positive value reduces it and may split off the rest
        /// as a new position.
        /// </summary>
        public static Errorcode DZVablehnenPos(string strBestNr, SortedList<int, int> slistPosMenge, bool bMitNeuverteilung = true, bool bDZVAblehnung = true)
        {
            return writeSQLPos("DZVablehnenPos", strBestNr, slistPosMenge);
        }

        /// <summary>
        /// Marks every listed position of the order as delivered, unless it already has a delivery
        /// timestamp.
        /// </summary>
        public static Errorcode DZVbestaetigeVersandPos(string strBestNr, List<int> listPos)
        {
            return writeSQLPos("DZVbestaetigeVersandPos", strBestNr, listPos);
        }

        /// <summary>
        /// Every out value starts empty. A document path is only filled when its ini entry names an
        /// existing file in the configured directory. If the directory is missing, the method
        /// returns ErrCancel before touching the database.
        /// </summary>
        public static Errorcode DZVholeDokumente(long iBestellDBID, out string strLieferscheinPDF, out string strRechnungPDF, out string strLabelPDF, out string strLieferscheinFormat, out string strRechnungFormat, out string strLabelFormat)
        {
            strLieferscheinPDF = string.Empty;
            strRechnungPDF = string.Empty;
            strLabelPDF = string.Empty;
            strLieferscheinFormat = string.Empty;
            strRechnungFormat = string.Empty;
            strLabelFormat = string.Empty;

            // The ini file lives in the folder returned by DBCode.GetUSER(), the same file
            // writeSQLPos reads for the server name.
            string strIni = Path.Combine(DBCode.GetUSER(), "HisCloudConnectorWin.ini");
            string strVerzeichnis = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_Verzeichnis", "", strIni);
            if (strVerzeichnis != string.Empty && Directory.Exists(strVerzeichnis) == true)
            {
                strLieferscheinPDF = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_PDFLieferschein", "", strIni);
                // Example: directory "C:\d" and entry "ls.pdf" that exists gives "C:\d\ls.pdf" and
                // reads the matching format entry. If the file is missing, the path is reset to
                // empty and the format stays empty.
                if (strLieferscheinPDF != string.Empty && File.Exists(Path.Combine(strVerzeichnis, strLieferscheinPDF)) == true)
                {
                    strLieferscheinPDF = Path.Combine(strVerzeichnis, strLieferscheinPDF);
                    strLieferscheinFormat = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_FormatLieferschein", "", strIni);
                }
                else
                {
                    strLieferscheinPDF = string.Empty;
                }

                strRechnungPDF = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_PDFRechnung", "", strIni);
                if (strRechnungPDF != string.Empty && File.Exists(Path.Combine(strVerzeichnis, strRechnungPDF)) == true)
                {
                    strRechnungPDF = Path.Combine(strVerzeichnis, strRechnungPDF);
                    strRechnungFormat = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_FormatRechnung", "", strIni);
                }
                else
                {
                    strRechnungPDF = string.Empty;
                }

                strLabelPDF = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_PDFLabel", "", strIni);
                if (strLabelPDF != string.Empty && File.Exists(Path.Combine(strVerzeichnis, strLabelPDF)) == true)
                {
                    strLabelPDF = Path.Combine(strVerzeichnis, strLabelPDF);
                    strLabelFormat = MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente_FormatLabel", "", strIni);
                }
                else
                {
                    strLabelPDF = string.Empty;
                }
            }
            else
            {
                // Empty or missing directory ends here with all six out values empty and no
                // database access.
                return Errorcode.ErrCancel;
            }
            // The print marking runs even if none of the three documents was found, as long as the
            // directory exists.
            return writeSQLPos("DZVholeDokumente", iBestellDBID);
        }

        /// <summary>
        /// Overload for quantity-based functions: the order id is 0 and the position list is empty,
        /// so the core method gets one uniform signature.
        /// </summary>
        private static Errorcode writeSQLPos(string strFunktion, string strBestNr, SortedList<int, int> slistPosMenge)
        {
            return writeSQLPos(strFunktion, 0, strBestNr, slistPosMenge, new List<int>());
        }

        /// <summary>
        /// Overload for position lists: the order id is 0 and the quantity list is empty.
        /// </summary>
        private static Errorcode writeSQLPos(string strFunktion, string strBestNr, List<int> listPos)
        {
            return writeSQLPos(strFunktion, 0, strBestNr, new SortedList<int, int>(), listPos);
        }

        /// <summary>
        /// Overload for functions keyed by order database id: the order number is empty and both
        /// collections are empty.
        /// </summary>
        private static Errorcode writeSQLPos(string strFunktion, long iBestellID)
        {
            return writeSQLPos(strFunktion, iBestellID, "", new SortedList<int, int>(), new List<int>());
        }

        /// <summary>
        /// Reads the server name from section Connection, key dbserver, and needs an exact key
        /// match in HisServer's server list, otherwise it returns ErrCancel. If the connection does
        /// not reach the Open state, no statement runs and the result is still ErrNone. An unknown
        /// strFunktion hits the empty default case, commits nothing of note and also returns
        /// ErrNone.
        /// </summary>
        private static Errorcode writeSQLPos(string strFunktion, long iBestellID, string strBestNr, SortedList<int, int> slistPosMenge, List<int> listPos)
        {
            string strIni = Path.Combine(DBCode.GetUSER(), "HisCloudConnectorWin.ini");
            string strServer = MiroRoNET.GetIni("Connection", "dbserver", string.Empty, strIni);
            HisServer server = null;

            SortedList<string, HisServer> slist = HisSqlLib.HisServer.getServerSortedList();
            if (slist.ContainsKey(strServer) == true)
            {
                server = slist[strServer];
            }
            else
            {
                return Errorcode.ErrCancel;
            }

            try
            {
                // jeder Aufruf mit eigener Datenbankverbindung:
                HisConnection connection = new HisConnection(server, false);
                try
                {
                    connection.open();
                    if (connection.State == ConnectionState.Open)
                    {
                        HisTransaction trans = null; ;
                        // One command object serves every statement of the call; each step
                        // replaces CommandText before adding its parameters and executing.
                        HisCommand command = new HisCommand(ref connection);
                        try
                        {
                            // All statements of one call share this transaction, so a failure in
                            // any of them rolls back the updates and inserts made before it.
                            trans = connection.BeginTransaction();

                            string strSQL;

                            switch (strFunktion)
                            {
                                // Per listed position: read the target quantity, update the
                                // position depending on whether it was accepted, and split off any
                                // remainder. Example: mengesoll 5 and value 2 gives iMengeNeu 3,
                                // the position is set to 2, and a new position with quantity 3 is
                                // added. Value 0 skips the read and marks the whole position.
                                case "DZVablehnenPos":
                                    foreach (KeyValuePair<int, int> keyPos in slistPosMenge)
                                    {
                                        int iPositionNeu = 0;
                                        int iMengeNeu = 0;
                                        bool bWurdeAngenommen = false;
                                        // The read is only needed for a positive quantity, because
                                        // value 0 handles the whole position and never creates a
                                        // split.
                                        if (keyPos.Value > 0)
                                        {
                                            strSQL = "select mengesoll, pos_angenommen from bestellpositionen";
                                            strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                            strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                            strSQL += " and position = @pos";
                                            command.CommandText = strSQL;

                                            command.Parameters.Add("@bestellnummer", strBestNr);
                                            command.Parameters.Add("@pos", keyPos.Key);
                                            using (HisDataReader data = command.ExecuteReader())
                                            {
                                                // If no row matches, iMengeNeu stays 0 and
                                                // bWurdeAngenommen stays false, so no new position
                                                // is inserted.
                                                if (data.hasRows == true)
                                                {
                                                    data.read();


                                                    int iMengeSoll = data.GetInt32("mengesoll");
                                                    // Only a strict reduction leaves a remainder; a
                                                    // value equal to or above mengesoll leaves iMengeNeu
                                                    // at 0.
                                                    if (iMengeSoll > keyPos.Value)
                                                    {
                                                        iMengeNeu = iMengeSoll - keyPos.Value;
                                                    }

                                                    // Whether the position was accepted decides below
                                                    // which timestamp the split-off row receives.
                                                    bWurdeAngenommen = !data.IsDBNull(data.getOrdinal("pos_angenommen"));
                                                }
                                                ;
                                                data.close();
                                            }
                                        }

                                        // Daten anpassen:
                                        strSQL = "update bestellpositionen";
                                        strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                        strSQL += " set mengeist = @menge";
                                        if (keyPos.Value == 0)
                                        {
                                            // komplette Position auf jeden Fall.
                                            strSQL += ", pos_abgelehnt = CURRENT_TIMESTAMP";
                                        }
                                        else
                                        {
                                            // Positionsmenge auf jeden Fall anpassen
                                            strSQL += ", mengesoll = @menge ";
                                        }
                                        strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                        strSQL += " and position = @pos";
                                        // These guards limit the first update to positions that
                                        // are neither accepted nor rejected. The second update
                                        // requires pos_angenommen to be set, so for a given row at
                                        // most one of the two takes effect.
                                        strSQL += " and pos_angenommen is null";
                                        strSQL += " and pos_abgelehnt is null";
                                        command.CommandText = strSQL;

                                        command.Parameters.Add("@bestellnummer", strBestNr);
                                        command.Parameters.Add("@pos", keyPos.Key);
                                        command.Parameters.Add("@menge", keyPos.Value);
                                        command.ExecuteNonQuery();

                                        strSQL = "update bestellpositionen";
                                        strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                        strSQL += " set mengeist = @menge";
                                        if (keyPos.Value == 0)
                                        {
                                            // komplette Position auf jeden Fall
                                            strSQL += ", pos_storniert = CURRENT_TIMESTAMP";
                                        }
                                        else
                                        {
                                            // Positionsmenge auf jeden Fall anpassen
                                            strSQL += ", mengesoll = @menge ";
                                        }
                                        strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                        strSQL += " and position = @pos";
                                        // Branch for already accepted positions: value 0 cancels
                                        // via pos_storniert instead of rejecting, while a positive
                                        // value again sets mengesoll and mengeist.
                                        strSQL += " and pos_angenommen is not null";
                                        strSQL += " and pos_storniert is null";
                                        command.CommandText = strSQL;

                                        command.Parameters.Add("@bestellnummer", strBestNr);
                                        command.Parameters.Add("@pos", keyPos.Key);
                                        command.Parameters.Add("@menge", keyPos.Value);
                                        command.ExecuteNonQuery();

                                        // A new position is only created when the read above found
                                        // a larger target quantity than the one kept.
                                        if (iMengeNeu > 0)
                                        {
                                            strSQL = "select max(position) from bestellpositionen";
                                            strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                            strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                            command.CommandText = strSQL;

                                            command.Parameters.Add("@bestellnummer", strBestNr);
                                            // Takes the highest position number across the whole
                                            // order. Example: positions 1 to 4 exist, so the new
                                            // row gets 5 through @posneu.
                                            iPositionNeu = System.Convert.ToInt32(command.ExecuteScalar());
                                            // A result of 0 means no position number was found,
                                            // and then no copy is inserted.
                                            if (iPositionNeu > 0)
                                            {
                                                strSQL = "INSERT INTO bestellpositionen(bestellung";
                                                strSQL += ", position";
                                                strSQL += ", hiartnr";
                                                strSQL += ", hartikelnr";
                                                strSQL += ", hgroesse";
                                                strSQL += ", ziartnr";
                                                strSQL += ", zartikelnr";
                                                strSQL += ", zgrindex";
                                                strSQL += ", hersteller";
                                                strSQL += ", fabrikartikelnummer";
                                                strSQL += ", fabrikartikelbezeichnung";
                                                strSQL += ", mengesoll";
                                                strSQL += ", mengeist";
                                                strSQL += ", gtin";
                                                strSQL += ", sendungsnummer";
                                                strSQL += ", preis";
                                                strSQL += ", sollpreis";
                                                strSQL += ", lagerort";
                                                strSQL += ", farbe";
                                                strSQL += ", pos_angenommen";
                                                strSQL += ", pos_abgelehnt";
                                                strSQL += ", pos_storniert";
                                                strSQL += ", pos_zstorniert";
                                                strSQL += ", pos_dokumentebereit";
                                                strSQL += ", pos_gedruckt";
                                                strSQL += ", pos_ausgeliefert)";
                                                strSQL += " SELECT t.bestellung";
                                                strSQL += ", @posneu";
                                                strSQL += ", t.hiartnr";
                                                strSQL += ", t.hartikelnr";
                                                strSQL += ", t.hgroesse";
                                                strSQL += ", t.ziartnr";
                                                strSQL += ", t.zartikelnr";
                                                strSQL += ", t.zgrindex";
                                                strSQL += ", t.hersteller";
                                                strSQL += ", t.fabrikartikelnummer";
                                                strSQL += ", t.fabrikartikelbezeichnung";
                                                strSQL += ", @mengeposneu";
                                                strSQL += ", @mengeposneu";
                                                strSQL += ", t.gtin";
                                                strSQL += ", t.sendungsnummer";
                                                strSQL += ", t.preis";
                                                strSQL += ", t.sollpreis";
                                                strSQL += ", t.lagerort";
                                                strSQL += ", t.farbe";
                                                strSQL += ", t.pos_angenommen";
                                                // When the source was accepted, the copy keeps the
                                                // source's pos_abgelehnt and is cancelled now in the
                                                // next column. When it was not accepted, the copy is
                                                // rejected now and keeps the source's pos_storniert.
                                                strSQL += ", "+((bWurdeAngenommen==true)?"t.pos_abgelehnt":"CURRENT_TIMESTAMP");
                                                strSQL += ", "+((bWurdeAngenommen==true)?"CURRENT_TIMESTAMP":"t.pos_storniert");
                                                strSQL += ", t.pos_zstorniert";
                                                strSQL += ", t.pos_dokumentebereit";
                                                strSQL += ", t.pos_gedruckt";
                                                strSQL += ", t.pos_ausgeliefert";
                                                // INSERT ... SELECT copies article, price, location
                                                // and status columns from the source row, which has
                                                // already been reduced by the updates above. Both
                                                // quantity columns of the copy come from
                                                // @mengeposneu, not from the source row.
                                                strSQL += " from bestellpositionen as t";
                                                strSQL += " join bestellungen on bestellungen.id = bestellung "; ;
                                                strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                                strSQL += " and position = @pos";
                                                command.CommandText = strSQL;

                                                command.Parameters.Add("@bestellnummer", strBestNr);
                                                command.Parameters.Add("@pos", keyPos.Key);
                                                command.Parameters.Add("@menge", keyPos.Value);
                                                command.Parameters.Add("@posneu", iPositionNeu+1);// max war bis jetzt vorhanden, also +1
                                                command.Parameters.Add("@mengeposneu", iMengeNeu);
                                                command.ExecuteNonQuery();
                                            }
                                        }
                                    }
                                    break;

                                case "DZVannehmenPos":
                                    // alle aufgeführten Positionen auf angenommen setzen, die noch nicht angenommen, abgelehnt, storniert oder zurück storniert sind
                                    foreach (KeyValuePair<int, int> keyPos in slistPosMenge)
                                    {
                                        strSQL = "update bestellpositionen";
                                        strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                        // mengeist takes the passed quantity. Because of the null
                                        // guards below, calling again for an already accepted,
                                        // rejected or cancelled position changes nothing.
                                        strSQL += " set mengeist = @menge";
                                        strSQL += ", pos_angenommen = CURRENT_TIMESTAMP";
                                        strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                        strSQL += " and position = @pos";
                                        strSQL += " and pos_angenommen is null";
                                        strSQL += " and pos_abgelehnt is null";
                                        strSQL += " and pos_storniert is null";
                                        strSQL += " and pos_zstorniert is null";
                                        command.CommandText = strSQL;

                                        command.Parameters.Add("@bestellnummer", strBestNr);
                                        command.Parameters.Add("@pos", keyPos.Key);
                                        command.Parameters.Add("@menge", keyPos.Value);
                                        command.ExecuteNonQuery();
                                    }
                                    break;
                                case "DZVbestaetigeVersandPos":
                                    // alle aufgeführten Positionen, die noch nicht ausgeliefert sind, auf ausgeliefert setzen
                                    strSQL = "update bestellpositionen";
                                    strSQL += " join bestellungen on bestellungen.id = bestellpositionen.bestellung ";
                                    strSQL += " set pos_ausgeliefert = CURRENT_TIMESTAMP";
                                    strSQL += " where bestellungen.bestellnummer = @bestellnummer";
                                    // Builds one numbered parameter per list entry. Example:
                                    // positions [3, 7] give "position in (@pos0,@pos1)", bound in
                                    // the loop below in the same order.
                                    strSQL += " and position in (";
                                    for (int i = 0; i < listPos.Count; i++)
                                    {
                                        strSQL += (i > 0) ? "," : "";
                                        strSQL += "@pos" + i.ToString();
                                    }
                                    strSQL += ")";
                                    strSQL += " and pos_ausgeliefert is null";
                                    command.CommandText = strSQL;

                                    command.Parameters.Add("@bestellnummer", strBestNr);
                                    for (int i = 0; i < listPos.Count; i++)
                                    {
                                        command.Parameters.Add("@pos" + i.ToString(), listPos[i]);
                                    }
                                    command.ExecuteNonQuery();
                                    break;
                                // Works on the order's database id in column bestellung, so unlike
                                // the other cases it needs no join with bestellungen.
                                case "DZVholeDokumente":
                                    // alle Positionen auf gedruckt setzen, die dokumentebereit haben und noch nicht gedruckt sind
                                    strSQL = "update bestellpositionen";
                                    strSQL += " set pos_gedruckt = CURRENT_TIMESTAMP";
                                    strSQL += " where bestellung = @bestellid";
                                    strSQL += " and pos_dokumentebereit is not null";
                                    strSQL += " and pos_gedruckt is null";
                                    command.CommandText = strSQL;

                                    command.Parameters.Add("@bestellid", iBestellID);
                                    command.ExecuteNonQuery();
                                    break;
                                default:
                                    break;
                            }
                            // The commit only happens after the selected case has run all of its
                            // statements without an exception.
                            trans.Commit();
                        }
                        catch
                        {
                            // Any exception inside the switch rolls back all changes of this call
                            // and reports ErrCancel; the finally below then disposes the
                            // transaction.
                            if (trans != null) trans.Rollback();
                            return Errorcode.ErrCancel;
                        }
                        finally
                        {
                            if (trans != null) trans.Dispose();
                        }
                    }
                }
                catch
                {
                    // Failures while opening the connection, or anywhere outside the transaction
                    // block, also end as ErrCancel.
                    return Errorcode.ErrCancel;
                }
                finally
                {
                    // Close is only attempted on an open connection, but Dispose runs in every
                    // case, so each call releases its own connection.
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.close();
                    }
                    connection.Dispose();
                }
            }
            catch
            {
            }

            // Reached after a successful commit, and also when the connection never opened or when
            // an exception reached the empty outer catch.
            return Errorcode.ErrNone;
        }
    }
}
