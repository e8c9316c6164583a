/*
 * Holds the string codes for order cancellation reasons and gathers them into one list.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace PelbeZo.Model
{
    public static class  CancellationReasons
    {
  
        public static string NoReason = "no_reason";

        public static string CustomerCancellation = "customer_cancellation";

        public static string Fraud = "fraud";

        public static string DefectItem = "defect_item";

        public static string OtherReason = "other_reason";

        public static string OutOfStock = "out_of_stock";

        public static string MarketplaceCancellation = "marketplace_cancellation";

        /// <summary>
        /// Each access builds a fresh list of the seven codes from the fields' current values, so
        /// callers may change their copy freely, and a field reassigned at runtime appears in later
        /// lists.
        /// </summary>
        public static List<string> CancellationReasonsList => new List<string>
        {
            NoReason,
            CustomerCancellation,
            Fraud,
            DefectItem,
            OtherReason,
            OutOfStock,
            MarketplaceCancellation,
        };

    }
}
