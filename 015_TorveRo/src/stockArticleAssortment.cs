/*
 * Pairs an EAN and a size, both strings, with per-store stockStoreData entries.
 */
namespace TorveRo
{
    public class stockArticleAssortment
    {
        public string ean { get; set; }
        public string size { get; set; }
        public stockStoreData[] storeStock { get; set; }
    }

}
