/*
 * Supplies the AI cloud connection settings (address, system id, sub id and key), either as four
 * ref strings or packed into a HisCloudLib.CloudConnection. Each overload traces back to the
 * four-string production overload, so the base values are set in one place. The TEST variants then
 * replace only the system id when a non-empty id is passed. The _Test variants replace only the
 * address with a fixed test host.
 */
using System;

namespace MiroRo.AI_CloudConnector.AIIntern
{
    /// <summary>
    /// AI-Cloud-Connector für AI-Subsysteme
    /// </summary>
    public static class AI_CloudConnector_AIIntern
    {
        /// <summary>
        /// Fills all four settings with the production values, overwriting whatever the caller
        /// passed in (the address from [CloudConnector_AIIntern] URL of the global INI when set);
        /// the other overloads build on this one.
        /// </summary>
        public static void getEinstellungen_CloudConnector_AIIntern(ref string strURL_HTTP, ref string strSysId, ref string strSysSubId, ref string strSysKey)
        {
            strURL_HTTP = MiroRoNET.GetIniGlobal("CloudConnector_AIIntern", "URL", "https://cloud24.retailcloud.example/api/");
            strSysId = "YOUR_SYS_ID";
            strSysSubId = "1";
            strSysKey = "YOUR_SYS_KEY";
        }

        public static void getEinstellungen_CloudConnector_AIIntern(ref string strURL_HTTP, ref string strSysId, ref string strSysSubId, ref string strSysKey,
                                                                    string strSystId_TEST) // TEST
        {
            getEinstellungen_CloudConnector_AIIntern(ref strURL_HTTP, ref strSysId, ref strSysSubId, ref strSysKey);

            // A null or empty test id keeps the production system id; the value is not trimmed, so
            // a string of spaces would still replace it.
            if ((strSystId_TEST != null) && (strSystId_TEST != string.Empty))
            {
                strSysId = strSystId_TEST;
            }
        }

        public static HisCloudLib.CloudConnection getEinstellungen_CloudConnector_AIIntern()
        {
            HisCloudLib.CloudConnection oConnection = new HisCloudLib.CloudConnection( );
            // The object's fields are passed by ref, so the base overload writes straight into
            // them; this relies on url, sysid, syssubid and syskey being fields, since C# cannot
            // pass properties by ref.
            getEinstellungen_CloudConnector_AIIntern(ref oConnection.url, ref oConnection.sysid, ref oConnection.syssubid, ref oConnection.syskey);
            return oConnection;
        }

        public static HisCloudLib.CloudConnection getEinstellungen_CloudConnector_AIIntern(string strSystId_TEST) // TEST
        {
            // Starts from the parameterless production overload, then applies the same null/empty
            // check as the ref-string TEST overload.
            HisCloudLib.CloudConnection oConnection = getEinstellungen_CloudConnector_AIIntern();
            if ((strSystId_TEST != null) && (strSystId_TEST != string.Empty))
            {
                oConnection.sysid = strSystId_TEST;
            }

            return oConnection;
        }

        public static readonly DateTime CloudConnector_AIIntern_Test_BisDatum = new DateTime(2024, 9, 30, 23, 59, 59);

        public static void getEinstellungen_CloudConnector_AIIntern_Test(ref string strURL_HTTP, ref string strSysId, ref string strSysSubId, ref string strSysKey)
        {
            getEinstellungen_CloudConnector_AIIntern(ref strURL_HTTP, ref strSysId, ref strSysSubId, ref strSysKey);
            // Only the address is overwritten after the base call, so system id, sub id and key
            // keep their production values and the INI address is discarded.
            strURL_HTTP = "https://cloud242.retailcloud.example/api/";
        }

        public static HisCloudLib.CloudConnection getEinstellungen_CloudConnector_AIIntern_Test()
        {
            HisCloudLib.CloudConnection oConnection = new HisCloudLib.CloudConnection();
            // Same packing as the parameterless production overload, but filled through the _Test
            // path so the test host ends up in url.
            getEinstellungen_CloudConnector_AIIntern_Test(ref oConnection.url, ref oConnection.sysid, ref oConnection.syssubid, ref oConnection.syskey);
            return oConnection;
        }

    } // public static class AI_CloudConnector_AIIntern
}
