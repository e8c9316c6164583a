/*
 * Carries contact and address details for one supplier in ten string properties, with nothing
 * validated or parsed. Because zipCode and phone are strings, leading zeros and separators stay as
 * given.
 */
namespace TorveRo
{
    public class SupplierInfoObject
    {
        public string name { get; set; }
        public string street { get; set; }
        public string country { get; set; }
        public string zipCode { get; set; }
        public string place { get; set; }
        public string phone { get; set; }
        public string fax { get; set; }
        public string mail { get; set; }
        public string web { get; set; }
        public string ustId { get; set; }
    }
}
