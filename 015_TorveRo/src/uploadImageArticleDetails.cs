/*
 * Five of its six members match searchArticleReqBody by name and type, and the sixth is an extra
 * integer detailLevel.
 */
namespace TorveRo
{
    public class uploadImageArticleDetails
    {
        public int detailLevel { get; set; }
        public string gtin { get; set; }
        public string mfArticleNumber { get; set; }
        public string anwrCatalogueNumber { get; set; }
        public string searchString { get; set; }
        public int eccId { get; set; }
    }
}
