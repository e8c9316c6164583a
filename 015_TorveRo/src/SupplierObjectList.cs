/*
 * Wraps an array of suppliersResponse entries, which stays null until it is assigned.
 */
namespace TorveRo
{
    public class SupplierObjectList
    {
        public suppliersResponse[] supplier { get; set; }
    }

}
