using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Answer of GET line_cancel_reasons and line_return_reasons
    /// </summary>
    [DataContract]
    public partial class GetReasons
    {
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<GetReasonsResult> Data { get; set; }
    }
}
