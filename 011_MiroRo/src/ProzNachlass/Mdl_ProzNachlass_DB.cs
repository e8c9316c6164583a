/*
 * Defines two plain data holders for the percentage discount selection. AuswahlDBData carries the
 * fields of one discount record. AuswahlFilter carries the settings for choosing records by
 * status, by three date ranges, by customer and by action. Neither type does anything beyond
 * storing values, so any checking is left to the code that uses them.
 */
using System;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.ProzNachlass
{
    #region Public Structs
    /// <summary>
    /// This is a class, not a struct, so assigning an instance shares one object. Unset strings are
    /// null and unset dates are DateTime.MinValue.
    /// </summary>
    public class AuswahlDBData
    {
        public Int32 iSatzNr;               //nur von der DB
        public String strMandant;
        public String strRefNummer;
        public String strPosition;
        public Int32 iStatus;
        public Double dProzWert;
        public String strAktionID;
        public String strAktionTxt;
        public DateTime dtAustellDatum;
        public DateTime dtGueltigAb;
        public DateTime dtGueltigBis;
        public String strKundenNr;
        public String strKundenName;
        public String strAenderungsdatum;
        public String strAenderungszeit;
        public String strPersonalnummmer;
        public Int32 iGesperrt;
        public String strSperrgrund;
        public Int32 iMehrfach;
        public Int32 iZaehler;
        public Int32 iEinzel_Bon;           //BYTE
        public Int32 iHisReduzierung;       //BYTE
        public Int32 iKassenReduzierung;    //BYTE
        public Int32 iRab_VKArt;
        public Int32 iRed_Grund;
        public Double dMinVK;
        public Double dMaxVK;
        public DateTime dtDruckDatum;       //nur von der DB
    }

    /// <summary>
    /// Every setting is a plain get/set pair with no checks. A new instance has every status flag
    /// false, every range mode 0, every date DateTime.MinValue and both number strings null.
    /// </summary>
    public class AuswahlFilter
    {
        //Status-Filter
        private bool m_bOffen;
        private bool m_bErledigt;
        private bool m_bGesperrt;

        public bool bOffen { get { return m_bOffen; } set { m_bOffen = value; } }
        public bool bErledigt { get { return m_bErledigt; } set { m_bErledigt = value; } }
        public bool bGesperrt { get { return m_bGesperrt; } set { m_bGesperrt = value; } }

        //Zeitraumfilter Ausstellungsdatum
        private int m_iAuswahlZeitraumAusstellung;

        private DateTime m_dtZRAusstellungVon;
        private DateTime m_dtZRAusstellungBis;
        private DateTime m_dtZRAusstellungSeit;

        /// <summary>
        /// The mode properties are typed int rather than this enum, so callers must cast, and
        /// values outside 0 to 2 are kept unchanged.
        /// </summary>
        public enum Zeitraum
        {
             Alle = 0,
             VonBis = 1,
             Seit = 2,
        }
        public int iAuswahlZeitraumAusstellung
        {
            get { return m_iAuswahlZeitraumAusstellung; }
            set { m_iAuswahlZeitraumAusstellung = value; }
        }
        public DateTime dtZRAusstellungVon { get { return m_dtZRAusstellungVon; } set { m_dtZRAusstellungVon = value; } }
        public DateTime dtZRAusstellungBis { get { return m_dtZRAusstellungBis; } set { m_dtZRAusstellungBis = value; } }
        public DateTime dtZRAusstellungSeit { get { return m_dtZRAusstellungSeit; } set { m_dtZRAusstellungSeit = value; } }

        //Zeitraumfilter Gültig ab neues Guthaben
        private int m_iAuswahlZeitraumGueltigAb;

        private DateTime m_dtZRGueltigAbVon;
        private DateTime m_dtZRGueltigAbBis;
        private DateTime m_dtZRGueltigAbSeit;

        public int iAuswahlZeitraumGueltigAb
        {
            get { return m_iAuswahlZeitraumGueltigAb; }
            set { m_iAuswahlZeitraumGueltigAb = value; }
        }
        /// <summary>
        /// The start dates of the two validity ranges are exposed as dtZRVGueltigAbVon and
        /// dtZRVGueltigBisVon.
        /// </summary>
        public DateTime dtZRVGueltigAbVon { get { return m_dtZRGueltigAbVon; } set { m_dtZRGueltigAbVon = value; } }
        public DateTime dtZRGueltigAbBis { get { return m_dtZRGueltigAbBis; } set { m_dtZRGueltigAbBis = value; } }
        public DateTime dtZRGueltigAbSeit { get { return m_dtZRGueltigAbSeit; } set { m_dtZRGueltigAbSeit = value; } }

        //Zeitraumfilter Gültig bis
        private int m_iAuswahlZeitraumGueltigBis;

        private DateTime m_dtZRGueltigBisVon;
        private DateTime m_dtZRGueltigBisBis;
        private DateTime m_dtZRGueltigBisSeit;

        public int iAuswahlZeitraumGueltigBis
        {
            get { return m_iAuswahlZeitraumGueltigBis; }
            set { m_iAuswahlZeitraumGueltigBis = value; }
        }
        public DateTime dtZRVGueltigBisVon { get { return m_dtZRGueltigBisVon; } set { m_dtZRGueltigBisVon = value; } }
        public DateTime dtZRGueltigBisBis { get { return m_dtZRGueltigBisBis; } set { m_dtZRGueltigBisBis = value; } }
        public DateTime dtZRGueltigBisSeit { get { return m_dtZRGueltigBisSeit; } set { m_dtZRGueltigBisSeit = value; } }

        //Kundenfilter
        public enum AlleAuswahl
        {
            Alle = 0,
            Auswahl = 1,
        }

        /// <summary>
        /// iAuswahlKunde takes an AlleAuswahl value as an int; strKundenNr is stored as given,
        /// without padding or a numeric check.
        /// </summary>
        private int m_iAuswahlKunde;
        private string m_strKundenNr;
 
        public int iAuswahlKunde { get { return m_iAuswahlKunde; } set { m_iAuswahlKunde = value; } }
        public string strKundenNr { get { return m_strKundenNr; } set { m_strKundenNr = value; } }

        //Aktionsfilter
        private int m_iAuswahlAktion;
        /// <summary>
        /// iAuswahlAktion is an int like iAuswahlKunde. strAktionID is stored as given, with no
        /// check against the 10-character action IDs that AI_ProzNachlass writes.
        /// </summary>
        private string m_strAktionID;

        public int iAuswahlAktion { get { return m_iAuswahlAktion; } set { m_iAuswahlAktion = value; } }
        public string strAktionID { get { return m_strAktionID; } set { m_strAktionID = value; } }
    }
#endregion
}
