/*
 * Wraps an array of responseGetParcelData entries, which stays null until it is assigned.
 */
namespace TorveRo
{
    public class responseGetParcelDataList
    {
        public responseGetParcelData[] ResponseParcelData { get; set; }
    }
}
