using System;
using System.IO;
using System.Xml.Serialization;

using RestSharp;
using RestSharp.Authenticators;

using TaldeVik;
using MiroRo.TBMarket.Messages;

namespace MiroRo.DrareFen
{
    /// <summary>
    /// Constants, settings and helpers the other parts of AI_VersandBestellungCS use.
    /// </summary>
    public partial class AI_VersandBestellungCS : AI_VersandBestellung
    {
        /// <summary>
        /// Text types of VST_BEST, VST_BEPO, VST_RECH and VST_LIEF (field TYP, also part of the
        /// key after the order number).
        /// </summary>
        public const string VST_TEXTTYP_KUNDE = "K";
        public const string VST_TEXTTYP_INTERN = "I";
        public const string VST_TEXTTYP_SHOPMITTEILUNG = "S";
        public const string VST_TEXTTYP_BEZEICHNUNG = "B";

        /// <summary>
        /// Document kinds of getPDFFilePath: invoice, delivery note, label, return label.
        /// </summary>
        public enum DRUCKART
        {
            dr_rechnung = 1,
            dr_label = 3,
            retdr_label = 4
        }

        /// <summary>
        /// Carriers as numbered in AI_VersandParam.Versandart.m_iPaketdienst.
        /// </summary>
        public enum HaendlerPaketdienst
        {
            DPD = AI_VersandParam.Versandart.s_iDPDCloud
        }

        /// <summary>
        /// VK_STORNO of a return (AI_Umtausch.getVkStorno/setVkStorno).
        /// </summary>
        public enum VK_STORNO
        {
            STORNO = 1,
            STORNO_ZENTRAL = 2
        }

        /// <summary>
        /// STATUS of VSP_BDZV: the branch rejected the whole quantity; released after acceptance.
        /// </summary>
        public const int STATUS_DZV_NICHT_LIEFERBAR = (int)DZV_STATUS.STATUS_DZV_NICHT_LIEFERBAR_BESTAETIGT;
        public const int STATUS_DZV_NICHT_LIEFERBAR_AZ = (int)DZV_STATUS.STATUS_DZV_NICHT_LIEFERBAR_AZ;

        #region TradeByte
        /// <summary>
        /// The TradeByte access comes from [TRADEBYTE] of HisImport.ini in the user folder and is
        /// read once.
        /// </summary>
        private static string getTBIni(ref string strWert, string strKey)
        {
            if (strWert == null)
            {
                strWert = MiroRoNET.GetIni("TRADEBYTE", strKey, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
            }
            return strWert;
        }

        protected static string TBServer
        {
            get { return getTBIni(ref s_strTBServer, "TRADEBYTE_SERVER"); }
        }

        protected static string TBUser
        {
            get { return getTBIni(ref s_strTBUser, "TRADEBYTE_USERNAME"); }
        }

        protected static string TBPwd
        {
            get { return getTBIni(ref s_strTBPwd, "TRADEBYTE_PASSWORD"); }
        }

        protected static string TBChannelId
        {
            get { return getTBIni(ref s_strTBChannelId, "TRADEBYTE_CHANNELID"); }
        }

        protected static string TBAccountNr
        {
            get { return getTBIni(ref s_strTBAccountNr, "TRADEBYTE_ACCOUNTNR"); }
        }

        /// <summary>
        /// Fetches the open messages of the channel. Null when there is none; a status outside
        /// 2xx throws with the state of the tradebyte error document.
        /// </summary>
        protected static typeMessageList TBMarketDownloadMessages()
        {
            var client = new RestClient(TBServer);
            client.Authenticator = new HttpBasicAuthenticator(TBUser, TBPwd);
            var request = new RestRequest(string.Format("/{0}/messages/?channel={1}", TBAccountNr, TBChannelId), Method.GET);

            IRestResponse response = client.Execute(request);
            int iState = (int)response.StatusCode;
            if (iState < 200 || iState > 299)
            {
                XmlSerializer serHTA = new XmlSerializer(typeof(MiroRo.TBMarket.tradebyte));
                using (StringReader tr = new StringReader(response.Content))
                {
                    MiroRo.TBMarket.tradebyte tbktDoku = (MiroRo.TBMarket.tradebyte)serHTA.Deserialize(tr);
                    throw new ApplicationException("Fehler GET messages TradeByte " + response.StatusDescription + tbktDoku.state);
                }
            }
            if (string.IsNullOrWhiteSpace(response.Content))
                return null;

            XmlSerializer serML = new XmlSerializer(typeof(typeMessageList));
            using (StringReader tr = new StringReader(response.Content))
            {
                typeMessageList tbmML = (typeMessageList)serML.Deserialize(tr);
                return (tbmML.MESSAGE == null || tbmML.MESSAGE.Length == 0) ? null : tbmML;
            }
        }
        #endregion

        /// <summary>
        /// Splits order position strPos into the confirmed part (iMengeTeil of iMenge) and a new
        /// position holding the rest; returns the new position's number, 0 or less on failure.
        /// </summary>
        protected int teilePosition(string strPos, int iStatusAlt, int iStatusNeu, int iMenge, int iMengeTeil)
        {
            if (iMengeTeil <= 0 || iMengeTeil >= iMenge)
                return 0;
            using (DBDatei vsp = new DBDatei("VSP_BEST"))
            using (DBDatei neu = new DBDatei("VSP_BEST"))
            {
                vsp.select("VSP_BNP");
                string strBestNr = getBestNr();
                int iPosNeu = 0;
                if (vsp.HISSeek(strBestNr) == DBCode.__r4success)
                    do
                        iPosNeu = Math.Max(iPosNeu, vsp.GetInt("POS"));
                    while (vsp.HISSkip() == DBCode.__r4success && !vsp.eof() && vsp.GetStr("BESTNR") == strBestNr);
                iPosNeu++;
                string strPosKey = strPos.Trim().PadLeft(vsp.GetFeldLen("POS"), '0');
                if (vsp.HISSeek(strBestNr + strPosKey) != DBCode.__r4success || !vsp.HISLock())
                    return 0;
                double dStueck = iMenge > 0 ? vsp.GetDouble("GESAMT") / iMenge : 0.0;
                if (neu.copyRecord(vsp) != DBCode.__r4success || !neu.HISLock())
                {
                    vsp.unlock();
                    return 0;
                }
                neu.PutZero("POS", iPosNeu);
                neu.Put("BEST_MENGE", iMenge - iMengeTeil);
                neu.Put("GESAMT", Math.Round(dStueck * (iMenge - iMengeTeil), 2, MidpointRounding.AwayFromZero));
                neu.Put("STATUS", iStatusNeu);
                neu.flush();
                neu.unlock();
                vsp.Put("BEST_MENGE", iMengeTeil);
                vsp.Put("GESAMT", Math.Round(dStueck * iMengeTeil, 2, MidpointRounding.AwayFromZero));
                vsp.Put("STATUS", iStatusAlt);
                vsp.flush();
                vsp.unlock();
                // The new position keeps the marketplace ids of the old one.
                using (DBDatei amz = new DBDatei("VSAMAZON"))
                using (DBDatei amzNeu = new DBDatei("VSAMAZON"))
                {
                    amz.select("VSAMAZON");
                    if (amz.HISSeek(strBestNr + strPosKey) == DBCode.__r4success && amzNeu.copyRecord(amz) == DBCode.__r4success && amzNeu.HISLock())
                    {
                        amzNeu.Put("BESTPOS", neu.GetStr("POS"));
                        amzNeu.flush();
                        amzNeu.unlock();
                    }
                }
                return iPosNeu;
            }
        }
    }
}
