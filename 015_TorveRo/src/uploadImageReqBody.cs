/*
 * Combines app and source ids, a perspective string, article details typed as
 * searchArticleReqBody, and imageData as a plain string.
 */
namespace TorveRo
{
    public class uploadImageReqBody
    {
        public int appId { get; set; }
        public int imageSource { get; set; }
        public string perspective { get; set; }
        public searchArticleReqBody articleInfos { get; set; }
        public string imageData { get; set; }
    }
}
