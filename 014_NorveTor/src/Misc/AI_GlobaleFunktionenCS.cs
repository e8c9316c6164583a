/*
 * Adds each TLS version in turn to the process-wide ServicePointManager protocol set, keeping the
 * protocols already enabled; later connections of the process use the widened set, so call it
 * before the requests it should cover.
 */
using System.Net;

namespace NorveTor.Misc {
    /// <summary>
    /// TLS setup helper (the same method as 013's QualibetOrder20.Misc.AI_GlobaleFunktionenCS).
    /// </summary>
    public static class AI_GlobaleFunktionenCS {

        public static void setSecurityProtocolTlsMax(bool setExpect100ContinueTrue = true) {
            // Secruity Protocol setzen - Maximum Protokoll setzen
            SecurityProtocolType _SPT = ServicePointManager.SecurityProtocol;
            // Passing false leaves Expect100Continue as it is; it is never set to false here.
            if (setExpect100ContinueTrue)
                ServicePointManager.Expect100Continue = true;
            // Each version gets its own try, so a value the runtime rejects leaves the set
            // unchanged; _SPT is re-read only after a success, so the next step builds on the
            // accepted set.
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
    }
}
