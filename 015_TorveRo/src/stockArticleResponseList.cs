/*
 * Wraps an array of stockArticleResponse articles together with counters, an Int64 changeIdLast,
 * and two gln and name pairs.
 */
using System;

namespace TorveRo
{
    public class stockArticleResponseList
    {
        public Int64 changeIdLast { get; set; }
        /// <summary>
        /// It is set independently of articles, and nothing here checks it against articles.Length.
        /// </summary>
        public int totalRecords { get; set; }
        public int pageNo { get; set; }
        public int totalPages { get; set; }
        public string suGln { get; set; }
        public string suName { get; set; }
        public string byGln { get; set; }
        public string byName { get; set; }

        public stockArticleResponse[] articles { get; set; }
    }

}
