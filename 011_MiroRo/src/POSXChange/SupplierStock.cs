using System;
using System.Collections.Generic;

namespace MiroRo.POSXChange
{
    /// <summary>
    /// The manufacturer's stock of an article, per size (AI_Einstellungen.AnzeigeHerstellerbestand).
    /// </summary>
    public static class SupplierStock
    {
        /// <summary>
        /// Fills slistBestand with the available quantity per size index of article strIArtNr;
        /// false when the manufacturer's stock could not be had.
        /// </summary>
        public static bool GetLiefLagerBestandAvailable(string strIArtNr, ref SortedList<int, int> slistBestand)
        {
            throw new NotImplementedException("SupplierStock.GetLiefLagerBestandAvailable");
        }
    }
}
