/*
 * Maps the tracking answer of one shipping to its data field.
 */
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET shipping/tracking/{shipping_id}
    /// </summary>
    [DataContract]
    public partial class TrackingResult
    {
        /// <summary>
        /// A null Data is omitted on serialization.
        /// </summary>
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public TrackingResultData Data { get; set; }
    }
}
