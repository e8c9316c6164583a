using System;
using System.Collections.Generic;

namespace PelbeZo.Model
{
    /// <summary>
    /// Fallback list of the return reason codes, used when GET line_return_reasons gives none.
    /// </summary>
    public static class ReturnReasons
    {
        /// <summary>
        /// Nothing in the files names the return reason codes, so the list is not written yet.
        /// </summary>
        public static List<string> ReturnReasonsList
        {
            get { throw new NotImplementedException("ReturnReasons.ReturnReasonsList"); }
        }
    }
}
