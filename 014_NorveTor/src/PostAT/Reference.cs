/*
 * Declares the data-contract rows that travel to and from the shipping service and a thin WCF
 * client whose calls forward straight to the channel that ClientBase provides. PostATShipping
 * fills a ShipmentRow, which holds two AddressRows and a ColloRow array, or a CancelShipmentRow.
 * It passes that row through ShippingServiceClient and reads back ColloRow codes or
 * CancelShipmentResult entries. All contracts share one XML namespace, so member names and
 * namespace have to match the service's schema for serialization to succeed.
 */
namespace NorveTor.PostAT {
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    // Data types and client of the Austrian Post shipping service (post.ondot.at), as far as
    // PostATShipping uses them.

    [DataContract(Namespace = "http://post.ondot.at")]
    public class AddressRow {
        [DataMember] public string Name1;
        [DataMember] public string Name2;
        [DataMember] public string AddressLine1;
        [DataMember] public string HouseNumber;
        [DataMember] public string PostalCode;
        [DataMember] public string City;
        [DataMember] public string CountryID;
        [DataMember] public string Email;
        [DataMember] public string Tel1;
    }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class ColloRow {
        [DataMember] public decimal Weight;
        [DataMember] public int Length;
        [DataMember] public int Width;
        [DataMember] public int Height;
        /// <summary>
        /// Filled by the service in the returned rows; the caller stores it as the shipment number
        /// and later sends it back as CancelShipmentRow.Number.
        /// </summary>
        [DataMember] public string ColloCode;
    }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class ShipmentRow {
        [DataMember] public int ClientID;
        [DataMember] public int OrgUnitID;
        [DataMember] public Guid OrgUnitGuid;
        [DataMember] public string DeliveryServiceThirdPartyID;
        [DataMember] public AddressRow OUShipperAddress;
        [DataMember] public AddressRow OURecipientAddress;
        /// <summary>
        /// PostATShipping always sends exactly one collo here.
        /// </summary>
        [DataMember] public ColloRow[] ColloList;
        [DataMember] public string LabelFormatID;
        [DataMember] public string PaperLayoutID;
        [DataMember] public string Reference1;
        [DataMember] public string Reference2;
        /// <summary>
        /// True only for the second pass, whose shipper and recipient addresses are swapped.
        /// </summary>
        [DataMember] public bool ReturnShipment;
    }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class CancelShipmentRow {
        [DataMember] public int ClientID;
        [DataMember] public int OrgUnitID;
        [DataMember] public Guid OrgUnitGuid;
        [DataMember] public string Number;
    }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class CancelShipmentResult {
        [DataMember] public bool CancelSuccessful;
        [DataMember] public string ErrorCode;
        [DataMember] public string ErrorMessage;
    }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class ErrorRow { }

    [DataContract(Namespace = "http://post.ondot.at")]
    public class CarrierServiceRow { }

    /// <summary>
    /// The parameterless ClientBase constructor takes its endpoint from configuration for
    /// IShippingService, so no address or binding is set in code.
    /// </summary>
    public class ShippingServiceClient : ClientBase<IShippingService> {

        public ShippingServiceClient() {
        }

        /// <summary>
        /// The return value lists the created colli, while label, PDF, documents and error come
        /// back as out values; PostATShipping treats a set errorCode or an empty colli array as
        /// failure.
        /// </summary>
        public ColloRow[] ImportShipment(out string zplLabelData, out string pdfData, out string shipmentDocuments, out string errorCode, out string errorMessage, ShipmentRow row) {
            return base.Channel.ImportShipment(out zplLabelData, out pdfData, out shipmentDocuments, out errorCode, out errorMessage, row);
        }

        /// <summary>
        /// Sends all rows in one call; results are matched by position, and PostATShipping reads
        /// only the first.
        /// </summary>
        public CancelShipmentResult[] CancelShipments(CancelShipmentRow[] shipments) {
            return base.Channel.CancelShipments(shipments);
        }
    }
}
