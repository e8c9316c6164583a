/*
 * Describes one item position, with its id and index as ints and its EAN, quantity and two size
 * values as strings.
 */
namespace TorveRo
{
    public class setFixItemsObject
    {
        public int posEccId { get; set; }
        public string posEAN { get; set; }
        public int posIdx { get; set; }
        public string posQuantity { get; set; }
        public string posSize { get; set; }
        public string posSizeCleared { get; set; }
    }

}
