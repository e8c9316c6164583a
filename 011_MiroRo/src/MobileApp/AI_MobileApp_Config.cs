/*
 * Loads and saves the mobile app configuration in an INI file whose path comes from
 * AI_MobileApp.getIniDatei, and checks app logins against it. AI_MobileApp_AppSettings holds one
 * section per app id and a shared global section used by id 0. Some keys exist only globally, and
 * the branch display keys either follow the global section or are kept per app.
 * AI_MobileApp_BilderuploadSettings and AI_MobileApp_LizenzSettings each map one fixed section.
 * pruefeLizenz walks app ids 1 to the licence count, builds an AI_MobileApp_AppSettings for each
 * to match user, password and device, writes back device, version and request time, and keeps
 * accepted logins in a process-wide cache. Values are read once in each constructor; setters only
 * change memory, and the INI changes only through the schreibeIni methods and getWVNaechsteNummer.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Forms;
using MiroRo;

namespace MiroRo.MobileApp
{
    /// <summary>
    /// Keys such as UmsatzVergleichszeitraumHIS, the FilialName choices and the Verwandtschaften
    /// options are only read from the global section, while Notiz, StationsNr, Password, Device,
    /// AppVersion and WVLetzteNummer are only read for ids above 0.
    /// </summary>
    public class AI_MobileApp_AppSettings
    {
        #region Properties

        private int       m_iAppId             = 0;
        private String    m_strNotiz;
        private int       m_iStationsNr        = 0;

        /// <summary>
        /// Stored in the INI as integers (ALLE 0, Whitelist 1, Blacklist 2), so reordering members
        /// changes the meaning of existing files; Alle is an alias of ALLE, not a fourth value.
        /// </summary>
        public enum EMobileApp_Filialanzeige { ALLE, Whitelist, Blacklist, Alle = ALLE };
        /// <summary>
        /// Persisted as the integer position, with FililalNr as 0, so new members must be appended
        /// to keep stored values valid.
        /// </summary>
        public enum EMobileApp_FilialName
        {
            FililalNr             ,
            NameKurz              ,
            FililalNr_und_NameKurz,
            Name1                 ,
            FililalNr_und_Name1   ,
            Name1_und_Name2
        }
        /// <summary>
        /// KeineAnzeige is an alias of NICHT_ANZEIGEN (0); MitBestand is 1 and the field default.
        /// </summary>
        public enum EMobileApp_VerwandtschaftenModellfamilie { NICHT_ANZEIGEN, MitBestand, MitEinsatz, KeineAnzeige = NICHT_ANZEIGEN };

        /// <summary>
        /// Initializers are the values kept when no INI file exists, and most of them also serve as
        /// the read default for absent keys.
        /// </summary>
        private bool    m_bUmsatzVergleichszeitraumHIS = true;
        /// <summary>
        /// True means this app's Umsatz branch display comes from the global section instead of its
        /// own; only used for ids above 0.
        /// </summary>
        private bool    m_bUmsatzEinstellungenGlobal   = true;
        private EMobileApp_Filialanzeige m_iUmsatzFilialanzeige = EMobileApp_Filialanzeige.ALLE;
        private string  m_strUmsatzFilialgruppe = "";
        private EMobileApp_FilialName m_iUmsatzFilialName = EMobileApp_FilialName.NameKurz;
    
        private bool    m_bArtikelEinstellungenGlobal = true;
        private EMobileApp_Filialanzeige m_iArtikelFilialanzeige = EMobileApp_Filialanzeige.ALLE;
        private string  m_strArtikelFilialgruppe = "";
        private EMobileApp_FilialName m_iArtikelFilialName = EMobileApp_FilialName.NameKurz;
        private EMobileApp_VerwandtschaftenModellfamilie m_iArtikelVerwandtschaftenModellfamilie = EMobileApp_VerwandtschaftenModellfamilie.MitBestand;
        private bool    m_bArtikelVerwandtschaftenMitBild = false;

        /// <summary>
        /// Compared verbatim with the trimmed login password in pruefeLizenz and copied into the QR
        /// code payload.
        /// </summary>
        private string  m_strPassword   = "";
        private string  m_strDevice     = "";
        private string  m_strAppVersion = "";

        /// <summary>
        /// Last number handed out by getWVNaechsteNummer; loaded from the INI only for ids above 0.
        /// </summary>
        private int     m_iWVLetzteNummer = 0;

        /// <summary>
        /// Prefix of the user name built from the id; getAppId strips it again, so both depend on
        /// this one value.
        /// </summary>
        private static string m_strUserPrefix = "App-";

        private static string m_strSection_Global       = "MobileApp_Einstellungen";
        private        string m_strSection_AppId        = "";
        private        string m_strIniDatei = "";

        #endregion Properties

        /// <summary>
        /// If the path is empty or the file does not exist, every field keeps its initializer, so a
        /// missing file yields default settings without an error.
        /// </summary>
        public AI_MobileApp_AppSettings(int iAppId)
        { 
            m_strIniDatei = AI_MobileApp.getIniDatei();

            m_iAppId        = iAppId;
            // Id 5 gives section MobileApp_Einstellungen_5; id 0 or a negative id gives the plain
            // global section, so id 0 reads and writes the global keys directly.
            m_strSection_AppId = String.Format("{0}{1}", m_strSection_Global, (m_iAppId > 0) ? "_" + m_iAppId.ToString() : "");

            if (m_strIniDatei != String.Empty && File.Exists(m_strIniDatei))
            {
                // Global-only keys are read from m_strSection_Global whatever the id; booleans are
                // stored as "1" or "0", and any other text reads as false.
                m_bUmsatzVergleichszeitraumHIS = (MiroRoNET.GetIni(m_strSection_Global, "UmsatzVergleichszeitraumHIS", "1", m_strIniDatei) == "1");
                // Enum keys are read as integers and cast without a range check, so an
                // out-of-range number in the file becomes an undefined enum value. The current
                // field value is the default, so an absent key keeps the initializer.
                m_iUmsatzFilialanzeige = (EMobileApp_Filialanzeige)MiroRoNET.GetIni(m_strSection_AppId, "UmsatzFilialanzeige", (int)m_iUmsatzFilialanzeige, m_strIniDatei);
                m_strUmsatzFilialgruppe = MiroRoNET.GetIni(m_strSection_AppId, "UmsatzFilialgruppe", m_strUmsatzFilialgruppe, m_strIniDatei);
                m_iUmsatzFilialName = (EMobileApp_FilialName)MiroRoNET.GetIni(m_strSection_Global, "UmsatzFilialName", (int)m_iUmsatzFilialName, m_strIniDatei);
                m_iArtikelFilialanzeige = (EMobileApp_Filialanzeige)MiroRoNET.GetIni(m_strSection_AppId, "ArtikelFilialanzeige", (int)m_iArtikelFilialanzeige, m_strIniDatei);
                m_strArtikelFilialgruppe = MiroRoNET.GetIni(m_strSection_AppId, "ArtikelFilialgruppe", m_strArtikelFilialgruppe, m_strIniDatei);
                m_iArtikelFilialName = (EMobileApp_FilialName)MiroRoNET.GetIni(m_strSection_Global, "ArtikelFilialName", (int)m_iArtikelFilialName, m_strIniDatei);
                m_iArtikelVerwandtschaftenModellfamilie = (EMobileApp_VerwandtschaftenModellfamilie)MiroRoNET.GetIni(m_strSection_Global, "ArtikelVerwandtschaftenModellfamilie", (int)m_iArtikelVerwandtschaftenModellfamilie, m_strIniDatei);
                m_bArtikelVerwandtschaftenMitBild = (MiroRoNET.GetIni(m_strSection_Global, "ArtikelVerwandtschaftenMitBild", "0", m_strIniDatei) == "1");

                if (m_iAppId > 0)
                {
                    m_strNotiz       = MiroRoNET.GetIni(m_strSection_AppId, "Notiz",        m_strNotiz,       m_strIniDatei);
                    m_iStationsNr    = MiroRoNET.GetIni(m_strSection_AppId, "StationsNr",   0,                m_strIniDatei);
                    m_bUmsatzEinstellungenGlobal = (MiroRoNET.GetIni(m_strSection_AppId, "UmsatzEinstellungenGlobal", "1", m_strIniDatei) == "1");
                    // With the flag set (default "1" when absent), the global section overrides
                    // the values just read from the app section, which then only act as fallback.
                    // Example: app UmsatzFilialanzeige 2, global 1, flag 1 gives 1.
                    if (m_bUmsatzEinstellungenGlobal)
                    {
                        m_iUmsatzFilialanzeige = (EMobileApp_Filialanzeige)MiroRoNET.GetIni(m_strSection_Global, "UmsatzFilialanzeige", (int)m_iUmsatzFilialanzeige, m_strIniDatei);
                        m_strUmsatzFilialgruppe = MiroRoNET.GetIni(m_strSection_Global, "UmsatzFilialgruppe", m_strUmsatzFilialgruppe, m_strIniDatei);
                    }
                    m_bArtikelEinstellungenGlobal = (MiroRoNET.GetIni(m_strSection_AppId, "ArtikelEinstellungenGlobal", "1", m_strIniDatei) == "1");
                    if (m_bArtikelEinstellungenGlobal)
                    {
                        m_iArtikelFilialanzeige = (EMobileApp_Filialanzeige)MiroRoNET.GetIni(m_strSection_Global, "ArtikelFilialanzeige", (int)m_iArtikelFilialanzeige, m_strIniDatei);
                        m_strArtikelFilialgruppe = MiroRoNET.GetIni(m_strSection_Global, "ArtikelFilialgruppe", m_strArtikelFilialgruppe, m_strIniDatei);
                    }
                    // Password, Device and AppVersion are the values pruefeLizenz compares with
                    // each login request.
                    m_strPassword   = MiroRoNET.GetIni(m_strSection_AppId, "Password",   m_strPassword,    m_strIniDatei);
                    m_strDevice     = MiroRoNET.GetIni(m_strSection_AppId, "Device",     m_strDevice,      m_strIniDatei);
                    m_strAppVersion = MiroRoNET.GetIni(m_strSection_AppId, "AppVersion", m_strAppVersion,  m_strIniDatei);
                    m_iWVLetzteNummer = MiroRoNET.GetIni(m_strSection_AppId, "WVLetzteNummer", 0, m_strIniDatei);
                }
            }
        }

        /// <summary>
        /// Writes only to this instance's own section: id 0 writes the global-only keys, ids above
        /// 0 write Notiz, StationsNr and the two override flags. Device, AppVersion,
        /// LastRequestTime and WVLetzteNummer are not written here and have their own methods.
        /// </summary>
        public void schreibeIni()
        {
            if (m_iAppId == 0)
            {
                MiroRoNET.SetIni(m_bUmsatzVergleichszeitraumHIS ? "1" : "0", m_strSection_AppId, "UmsatzVergleichszeitraumHIS", m_strIniDatei);
                MiroRoNET.SetIni((int)m_iUmsatzFilialName,      m_strSection_AppId, "UmsatzFilialName",      m_strIniDatei);
                MiroRoNET.SetIni((int)m_iArtikelFilialName,     m_strSection_AppId, "ArtikelFilialName",     m_strIniDatei);
                MiroRoNET.SetIni((int)m_iArtikelVerwandtschaftenModellfamilie, m_strSection_AppId, "ArtikelVerwandtschaftenModellfamilie", m_strIniDatei);
                MiroRoNET.SetIni(m_bArtikelVerwandtschaftenMitBild ? "1" : "0", m_strSection_AppId, "ArtikelVerwandtschaftenMitBild", m_strIniDatei);
            }
            else
            {
                MiroRoNET.SetIni(m_strNotiz,       m_strSection_AppId, "Notiz",     m_strIniDatei);
                MiroRoNET.SetIni(m_iStationsNr,    m_strSection_AppId, "StationsNr",     m_strIniDatei);
                MiroRoNET.SetIni(Convert.ToString(m_bUmsatzEinstellungenGlobal ? "1" : "0"), m_strSection_AppId, "UmsatzEinstellungenGlobal", m_strIniDatei);
                MiroRoNET.SetIni(Convert.ToString(m_bArtikelEinstellungenGlobal ? "1" : "0"), m_strSection_AppId, "ArtikelEinstellungenGlobal", m_strIniDatei);
            }
            // When an app follows the global branch display its own keys are cleared, because
            // after construction the fields hold the global values and writing them would copy
            // those into the app section. For id 0 the else branch writes the real values into the
            // global section.
            if (m_iAppId != 0 && m_bUmsatzEinstellungenGlobal)
            {
                MiroRoNET.SetIni(0,                m_strSection_AppId, "UmsatzFilialanzeige",      m_strIniDatei);
                MiroRoNET.SetIni("",               m_strSection_AppId, "UmsatzFilialgruppe",   m_strIniDatei);
            }
            else
            {
                MiroRoNET.SetIni((int)m_iUmsatzFilialanzeige, m_strSection_AppId, "UmsatzFilialanzeige",      m_strIniDatei);
                MiroRoNET.SetIni(m_strUmsatzFilialgruppe,     m_strSection_AppId, "UmsatzFilialgruppe",         m_strIniDatei);
            }
            if (m_iAppId != 0 && m_bArtikelEinstellungenGlobal)
            {
                MiroRoNET.SetIni("",               m_strSection_AppId, "ArtikelFilialanzeige",      m_strIniDatei);
                MiroRoNET.SetIni("",               m_strSection_AppId, "ArtikelFilialgruppe",         m_strIniDatei);
            }
            else
            {
                MiroRoNET.SetIni((int)m_iArtikelFilialanzeige, m_strSection_AppId, "ArtikelFilialanzeige",      m_strIniDatei);
                MiroRoNET.SetIni(m_strArtikelFilialgruppe,     m_strSection_AppId, "ArtikelFilialgruppe",         m_strIniDatei);
            }
            // The password is written only for ids above 0; the global section never receives one
            // here.
            if (m_iAppId > 0)
            {
                MiroRoNET.SetIni(m_strPassword,    m_strSection_AppId, "Password",            m_strIniDatei);
            } 
        }

        /// <summary>
        /// Writes only the Device key, so pruefeLizenz can record a new device without rewriting
        /// the other settings.
        /// </summary>
        public void schreibeIni_Device()
        {
            MiroRoNET.SetIni(m_strDevice, m_strSection_AppId, "Device", m_strIniDatei);
        }

        public void schreibeIni_AppVersion()
        {
            MiroRoNET.SetIni(m_strAppVersion, m_strSection_AppId, "AppVersion", m_strIniDatei);
        }

        /// <summary>
        /// Stores the same instant three ways: a sortable yyyyMMddHHmmss stamp and separate date
        /// and time strings, with HH as the 24-hour clock.
        /// </summary>
        public void schreibeIni_LastRequestTime(DateTime dtDatumZeit)
        {
            MiroRoNET.SetIni(dtDatumZeit.ToString("yyyyMMddHHmmss"), m_strSection_AppId, "LastRequestTime",       m_strIniDatei);
            MiroRoNET.SetIni(dtDatumZeit.ToString("dd.MM.yyyy")    , m_strSection_AppId, "LastRequestTime_Datum", m_strIniDatei);
            MiroRoNET.SetIni(dtDatumZeit.ToString("HH:mm:ss")      , m_strSection_AppId, "LastRequestTime_Zeit",  m_strIniDatei);
        }

        /// <summary>
        /// Saves a QR code JPEG holding this app's login data in strVerzeichnis and returns its
        /// full path. The payload object is serialized to compact JSON, encoded as UTF-8 and then
        /// Base64, and that Base64 text is what the code contains, at error correction level Q.
        /// </summary>
        public string createQRCode(string strSysId, string strSysKey, string strVerzeichnis)
        {
            // File name is User, an underscore and Notiz, e.g. App-003_Kasse.jpg; a null Notiz
            // formats as empty and gives App-003_.jpg.
            String strBarcodeDatei = String.Format("{0}_{1}{2}", User, Notiz, ".jpg");
            // Splitting on invalid file name characters and joining with "_" turns each such
            // character into an underscore, e.g. Notiz Lager/Halle gives App-003_Lager_Halle.jpg.
            strBarcodeDatei = Path.Combine(strVerzeichnis, String.Join("_", strBarcodeDatei.Split(Path.GetInvalidFileNameChars())));

            HisCloudLib.MobileApp.AppSetting_QRCode appSetting = new HisCloudLib.MobileApp.AppSetting_QRCode();
            appSetting.si = strSysId;
            appSetting.sk = strSysKey;
            // Apart from the two passed strings, User and Password, every payload value is a fixed
            // literal.
            appSetting.sn = "2";
            appSetting.fu = "";
            appSetting.fp = "";
            appSetting.au = User;
            appSetting.ap = Password;

            String strJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(appSetting, Newtonsoft.Json.Formatting.None);
            byte[] bytes = Encoding.UTF8.GetBytes(strJsonString);
            String strBase64String = Convert.ToBase64String(bytes); 

            QRCoder.QRCodeGenerator qrGenerator = new QRCoder.QRCodeGenerator();
            QRCoder.QRCodeData qrCodeData = qrGenerator.CreateQrCode(strBase64String, QRCoder.QRCodeGenerator.ECCLevel.Q);
            QRCoder.QRCode qrCode = new QRCoder.QRCode(qrCodeData);
            // GetGraphic(5) draws 5 pixels per QR module; the using block disposes the bitmap once
            // the file is written.
            using (System.Drawing.Bitmap bitmap = qrCode.GetGraphic(5))
            {
                bitmap.Save(strBarcodeDatei, System.Drawing.Imaging.ImageFormat.Jpeg);
            }

            return strBarcodeDatei;
        }

        public int AppId
        {
	        get { return m_iAppId;}
        }
        public bool UmsatzVergleichszeitraumHIS
        {
	        get { return m_bUmsatzVergleichszeitraumHIS;}
	        set { m_bUmsatzVergleichszeitraumHIS = value;}
        }

        public String Notiz
        {
	        get { return m_strNotiz;}
	        set { m_strNotiz = value;}
        }

        public int StationsNr
        {
	        get { return m_iStationsNr;}
	        set { m_iStationsNr = value;}
        }

        public bool UmsatzEinstellungenGlobal
        {
	        get { return m_bUmsatzEinstellungenGlobal; }
	        set { m_bUmsatzEinstellungenGlobal = value; }
        }

        public EMobileApp_Filialanzeige UmsatzFilialanzeige
        {
	        get { return m_iUmsatzFilialanzeige; }
	        set { m_iUmsatzFilialanzeige = value; }
        }

        public String UmsatzFilialgruppe
        {
	        get { return m_strUmsatzFilialgruppe; }
	        set { m_strUmsatzFilialgruppe = value; }
        }

        public EMobileApp_FilialName UmsatzFilialName
        {
	        get { return m_iUmsatzFilialName; }
	        set { m_iUmsatzFilialName = value; }
        }

        public bool ArtikelEinstellungenGlobal
        {
	        get { return m_bArtikelEinstellungenGlobal; }
	        set { m_bArtikelEinstellungenGlobal = value; }
        }

        public EMobileApp_Filialanzeige ArtikelFilialanzeige
        {
	        get { return m_iArtikelFilialanzeige; }
	        set { m_iArtikelFilialanzeige = value; }
        }

        public String ArtikelFilialgruppe
        {
	        get { return m_strArtikelFilialgruppe; }
	        set { m_strArtikelFilialgruppe = value; }
        }

        public EMobileApp_FilialName ArtikelFilialName
        {
	        get { return m_iArtikelFilialName; }
	        set { m_iArtikelFilialName = value; }
        }

        public EMobileApp_VerwandtschaftenModellfamilie ArtikelVerwandtschaftenModellfamilie
        {
	        get { return m_iArtikelVerwandtschaftenModellfamilie; }
	        set { m_iArtikelVerwandtschaftenModellfamilie = value; }
        }

        public bool ArtikelVerwandtschaftenMitBild
        {
	        get { return m_bArtikelVerwandtschaftenMitBild; }
	        set { m_bArtikelVerwandtschaftenMitBild = value; }
        }

        /// <summary>
        /// Derived from the id and never stored: D03 pads to at least three digits, so id 7 gives
        /// App-007, id 1234 gives App-1234 and id 0 gives App-000.
        /// </summary>
        public String User 
        {
	        get { return String.Format("{0}{1:D03}", m_strUserPrefix, m_iAppId); }
        }

        public String Password
        {
	        get { return m_strPassword;}
	        set { m_strPassword = value;}
        }

        public String Device
        {
	        get { return m_strDevice;}
	        set { m_strDevice = value;}
        }

        public String AppVersion
        {
	        get { return m_strAppVersion;}
	        set { m_strAppVersion = value;}
        }

        /// <summary>
        /// Increments and writes the counter immediately, so a later instance reading the file
        /// continues from it; from 0 the first call returns 1. For id 0 the counter is not loaded
        /// in the constructor and restarts at 0 with each instance.
        /// </summary>
        public int getWVNaechsteNummer()
        {
            m_iWVLetzteNummer++;
            MiroRoNET.SetIni(m_iWVLetzteNummer, m_strSection_AppId, "WVLetzteNummer", m_strIniDatei);
            return m_iWVLetzteNummer;
        }

        /// <summary>
        /// Inverse of User: removes every occurrence of the prefix and parses the rest, e.g.
        /// App-007 gives 7. Text that does not parse leaves TryParse's 0, which pruefeLizenz treats
        /// as no app.
        /// </summary>
        public static int getAppId(string strUser)
        {
            int iAppId = 0;
            int.TryParse(strUser.Replace(m_strUserPrefix, ""), out iAppId);
            return iAppId;
        }
        /// <summary>
        /// Changes memory only; schreibeIni must follow to persist. Id 0 restores the global
        /// defaults, other ids the per-app fields, while StationsNr and the WV counter keep their
        /// values; Device and AppVersion reach the INI only through schreibeIni_Device and
        /// schreibeIni_AppVersion.
        /// </summary>
        public void reset()
        {
            if (m_iAppId == 0)
            {
                m_bUmsatzVergleichszeitraumHIS = true;
                m_iUmsatzFilialanzeige = EMobileApp_Filialanzeige.ALLE;
                m_strUmsatzFilialgruppe = "";
                m_iUmsatzFilialName = EMobileApp_FilialName.NameKurz;
                m_iArtikelFilialanzeige = EMobileApp_Filialanzeige.ALLE;
                m_strArtikelFilialgruppe = "";
                m_iArtikelFilialName = EMobileApp_FilialName.NameKurz;
                m_iArtikelVerwandtschaftenModellfamilie = EMobileApp_VerwandtschaftenModellfamilie.MitBestand;
                m_bArtikelVerwandtschaftenMitBild = false;
            }
            else
            {
                m_strNotiz = "";
                m_bUmsatzEinstellungenGlobal   = true;
                m_iUmsatzFilialanzeige = EMobileApp_Filialanzeige.ALLE;
                m_strUmsatzFilialgruppe = "";
                m_bArtikelEinstellungenGlobal = true;
                m_iArtikelFilialanzeige = EMobileApp_Filialanzeige.ALLE;
                m_strArtikelFilialgruppe = "";
                m_strPassword = "";
                m_strDevice = "";
                m_strAppVersion = "";
            }
        }
    }

    /// <summary>
    /// Image upload settings in the fixed section MobileApp_Bilderupload; without an INI file both
    /// fields keep their initializers.
    /// </summary>
    public class AI_MobileApp_BilderuploadSettings
    {
        public AI_MobileApp_BilderuploadSettings()
        {
            m_strIniDatei = AI_MobileApp.getIniDatei();

            if (m_strIniDatei != String.Empty && File.Exists(m_strIniDatei))
            {
                m_strBildpool = MiroRoNET.GetIni("MobileApp_Bilderupload", "Bildpool", m_strBildpool, m_strIniDatei);
                // Mode is stored as an integer; an absent key yields
                // HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN, matching the field initializer.
                m_iModus      = (EMobileApp_Bilderupload_Modus)MiroRoNET.GetIni("MobileApp_Bilderupload", "Modus", (int)EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN, m_strIniDatei);
            }
        }

        /// <summary>
        /// Writes both keys regardless of whether they were read at construction.
        /// </summary>
        public void schreibeIni()
        {
            MiroRoNET.SetIni(m_strBildpool, "MobileApp_Bilderupload", "Bildpool", m_strIniDatei);
            MiroRoNET.SetIni((int)m_iModus, "MobileApp_Bilderupload", "Modus", m_strIniDatei);
        }

        /// <summary>
        /// Members map to integers 0 to 2 in declaration order, which is what the INI holds.
        /// </summary>
        public enum EMobileApp_Bilderupload_Modus
        {
            HISBILD_DURCH_APPBILD_ERSETZEN          ,
            HISBILD_NICHT_ERSETZEN_APPBILD_IN_BILDPOOL,
            HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN
        }
        private string m_strIniDatei = "";
        private string   m_strBildpool = "";
        private EMobileApp_Bilderupload_Modus m_iModus = EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN;

        public string Bildpool
        {
	        get { return m_strBildpool;}
	        set { m_strBildpool = value;}
        }
        public EMobileApp_Bilderupload_Modus Modus
        {
	        get { return m_iModus;}
	        set { m_iModus = value;}
        }
    }

    /// <summary>
    /// The licence count decides how many app ids, 1 to Anzahl, pruefeLizenz searches for a user.
    /// </summary>
    public class AI_MobileApp_LizenzSettings
    {
        private string m_strIniDatei; 

        /// <summary>
        /// Static, so shared by all instances for the life of the process: maps a user to the
        /// "password|device" of its last accepted login so repeated logins skip the INI search.
        /// Entries are only added or replaced here, so INI changes to a cached user's password or
        /// device are not seen by the cache.
        /// </summary>
        private static System.Collections.Generic.SortedList<string, string> s_slistUser_PasswordDeviceOK = new SortedList<string, string>();

        private int m_iLizenz_Anzahl = 0;

        public AI_MobileApp_LizenzSettings()
        {
            m_strIniDatei = AI_MobileApp.getIniDatei();

            // Read without checking that the path is set or the file exists; an Anzahl of 0 means
            // no app id is searched.
            m_iLizenz_Anzahl = MiroRoNET.GetIni("MobileApp_Lizenz", "Anzahl", m_iLizenz_Anzahl, m_strIniDatei);
        }

        public void schreibeIni()
        {
            MiroRoNET.SetIni(m_iLizenz_Anzahl, "MobileApp_Lizenz", "Anzahl", m_strIniDatei);
        }

        public int Anzahl
        {
	        get { return m_iLizenz_Anzahl;}
	        set { m_iLizenz_Anzahl = value;}
        }

        /// <summary>
        /// Returns true when the login may proceed, otherwise false with a German user-facing text
        /// in strMessage. Order: cache lookup, empty checks, then a linear search over ids 1 to
        /// Anzahl, each building a full AI_MobileApp_AppSettings from the INI.
        /// </summary>
        public bool pruefeLizenz(string strUser, string strPassword, string strDevice, string strAppVersion, ref string strMessage)
        {
            strMessage   = "";
            strUser      = strUser.Trim();
            strPassword  = strPassword.Trim();
            // A fixed leading prefix is stripped so only the device name is compared and stored;
            // 13 is the length of that prefix.
            if (strDevice.StartsWith("RetailMobile "))
                strDevice = strDevice.Substring(13); 
            // Cache value is password and device joined by "|", e.g. password abc on device X
            // gives abc|X.
            String strUser_PasswordDevice = String.Format("{0}|{1}", strPassword, strDevice); 

            // A hit needs the same password and device as the last accepted login; it then only
            // refreshes request time and stored app version, skipping the licence count and the
            // INI password check.
            if (s_slistUser_PasswordDeviceOK.ContainsKey(strUser)
                && s_slistUser_PasswordDeviceOK[strUser] == strUser_PasswordDevice
               )
            {
                // Request Time aktualisieren
                int iAppId = AI_MobileApp_AppSettings.getAppId(strUser);
                if (iAppId > 0)
                {
                    AI_MobileApp_AppSettings app_oEinstellungen = new AI_MobileApp_AppSettings(iAppId);
                    app_oEinstellungen.schreibeIni_LastRequestTime(DateTime.Now);

                    if (strAppVersion != app_oEinstellungen.AppVersion)
                    {
                        app_oEinstellungen.AppVersion = strAppVersion;
                        app_oEinstellungen.schreibeIni_AppVersion();
                    }
                }
                return true;
            }

            // These checks follow the cache lookup because an empty user or password can never be
            // in the cache.
            if (strUser.Trim() == String.Empty)
            {
                strMessage = "Kein Benutzer angegeben! Bitte tragen Sie unter \"Einstellungen\" -> \"Zugangsdaten\" den Benutzer ein!";
                return false;
            }
            if (strPassword.Trim() == String.Empty)
            {
                strMessage = "Kein Passwort angegeben! Bitte tragen Sie unter \"Einstellungen\" -> \"Zugangsdaten\" das Passwort ein!";
                return false;
            }
            for (int iAppId = 1; iAppId <= m_iLizenz_Anzahl; iAppId++)
            {
                AI_MobileApp_AppSettings oEinstellungen = new AI_MobileApp_AppSettings(iAppId);
                // User names are compared exactly and case-sensitively after trimming; the request
                // time is recorded on any user match, even if the password then fails.
                if (oEinstellungen.User == strUser)
                {
                    oEinstellungen.schreibeIni_LastRequestTime(DateTime.Now);

                    if (oEinstellungen.Password == strPassword)
                    {
                        // The device is accepted if it equals the stored one, or no device is
                        // stored yet, or no app version is stored yet.
                        bool bGeraetOK = oEinstellungen.Device == strDevice
                                      || oEinstellungen.Device == String.Empty
                                      || oEinstellungen.AppVersion == String.Empty;
                        // A different device is still accepted when the incoming app version is
                        // strictly newer than the stored one. Both need 2 or 3 dots (3 or 4 parts)
                        // for System.Version: incoming 2.1.10 against stored 2.1.9 passes, equal
                        // versions fail. A parse exception is swallowed and leaves the device
                        // rejected.
                        if (!bGeraetOK
                            && (strAppVersion.Length - strAppVersion.Replace(".", "").Length == 2 
                                || strAppVersion.Length - strAppVersion.Replace(".", "").Length == 3
                               ) 
                            && (oEinstellungen.AppVersion.Length - oEinstellungen.AppVersion.Replace(".", "").Length == 2
                                || oEinstellungen.AppVersion.Length - oEinstellungen.AppVersion.Replace(".", "").Length == 3
                               )
                           )
                        {
                            try
                            {
                                bGeraetOK = new Version(strAppVersion).CompareTo(new Version(oEinstellungen.AppVersion)) > 0;
                            }
                            catch
                            {
                            }
                        }
                        // On acceptance the new device and version are stored, so a later login
                        // from another device with the same version is refused, and the pair is
                        // cached.
                        if (bGeraetOK)
                        {
                            // Die Lizenz darf nur von einem Gerät zeitgleich genutzt werden!
                            if (oEinstellungen.Device != strDevice
                               )
                            {
                                oEinstellungen.Device = strDevice;
                                oEinstellungen.schreibeIni_Device();
                            }
                            if (oEinstellungen.AppVersion != strAppVersion)
                            {
                                oEinstellungen.AppVersion = strAppVersion;
                                oEinstellungen.schreibeIni_AppVersion();
                            }
                            // Add or replace, so a login that moved the licence to a new device
                            // overwrites the cached device.
                            if (!s_slistUser_PasswordDeviceOK.ContainsKey(strUser))
                                s_slistUser_PasswordDeviceOK.Add(strUser, strUser_PasswordDevice);
                            else
                                s_slistUser_PasswordDeviceOK[strUser] = strUser_PasswordDevice;

                            return true;
                        }
                        else
                        {
                            // The rejection names the device currently stored for this licence.
                            strMessage = String.Format(
                                           "Die Lizenz für Benutzer {0} wird bereits auf dem Gerät \"{1}\" genutzt! "
                                          +"Für die Freigabe der Lizenz zur Nutzung auf einem anderen Gerät wenden Sie sich bitte an die Hotline der Syvono Informatik."
                                         , strUser, oEinstellungen.Device);
                            return false;
                        }
                    }
                    else
                    {
                        // A wrong password for a known user yields the same text as an unknown
                        // user, so the reply does not show which of the two was wrong.
                        strMessage = String.Format("Ungültiger Benutzer oder falsches Passwort! Bitte korrigieren Sie die unter \"Einstellungen\" -> \"Zugangsdaten\" eingetragenen Werte!"); // Passwort falsch
                        return false;
                    }
                }
            }
            // Reached when no id from 1 to Anzahl has a matching User, including when Anzahl is 0
            // or the user's number is above Anzahl.
            strMessage = String.Format("Ungültiger Benutzer oder falsches Passwort! Bitte korrigieren Sie die unter \"Einstellungen\" -> \"Zugangsdaten\" eingetragenen Werte!"); // Benutzer falsch
            return false;
        }

    }

}
