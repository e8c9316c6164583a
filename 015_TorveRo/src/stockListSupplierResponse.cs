/*
 * Pairs the suGln and suName strings with an array of stockListSupplierObject articles.
 */
namespace TorveRo
{
    public class stockListSupplierResponse
    {
        public string suGln { get; set; }
        public string suName { get; set; }
        public stockListSupplierObject[] articles { get; set; }
    }
}
