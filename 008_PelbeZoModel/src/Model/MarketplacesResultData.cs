using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A marketplace enabled for the access
    /// </summary>
    [DataContract]
    public partial class MarketplacesResultData
    {
        [DataMember(Name = "marketplace_name", EmitDefaultValue = false)]
        public string MarketplaceName { get; set; }
    }
}
