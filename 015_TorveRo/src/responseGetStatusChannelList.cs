/*
 * Wraps an array of responseGetStatusChannel entries, which stays null until it is assigned.
 */
namespace TorveRo
{
    public class responseGetStatusChannelList
    {
        public responseGetStatusChannel[] ResponseStatusChannel { get; set; }
    }
}
