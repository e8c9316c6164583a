/*
 * Gathers article search fields. Numeric ids sit beside text fields for codes, manufacturer, color
 * and model. An unset int reads as 0 and an unset string as null.
 */
namespace TorveRo
{
    public class searchArticleReqBody
    {
        public int eccId { get; set; }
        public string gtin { get; set; }
        public string mfArticleNumber { get; set; }
        public string anwrCatalogueNumber { get; set; }
        public string searchString { get; set; }
        public int mfId { get; set; }
        public string mfName { get; set; }
        public string mfGln { get; set; }
        public string colorName { get; set; }
        public string model { get; set; }
        public int dealerArticleId { get; set; }
    }
}
