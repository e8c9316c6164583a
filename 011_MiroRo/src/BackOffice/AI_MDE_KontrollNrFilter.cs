using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using TaldeVik;

namespace MiroRo.BackOffice
{
    /// <summary>
    /// Zusammenfassung für AI_MDE_KontrollNrFilter.
    /// 
    /// Klasse zur Aufnahme aller Filterkriterien für die Auswahl der MDE-Kontrollnummern.
    /// </summary>
    public class AI_MDE_KontrollNrFilter
    {
        // daten von
        public bool m_bDatumVon = false;
        /// <summary>
        /// The date is only meant to apply when m_bDatumVon is set; the DateTime.Now default is
        /// just the time the filter object was created.
        /// </summary>
        public DateTime m_dtDatumVon = DateTime.Now;
        // daten bis
        public bool m_bDatumBis = false;
        /// <summary>
        /// Same rule as the start date: this value is only meant to apply when m_bDatumBis is set.
        /// </summary>
        public DateTime m_dtDatumBis = DateTime.Now;
        // kontrollnummer von
        public string m_strKontrollNrVon = String.Empty;
        // kontrollnummer bis
        public string m_strKontrollNrBis = String.Empty;
        // artikelnummer
        public string m_strArtikelNr = String.Empty;
        // we
        public bool m_bWE = true;
        // wv ausgang
        public bool m_bWV_Ausgang = true;
        // wv eingang
        public bool m_bWV_Eingang = true;
        // filialen
        public List<string> m_listFilialen = new List<string>();

        /// <summary>
        /// All criteria start open: no date limit, empty number ranges, all three booking types on
        /// and no branch restriction.
        /// </summary>
        public AI_MDE_KontrollNrFilter()
        { 
        }
    }
}
