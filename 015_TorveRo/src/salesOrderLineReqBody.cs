/*
 * Describes one order line. Its store, item and article ids are ints, and its sizes, codes, price,
 * barcode and comments are strings.
 */
namespace TorveRo
{
    public class salesOrderLineReqBody
    {
        public int salesOrderLineNumber { get; set; }
        public int salesChannelStoreId { get; set; }
        public int custStoreNumber { get; set; }
        public int salesOrderItemNumber { get; set; }
        public int custArtId { get; set; }
        public string custArtNumber { get; set; }
        public string custSize { get; set; }
        public int custWorkSize { get; set; }
        public string gtin { get; set; }
        /// <summary>
        /// Being a string, it keeps the exact text given, so any arithmetic on it needs a parse
        /// first.
        /// </summary>
        public string targetPrice { get; set; }
        public string custArticleManufacturerNo { get; set; }
        public string custBarcode { get; set; }
        public string commentText { get; set; }
        public string others { get; set; }
    }

}
