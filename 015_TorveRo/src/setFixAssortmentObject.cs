/*
 * Groups setFixItemsObject items under a headEan, a string id and an int internId.
 */
namespace TorveRo
{
    public class setFixAssortmentObject
    {
        public string headEan { get; set; }
        public string id { get; set; }
        public int internId { get; set; }
        public setFixItemsObject[] items { get; set; }
    }
}
