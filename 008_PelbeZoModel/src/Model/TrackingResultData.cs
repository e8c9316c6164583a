using System.Runtime.Serialization;

namespace PelbeZo.Model
{
    /// <summary>
    /// Tracking of a shipping
    /// </summary>
    [DataContract]
    public partial class TrackingResultData
    {
    }
}
