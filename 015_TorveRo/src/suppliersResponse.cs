/*
 * Describes one entry by an integer number and name, gln and two category strings, with nested
 * pricat, info and edi objects.
 */
namespace TorveRo
{
    public class suppliersResponse
    {
        public int number { get; set; }
        public string name { get; set; }
        public string gln { get; set; }
        public string category { get; set; }
        public string kategorie { get; set; }
        public supplierPricatInfoObject pricat { get; set; }
        public SupplierInfoObject info { get; set; }
        public supplierEdiInfoObject edi { get; set; }
    }
}
