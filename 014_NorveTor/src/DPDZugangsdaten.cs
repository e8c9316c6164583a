/*
 * Holds the DPD partner and cloud user credentials that the cloud order and parcel shop requests
 * copy.
 */
using NorveTor.Misc;

namespace NorveTor
{
    public class DPDZugangsdaten
    {
        #region Variabeln

        public string DPD_PartnerName = "PARTNER_NAME";
        public string DPD_PartnerToken = "PARTNER_TOKEN";
        public int BenutzerNummer = 0;
        public string BenutzerToken = "USER_TOKEN";
        public string DelisID = "DELIS_ID";

        #endregion
    }
}
