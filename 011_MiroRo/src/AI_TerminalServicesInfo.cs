using System;

namespace MiroRo
{
    /// <summary>
    /// Where the user works when the program runs in a terminal session.
    /// </summary>
    public static class AI_TerminalServicesInfo
    {
        /// <summary>
        /// The name of the terminal client's computer (CLIENTNAME of the session). Outside a
        /// terminal session it is empty, or this computer's name when bRechnernameWennLokal is set.
        /// </summary>
        public static string GetTerminalServicesClientName(bool bRechnernameWennLokal)
        {
            string strName = Environment.GetEnvironmentVariable("CLIENTNAME");
            if (string.IsNullOrEmpty(strName))
            {
                strName = bRechnernameWennLokal ? Environment.MachineName : string.Empty;
            }
            return strName;
        }
    }
}
