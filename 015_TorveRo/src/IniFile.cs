using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// Static wrapper over the Win32 private profile functions, with every call naming the INI file
/// path explicitly.
/// </summary>
public static class IniFile
{

    [DllImport("kernel32.dll")]
        private static extern int GetPrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string lpDefault,
        StringBuilder lpReturnedString,
        int nSize,
        string lpFileName);
        [DllImport("kernel32.dll")]
        private static extern int WritePrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string lpString,
        string lpFileName);

        /// <summary>
    /// get value from inifile
    /// </summary>
    /// <param name="Path">Path to ini file</param>
    /// <param name="section">section where the value is located</param>
    /// <param name="key">key</param>
    /// <param name="defaultValue">default value if the value is not retrieved correctly</param>
    /// <returns>returns the read value from the ini file as string, default is "" if not other defined</returns>
    public static string ReadString(string Path, string section, string key, string defaultValue = "")
    {
        try
        {
            StringBuilder SB = new StringBuilder(255);
            // The native default is passed as empty so that a missing key and an empty value both
            // fall through to defaultValue below; values longer than the 254 characters that fit
            // in the 255-character buffer come back truncated.
            int i = GetPrivateProfileString(section, key, "", SB, 255, Path);
            // An empty string here means either no key, no file or an empty value; all three
            // return defaultValue.
            if (SB.ToString() == "")
                return defaultValue;
            return SB.ToString();
        }
        catch (Exception ex)
        {
            // Any exception during the native call yields defaultValue instead of reaching the
            // caller.
            return defaultValue;
        }
    }

    /// <summary>
    /// get value from inifile
    /// </summary>
    /// <param name="Path">Path to ini file</param>
    /// <param name="section">section where the value is located</param>
    /// <param name="key">key</param>
    /// <param name="defaultValue">default value if the value is not retrieved correctly</param>
    /// <returns>returns the read value from the ini file as boolean, default is "false" if not other defined!</returns>
    public static bool ReadBool(string Path, string section, string key, bool defaultValue = false)
    {
        bool returnVal = false;
        try
        {
            StringBuilder SB = new StringBuilder(255);
            // Same read as ReadString: a 255-character buffer and an empty native default, so
            // absent keys are detected by an empty result.
            int i = GetPrivateProfileString(section, key, "", SB, 255, Path);
            if (SB.ToString() == "")
            {
                // Only a missing or empty value uses defaultValue; a present but unrecognised
                // value goes to the default case below and returns false.
                return defaultValue;
            }
            // Matching is exact and case-sensitive on the whole string, so "true", "yes" or " 1"
            // all fall through to false.
            switch (SB.ToString())
            {
                case "0":
                case "N":
                case "n":
                    returnVal = false;
                    break;
                // "J" and "j" are accepted alongside "Y" and "y", so both German and English
                // yes-letters read as true.
                case "1":
                case "J":
                case "j":
                case "Y":
                case "y":
                    returnVal = true;
                    break;
                // Any other non-empty text is false, even when defaultValue is true.
                default:
                    returnVal = false;
                    break;
            }
        }
        catch (Exception ex)
        {
            // defaultValue is returned only when an exception is thrown, not when the text is
            // unrecognised.
            returnVal = defaultValue;
        }
        return returnVal;
    }

    /// <summary>
    /// writes a value into the ini file 
    /// </summary>
    /// <param name="Path">the path of the ini</param>
    /// <param name="section">the section where to write the value</param>
    /// <param name="key">the key</param>
    /// <param name="value">value to be written</param>
    public static void WriteValue(string Path, string section, string key, string value)
    {
        // The native return value is ignored, so a failed write is not reported to the caller.
        WritePrivateProfileString(section, key, value, Path);
    }

}
