namespace TorveRo
{
    /// <summary>
    /// One sale of one article size in one store; field names are the JSON keys sent.
    /// </summary>
    public class salesArticleStoreSizeReqBodyRetailer
    {
        public int bookingId { get; set; }              // This identifier shall serve as key to uniquely identify a Sales entry.
        /// <summary>
        /// Example: 20240315 is 15 March 2024, stored as a plain integer.
        /// </summary>
        public int bookingDate { get; set; }            // Booking entry date in YYYYMMDD format
        /// <summary>
        /// Example: 93005 means 09:30:05, since the leading zero is lost in an int.
        /// </summary>
        public int bookingTime { get; set; }            // Booking entry time in hhmmss, 24 hours format. Time zone shall be identical to bookingDate.
        public int customerStoreId { get; set; }        // Must be replaced with channelStoresListItem.custStoreNumber
        public int customerArticleId { get; set; }      // Must be replaced with ECC articleItem.customerId
        public int customerSizeId { get; set; }         // Must be replaced with ECC sizeRange.custSizeId
        public int seasonEcc { get; set; }              // Must be replaced with ECC catalogsResult.catalog[i].validFrom
        public int season { get; set; }                 // -S- / -F- (Summer/Winter)
        /// <summary>
        /// Integer, so returns can only be expressed as negative values.
        /// </summary>
        public int quantity { get; set; }               // Quantity sold
        /// <summary>
        /// Prices are totals for the whole quantity, not per piece, and float can lose cents.
        /// </summary>
        public float netPurchasePrice { get; set; }     // Total net purchase price
        public float retailPrice { get; set; }          // Total gross retail price ("selling price")
        public float targetPrice { get; set; }          // Total gross price before discounts etc.
        public float taxRate { get; set; }              // Applied VAT rate
        public int assistantId { get; set; }            // Retailer internal identification of Staff
        public int receiptNumber { get; set; }          // PoS receipt number
        public int cashRegisterNumber { get; set; }     // Cash Register number of point of sale
    }
}
