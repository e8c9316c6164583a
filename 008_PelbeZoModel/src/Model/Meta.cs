using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Paging of a list answer: more pages follow while CurrentPage is below LastPage
    /// </summary>
    [DataContract]
    public partial class Meta
    {
        [DataMember(Name = "current_page", EmitDefaultValue = false)]
        public int? CurrentPage { get; set; }

        [DataMember(Name = "last_page", EmitDefaultValue = false)]
        public int? LastPage { get; set; }
    }
}
