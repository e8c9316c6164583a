#pragma warning disable CS0219
using System;
using System.IO;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;

using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Text;
using TaldeVik;
using HisUsr;

namespace MiroRo.Misc
{
    public static class AI_GlobaleFunktionenCS
    {
        [DllImport("kernel32")]
        private static extern UInt32 GetPrivateProfileSectionNames(IntPtr pszReturnBuffer, UInt32 nSize, string lpFileName);


        public static string getSafePath(string strPath, string strInvalidCharsErsatz = "_")
        {
            // Each invalid path character is replaced by the replacement string, for example "a|b"
            // becomes "a_b". A null path throws.
            return String.Join(strInvalidCharsErsatz, strPath.Split(System.IO.Path.GetInvalidPathChars()));
        }

        /// <summary>
        /// <para>Führt ein WebRequest oder sonstiges HTTP-Protokoll aus, das Methode setzt Protokolle TLS/TLS1.1/TLS1.2/TLS1.3,
        /// wenn vom Betriebssystem unterstützt, d.h. wenn .NET ssl3 Frameworkversionen ausführt, wird TLS ausgeführt, was so von Prüfstellen verlangt wird.</para>
        ///<para>Zum Schluss gesetzte ist ggf. TLS1.3</para>
        /// </summary>
        /// <param name="setExpect100ContinueTrue">setzt Expect100Continue wie bisher auf TRUE </param>
        /// <remarks>
        /// Ab .NET Framework 4.5 TLS1.1. und TLS1.2 unterstützt.
        /// Ab .NET Framework 4.7.2 TLS1.3 unterstützt.
        /// 
        /// </remarks>
        public static void setSecurityProtocolTlsMax(bool setExpect100ContinueTrue = true)
        {
            SecurityProtocolType oldSetting = ServicePointManager.SecurityProtocol;

            if (setExpect100ContinueTrue)
            {
                ServicePointManager.Expect100Continue = true;
            }

            try
            {
                // Each protocol is OR-ed onto the current value in its own try. If a flag is
                // rejected by the running framework, the protocols already enabled are kept and
                // the next step still runs.
                ServicePointManager.SecurityProtocol = oldSetting | SecurityProtocolType.Tls; //TLS aktivieren
                // The accepted value is re-read so that the next step builds on what was really
                // set, not on the requested value.
                oldSetting = ServicePointManager.SecurityProtocol;
            }
            catch
            {

            }
            try
            {
                ServicePointManager.SecurityProtocol = oldSetting | SecurityProtocolType.Tls11; //TLS1.1 aktivieren
                oldSetting = ServicePointManager.SecurityProtocol;
            }
            catch
            {

            }
            try
            {
                ServicePointManager.SecurityProtocol = oldSetting | SecurityProtocolType.Tls12; //TLS1.2 aktivieren
                oldSetting = ServicePointManager.SecurityProtocol;
            }
            catch
            {

            }
            try
            {
                // 0x3000 is the TLS 1.3 flag value of SecurityProtocolType. It is cast from a
                // number because the 4.0 enum has no such member, and the setter throws where the
                // runtime rejects it.
                ServicePointManager.SecurityProtocol = oldSetting | (SecurityProtocolType)0x00003000; //TLS1.3 aktivieren
                oldSetting = ServicePointManager.SecurityProtocol;
            }
            catch
            {

            }

        }

