/*
 * Pairs an array of order line numbers with one shipping number, four path and tracking strings,
 * and a single statusId.
 */
namespace TorveRo
{
    public class shippingChannelReqBody
    {
        public int[] salesOrderLineNumbers { get; set; }
        public int shippingNumber { get; set; }
        public string pathShipping { get; set; }
        public string pathDocuments { get; set; }
        public string trackingShipping { get; set; }
        public string trackingReturn { get; set; }
        public int statusId { get; set; }
    }
}
