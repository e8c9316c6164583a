/*
 * Loads and saves the SPoCCExport ini settings and uses them to talk to the SPoCC web service.
 * AI_SPoCCExport_Settings holds flags, batch limits and timestamps that leseIni fills from the ini
 * and the schreibe methods write back. InitSPoCCWebService builds the client from such a settings
 * object. getListeChannels fetches a channel name-to-ID map through that client, and
 * getListeIShopKategorieSPoCCKategorieInfo splits each IShop category name on the configured
 * separator to find a channel ID and a marketplace ID in that map. Results are kept as read-only
 * SPoCCKategorieInfo objects keyed by category number, and getDebugDatei supplies the daily log
 * path.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TaldeVik;
using MiroRo;
using MiroRo.Misc;
using MiroRo.Basisdaten;
using MiroRo.DrareFen;

using System.Linq;

namespace VelnoVan.TorveRo
{
    /// <summary>
    /// Holds no state of its own: each method that needs settings either receives an
    /// AI_SPoCCExport_Settings or reads a fresh one from the ini file.
    /// </summary>
    public static class AI_SPoCCExport_GlobaleFunktionen
    {
        /// <summary>
        /// Builds a new settings object and reloads it from the ini on every call, so edits to the
        /// file are seen at once. Empty paths are passed, so leseIni picks the debug file itself
        /// through getDebugDatei. The result is true only when the stored IShopNr equals the
        /// argument exactly, with case and whitespace significant.
        /// </summary>
        public static bool istECC20IShopNr(string strIShopNr)
        {
            AI_SPoCCExport_Settings oSPoCCExport_Settings = new AI_SPoCCExport_Settings();
            AI_SPoCCExport_Settings.leseIni(ref oSPoCCExport_Settings, "", "");

            return oSPoCCExport_Settings.IShopNr == strIShopNr;
        }

        /// <summary>
        /// Creates the client lazily. An existing instance passed in by ref is kept as it is, so
        /// changed settings only reach it when bForce is true or the caller passes null. Returns
        /// true in every path.
        /// </summary>
        public static bool InitSPoCCWebService(ref global::TorveRo.SPoCCWebService oSPoCCWebService, AI_SPoCCExport_Settings oSPoCCExport_Settings, bool bAutoModus, bool bForce)
        {
            // Dropping the reference makes the null check below build a fresh client, so a forced
            // call picks up the current settings and AI_Einstellungen values.
            if (bForce) {
                oSPoCCWebService = null;
            }

            if (oSPoCCWebService == null)
            {
                oSPoCCWebService = new global::TorveRo.SPoCCWebService();
                oSPoCCWebService.bTest = oSPoCCExport_Settings.Test;
                oSPoCCWebService.bExecuteRequests_GET = oSPoCCExport_Settings.ExecuteRequests_GET;
                oSPoCCWebService.bExecuteRequests_POST = oSPoCCExport_Settings.ExecuteRequests_POST;
                oSPoCCWebService.bExecuteRequests_DELETE = oSPoCCExport_Settings.ExecuteRequests_DELETE;
                oSPoCCWebService.bExecuteRequests_PATCH = oSPoCCExport_Settings.ExecuteRequests_PATCH;
                // The log file is set only when LogRequests is on. Calling getDebugDatei also
                // creates the Debug and TorveRo folders if they are missing.
                if (oSPoCCExport_Settings.LogRequests)
                {
                    oSPoCCWebService.strLogFile = getDebugDatei();
                }
                // Base URL, the three tokens and the retailer ID come from AI_Einstellungen, not
                // from the settings object, so leseIni has no influence on them.
                oSPoCCWebService.strBaseUrl = AI_Einstellungen.SPoCCBaseURL;
                oSPoCCWebService.strToken = AI_Einstellungen.SPoCCUserToken;
                oSPoCCWebService.strTokenGSuTS = AI_Einstellungen.SPoCCUserTokenGSuTS;
                oSPoCCWebService.strTokenReserve = AI_Einstellungen.SPoCCUserTokenReserve;
                oSPoCCWebService.strRetailerID = AI_Einstellungen.SPoCCRetailerID;
            }

            return true;
        }

        /// <summary>
        /// Builds the daily debug file path under the Debug\TorveRo folder below the base path
        /// from DBCode.GetSCHUH(), creating both folders if needed. For example, on 2024-03-05 the
        /// name ends in "TorveRoExport_20240305.txt".
        /// </summary>
        public static string getDebugDatei()
        {
            string pfad = DBCode.GetSCHUH() + "Debug";
            if (!System.IO.Directory.Exists(pfad)) System.IO.Directory.CreateDirectory(pfad);
            pfad = pfad + System.IO.Path.DirectorySeparatorChar + "TorveRo";
            if (!System.IO.Directory.Exists(pfad)) System.IO.Directory.CreateDirectory(pfad);
            pfad = pfad + System.IO.Path.DirectorySeparatorChar;

            // DateTime.Now is taken at call time, so a run that crosses midnight writes to the
            // next day's file from its next call onward.
            return string.Format("{0}TorveRoExport_{1}.txt", pfad, DateTime.Now.ToString("yyyyMMdd"));
        }

		/// <summary>
		/// Returns the distinct numbers of branches whose getIst_WortmannWSTN flag is set, in the
		/// order getObjList yields them. A number that appears twice is kept once, at its first
		/// position. List.Contains scans the whole list each time, so the cost grows with the
		/// square of the number of matches.
		/// </summary>
		public static List<string> holeListeFilialen()
		{
			List<string> ls = new List<string>();

			AI_Filiale[] aFilialen = MiroRo.Basisdaten.AI_Filiale.getObjList();
			foreach (AI_Filiale oFiliale in aFilialen)
            {
                if (oFiliale.getIst_WortmannWSTN())
                {
                    if (!ls.Contains(oFiliale.getNummer()))
                    {
                        ls.Add(oFiliale.getNummer());
                    }
                }
			}

			return ls;
		}

		/// <summary>
		/// Same filter and de-duplication as holeListeFilialen, applied to the supplier list from
		/// AI_Lieferant.getObjList.
		/// </summary>
		public static List<string> holeListeHersteller()
		{
			List<string> ls = new List<string>();

			AI_Lieferant[] aHersteller = MiroRo.Basisdaten.AI_Lieferant.getObjList();
			foreach (AI_Lieferant oHersteller in aHersteller)
			{
                if (oHersteller.getIst_WortmannWSTN())
                {
                    if (!ls.Contains(oHersteller.getNummer()))
                    {
                        ls.Add(oHersteller.getNummer());
                    }
                }
			}

			return ls;
		}

        /// <summary>
        /// Splits an IShop category name at the separator into a channel part and a marketplace
        /// part, and looks both up, upper-cased, in one shared name-to-ID map. For example, with
        /// separator "-" and a map holding ONLINE=4 and SHOP=7, "Online - Shop" yields channel
        /// "Online"/4 and marketplace "Shop"/7, and returns true. Lookups use ToUpper, so the map
        /// needs upper-case keys, as getListeChannels builds them with bNameToUpper set.
        /// </summary>
        public static bool getChannelMarketplace4Kategorie(string strIShopKategorieName, string strChannelMarketplaceTrenner, SortedList<string, int> slistChannelMarkplaceNameUpperID, ref string strChannelName, ref int iChannelID, ref string strMarketplaceName, ref int iMarketplaceID)
        {
            bool bRet = false;

            // All four outputs are cleared first, so a name that is rejected below comes back as
            // empty strings and zero IDs.
            strChannelName = "";
            iChannelID = 0;
            strMarketplaceName = "";
            iMarketplaceID = 0;

            // The split is taken only when the separator occurs exactly once and is not the last
            // character. "A-B-C" fails the IndexOf/LastIndexOf comparison, and "Web-" fails the
            // length test, since its length 4 is not greater than 3 + 1.
            int iPos = strIShopKategorieName.IndexOf(strChannelMarketplaceTrenner);
            if ((iPos >= 0) && (strIShopKategorieName.Length > iPos + 1) && (iPos == strIShopKategorieName.LastIndexOf(strChannelMarketplaceTrenner)))
            {
                strChannelName = strIShopKategorieName.Substring(0, iPos).Trim();
                if (slistChannelMarkplaceNameUpperID.ContainsKey(strChannelName.ToUpper()))
                {
                    iChannelID = slistChannelMarkplaceNameUpperID[strChannelName.ToUpper()];
                }
                strMarketplaceName = strIShopKategorieName.Substring(iPos+1).Trim();
                if (slistChannelMarkplaceNameUpperID.ContainsKey(strMarketplaceName.ToUpper()))
                {
                    iMarketplaceID = slistChannelMarkplaceNameUpperID[strMarketplaceName.ToUpper()];
                }

                // Both IDs must be positive for true. When only one name is found, the names and
                // the found ID stay set in the ref outputs even though false is returned.
                bRet = (iChannelID > 0) && (iMarketplaceID > 0);
            }

            return bRet;
        }

        /// <summary>
        /// Fetches the channel list from the service and maps each name to its ID. With
        /// bNameToUpper set, the keys are upper-cased so names match regardless of case. Returns
        /// null only when the client cannot be initialised; an empty list from the service yields
        /// an empty map.
        /// </summary>
        public static SortedList<string, int> getListeChannels(AI_SPoCCExport_Settings oSPoCCExport_Settings, bool bNameToUpper = false)
        {
			SortedList<string, int> slistChannel = null;
			global::TorveRo.SPoCCWebService oSPoCCWebService = null;

			// ServicePointManager.SecurityProtocol is process-wide, so the current value is saved
			// here and restored in finally. Other connections in the process are left unchanged,
			// even when the service call throws.
			System.Net.SecurityProtocolType oSecurityProtocol = System.Net.ServicePointManager.SecurityProtocol;
			try
			{
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

				// A new client is built on each call, since the local reference starts as null.
				if (!InitSPoCCWebService(ref oSPoCCWebService, oSPoCCExport_Settings, false, false))
				{
					return slistChannel;
				}

				List<global::TorveRo.marketPlace> lChannels = oSPoCCWebService.SPoCC_GlobalStock_channels_GET();

				slistChannel = new SortedList<string, int>();
				string strName;
				foreach (global::TorveRo.marketPlace oChannel in lChannels)
				{
					strName = bNameToUpper ? oChannel.name.ToUpper() : oChannel.name;
					// Entries with an empty name, a name already present, or an ID of zero or
					// below are skipped; for duplicates the first ID seen wins. With upper-casing,
					// "Online" and "ONLINE" count as the same name.
					if (strName == string.Empty) continue;

					if (!slistChannel.ContainsKey(strName) && (oChannel.id > 0))
					{
						slistChannel.Add(strName, oChannel.id);
					}
				}

				return slistChannel;
			}
			finally
			{
				System.Net.ServicePointManager.SecurityProtocol = oSecurityProtocol;
            }
        }

        /// <summary>
        /// Combines the service's channel map with the IShop categories of the configured shop and
        /// returns one SPoCCKategorieInfo per category number. Categories whose names could not be
        /// matched are included too and carry zero IDs. Returns null when getListeChannels returns
        /// null.
        /// </summary>
        public static SortedList<string, SPoCCKategorieInfo> getListeIShopKategorieSPoCCKategorieInfo(AI_SPoCCExport_Settings oSPoCCExport_Settings)
        {
            SortedList<string, SPoCCKategorieInfo> slistKategorie = null;

            // Upper-case keys are requested because getChannelMarketplace4Kategorie looks names up
            // with ToUpper.
            SortedList<string, int> slistChannel = getListeChannels(oSPoCCExport_Settings, true);
            if (slistChannel == null) return slistKategorie;

            slistKategorie = new SortedList<string, SPoCCKategorieInfo>();

            // The categories are loaded for the IShopNr held in the settings, so that value
            // decides which shop's number/name pairs are read.
            List<KeyValuePair<string, string>> lKategorien = new List<KeyValuePair<string, string>>(AI_IShopNet.ladeIShopKategorien(oSPoCCExport_Settings.IShopNr, ""));
            string strIShopKategorieNr;
            string strIShopKategorieName;
            string strChannelName;
            int iChannelID;
            string strMarketplaceName;
            int iMarketplaceID;
            foreach (KeyValuePair<string, string> oKategorie in lKategorien)
            {
                strIShopKategorieNr = oKategorie.Key;
                strIShopKategorieName = oKategorie.Value;

                strChannelName = "";
                iChannelID = 0;
                strMarketplaceName = "";
                iMarketplaceID = 0;
                // The boolean result is ignored: every category is added with whatever names and
                // IDs the split produced.
                getChannelMarketplace4Kategorie(strIShopKategorieName, oSPoCCExport_Settings.IShopKategorie_ChannelMarketplaceTrenner, slistChannel, ref strChannelName, ref iChannelID, ref strMarketplaceName, ref iMarketplaceID);

                // SortedList.Add throws ArgumentException if a category number repeats, so
                // category numbers are expected to be unique.
                slistKategorie.Add(strIShopKategorieNr, new SPoCCKategorieInfo(strIShopKategorieNr, strIShopKategorieName, strChannelName, iChannelID, strMarketplaceName, iMarketplaceID));
            }

            return slistKategorie;
        }
    }

    /// <summary>
    /// Read-only record of one category's mapping, set once in the constructor. A ChannelID or
    /// MarketplaceID of 0 means that part did not split out or was not found in the channel map.
    /// </summary>
    public class SPoCCKategorieInfo
    {
        #region -=== Membervariablen ===-

        private string m_strIShopKategorieNr;
        private string m_strIShopKategorieName;
        private string m_strChannelName;
        private int m_iChannelID;
        private string m_strMarketplaceName;
        private int m_iMarketplaceID;

        #endregion

        public SPoCCKategorieInfo(string strIShopKategorieNr, string strIShopKategorieName, string strChannelName, int iChannelID, string strMarketplaceName, int iMarketplaceID)
        {
            m_strIShopKategorieNr = strIShopKategorieNr;
            m_strIShopKategorieName = strIShopKategorieName;
            m_strChannelName = strChannelName;
            m_iChannelID = iChannelID;
            m_strMarketplaceName = strMarketplaceName;
            m_iMarketplaceID = iMarketplaceID;
        }

        #region -=== Properties ===-

        public string IShopKategorieNr { get { return m_strIShopKategorieNr; } }
        public string IShopKategorieName { get { return m_strIShopKategorieName; } }
        public string ChannelName { get { return m_strChannelName; } }
        public int ChannelID { get { return m_iChannelID; } }
        public string MarketplaceName { get { return m_strMarketplaceName; } }
        public int MarketplaceID { get { return m_iMarketplaceID; } }

        #endregion
    }

    /// <summary>
    /// Holds the SPoCCExport settings in memory; the field initialisers give the values a new
    /// instance has before leseIni runs. leseIni hands several of these current values to GetIni as
    /// its fallback argument.
    /// </summary>
    public class AI_SPoCCExport_Settings
    {
        #region -=== Membervariablen ===-

        private bool m_bTest;

        #endregion

        #region -=== Public Properties ===-

        public bool Test
        {
            get { return m_bTest; }
            set { m_bTest = value; }
        }

        /// <summary>
        /// All four request kinds are enabled by default; InitSPoCCWebService copies these flags
        /// onto the client.
        /// </summary>
        private bool m_bExecuteRequests_GET = true;
        private bool m_bExecuteRequests_POST = true;
        private bool m_bExecuteRequests_DELETE = true;
        private bool m_bExecuteRequests_PATCH = true;
        public bool ExecuteRequests_GET
        {
            get { return m_bExecuteRequests_GET; }
            set { m_bExecuteRequests_GET = value; }
        }
        public bool ExecuteRequests_POST
        {
            get { return m_bExecuteRequests_POST; }
            set { m_bExecuteRequests_POST = value; }
        }
        public bool ExecuteRequests_DELETE
        {
            get { return m_bExecuteRequests_DELETE; }
            set { m_bExecuteRequests_DELETE = value; }
        }
        public bool ExecuteRequests_PATCH
        {
            get { return m_bExecuteRequests_PATCH; }
            set { m_bExecuteRequests_PATCH = value; }
        }

        private bool m_bLogRequests = true;
        public bool LogRequests {
            get { return m_bLogRequests; }
            set { m_bLogRequests = value; }
        }

        /// <summary>
        /// Stored as 0 or 1 behind a bool property: the getter treats any positive value as true,
        /// and the setter writes only 0 or 1. FilialPreise and IShopFilialPreis follow the same
        /// pattern.
        /// </summary>
        private int m_iArtikelauswahl = 0;
        public bool Artikelauswahl
        {
            get { return m_iArtikelauswahl > 0; }
            set { m_iArtikelauswahl = value ? 1 : 0; }
        }

        private string m_strIShopNr = "";
        public string IShopNr
        {
            get { return m_strIShopNr; }
            set { m_strIShopNr = value; }
        }

        /// <summary>
        /// Separator between the channel and marketplace parts of an IShop category name, used by
        /// getChannelMarketplace4Kategorie; the default is a single hyphen.
        /// </summary>
        private string m_strIShopKategorie_ChannelMarketplaceTrenner = "-";
        public string IShopKategorie_ChannelMarketplaceTrenner
        {
            get { return m_strIShopKategorie_ChannelMarketplaceTrenner; }
            set { m_strIShopKategorie_ChannelMarketplaceTrenner = value; }
        }

        private int m_iFilialPreise = 0;
        public bool FilialPreise
        {
            get { return m_iFilialPreise > 0; }
            set { m_iFilialPreise = value ? 1 : 0; }
        }

        private int m_iIShopFilialPreis = 0;
        public bool IShopFilialPreis
        {
            get { return m_iIShopFilialPreis > 0; }
            set { m_iIShopFilialPreis = value ? 1 : 0; }
        }

        /// <summary>
        /// leseIni turns a stored 0 into int.MaxValue and schreibeIni writes int.MaxValue back as
        /// 0, so 0 in the ini and int.MaxValue in memory hold the same setting. The four
        /// master-data limits start at int.MaxValue, while the article, stock and price limits
        /// start at 100.
        /// </summary>
        private int m_iMaxAnzahl_Stammdaten_Filialen_POST = int.MaxValue;
        public int MaxAnzahl_Stammdaten_Filialen_POST {
            get { return m_iMaxAnzahl_Stammdaten_Filialen_POST; }
            set { m_iMaxAnzahl_Stammdaten_Filialen_POST = value; }
        }

        private int m_iMaxAnzahl_Stammdaten_Hersteller_POST = int.MaxValue;
        public int MaxAnzahl_Stammdaten_Hersteller_POST {
            get { return m_iMaxAnzahl_Stammdaten_Hersteller_POST; }
            set { m_iMaxAnzahl_Stammdaten_Hersteller_POST = value; }
        }

        private int m_iMaxAnzahl_Stammdaten_Mitarbeiter_POST = int.MaxValue;
        public int MaxAnzahl_Stammdaten_Mitarbeiter_POST {
            get { return m_iMaxAnzahl_Stammdaten_Mitarbeiter_POST; }
            set { m_iMaxAnzahl_Stammdaten_Mitarbeiter_POST = value; }
        }

        private int m_iMaxAnzahl_Stammdaten_Warengruppen_POST = int.MaxValue;
        public int MaxAnzahl_Stammdaten_Warengruppen_POST {
            get { return m_iMaxAnzahl_Stammdaten_Warengruppen_POST; }
            set { m_iMaxAnzahl_Stammdaten_Warengruppen_POST = value; }
        }

        private int m_iMaxAnzahl_Artikel_POST = 100;
        public int MaxAnzahl_Artikel_POST {
            get { return m_iMaxAnzahl_Artikel_POST; }
            set { m_iMaxAnzahl_Artikel_POST = value; }
        }

        private int m_iMaxAnzahl_Bestaende_POST = 100;
        public int MaxAnzahl_Bestaende_POST {
            get { return m_iMaxAnzahl_Bestaende_POST; }
            set { m_iMaxAnzahl_Bestaende_POST = value; }
        }

        private int m_iMaxAnzahl_Preise_POST = 100;
        public int MaxAnzahl_Preise_POST {
            get { return m_iMaxAnzahl_Preise_POST; }
            set { m_iMaxAnzahl_Preise_POST = value; }
        }

        /// <summary>
        /// Wenig starts at 1 and Ausreichend at 3; leseIni reads both with these current values as
        /// fallback.
        /// </summary>
        private int m_iMinBestand_Wenig = 1;
        public int MinBestand_Wenig
        {
            get { return m_iMinBestand_Wenig; }
            set { m_iMinBestand_Wenig = value; }
        }

        private int m_iMinBestand_Ausreichend = 3;
        public int MinBestand_Ausreichend
        {
            get { return m_iMinBestand_Ausreichend; }
            set { m_iMinBestand_Ausreichend = value; }
        }

        /// <summary>
        /// Timestamps are kept as strings. The schreibeINI_UpdateTimeStamp methods store them as
        /// fourteen digits, year through second, and the empty string is both the initial value and
        /// leseIni's fallback.
        /// </summary>
        private string m_strUpdateTimeStamp_Artikeldaten_Artikel = "";
        public string UpdateTimeStamp_Artikeldaten_Artikel
        {
            get { return m_strUpdateTimeStamp_Artikeldaten_Artikel; }
            set { m_strUpdateTimeStamp_Artikeldaten_Artikel = value; }
        }

        private string m_strUpdateTimeStamp_Artikeldaten_Bestand = "";
        public string UpdateTimeStamp_Artikeldaten_Bestand
        {
            get { return m_strUpdateTimeStamp_Artikeldaten_Bestand; }
            set { m_strUpdateTimeStamp_Artikeldaten_Bestand = value; }
        }

        private string m_strUpdateTimeStamp_Artikeldaten_Preis = "";
        public string UpdateTimeStamp_Artikeldaten_Preis
        {
            get { return m_strUpdateTimeStamp_Artikeldaten_Preis; }
            set { m_strUpdateTimeStamp_Artikeldaten_Preis = value; }
        }

        #endregion

        #region -=== Statische Funktionen/Prozeduren ===-

        /// <summary>
        /// Fills the passed settings object from the SPoCCExport section. An empty strDebugDatei is
        /// replaced by today's debug file before the ini path is resolved, because
        /// getIniDatei_TorveRoExport receives it. Text flags compare the stored value with "1", so
        /// any other text, including "true", reads as false. Returns 1 in every path.
        /// </summary>
        public static int leseIni(ref AI_SPoCCExport_Settings oSPoCCExport_Settings, string strDebugDatei, string strIniDatei)
        {
            int iProc = 1;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();
            }

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, strDebugDatei);

            oSPoCCExport_Settings.Test = MiroRoNET.GetIni("SPoCCExport", "Test", "0", strIniDatei) == "1";

            oSPoCCExport_Settings.ExecuteRequests_GET = MiroRoNET.GetIni("SPoCCExport", "ExecuteRequests_GET", "1", strIniDatei) == "1";
            oSPoCCExport_Settings.ExecuteRequests_POST = MiroRoNET.GetIni("SPoCCExport", "ExecuteRequests_POST", "1", strIniDatei) == "1";
            oSPoCCExport_Settings.ExecuteRequests_DELETE = MiroRoNET.GetIni("SPoCCExport", "ExecuteRequests_DELETE", "1", strIniDatei) == "1";
            oSPoCCExport_Settings.ExecuteRequests_PATCH = MiroRoNET.GetIni("SPoCCExport", "ExecuteRequests_PATCH", "1", strIniDatei) == "1";
            oSPoCCExport_Settings.LogRequests = MiroRoNET.GetIni("SPoCCExport", "LogRequests", "0", strIniDatei) == "1";
            // Artikelauswahl, FilialPreise and IShopFilialPreis use the numeric GetIni overload
            // and accept any positive number. FilialPreise is read with fallback 1, while the
            // field itself starts at 0.
            oSPoCCExport_Settings.Artikelauswahl = MiroRoNET.GetIni("SPoCCExport", "Artikelauswahl", 0, strIniDatei) > 0;
            // IShopNr and the separator pass their current values as the fallback argument.
            oSPoCCExport_Settings.IShopNr = MiroRoNET.GetIni("SPoCCExport", "IShopNr", oSPoCCExport_Settings.IShopNr, strIniDatei);
            oSPoCCExport_Settings.IShopKategorie_ChannelMarketplaceTrenner = MiroRoNET.GetIni("SPoCCExport", "IShopKategorie_ChannelMarketplaceTrenner", oSPoCCExport_Settings.IShopKategorie_ChannelMarketplaceTrenner, strIniDatei);
            oSPoCCExport_Settings.FilialPreise = MiroRoNET.GetIni("SPoCCExport", "FilialPreise", 1, strIniDatei) > 0;
            oSPoCCExport_Settings.IShopFilialPreis = MiroRoNET.GetIni("SPoCCExport", "IShopFilialPreis", 0, strIniDatei) > 0;

            // Each limit read as 0 is turned into int.MaxValue right after reading, which
            // schreibeIni reverses. A negative value is kept as read.
            oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Stammdaten_Filialen_POST", oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Stammdaten_Hersteller_POST", oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Stammdaten_Mitarbeiter_POST", oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Stammdaten_Warengruppen_POST", oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Artikel_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Artikel_POST", oSPoCCExport_Settings.MaxAnzahl_Artikel_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Artikel_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Artikel_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Bestaende_POST", oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST = int.MaxValue;
            oSPoCCExport_Settings.MaxAnzahl_Preise_POST = MiroRoNET.GetIni("SPoCCExport", "MaxAnzahl_Preise_POST", oSPoCCExport_Settings.MaxAnzahl_Preise_POST, strIniDatei);
            if (oSPoCCExport_Settings.MaxAnzahl_Preise_POST == 0) oSPoCCExport_Settings.MaxAnzahl_Preise_POST = int.MaxValue;
            oSPoCCExport_Settings.MinBestand_Wenig = MiroRoNET.GetIni("SPoCCExport", "MinBestand_Wenig", oSPoCCExport_Settings.MinBestand_Wenig, strIniDatei);
            oSPoCCExport_Settings.MinBestand_Ausreichend = MiroRoNET.GetIni("SPoCCExport", "MinBestand_Ausreichend", oSPoCCExport_Settings.MinBestand_Ausreichend, strIniDatei);

            // The three timestamps use an empty fallback rather than the current value.
            oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Artikel = MiroRoNET.GetIni("SPoCCExport", "UpdateTimeStamp_Artikeldaten_Artikel", "", strIniDatei);
            oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Bestand = MiroRoNET.GetIni("SPoCCExport", "UpdateTimeStamp_Artikeldaten_Bestand", "", strIniDatei);
            oSPoCCExport_Settings.UpdateTimeStamp_Artikeldaten_Preis = MiroRoNET.GetIni("SPoCCExport", "UpdateTimeStamp_Artikeldaten_Preis", "", strIniDatei);

            return iProc;
        }

        /// <summary>
        /// Resolves the debug and ini paths as leseIni does, then writes the five selection and
        /// price values through schreibeINI_ArtikelauswahlPreise, then the seven limits. Test, the
        /// request flags, LogRequests, the MinBestand values and the timestamps are read by leseIni
        /// but not written here. Returns 1 in every path.
        /// </summary>
        public static int schreibeIni(ref AI_SPoCCExport_Settings oSPoCCExport_Settings, string strDebugDatei, string strIniDatei)
        {
            int iProc = 1;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();
            }

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, strDebugDatei);

            schreibeINI_ArtikelauswahlPreise(ref oSPoCCExport_Settings, strDebugDatei, strIniDatei);

            // int.MaxValue is stored as 0, matching leseIni, so a reload gives back int.MaxValue;
            // any other value is written unchanged.
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Filialen_POST, "SPoCCExport", "MaxAnzahl_Stammdaten_Filialen_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Stammdaten_Filialen_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Hersteller_POST, "SPoCCExport", "MaxAnzahl_Stammdaten_Hersteller_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Stammdaten_Hersteller_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Mitarbeiter_POST, "SPoCCExport", "MaxAnzahl_Stammdaten_Mitarbeiter_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Stammdaten_Mitarbeiter_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Stammdaten_Warengruppen_POST, "SPoCCExport", "MaxAnzahl_Stammdaten_Warengruppen_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Stammdaten_Warengruppen_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Artikel_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Artikel_POST, "SPoCCExport", "MaxAnzahl_Artikel_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Artikel_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Bestaende_POST, "SPoCCExport", "MaxAnzahl_Bestaende_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Bestaende_POST", strIniDatei);
            }
            if (oSPoCCExport_Settings.MaxAnzahl_Preise_POST != int.MaxValue)
            {
                MiroRoNET.SetIni(oSPoCCExport_Settings.MaxAnzahl_Preise_POST, "SPoCCExport", "MaxAnzahl_Preise_POST", strIniDatei);
            } else
            {
                MiroRoNET.SetIni(0, "SPoCCExport", "MaxAnzahl_Preise_POST", strIniDatei);
            }

            return iProc;
        }

        /// <summary>
        /// Sets in memory exactly the five values that schreibeINI_ArtikelauswahlPreise persists.
        /// Nothing reaches the ini until one of the write methods runs.
        /// </summary>
        public void setArtikelauswahlPreise(bool bArtikelauswahl, string strIShopNr, string strIShopKategorie_ChannelMarketplaceTrenner, bool bFilialPreise, bool bIShopFilialPreis)
        {
            this.Artikelauswahl = bArtikelauswahl;
            this.IShopNr = strIShopNr;
            this.IShopKategorie_ChannelMarketplaceTrenner = strIShopKategorie_ChannelMarketplaceTrenner;
            this.FilialPreise = bFilialPreise;
            this.IShopFilialPreis = bIShopFilialPreis;
        }

        /// <summary>
        /// Booleans are written as 1 or 0, which leseIni's positive-number test reads back as the
        /// same values.
        /// </summary>
        public static int schreibeINI_ArtikelauswahlPreise(ref AI_SPoCCExport_Settings oSPoCCExport_Settings, string strDebugDatei, string strIniDatei)
        {
            int iProc = 1;

            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = AI_SPoCCExport_GlobaleFunktionen.getDebugDatei();
            }

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, strDebugDatei);

            MiroRoNET.SetIni(oSPoCCExport_Settings.Artikelauswahl ? 1 : 0, "SPoCCExport", "Artikelauswahl", strIniDatei);
            MiroRoNET.SetIni(oSPoCCExport_Settings.IShopNr, "SPoCCExport", "IShopNr", strIniDatei);
            MiroRoNET.SetIni(oSPoCCExport_Settings.IShopKategorie_ChannelMarketplaceTrenner, "SPoCCExport", "IShopKategorie_ChannelMarketplaceTrenner", strIniDatei);
            MiroRoNET.SetIni(oSPoCCExport_Settings.FilialPreise ? 1 : 0, "SPoCCExport", "FilialPreise", strIniDatei);
            MiroRoNET.SetIni(oSPoCCExport_Settings.IShopFilialPreis ? 1 : 0, "SPoCCExport", "IShopFilialPreis", strIniDatei);

            return iProc;
        }

        /// <summary>
        /// Stores the start time as fourteen zero-padded digits for year, month, day, hour, minute
        /// and second, so month 3 becomes "03" and 9 seconds become "09"; leseIni reads the value
        /// back as a plain string. Unlike the other write methods, this one hands an empty debug
        /// path to getIniDatei_TorveRoExport and returns 0 rather than 1.
        /// </summary>
        public static int schreibeINI_UpdateTimeStamp_Artikeldaten_Artikel(DateTime dtTimeStampStart, string strIniDatei)
        {
            int iProc = 0;

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, "");

            MiroRoNET.SetIni(string.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", dtTimeStampStart.Year, dtTimeStampStart.Month, dtTimeStampStart.Day, dtTimeStampStart.Hour, dtTimeStampStart.Minute, dtTimeStampStart.Second), "SPoCCExport", "UpdateTimeStamp_Artikeldaten_Artikel", strIniDatei);

            return iProc;
        }

        /// <summary>
        /// Same fourteen-digit format as schreibeINI_UpdateTimeStamp_Artikeldaten_Artikel, written
        /// under the stock key.
        /// </summary>
        public static int schreibeINI_UpdateTimeStamp_Artikeldaten_Bestand(DateTime dtTimeStampStart, string strIniDatei)
        {
            int iProc = 0;

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, "");

            MiroRoNET.SetIni(string.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", dtTimeStampStart.Year, dtTimeStampStart.Month, dtTimeStampStart.Day, dtTimeStampStart.Hour, dtTimeStampStart.Minute, dtTimeStampStart.Second), "SPoCCExport", "UpdateTimeStamp_Artikeldaten_Bestand", strIniDatei);

            return iProc;
        }

        /// <summary>
        /// Same format again, written under the price key; the three timestamp writers differ only
        /// in the key name.
        /// </summary>
        public static int schreibeINI_UpdateTimeStamp_Artikeldaten_Preis(DateTime dtTimeStampStart, string strIniDatei)
        {
            int iProc = 0;

            strIniDatei = GlobaleFunktionen.getIniDatei_TorveRoExport(strIniDatei, "");

            MiroRoNET.SetIni(string.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", dtTimeStampStart.Year, dtTimeStampStart.Month, dtTimeStampStart.Day, dtTimeStampStart.Hour, dtTimeStampStart.Minute, dtTimeStampStart.Second), "SPoCCExport", "UpdateTimeStamp_Artikeldaten_Preis", strIniDatei);

            return iProc;
        }

        #endregion
    }
}
