/*
 * Static helpers for the order client: widening the process-wide TLS protocol flags, reading
 * section names from an INI file through a kernel32 call, and converting between DateTime and
 * three fixed text formats (yyyyMMddHHmmss, yyyyMMdd and dd.MM.yyyy). Parsing uses the invariant
 * culture and exact formats and reports malformed text through a false result or an empty string.
 * The helpers keep no state of their own; the two protocol helpers change static
 * ServicePointManager settings instead.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Globalization;
using System.Net;
using System.Runtime.InteropServices;

namespace QualibetOrder20.Misc {
    public static class AI_GlobaleFunktionenCS {

        [DllImport("kernel32", EntryPoint = "GetPrivateProfileSectionNames")]
        static extern uint GetPrivateProfileSectionNames(IntPtr pszReturnBuffer, uint nSize, string lpFileName);

        /// <summary>
        /// Splitting on the invalid path characters and joining with the replacement swaps each
        /// such character for strInvalidCharsErsatz, so two invalid characters in a row give two
        /// replacements.
        /// </summary>
        public static string getSafePath(string strPath, string strInvalidCharsErsatz = "_") {
            return string.Join(strInvalidCharsErsatz, strPath.Split(Path.GetInvalidPathChars()));
        }

        /// <summary>
        /// Each flag is added in its own try so a value the runtime rejects is skipped without
        /// losing the others; _SPT is refreshed only after a successful set, so each step builds on
        /// what was accepted. Callers must save and restore SecurityProtocol themselves, and
        /// Expect100Continue is left true unless false is passed.
        /// </summary>
        public static void setSecurityProtocolTlsMax(bool setExpect100ContinueTrue = true) {
            // Secruity Protocol setzen - Maximum Protokoll setzen
            SecurityProtocolType _SPT = ServicePointManager.SecurityProtocol;
            if (setExpect100ContinueTrue)
                ServicePointManager.Expect100Continue = true;
            try {
                ServicePointManager.SecurityProtocol = _SPT | SecurityProtocolType.Tls;
                _SPT = ServicePointManager.SecurityProtocol;
            } catch { }
            try {
                ServicePointManager.SecurityProtocol = _SPT | SecurityProtocolType.Tls11;
                _SPT = ServicePointManager.SecurityProtocol;
            } catch { }
            try {
                ServicePointManager.SecurityProtocol = _SPT | SecurityProtocolType.Tls12;
                _SPT = ServicePointManager.SecurityProtocol;
            } catch { }
            try {
                ServicePointManager.SecurityProtocol = _SPT | (SecurityProtocolType)12288;
                _SPT = ServicePointManager.SecurityProtocol;
            } catch { }
        }

        /// <summary>
        /// Reports the flag set that setSecurityProtocolTlsMax reaches, then restores the original
        /// value in finally, so the process setting is unchanged on return.
        /// </summary>
        public static SecurityProtocolType checkSecurityProtocolTlsMax() {
            SecurityProtocolType _SPT_Orginal = ServicePointManager.SecurityProtocol;
            SecurityProtocolType _SPT = _SPT_Orginal;
            try {
                setSecurityProtocolTlsMax(false);
                _SPT = ServicePointManager.SecurityProtocol;
                return _SPT;
            } catch {
                return _SPT;
            } finally {
                ServicePointManager.SecurityProtocol = _SPT_Orginal;
            }
        }

        /// <summary>
        /// Returns an empty list when the file is missing but null when nothing is copied, so
        /// callers must handle both; the buffer is freed on both paths that reach the API call.
        /// </summary>
        public static List<string> getSectionNamesInIni(string strIniFile) {

            if (!File.Exists(strIniFile))
                return new List<string>();

            uint MAX_BUFFER = 32767;

            IntPtr buffer = Marshal.AllocCoTaskMem((int)MAX_BUFFER);
            uint iBytesCopiedToBuffer = GetPrivateProfileSectionNames(buffer, MAX_BUFFER, strIniFile);

            if (iBytesCopiedToBuffer == 0) {
                Marshal.FreeCoTaskMem(buffer);
                return null;
            }

            string strResult = Marshal.PtrToStringAnsi(buffer, (int)iBytesCopiedToBuffer).ToString();

            Marshal.FreeCoTaskMem(buffer);

            // The copied text ends with a null after the last name; cutting that last character
            // before splitting keeps an empty entry out, so "a\0b\0" becomes [a, b].
            List<string> _result = new List<string>(strResult.Substring(0, strResult.Length - 1).Split('\0'));

            return _result;
        }

        public static string DateTime2Timestamp(DateTime dtDatumZeit) {
            return dtDatumZeit.ToString("yyyyMMddHHmmss");
        }

        public static bool Timestamp2DateTime(string strTimestamp, out DateTime dtDatumZeit) {
            return DateTime.TryParseExact(strTimestamp, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }

        public static string DateTime2DatumISO(DateTime dtDatumZeit) {
            return dtDatumZeit.ToString("yyyyMMdd");
        }

        public static bool DatumISO2DateTime(string strDatumISO, out DateTime dtDatumZeit) {
            return DateTime.TryParseExact(strDatumISO, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }
    
        public static string DateTime2DatumDE(DateTime dtDatumZeit) {
            return dtDatumZeit.ToString("dd.MM.yyyy");
        }

        public static bool DatumDE2DateTime(string strDatumDE, out DateTime dtDatumZeit) {
            return DateTime.TryParseExact(strDatumDE, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatumZeit);
        }

        /// <summary>
        /// Reorders a trimmed yyyyMMdd string into dd.MM.yyyy by position alone, without checking
        /// that the date exists; any other length gives an empty string.
        /// </summary>
        public static string DatumISO2DE(string strDatumISO) {
            strDatumISO = strDatumISO.Trim();
            if (strDatumISO.Length == 8)
                return $"{strDatumISO.Substring(6, 2)}.{strDatumISO.Substring(4, 2)}.{strDatumISO.Substring(0, 4)}";
            else
                return "";            
        }

        /// <summary>
        /// Accepts 8 to 10 characters and pads a one-digit day and month: d.M.yyyy becomes
        /// 0d.M.yyyy after the first check and 0d.0M.yyyy after the second, and the padded text
        /// must then parse as a real date.
        /// </summary>
        public static string checkDatumDE(string strDatumDE) {
            if (strDatumDE.Length < 8 || strDatumDE.Length > 10)
                return "";

            if (strDatumDE.Length < 10) {
                if (strDatumDE.Substring(1, 1) == ".")
                    strDatumDE = "0" + strDatumDE;
            }
            if (strDatumDE.Length < 10) { 
                if (strDatumDE.Substring(4, 1) == ".")
                    strDatumDE = strDatumDE.Substring(0, 3) + "0" + strDatumDE.Substring(3);
            }

            // nach der Korrektur von fehlenden Nullern checken ob richtigen Format
            if (strDatumDE.Length<10 || strDatumDE.Substring(2, 1) != "." || strDatumDE.Substring(5, 1) != ".")
                return "";

            // jetzt auf Gültigkeit prüfen
            DateTime dtDatum;
            if (DateTime.TryParseExact(strDatumDE, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, out dtDatum))
                return dtDatum.ToString("dd.MM.yyyy");
            else
                return "";
        }

        /// <summary>
        /// A trimmed dd.MM.yyyy shape is reordered into yyyyMMdd without date validation; anything
        /// else gives eight spaces rather than an empty string, the same width as a valid result.
        /// </summary>
        public static String DatumDE2ISO(String strDatumDE) {
            strDatumDE = strDatumDE.Trim();
            if (strDatumDE.Trim().Length == 10 && strDatumDE.Substring(2, 1) == "." && strDatumDE.Substring(5, 1) == ".")
                return $"{strDatumDE.Substring(6, 4)}{strDatumDE.Substring(3, 2)}{strDatumDE.Substring(0, 2)}";
            else
                return "        ";
        }

    }
}
