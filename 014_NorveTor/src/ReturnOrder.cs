/*
 * Defines the JSON shape of a return order sent to the DHL returns REST endpoint, and of the
 * confirmation that comes back. ReturnOrder nests a SimpleAddress holding a Country, and an
 * optional CustomsDocument holding an array of positions. Property names become the JSON field
 * names, so renaming one changes what is sent or read. DHLRetoure fills receiverId,
 * customerReference, weightInGrams, senderAddress and returnDocumentType, then deserialises a 201
 * reply into ReturnOrderConfirmation.
 */
namespace NorveTor
{
    public class ReturnOrder
    {
        public string receiverId { get; set; }

        public string billingNumber { get; set; }

        public string customerReference { get; set; }

        public string shipmentReference { get; set; }

        public SimpleAddress senderAddress { get; set; }

        public string email { get; set; }

        public string telephoneNumber { get; set; }

        /// <summary>
        /// An integer count of grams; DHLRetoure multiplies whole kilograms by 1000, so 3 kg
        /// becomes 3000.
        /// </summary>
        public int weightInGrams { get; set; }

        public double value { get; set; }

        public CustomsDocument customsDocument { get; set; }
        /// <summary>
        /// DHLRetoure always sends SHIPMENT_LABEL; it also defines QR_LABEL and BOTH.
        /// </summary>
        public string returnDocumentType { get; set; }

    }

    public class SimpleAddress
    {
        /// <summary>
        /// DHLRetoure puts the company here, or the person's name when no company is given.
        /// </summary>
        public string name1 { get; set; }

        public string name2 { get; set; }

        public string name3 { get; set; }

        public string streetName { get; set; }

        public string houseNumber { get; set; }

        public string postCode { get; set; }

        public string city { get; set; }

        public Country country { get; set; }
    }

    public class Country
    {
        public string countryISOCode { get; set; }

        public string country { get; set; }

        public string state { get; set; }
    }

    public class CustomsDocument
    {
        public string currency { get; set; }

        public string originalShipmentNumber { get; set; }

        public string originalOperator { get; set; }

        public string acommpanyingDocument { get; set; }

        public string originalInvoiceNumber { get; set; }

        public string originalInvoiceDate { get; set; }

        public string comment { get; set; }

        public CustomsDocumentPosition[] positions { get; set; }

    }

    public class CustomsDocumentPosition
    {
        public string positionDescription { get; set; }

        public int count { get; set; }

        public int weightInGrams { get; set; }

        public double values { get; set; }

        public string originCountry { get; set; }

        public string articleReference { get; set; }

        public string tarifNumber { get; set; }

    }

    public class ReturnOrderConfirmation
    {
        public string shipmentNumber { get; set; }
        /// <summary>
        /// Base64 text that DHLRetoure decodes and writes to the label PDF file.
        /// </summary>
        public string labelData { get; set; }
        public string qrLabelData { get; set; }
        public string routingCode { get; set; }
    }

}
