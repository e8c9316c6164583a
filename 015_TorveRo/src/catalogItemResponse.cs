using System;

namespace TorveRo
{
    /// <summary>
    /// One catalog article; property names follow the JSON keys, so renaming breaks binding.
    /// </summary>
    public class catalogItemResponse
    {
        /// <summary>
        /// Integer ECC ids beside string catalogId: the two identifier schemes are not
        /// interchangeable.
        /// </summary>
        public int eccCatId { get; set; }           // Identifier of the Catalog in ECC environments
        public int eccId { get; set; }                // Identifier of the Order in ECC environments
        public int season { get; set; }               // SS / FS
        public string seasonTxt { get; set; }         // Textual representation of the season
        public string catalogId { get; set; }         // Identifier of the Catalog
        public string catalogName { get; set; }
        public int suId { get; set; }                 // Identifier of the Supplier
        public string suGln { get; set; }             // Supplier GLN
        public string suName { get; set; }            // Name of the Supplier
        public int mfId { get; set; }                 // Identifier of the Manufacturer
        public string mfGln { get; set; }             // Manufacturer GLN
        public string mfName { get; set; }            // Name of the Manufacturer
        /// <summary>
        /// Local and UTC timestamps are separate fields; neither is derived from the other here.
        /// </summary>
        public DateTime lastChgDate { get; set; }  // Date of last change
        public DateTime lastChgDateUtc { get; set; } // Date of last change in UTC
        public string suArticleNumber { get; set; }   // Identifier of Article in Retailer system environments
        public string mfArticleNumber { get; set; }   // Identifier of Article in Supplier system environments
        public string artName { get; set; }           // Name of Article
        public string model { get; set; }             // Model of Article
        public string brand { get; set; }             // Brand of Article
    }
}
