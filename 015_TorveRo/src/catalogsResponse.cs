namespace TorveRo
{
    /// <summary>
    /// One catalog valid for a retailer and supplier pair.
    /// </summary>
    public class catalogsResponse
    {
        public int retailerId { get; set; }         // The retailer's unique identifier
        public int supplierId { get; set; }         // The supplier's unique identifier
        public string catalogId { get; set; }       // The Supplier's unique identifier for the Catalog
        public string catalogName { get; set; }     // Name of the Catalog
        /// <summary>
        /// Week-coded, for example 2412 means week 12 of 2024, so compare as integers only within
        /// one century.
        /// </summary>
        public int validFrom { get; set; }         // Start of first delivery period valid for this catalog in YYWW format
        public int validTo { get; set; }           // End of last delivery period valid for this catalog in YYWW format
        public int customerId { get; set; }         // Unique identifier of the customer
        public string customerGln { get; set; }     // GLN of the customer
    }
}