        /// <summary>
        /// <para>Prüft welche Protokolle TLS/TLS1.1/TLS1.2/TLS1.3, wenn vom Betriebssystem unterstützt, d.h. wenn .NET ssl3 Frameworkversionen ausführt, wird TLS ausgeführt, was so von Prüfstellen verlangt wird</para>
        ///<para>Das Ergebnis ist ein Enum mit dem Protokoll, das ab seinem ErkennungsPunkt am meisten gesetzt und damit ggf. benutzt wird.</para>
        /// </summary>
        ///Ab .NET Framework 4.5 TLS1.1. und TLS1.2 unterstützt.
        /// Ab .NET Framework 4.7.2 TLS1.3 unterstützt.
        /// 
        public static SecurityProtocolType checkSecurityProtocolTlsMax()
        {
            SecurityProtocolType orgProto = ServicePointManager.SecurityProtocol;
            SecurityProtocolType retVal = orgProto;
            try
            {
                // Expect100Continue is not touched, so only the protocol setting is probed and
                // then restored below.
                setSecurityProtocolTlsMax(false);
                retVal = ServicePointManager.SecurityProtocol;

            }
            catch
            {

            }
            finally
            {
                // The global setting is always restored, so this check has no lasting effect on
                // other connections in the process.
                ServicePointManager.SecurityProtocol = orgProto; //orignal Einstellungen wieder zurücksetzen
            }
            return retVal;

        }

        /// <summary>
        /// ermittelt die in der INI-Datei exisitierende Sections und liefert sie als Rückgabeparameter in einem String-Array zurück. strIniFile bestimmt die Ziel-Datei.
        /// </summary>
        /// <param name="strIniFile"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Portability", "CA1901:PInvokeDeclarationsShouldBePortable")]
        public static List<string> getSectionNamesInIni(string strIniFile)
        {
            //has ready-made Array and return string
            if (!File.Exists(strIniFile))
            {
                return new List<string>();
            }

            // 32767 bytes is the buffer size passed to the API. A longer list of section names is
            // cut off by the API.
            var returnBuffer = 32767u;
            var ptr = Marshal.AllocCoTaskMem((int)returnBuffer);
            var bytesReturned = GetPrivateProfileSectionNames(ptr, returnBuffer, strIniFile);
            if (bytesReturned == 0)
            {
                Marshal.FreeCoTaskMem(ptr);
                // An existing file without sections returns null, while a missing file returns an
                // empty list. Callers must handle both cases.
                return null;
            }

            var localSections = Marshal.PtrToStringAnsi(ptr, (int)bytesReturned).ToString();
            Marshal.FreeCoTaskMem(ptr);

            // The API returns the names separated by zero characters with a closing zero. Dropping
            // the last character prevents a trailing empty entry.
            return new List<string>(localSections.Substring(0, localSections.Length - 1).Split((char)0));
        }



        #region Datum-Zeit-Funktionen
        /// <summary>
        /// wandelt eine DatumZeitangabe in eine Timestamp-Rolle um
        /// 
        /// Beispiel: DateTime = 01.02.2011 15:34:12 ==> Timestamp: "20110201153412"
        /// </summary>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static string DateTime2Timestamp(DateTime dtDatumZeit)
        {
            // Local or UTC is not marked in the text, so the kind of the value is lost.
            return dtDatumZeit.ToString("yyyyMMddHHmmss");
        }

