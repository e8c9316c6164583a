/*
 * Describes stock for one size. Its EAN and three size labels are strings, stockDate and
 * indicatedQuantity are ints, and realQuantity is a string.
 */
namespace TorveRo
{
    public class stockListSupplierAssortment
    {
        public string ean { get; set; }
        public string labelSize { get; set; }
        public string custLabelSize { get; set; }
        public string spoccSize { get; set; }
        public int stockDate { get; set; }
        public int indicatedQuantity { get; set; }
        public string realQuantity { get; set; }
    }
}
