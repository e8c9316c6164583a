using System;
using System.Collections.Generic;

namespace VelnoVan
{
    /// <summary>
    /// One column of the general CSV export: its heading (Name), the column key (Kennung, see
    /// AI_CSVAllgemein_Spalteninfo), its parameters and the replacements applied to its text.
    /// </summary>
    public class AI_CSVAllgemein_ExportSpalte
    {
        /// <summary>
        /// One replacement: Alt is replaced by Neu; an empty Alt gives Neu for an empty text.
        /// </summary>
        public class AI_CSVAllgemein_ExportSpalte_Ersetzen
        {
            public string Alt;
            public string Neu;

            public AI_CSVAllgemein_ExportSpalte_Ersetzen(string strAlt, string strNeu)
            {
                Alt = strAlt;
                Neu = strNeu;
            }
        }

        public string Name;
        public string Kennung;
        /// <summary>
        /// Parameter name (any letter case) and value, e.g. INDEX=2 or SPRACHE=00.
        /// </summary>
        public SortedList<string, string> Parameter;
        public List<AI_CSVAllgemein_ExportSpalte_Ersetzen> Ersetzen;

        public AI_CSVAllgemein_ExportSpalte(string strName, string strKennung, SortedList<string, string> slistParameter, List<AI_CSVAllgemein_ExportSpalte_Ersetzen> listErsetzen)
        {
            Name = strName;
            Kennung = strKennung;
            Parameter = slistParameter ?? new SortedList<string, string>(StringComparer.OrdinalIgnoreCase);
            Ersetzen = listErsetzen ?? new List<AI_CSVAllgemein_ExportSpalte_Ersetzen>();
        }

        /// <summary>
        /// Gives the value of a parameter; false when the column does not have it.
        /// </summary>
        public bool getParameterWert(string strParameter, ref string strWert)
        {
            foreach (KeyValuePair<string, string> kv in Parameter)
            {
                if (string.Equals(kv.Key, strParameter, StringComparison.OrdinalIgnoreCase))
                {
                    strWert = kv.Value;
                    return true;
                }
            }
            return false;
        }
    }
}
