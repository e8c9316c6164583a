using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET lines_returned: one page of returned lines
    /// </summary>
    [DataContract]
    public partial class ReturnsResult
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<ReturnsResultData> Data { get; set; }

        [DataMember(Name = "meta", EmitDefaultValue = false)]
        public Meta Meta { get; set; }
    }
}
