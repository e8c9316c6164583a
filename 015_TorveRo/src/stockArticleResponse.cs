/*
 * Describes one article by its string ids, color code and name, with its size assortment as an
 * array of stockArticleAssortment.
 */
namespace TorveRo
{
    public class stockArticleResponse
    {
        public string eccId { get; set; }
        public string mfArticleNumber { get; set; }
        public string colorCode { get; set; }
        public string articleName { get; set; }
        public stockArticleAssortment[] assortment { get; set; }
    }

}
