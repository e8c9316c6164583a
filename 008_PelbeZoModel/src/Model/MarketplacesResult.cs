/*
 * Maps the GET marketplaces answer to a list of marketplaces.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET marketplaces
    /// </summary>
    [DataContract]
    public partial class MarketplacesResult
    {
        /// <summary>
        /// A null list is omitted on serialization.
        /// </summary>
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<MarketplacesResultData> Data { get; set; }
    }
}
