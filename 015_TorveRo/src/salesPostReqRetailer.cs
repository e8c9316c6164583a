/*
 * Wraps an array of salesArticleStoreSizeReqBodyRetailer sales entries in one data property.
 */
namespace TorveRo
{
    public class salesPostReqRetailer
    {
        public salesArticleStoreSizeReqBodyRetailer[] data { get; set; }
    }
}