        /// <summary>
        /// wandelt einen String mit Timestamp(14-stellig) in ein Datum-Zeit-Wert well
        /// 
        /// Beispiel: Timestamp: "20110201153412" ==>  DateTime = 01.02.2011 15:34:12
        /// </summary>
        /// <param name="strTimestamp"></param>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static bool Timestamp2DateTime(string strTimestamp, out DateTime dtDatumZeit)
        {
            return DateTime.TryParseExact(strTimestamp, "yyyyMMddHHmmss",
                        CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }


        /// <summary>
        /// Wandelt DateTime ins HIS-ISO-Datumsformat um (yyyyMMdd).
        /// </summary>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static string DateTime2DatumISO(DateTime dtDatumZeit)
        {
            return dtDatumZeit.ToString("yyyyMMdd");
        }


        /// <summary>
        /// Wandelt einen String(yyyyMMdd) ins DateTime um.
        /// </summary>
        /// <param name="strDatumISO">Muss im yyyyMMdd sein, Format wird nicht geprüft.</param>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static bool DatumISO2DateTime(string strDatumISO, out DateTime dtDatumZeit)
        {
            return DateTime.TryParseExact(strDatumISO, "yyyyMMdd",
                        CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }

        /// <summary>
        /// Wandelt DateTime ins deutsche Datumsformat um (dd.mm.yyyy)
        /// </summary>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static string DateTime2DatumDE(DateTime dtDatumZeit)
        {
            return dtDatumZeit.ToString("dd.MM.yyyy");
        }

        /// <summary>
        /// Wandelt einen String(dd.mm.yyyy) ins DateTime um.
        /// </summary>
        /// <param name="strDatumDE">Muss im dd.mm.yyyy-Format sein, wird nicht geprüft</param>
        /// <param name="dtDatumZeit"></param>
        /// <returns></returns>
        public static bool DatumDE2DateTime(string strDatumDE, out DateTime dtDatumZeit)
        {
            return DateTime.TryParseExact(strDatumDE, "dd.MM.yyyy",
                        CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }


        public static string DatumISO2DE(string strDatumISO)
        {
            strDatumISO = strDatumISO.Trim();
            if (strDatumISO.Length == 8)
            {
                // For example, "20110201" becomes "01.02.2011". Only the length is checked, not
                // the digits.
                return $"{strDatumISO.Substring(6, 2)}.{strDatumISO.Substring(4, 2)}.{strDatumISO.Substring(0, 4)}";
            }
            // Any input whose trimmed length is not 8 gives an empty string. A null input throws
            // on Trim.
            return "";
        }

        public static string checkDatumDE(string strDatumDE)
        {
            if (strDatumDE.Length < 8 || strDatumDE.Length > 10)
            {
                return "";
            }

            // One-digit days and months are padded with a zero. For example, "1.2.2011" becomes
            // "01.2.2011" and then "01.02.2011".
            if (strDatumDE.Length < 10 && strDatumDE.Substring(1, 1) == ".")
            {
                strDatumDE = "0" + strDatumDE;
            }

            // This index is read after the day padding, so position 4 is a dot only when the month
            // has one digit.
            if (strDatumDE.Length < 10 && strDatumDE.Substring(4, 1) == ".")
            {
                strDatumDE = strDatumDE.Substring(0, 3) + "0" + strDatumDE.Substring(3);
            }


            // Two-digit years such as "01.02.11" are rejected here rather than expanded.
            if (strDatumDE.Length < 10 || strDatumDE.Substring(2, 1) != "." || strDatumDE.Substring(5, 1) != ".")
            {
                return "";
            }

            if (DateTime.TryParseExact(strDatumDE, "dd.MM.yyyy",
                        CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime dtDatumZeit))
            {
                // The result is re-formatted, so only dates that really exist pass. For example,
                // "31.02.2011" gives "".
                return dtDatumZeit.ToString("dd.MM.yyyy");
            }
            return "";
        }

        public static string DatumDE2ISO(string strDatumDE)
        {
            strDatumDE = strDatumDE.Trim();
            if (strDatumDE.Trim().Length == 10 && strDatumDE.Substring(2, 1) == "." && strDatumDE.Substring(5, 1) == ".")
            {
                return $"{strDatumDE.Substring(6, 4)}{strDatumDE.Substring(3, 2)}{strDatumDE.Substring(0, 2)}";
            }
            // Invalid input gives eight blanks, the same width as a valid yyyyMMdd value, not an
            // empty string.
            return "        ";
        }
        #endregion Datum-Zeit-Funktionen


        /// <summary>
        /// Trennt bei DHL: Strasse von HausNr
        /// 
        /// </summary>
        /// <param name="strLandISOAlpha">LKZ-ISO-Alpha</param>
        /// <param name="strInStrasse"></param>
        /// <param name="strOutStrasse"></param>
        /// <param name="strOutHausNr"></param>
        public static void getStrasseHausNr(string strLandISOAlpha, string strInStrasse, out string strOutStrasse, out string strOutHausNr)
        {
            MiroRo.DrareFen.AI_VersandLabel.getDHLStrasseHausNr(strLandISOAlpha, strInStrasse, out strOutStrasse, out strOutHausNr);
        }
        

        /// <summary>
        /// <para>ermittelt ob auf der aktuellen Maschine das Betriebsystem Windows 7 läuft</para>
        /// </summary>
        /// <param name="bHoeherOK">true: ein DLL sucht nach diesem Betriebsystem oder dem/den Nachfolger/n</param>
        /// <returns>true: bei allen DLL 's, die auf diesem Betriebsystem oder dem/den Nachfolger/n laufen können</returns>
        public static bool OS_isWin7(bool bHoeherOK)
        {
            int iMajor = System.Environment.OSVersion.Version.Major;
            int iMinor = System.Environment.OSVersion.Version.Minor;
            bool b = iMajor == 6 && iMinor == 1;
            if (!b && bHoeherOK)
            {
                // Version 6.1 counts as Windows 7, and any later 6.x or higher major version
                // passes when bHoeherOK is set. The reported version can depend on how the process
                // is manifested.
                b = (iMajor == 6 && iMinor > 1) || iMajor > 6;
            }
            return b;
        }


        public static bool downloadHTTP(string strURL, string strZiel)
        {
            return downloadHTTP(strURL, strZiel, "", "");
        }

        public static bool downloadHTTP(string strURL, string strZiel, string strUser, string strPassword)
        {
            
            FileStream stream = null;
            HttpWebResponse response = null;

            // The global protocol setting is saved so the finally block can restore it after the
            // TLS upgrade below.
            SecurityProtocolType orginalSetting = ServicePointManager.SecurityProtocol;
            try
            {

                AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax();
                var req = (HttpWebRequest)WebRequest.Create(strURL);
                req.Method = "GET";

                // Credentials are sent only when a user name is given. The two-argument overload
                // passes "".
                if ((strUser != string.Empty))
                {
                    req.Credentials = new NetworkCredential(strUser, strPassword);
                }

                response = (HttpWebResponse)req.GetResponse();
                System.IO.Stream str = response.GetResponseStream();
                int bytesSize = 0;
                int reqsize = 1024;
                byte[] bytBuffer = new byte[reqsize];

                // The target file is created, or truncated if it exists, only after a response has
                // arrived, so a failed request leaves an existing file untouched.
                stream = File.Create(strZiel);

                while ((bytesSize = str.Read(bytBuffer, 0, reqsize)) != 0)
                {
                    stream.Write(bytBuffer, 0, bytesSize);
                }

                stream.Close();
                stream.Dispose();
                return true;

            }
            catch (Exception ex)
            {
                // Every failure, including HTTP error status codes that GetResponse throws, is
                // logged and returns false instead of throwing.
                DBCode.Write_Prot(ex.ToString());
                return false;
            }
            finally
            {
                ServicePointManager.SecurityProtocol = orginalSetting; //orignal Einstellungen wieder zurücksetzen

                if (!(stream == null))
                {
                    stream.Close();
                    stream.Dispose();
                }
                // hands the connection back to later requests to the host
                if (response != null)
                {
                    response.Close();
                }
            }
        }

        /// <summary>
        /// Original in HISBASIS.PRG, hier leicht modifiziert: es sollen alle MEM's im MEMO-Verzeichnes des Mandanten umgewandlet werden, nicht nur einzelne
        /// </summary>
        /// <param name="strDateienPfad"></param>
        /// <param name="strIniDateiMemo">Name der Ziel-Datei mit kompletten Pfad</param>
        public static void convertMemoToINI(string strDateienPfad, string strIniDateiMemo)
        {
            var myPath = Path.Combine(strDateienPfad, "MEMO");
            // When the client has no MEMO folder the call does nothing and reports no error.
            if (!Directory.Exists(myPath))
            {
                //wird bewusst so geregelt, da hier sehr viele FSA's eine NICHT GENListe nutzen!!!
                return;
            }
            var liste = getListeMemoDateien4ConvertToINI();
            // Only the fixed file names in the list are converted. Other files in the folder are
            // ignored, and missing ones are skipped.
            foreach (string s in liste)
            {
                var file = Path.Combine(myPath, s);
                if (File.Exists(file))
                {
                    string strSection = s.ToUpper();
                    string strName;
                    int iLen = 0;
                    string strTyp;
                    int position;
                    int iStellen;
                    int iDezimal;
                    string sWert;

                    // sw is never assigned here, so the diagnostic lines that depend on it are not
                    // written.
                    StreamWriter sw = null;

                    using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
                    {
                        try
                        {
                            // Convert.ToInt32 throws for files of 2 GB or more. The catch below
                            // swallows that and the file is skipped.
                            int length = Convert.ToInt32(fs.Length);
                            byte[] arrPuffer = new byte[256];
                            String p1 = "Name: {0} / Typ: {1} / Len: {2} / Dez: {3} / Wert: {4} / WertINI: {5}";

                            while (fs.Position < length)
                            {
                                // Each entry header is 32 bytes: the name runs from byte 0 up to
                                // its first zero byte, byte 11 holds the type letter with the high
                                // bit set, and bytes 16 and 17 hold the length and decimal count.
                                // The value bytes follow the header directly, so every branch must
                                // read exactly its value size before the next loop pass.
                                fs.Read(arrPuffer, 0, 32);         //32 Byte je Eintrag
                                // A header whose first byte is 26 marks the end of the entries, so
                                // reading stops even if the stream has bytes left.
                                if (arrPuffer[0] == 26)
                                {
                                    break;
                                }

                                iLen = 0;
                                // The counter starts at 1, so byte 0 is always part of the name
                                // even when it is zero. The scan runs until the first zero byte
                                // and relies on the header having one within the buffer.
                                do
                                {
                                    iLen += 1;
                                } while (arrPuffer[iLen] != 0);

                                strName = Encoding.Default.GetString(arrPuffer).Substring(0, iLen);
                                // After the high bit is stripped, a value of 206 is also treated
                                // as numeric. Any other byte is taken as the type letter in the
                                // default ANSI code page, for example 'N' + 128 gives "N".
                                if ((int)(arrPuffer[11] - 128) == 206)
                                {
                                    strTyp = "N";
                                }
                                else
                                {
                                    strTyp = Encoding.Default.GetString(new byte[] { (byte)(arrPuffer[11] - 128) }).ToUpper();
                                }

                                iStellen = arrPuffer[16];
                                iDezimal = arrPuffer[17];
                                // The buffer is cleared before the value read so that shorter
                                // values do not carry leftover header bytes.
                                Array.Clear(arrPuffer, 0, 255); sWert = "";

                                switch (strTyp)
                                {
                                    case "N":
                                        fs.Read(arrPuffer, 0, 8);
                                        double wert = BitConverter.ToDouble(arrPuffer, 0);
                                        string strFormat;
                                        if (iDezimal > 0)
                                        {
                                            // The picture has iStellen places in total, counting
                                            // the point and one leading zero. For example,
                                            // iStellen 8 and iDezimal 2 give "####0.00". If
                                            // iStellen - iDezimal - 2 is negative, the string
                                            // constructor throws and the catch stops this file.
                                            strFormat = new string('#', iStellen - iDezimal - 2) + "0." + new string('0', iDezimal);
                                        }
                                        else
                                        {
                                            // For example, iStellen 5 gives "####0": at least one
                                            // digit and no decimals.
                                            strFormat = new string('#', iStellen - 1) + "0";
                                        }

                                        sWert = wert.ToString(strFormat);
                                        if (sw != null)
                                        {
                                            sw.WriteLine(string.Format(p1, strName, strTyp, iStellen, iDezimal, wert, sWert));
                                        }

                                        break;
                                    case "D":
                                        fs.Read(arrPuffer, 0, 8);
                                        // The stored double is a day number. Subtracting the
                                        // constant and adding the result as days to 1.1.1902 gives
                                        // the calendar date. Fractional days also shift the time
                                        // of day, but only the date is written.
                                        double tag = BitConverter.ToDouble(arrPuffer, 0); tag -= 2415751d;
                                        DateTime dt = new DateTime(1902, 1, 1); dt = dt.AddDays(Convert.ToDouble(tag));
                                        sWert = dt.ToString("dd.MM.yyyy");
                                        if (sw != null)
                                        {
                                            sw.WriteLine(string.Format(p1, strName, strTyp, iStellen, iDezimal, dt, sWert));
                                        }

                                        break;
                                    case "L":
                                        fs.Read(arrPuffer, 0, 1);
                                        bool wert1 = Convert.ToBoolean(arrPuffer[0]);
                                        if (wert1)
                                        {
                                            sWert = "1";
                                        }
                                        else
                                        {
                                            sWert = "0";
                                        }

                                        if (sw != null)
                                        {
                                            sw.WriteLine(string.Format(p1, strName, strTyp, iStellen, iDezimal, wert1, sWert));
                                        }

                                        break;
                                    case "C":
                                        // For character values the length is split over two bytes:
                                        // iDezimal is the high byte and iStellen the low byte. For
                                        // example, 1 and 44 give 300 bytes. The value is read into
                                        // its own buffer of that size.
                                        byte[] arrWert = new byte[(iDezimal * 256) + iStellen];
                                        fs.Read(arrWert, 0, arrWert.Length);
                                        // Text is decoded with code page 850, not the default ANSI
                                        // page used for the name, and the zero padding is trimmed
                                        // from the end.
                                        sWert = Encoding.GetEncoding(850).GetString(arrWert).TrimEnd((char)0).TrimEnd(new char[0]);
                                        if (sw != null)
                                        {
                                            sw.WriteLine(string.Format(p1, strName, strTyp, iStellen, iDezimal, sWert, sWert));
                                        }

                                        break;
                                    default:
                                        // With an unknown type no value bytes are skipped, so the
                                        // next header is read from the wrong offset. Nothing is
                                        // written for that entry.
                                        continue;
                                }

                                // Each file becomes an INI section named after the upper-cased
                                // file name, with one key per entry name. Keys written earlier in
                                // this run or by earlier runs are overwritten.
                                MiroRoNET.SetIni(sWert, strSection, strName, strIniDateiMemo);
                            }
                        }

                        catch (Exception ex)
                        {
                            // Any read or format error ends processing of this file only. Entries
                            // already stored in the INI stay there, and the loop moves on to the
                            // next file.
                            Console.WriteLine(ex.Message);
                        }
                    }

                    if (sw != null)
                    {
                        sw.Close();
                    }
                }
            }
        }

        /// <summary>
        /// alle MEM's im MEMO-Verzeichnes des Mandanten
        /// </summary>
        /// <returns></returns>
        public static List<string> getListeMemoDateien4ConvertToINI()
        {
            var myList = new List<string>
                {
                    "ABSCHLUS.MEM", 
                    "ARTIKNR.MEM", 
                    "FIBUPAR.MEM", 
                    "FIL_PAR.MEM", 
                    "FIRM_PAR.MEM", 
                    "HIS2DEBI.MEM", 
                    "INVENTUR.MEM", 
                    "KALK.MEM", 
                    "NOTEBOOK.MEM", 
                    "RELKAM.MEM", 
                    "SYSTEM.MEM"
                };
            return myList;
        }

        public static void schreibeProtokollDatei(string strText, string strProkolldatei = "")
        {
            schreibeProtokollDatei(strText, strProkolldatei, false, "", MessageBoxIcon.Asterisk);
        }

        public static void schreibeProtokollDateiMitMessageBox(string strText, string strProkolldatei, string strMessageBoxTitel, MessageBoxIcon iMessageBoxIcon)
        {
            schreibeProtokollDatei(strText, strProkolldatei, true, strMessageBoxTitel, iMessageBoxIcon);
        }
        public static void schreibeProtokollDateiMitMessageBox(string strText, string strProkolldatei, string strMessageBoxTitel)
        {
            schreibeProtokollDatei(strText, strProkolldatei, true, strMessageBoxTitel, MessageBoxIcon.Asterisk);
        }


        /// <summary>
        /// schreibt einen Protokollsatz in die Protokolldatei des Programms, Benutzer muss angemeldet und aus HIS_TODAY gesetzt sein
        /// 
        /// "\n" wird in die richtige Anzahl Blanks umgewandelt.
        /// 
        /// </summary>
        /// <param name="strText"></param>
        /// <param name="strProkolldatei">wenn nicht gesetzt, dann in  HIS_TODAY</param>
        /// <param name="bMessageBox"></param>
        /// <param name="strMessageBoxTitel"></param>
        /// <param name="iMessageBoxIcon"></param>
        private static void schreibeProtokollDatei(string strText, string strProkolldatei, bool bMessageBox, string strMessageBoxTitel, MessageBoxIcon iMessageBoxIcon)
        {
            // The user name is looked up once per process and cached. If the lookup fails,
            // "UNBEKANNT" is cached and stays for the rest of the process.
            if (s_strUserName == null)
            {
                try
                {
                    s_strUserName = ((USR_User)USR_HisMandant.Exemplar()).GetName().Trim();
                }

                catch
                {
                    s_strUserName = "UNBEKANNT";
                }
            }

            // Continuation lines are indented by 24 blanks plus the user name length, so that
            // wrapped text lines up behind the log line prefix.
            strText = strText.Replace("\r\n", "\n" + (new string(' ', 24 + s_strUserName.Length)));

            // A log path whose folder does not exist falls back to the default log, passed as "".
            if (strProkolldatei != string.Empty && !Directory.Exists(Path.GetDirectoryName(strProkolldatei)))
            {
                strProkolldatei = "";
            }

            DBCode.Write_Prot(strText, strProkolldatei, strProkolldatei != string.Empty);

            if (bMessageBox)
            {
                MessageBox.Show(strText, strMessageBoxTitel, MessageBoxButtons.OK, iMessageBoxIcon);
            }
        }


        /// <summary>
        /// liefert den Benutzer-Name für den Benutzer-Index (iUserID)
        /// 
        /// bei ungültigem Index: UNBEKANNT (iUserID)
        /// bei int.MaxValue: "admin"
        /// </summary>
        /// <param name="iUserID"></param>
        /// <returns></returns>
        public static string getHISUserName(int iUserID)
        {
            // Both 0 and int.MaxValue map to "admin" without a table lookup.
            if (iUserID == 0 || iUserID == int.MaxValue)
            {
                return "admin";
            }

            string strErg = string.Format("UNBEKANNT ({0})", iUserID);

            using (DBDatei mydBF = new DBDatei("BENUTZER"))
            {
                if (mydBF.isValid())
                {
                    // A zero-padded format is built from the field width. For example, width 4
                    // gives "{0:D04}", so user 7 is searched for as "0007".
                    string s = string.Format("{{0:D0{0}}}", mydBF.GetFeldLen("BENUTZNR"));
                    string strSuch = string.Format(s, iUserID);
                    mydBF.HISTop();
                    while (!mydBF.eof())
                    {
                        if (mydBF.GetStr("BENUTZNR") == strSuch)
                        {
                            strErg = mydBF.GetTrim("NAME");
                            break;
                        }

                        mydBF.HISSkip();
                    }

                    mydBF.close();
                }
            }

            // A matching record with an empty name also falls back to the "UNBEKANNT (id)" text.
            if (strErg != string.Empty)
            {
                return strErg;
            }

            return string.Format("UNBEKANNT ({0})", iUserID);
        }

        /// <summary>
        /// TimeStamp, wird für ticketnumber benötigt im Versand-DHL
        /// 
        /// Inhalt:
        /// 14 Stellen: yyyyMMddHHmmss
        /// </summary>
        /// <returns></returns>
        public static string getTimestampNow()
        {
            // Local time is used with second resolution, so two calls within the same second
            // return the same value.
            return DateTime.Now.ToString("yyyyMMddHHmmss");
        }
        #region protected member vars




        /// <summary>
        /// Name des Users, falls ein Programm fremde Protokolle schreibt
        /// </summary>
        private static string s_strUserName;

        #endregion
    }
}
