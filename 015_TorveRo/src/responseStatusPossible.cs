/*
 * Describes one status entry by its id, text, description, sort position and statusToSetFrom
 * string.
 */
using System.Collections.Generic;

namespace TorveRo
{
    public class responseStatusPossible
    {
        public int statusId { get; set; }
        public string statusText { get; set; }
        public string statusDescription { get; set; }
        /// <summary>
        /// reasonRequired, endStatus and consumerCancellationAllowed are ints rather than bools, so
        /// any integer value is kept as given.
        /// </summary>
        public int reasonRequired { get; set; }
        /// <summary>
        /// Its elements are untyped objects, so a reader has to cast or inspect each one.
        /// </summary>
        public List<object> reasons { get; set; }
        public int sortId { get; set; }
        public int endStatus { get; set; }
        public int consumerCancellationAllowed { get; set; }
        public string statusToSetFrom { get; set; }
    }
}
