using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// A line of an order item
    /// </summary>
    [DataContract]
    public partial class OrderStatusDataLines
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long? Id { get; set; }

        /// <summary>
        /// The ERP's order position of the line, set by the mail order (not part of the answer)
        /// </summary>
        public string HIS_BestPos { get; set; }
    }
}
