namespace NorveTor.ParcelOne {

    // Data types of the ParcelOne service reference. Nothing in the shipping code reads or fills
    // them (ParcelOneShipping calls only getDateTime), so they carry no members.

    public class Customer { }
    public class Profile { }
    public class CEP { }
    public class Product { }
    public class Service { }
    public class Shipment { }
    public class ShipmentResult { }
    public class IntDocData { }
    public class printDocumentsResult { }
    public class ClosedResult { }
    public class identifyShipment { }
    public class ShipmentActionResult { }
    public class Charges { }
    public class ChargesResult { }
    public class ShipmentStatusResult { }
    public class ShipmentTrackingResult { }
    public class PrintRequest { }

    public enum Format { }
}
