/*
 * Wraps an array of responseGetAvailableStores, which stays null until it is assigned.
 */
namespace TorveRo
{
    public class responseGetAvailableStoresList
    {
        public responseGetAvailableStores[] ResponseAvailableStores { get; set; }
    }
}
