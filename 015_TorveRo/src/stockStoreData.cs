/*
 * Holds a store number, a gln and a quantity, all as strings.
 */
namespace TorveRo
{
    public class stockStoreData
    {
        public string storeNumber { get; set; }
        public string storeGln { get; set; }
        public string quantity { get; set; }
    }

}
