/*
 * Describes one article by three integer ids, a manufacturer article number and a color code, with
 * its per-size entries in sizes.
 */
namespace TorveRo
{
    public class stockListSupplierObject
    {
        public int artId { get; set; }
        public int eccId { get; set; }
        public int custArtEccId { get; set; }
        public string mfArticleNumber { get; set; }
        public string colorCode { get; set; }
        public stockListSupplierAssortment[] sizes { get; set; }
    }
}
