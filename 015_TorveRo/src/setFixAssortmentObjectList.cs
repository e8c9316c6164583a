/*
 * Holds twenty-three separate arrays of setFixAssortmentObject, one for each two-letter property,
 * all of the same type. No logic ties the arrays together, so an entry placed in one does not
 * appear in any other. Each unset array is null, so code walking all of them must check every one.
 */
namespace TorveRo
{
    public class setFixAssortmentObjectList
    {
        /// <summary>
        /// Every property here has the same type, so adding another group means adding one more
        /// line of the same form.
        /// </summary>
        public setFixAssortmentObject[] de { get; set; }
        public setFixAssortmentObject[] at { get; set; }
        public setFixAssortmentObject[] ch { get; set; }
        public setFixAssortmentObject[] be { get; set; }
        public setFixAssortmentObject[] cz { get; set; }
        public setFixAssortmentObject[] dk { get; set; }
        public setFixAssortmentObject[] ee { get; set; }
        public setFixAssortmentObject[] es { get; set; }
        public setFixAssortmentObject[] fi { get; set; }
        public setFixAssortmentObject[] fr { get; set; }
        public setFixAssortmentObject[] gb { get; set; }
        public setFixAssortmentObject[] hu { get; set; }
        public setFixAssortmentObject[] ie { get; set; }
        public setFixAssortmentObject[] ir { get; set; }
        public setFixAssortmentObject[] it { get; set; }
        public setFixAssortmentObject[] lu { get; set; }
        public setFixAssortmentObject[] nl { get; set; }
        public setFixAssortmentObject[] no { get; set; }
        public setFixAssortmentObject[] pl { get; set; }
        public setFixAssortmentObject[] ru { get; set; }
        public setFixAssortmentObject[] se { get; set; }
        public setFixAssortmentObject[] sk { get; set; }
        public setFixAssortmentObject[] us { get; set; }
    }

}
