/*
 * Defines two shapes. The first is one stock position with its codes, quantities, delivery days
 * and prices. The second is a list that wraps those positions.
 */
namespace TorveRo
{
    public class stockArticleReqBodySupplier
    {
        public string ean { get; set; }
        public string articleMfNumber { get; set; }
        public string size { get; set; }
        public string mfGLN { get; set; }
        public bool consumerDelivery { get; set; }
        public int indicatedQuantity { get; set; }
        public int realQuantity { get; set; }
        public int deliveryDays { get; set; }
        public int deliveryDaysLatest { get; set; }
        public int deliveryDaysEarliest { get; set; }
        /// <summary>
        /// These are doubles, so decimal fractions such as 0.1 are stored only approximately.
        /// </summary>
        public double priceToConsumer { get; set; }
        public double priceToRetailer { get; set; }
    }


    public class stockArticleReqBodySupplierList
    {
        /// <summary>
        /// The same three delivery-day fields also sit on each position, and nothing here
        /// reconciles the two levels.
        /// </summary>
        public int deliveryDays { get; set; }
        public int deliveryDaysLatest { get; set; }
        public int deliveryDaysEarliest { get; set; }
        public stockArticleReqBodySupplier[] positions { get; set; }
    }


}
