/*
 * Defines the data shapes for JSON bodies handled with RestSharp and Newtonsoft.Json, plus one
 * result holder with a text dump. Each property is public and settable, so the serializer reads
 * and writes each key under the property's own name. Types nest the way the JSON does: list
 * wrappers hold one array under a single key, stock and price bodies go from article to store to
 * size, and the agreement and interface responses share the EdiDave and Extended sub-objects. Only
 * globalStock_Result has behaviour: getProtText turns a call outcome into log text. No type shares
 * state with another or needs calls in a set order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using RestSharp;
using System.Net;
using Newtonsoft.Json;






#pragma warning disable 0168
#pragma warning disable 0219



namespace TorveRo
{
    // POST-Nachricht falscher bestandsmeldungen für retaileronly //
    public class stockChangesPostReqRetailer
    {
        /// <summary>
        /// Serializes as an object whose one key, data, holds the array. A null array is written as
        /// data: null under the serializer's default null handling.
        /// </summary>
        public stockChangesReqBodyRetailer[] data { get; set; }
    }

    // Bodyinhalt für die Querymessages bei falschen ecc bestanden //
    public class stockChangesReqBodyRetailer
    {
        /// <summary>
        /// Every int property here must get a JSON number. A missing key leaves 0, and a JSON null
        /// throws during deserialization because int is not nullable.
        /// </summary>
        public int bookingId { get; set; }
        /// <summary>
        /// Held as a plain int rather than a DateTime, so whatever date form the service uses must
        /// fit in a 32-bit signed number.
        /// </summary>
        public int bookingDate { get; set; }
        public int customerStoreId { get; set; }
        public int customerArticleId { get; set; }
        public int customerSizeId { get; set; }
        public int seasonEcc { get; set; }
        public int season { get; set; }
        public int quantity { get; set; }
        /// <summary>
        /// These prices use float, unlike the double prices in the other bodies. A float keeps
        /// about seven significant digits, so 123456.78 is stored as 123456.78125.
        /// </summary>
        public float netPurchasePrice { get; set; }
        public float targetPrice { get; set; }
        public float taxRate { get; set; }
        public int recType { get; set; }
    }
        
    // Rückantwort für die Kontaktdatenschnittstelle //
    public class gpsrContactDataResponse
    {
        /// <summary>
        /// Same name and type as gpsrMappingBrandsResponse.gpsrCdId. Both responses expose the id
        /// under one key.
        /// </summary>
        public int gpsrCdId { get; set; }
        public int supplierId { get; set; }
        public string supplierName { get; set; }
        public string eccSupplierName { get; set; }
        public string trademark { get; set; }
        public string tradename { get; set; }
        public string mailAddress { get; set; }
        public string gln { get; set; }
        public string postalOrganizationName1 { get; set; }
        public string postalOrganizationName2 { get; set; }
        public string postalStreet { get; set; }
        public string postalHouseNumber { get; set; }
        public string postalCode { get; set; }
        public string postalCity { get; set; }
        public string postalCountry { get; set; }
        public string centralPointMailAddress { get; set; }
        public string centralPointName1 { get; set; }
        public string centralPointName2 { get; set; }
        public string centralPointStreet { get; set; }
        public string centralPointHouseNumber { get; set; }
        public string centralPointPostalCode { get; set; }
        public string centralPointCity { get; set; }
        public string centralPointCountry { get; set; }
        /// <summary>
        /// Newtonsoft parses these from date strings in the JSON. A missing key leaves
        /// DateTime.MinValue, and a JSON null throws, since DateTime is not nullable.
        /// </summary>
        public DateTime changeDate { get; set; }
        public DateTime creationDate { get; set; }
        public int userId { get; set; }
    }

    // Rückantwort für die Markenschnittstelle //
    public class gpsrMappingBrandsResponse
    {
        public string eccSupplierName { get; set; }
        public string gln { get; set; }
        /// <summary>
        /// Typed as int, so the JSON must send a number here. The serializer binds it under exactly
        /// this spelling.
        /// </summary>
        public int gprsCdOneForAllBrands { get; set; }
        public int brandId { get; set; }
        public string brandOriginal { get; set; }
        public DateTime brandCreationDate { get; set; }
        public int gpsrCdId { get; set; }
        public int userId { get; set; }
        public int supplierId { get; set; }
        public string supplierName { get; set; }
        public string tradename { get; set; }
        public string mailAddress { get; set; }
        public string postalOrganizationName1 { get; set; }
        public string postalStreet { get; set; }
        public string postalHouseNumber { get; set; }
        public string postalCode { get; set; }
        public string postalCity { get; set; }
        public string postalCountry { get; set; }
        public string centralPointMailAddress { get; set; }
        public string centralPointName1 { get; set; }
        public string centralPointName2 { get; set; }
        public string centralPointStreet { get; set; }
        public string centralPointHouseNumber { get; set; }
        public string centralPointPostalCode { get; set; }
        public string centralPointCity { get; set; }
        public string centralPointCountry { get; set; }
        public DateTime lastChangeDate { get; set; }
        public DateTime creationDate { get; set; }
    }

    // Rückantwort für die Aktuelle aktivierte Schnittstellenliste //
    public class activatedInterfacesResponse
    {

        /// <summary>
        /// On deserialization Newtonsoft matches keys to property names and falls back to a
        /// case-insensitive match, so suId also accepts SuId.
        /// </summary>
        public int suId { get; set; }
        public string suName { get; set; }
        public string suGln { get; set; }
        /// <summary>
        /// The same EdiDave and Extended types are used by existingAgreementsResponse, so changing
        /// them changes both responses.
        /// </summary>
        public EdiDave edi { get; set; }
        public Stock stock { get; set; }
        public Extended extended { get; set; }
    }

    public class Stock
    {
        /// <summary>
        /// These flags are bool here, while Stockcustomersettings has the same four names typed as
        /// int. The two types cannot be swapped without changing the JSON they accept.
        /// </summary>
        public bool stockData { get; set; }
        public bool dropShipping { get; set; }
        public bool orderSinglePair { get; set; }
        public bool realStockVisible { get; set; }
    }

    public class DAVEactivatedInterfacesResponseList
    {
        /// <summary>
        /// Root wrapper: the JSON object must carry the list under activatedInterfaces. A missing
        /// key leaves the array null, not empty.
        /// </summary>
        public activatedInterfacesResponse[] activatedInterfaces { get; set; }
    }


    // Rückantwort für die Aktuell bestehenden Vereinbarungsliste //
    public class existingAgreementsResponse
    {
        public int customerId { get; set; }
        public string customerName { get; set; }
        public int suId { get; set; }
        public string suName { get; set; }
        public string suGln { get; set; }
        /// <summary>
        /// Both values are plain ints. The code gives no range or meaning for them, so callers get
        /// back exactly what the service sent.
        /// </summary>
        public int sendDataFrom { get; set; }
        public int firstAgreement { get; set; }
        public EdiDave edi { get; set; }
        public Extended extended { get; set; }
        public Additions additions { get; set; }
        /// <summary>
        /// Each nested object is null when its key is absent, so readers must null-check before
        /// reaching edi.slsrpt and similar members.
        /// </summary>
        public Stockcustomersettings stockCustomerSettings { get; set; }
    }

    public class EdiDave
    {
        /// <summary>
        /// Each sub-object holds its own active flag. Only SlsrptDave carries a second flag,
        /// sendNoSalePrice.
        /// </summary>
        public SlsrptDave slsrpt { get; set; }
        public Invrpt invrpt { get; set; }
        public Invrptu invrptu { get; set; }
        public Ordrsp ordrsp { get; set; }
        public Desadv desadv { get; set; }
        public Orders orders { get; set; }
        public Invoic invoic { get; set; }
    }
        
    public class SlsrptDave
    {
        public bool active { get; set; }
        public bool sendNoSalePrice { get; set; }
    }

    public class Invrpt
    {
        public bool active { get; set; }
    }

    public class Invrptu
    {
        public bool active { get; set; }
    }

    public class Ordrsp
    {
        public bool active { get; set; }
    }

    public class Desadv
    {
        public bool active { get; set; }
    }

    public class Orders
    {
        public bool active { get; set; }
    }

    public class Invoic
    {
        public bool active { get; set; }
    }

    public class Extended
    {
        /// <summary>
        /// The two members are separate one-flag objects, so a flag reads as extended.hqPic.active.
        /// </summary>
        public Extendedpridata extendedPriData { get; set; }
        public Hqpic hqPic { get; set; }
    }

    public class Extendedpridata
    {
        public bool active { get; set; }
    }

    public class Hqpic
    {
        public bool active { get; set; }
    }

    public class Additions
    {
        public bool useSeparateGlnsVL { get; set; }
        /// <summary>
        /// Store id lists arrive as JSON arrays of numbers. An absent key leaves them null, while
        /// an empty JSON array gives a zero-length array.
        /// </summary>
        public int[] agreementStoresToRetailer { get; set; }
        public int[] agreementStoresToSupplier { get; set; }
        public int slsInvToSupplierBy { get; set; }
        public int ordersToSupplierBy { get; set; }
    }

    public class Stockcustomersettings
    {
        /// <summary>
        /// Flags stored as int, not bool. A value such as 1 or 0 arrives unchanged and is not
        /// converted to true or false.
        /// </summary>
        public int realStockVisible { get; set; }
        public int stockData { get; set; }
        public int dropShipping { get; set; }
        public int orderSinglePair { get; set; }
        public int hasLiveStock { get; set; }
    }

    public class DAVEexistingAgreementsResponseList
    {
       /// <summary>
       /// Root wrapper whose single key existingAgreements holds the agreement array.
       /// </summary>
       public existingAgreementsResponse[] existingAgreements { get; set; }
    }


    // Rückantwort für die Bestandsabfrage



    public class StocksQueryResponse
    {
        /// <summary>
        /// The status block and the result array sit side by side, so a response can carry a status
        /// while stocksQueryResult is null or empty.
        /// </summary>
        public Status status { get; set; }
        public Stocksqueryresult[] stocksQueryResult { get; set; }
    }

    public class Status
    {
        public string code { get; set; }
        public string message { get; set; }
    }

    public class Stocksqueryresult
    {
        public string gtin { get; set; }
        /// <summary>
        /// Per-item flag from the service. The class itself does no quantity comparison.
        /// </summary>
        public bool requestedQuantityFulfillable { get; set; }
        public int type { get; set; }
        public int stockTrafficLight { get; set; }
        /// <summary>
        /// Quantity and timestamp are kept as text. Any number or time arithmetic needs the caller
        /// to parse them first.
        /// </summary>
        public string quantity { get; set; }
        public string timestamp { get; set; }
        /// <summary>
        /// The assortment and single-pair entries share the parent's gtin, type, light, quantity
        /// and timestamp fields but have no nested lists of their own.
        /// </summary>
        public Availablearticlecolorassortment[] availableArticleColorAssortments { get; set; }
        public Availablearticlecolorsinglepair[] availableArticleColorSinglePairs { get; set; }
    }

    public class Availablearticlecolorassortment
    {
        public string gtin { get; set; }
        public int type { get; set; }
        public int stockTrafficLight { get; set; }
        public string quantity { get; set; }
        public string timestamp { get; set; }
    }

    public class Availablearticlecolorsinglepair
    {
        public string gtin { get; set; }
        public int type { get; set; }
        public int stockTrafficLight { get; set; }
        public string quantity { get; set; }
        public string timestamp { get; set; }
    }



    // Rückantwort für die Lieferantengesamtbestandsabfrage

    public class stockCheckSupplierResponse
    {
        public string suGln { get; set; }
        public string suName { get; set; }

        /// <summary>
        /// Article entries for one supplier, identified by suGln and suName above.
        /// </summary>
        public stockCheckSupplierObject[] articles { get; set; } 
    }

    public class stockCheckSupplierObject
    {    
        public int artId { get; set; }
        public int eccId { get; set; }
        public string ean { get; set; }
        public string labelSize { get; set; }
        public string spoccSize { get; set; }
        public int stockDate { get; set; }
        /// <summary>
        /// Boolean is the same type as bool. Absent keys leave both flags false.
        /// </summary>
        public Boolean stockIsEnough { get; set; }
        public Boolean suHasNoRealQuantity { get; set; }
        /// <summary>
        /// Same name and type as postCheckEanBody.quantityToCheck, the other body that pairs an ean
        /// with a quantity.
        /// </summary>
        public int quantityToCheck { get; set; }
    }


    // Rückantwort für die reine EAS Farbliste //

    public class eascolorObject
    {
        /// <summary>
        /// Here id is a string, while eCommerceCategoryObject and the needle lookups use int. JSON
        /// with a numeric id still fills this string, but a non-numeric id would fail on the
        /// int-typed classes.
        /// </summary>
        public string id { get; set; }
        public string value { get; set; }
    }

    // Rückantwort für die reine eCommerceCategory Liste //
    public class eCommerceCategoryObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    // Rückantwort für die EDI Informationen der Lieferanten //
    public class supplierEdiInfoObject
    {
        /// <summary>
        /// A flat set of seven bools, where EdiDave holds the same seven names as separate objects
        /// that each carry an active flag.
        /// </summary>
        public Boolean slsrpt { get; set; }
        public Boolean invrpt { get; set; }
        public Boolean invrptu { get; set; }
        public Boolean ordrsp { get; set; }
        public Boolean desadv { get; set; }
        public Boolean orders { get; set; }
        public Boolean invoic { get; set; }
    }


    // Rückantwort für die fashionTypeObject //
    public class fashiontypeObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }

    // Rückantwort für fastenerObject //
    public class fastenerObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }

    //Rückantwort für das genderObject //
    public class genderObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }

    // Rückantwort für die MarketPlacesReference //
    public class marketPlace
    {
        /// <summary>
        /// Read through id and name rather than id and value, unlike the other lookup shapes in
        /// this file.
        /// </summary>
        public int id { get; set; }
        public string name { get; set; }
    }


    // STOCK //


    public class globalStock_RestReponse_Content
    {
        /// <summary>
        /// A public field rather than a property. Newtonsoft still serializes and fills it, because
        /// it handles public fields by default.
        /// </summary>
        public String message;
    }
    public class articleChannel
    {
        public int custArtId { get; set; }
        /// <summary>
        /// Uses List rather than an array, so callers can append channels before serializing.
        /// postArticleReqBody uses the same objectArtChannels type.
        /// </summary>
        public List<objectArtChannels> channels { get; set; }
    }
    public class getArticleDataUniversal
    {
        /// <summary>
        /// A string here, while articleChannel.custArtId is an int. Values moved between the two
        /// need conversion.
        /// </summary>
        public string custArtId { get; set; }
        public int custArtEccId { get; set; }
        public string custArtNumber { get; set; }
        public string custArtManufacturerArticleNo { get; set; }
        public string custArtColorName { get; set; }
        public string custArtMaterial { get; set; }
        public int custArtEasGroup { get; set; }
        public int custArtSeasonEcc { get; set; }

        public getArticleDataUniversal_Supplier supplier { get; set; }
        /// <summary>
        /// Each size carries its own price triple and an optional stock block. The supplier object
        /// above is shared by all sizes.
        /// </summary>
        public getArticleDataUniversal_Size[] sizes { get; set; }

    }

    public class getArticleDataUniversal_Size
    {
        public string artId { get; set; }
        public string custArtId { get; set; }
        public int custSizeId { get; set; }
        public int custSizeSortId { get; set; }
        public string custLabelSize { get; set; }
        /// <summary>
        /// Sizes hold several parallel identifiers, from custSizeId to spoccSizeId. The class does
        /// not link or check them against each other.
        /// </summary>
        public int custWorkSize { get; set; }
        public string ean { get; set; }
        public int spoccSizeId { get; set; }
        public string spoccSize { get; set; }
        public double retailPrice { get; set; }
        public double targetPrice { get; set; }
        public double recommendedRetailPrice { get; set; }

        /// <summary>
        /// Null when the response has no stock key for this size, so reaching ownStores needs a
        /// null check first.
        /// </summary>
        public getArticleDataUniversal_Size_Stock stock { get; set; }

    }
    
    public class getArticleDataUniversal_Size_Stock
    {
        public getArticleDataUniversal_Size_Stock_Ownstore[] ownStores { get; set; }
    }
    public class getArticleDataUniversal_Size_Stock_Ownstore
    {
        public int storeId { get; set; }
        public int storeNumber { get; set; }
        /// <summary>
        /// Two separate quantities per store, both int. The code derives neither one from the
        /// other.
        /// </summary>
        public int realQuantity { get; set; }
        public int indicatedQuantity { get; set; }
    }
    
    public class getArticleDataUniversal_Supplier
    {
        public int id { get; set; }
        public int eccId { get; set; }
        public string shortcut { get; set; }
    }
    
    public class objectArtChannels
    {
        public int channelId { get; set; }
        public bool active { get; set; }
        /// <summary>
        /// Plain integer ids in a List. Nothing here checks them against the marketPlace lookup.
        /// </summary>
        public List<int> marketplaces { get; set; }
    }

    public class assistantData
    {
        public int assistantId { get; set; }
        public int storeNumber { get; set; }
        public string firstName { get; set; }
        public string lastName { get; set; }
        public string gender { get; set; }
        public string initials { get; set; }
        /// <summary>
        /// The active state is an int, not a bool, in both assistantData and getAssistantData.
        /// </summary>
        public int active { get; set; }
    }
    public class assistantPostReqRetailer
    {
        /// <summary>
        /// Sent next to the assistant array. The class only carries the flag; what the service does
        /// with it is not shown.
        /// </summary>
        public Boolean reset { get; set; }
        public assistantData[] assistants { get; set; }
    }

    public class globalStock_Result
    {
        /// <summary>
        /// The fields start as failure, status 0, no exception and no content, so getProtText
        /// reports failure until the caller assigns real values.
        /// </summary>
        public Boolean bSuccess = false;
        /// <summary>
        /// 0 is not a named HttpStatusCode member, so until it is set getProtText prints the digit
        /// 0 instead of a status name.
        /// </summary>
        public HttpStatusCode iStatusCode = 0;
        public Exception oException = null;
        public String strContent = null;

        /// <summary>
        /// Builds a multi-line report with lines joined by CRLF. Success and status are always
        /// present, and the exception and content lines are added only when those fields are
        /// non-null. For example, false, NotFound, no exception and content "x" gives "Success:
        /// False\r\nStatusCode: NotFound\r\nContent: x".
        /// </summary>
        public string getProtText()
        {
            String strOut;
            strOut = String.Format("Success: {0}\r\nStatusCode: {1}", this.bSuccess, this.iStatusCode);
            // Uses Exception.ToString, so the line holds the exception type, message and stack
            // trace, not only the message.
            strOut += oException != null ? String.Format("\r\nException: {0}", this.oException.ToString()) : "";
            // Content is added unchanged. An empty string still adds an empty Content line, and
            // only null leaves the line out.
            strOut += strContent != null ? String.Format("\r\nContent: {0}", this.strContent) : "";

            return strOut;
        } 
    }


    public class getAssistantData
    {
        /// <summary>
        /// Same fields as assistantData plus customerId and two change timestamps, which makes it a
        /// shape for reading records rather than posting them.
        /// </summary>
        public int customerId { get; set; }
        public int assistantId { get; set; }
        public int storeNumber { get; set; }
        public string gender { get; set; }
        public string firstName { get; set; }
        public string lastName { get; set; }
        public string initials { get; set; }
        public int active { get; set; }
        public DateTime creDate { get; set; }
        public DateTime lastChgDate { get; set; }
    }

    public class priceArticleCugSizeReqBodyRetailer
    {
        public int customerSizeId { get; set; }
        /// <summary>
        /// Size entries under a cug carry two prices, while store size entries carry three other
        /// prices. The two item types are not interchangeable.
        /// </summary>
        public double priceToConsumer { get; set; }
        public double priceToRetailer { get; set; }
    }
    public class priceArticleStoreReqBodyRetailer
    {
        public int customerStoreId { get; set; }
        /// <summary>
        /// Each store entry lists per-size price items keyed by customerSizeId.
        /// </summary>
        public priceArticleStoreSizeReqBodyRetailer[] items { get; set; }
    }
    public class priceArticleStoreSizeReqBodyRetailer
    {
        public int customerSizeId { get; set; }
        public double retailPrice { get; set; }
        public double targetPrice { get; set; }
        public double recommendedRetailPrice { get; set; }
    }

    public class getStoreDataBody
    {
        public int customer { get; set; }
        /// <summary>
        /// One customer number with its store array. Each store's storeNumber is a string here but
        /// an int in postStoreDataBody.
        /// </summary>
        public getStoreDataBodyStore[] stores { get; set; }
    }

    public class getStoreDataBodyStore
    {
        public int storeId { get; set; }
        public string storeNumber { get; set; }
        public string gln { get; set; }
        public string name { get; set; }
        public string shortname { get; set; }
        public string street { get; set; }
        public string housenumber { get; set; }
        public string postalcode { get; set; }
        public string city { get; set; }
        public string country { get; set; }
        public string currency { get; set; }
        public string notation { get; set; }
        public int salesArea { get; set; }
        public string area { get; set; }
        public string phone { get; set; }
        public string email { get; set; }
    }

    public class getSupplierDataBody
    {
        public int customerId { get; set; }
        public int custSupplierId { get; set; }
        public string custSupplierGln { get; set; }
        public int custSupplierEccId { get; set; }
        public string custSupplierShortName { get; set; }
        public string custSupplierCity { get; set; }
        public string custSupplierCountry { get; set; }
        public string custSupplierPostalCode { get; set; }
        /// <summary>
        /// Typed as object, so it takes any JSON value. Newtonsoft gives a string or number for
        /// primitive values and a token object for nested ones, so callers must check the runtime
        /// type.
        /// </summary>
        public object custSupplierHouseNo { get; set; }
        public object custSupplierStreet { get; set; }
        /// <summary>
        /// Parsed DateTime values. A JSON null here throws during deserialization.
        /// </summary>
        public DateTime creDate { get; set; }
        public DateTime lastChgDate { get; set; }
    }

    public class heeltypeObject
    {
        public string id { get; set; }
        public string value { get; set; }
    }

    public class imagesObject
    {
        public string source { get; set; }
        /// <summary>
        /// Marks each image source. The nested media entries carry their own own flag.
        /// </summary>
        public bool own { get; set; }
        public int count { get; set; }
        public int heightMain { get; set; }
        public int widthMain { get; set; }
        public mediaObject[] media { get; set; }
        /// <summary>
        /// The property name starts with a capital, so it serializes under the key PixelSizes. On
        /// deserialization a lowercase pixelSizes key still matches through the case-insensitive
        /// fallback.
        /// </summary>
        public pixelSizes PixelSizes { get; set; }
    }

    public class imagesResponseObject
    {
        public int artHeadId { get; set; }
        public int artVariantId { get; set; }
        public int eccId { get; set; }
        public string brand { get; set; }
        public string model { get; set; }
        public string mfArticleHead { get; set; }
        public string articleName { get; set; }
        public int imgId { get; set; }
        /// <summary>
        /// One article variant can hold several image sources, each with its own media list.
        /// </summary>
        public imagesObject[] images { get; set; }
        public string ean { get; set; }
    }

    public class lineIdParcelObj
    {
        /// <summary>
        /// Pairs a sales order line number with a barcode string.
        /// </summary>
        public int salesOrderLineNumber { get; set; }
        public string custBarcode { get; set; }
    }

    public class mediaObject
    {
        public string tagSpocc { get; set; }
        public string source { get; set; }
        public bool own { get; set; }
        public bool wwsImage { get; set; }
        public int imageHeight { get; set; }
        public int imageWidth { get; set; }
        public int imageAzimuth { get; set; }
        public int imageElevation { get; set; }
        public string sortKey360 { get; set; }
        public string file { get; set; }
        public string originalFilename { get; set; }
        public bool pngExists { get; set; }
        /// <summary>
        /// Image dimensions and angles are ints. The timestamps below stay strings and are never
        /// parsed into DateTime.
        /// </summary>
        public int imageSample { get; set; }
        public string creationDate { get; set; }
        public string lastChangeDate { get; set; }
    }

    public class needleAdvertisingObject
    {
        /// <summary>
        /// The needle lookups all share one shape, an int id and a string value, as separate types
        /// with no common base.
        /// </summary>
        public int id { get; set; }
        public string value { get; set; }
    }
    public class needleArticleTypeObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    public class needleBrandObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    public class needleCategoryObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }
    public class needleColorObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    public class needleMaterialObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    public class needlePrimaryCategoryObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }
        
    public class needleUsageStyleObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }




    public class origincountryObject
    {
        /// <summary>
        /// Uses a string id, like the other string-keyed lookups in this file.
        /// </summary>
        public string id { get; set; }
        public string value { get; set; }
    }

    public class postArticleReqBody
    {
        /// <summary>
        /// The top-level body for one article. It nests attributes, channels and sizes, and an
        /// absent list serializes as null under the default settings.
        /// </summary>
        public int articleId { get; set; }
        public Boolean active { get; set; }
        public string artNumber { get; set; }
        public int artEccId { get; set; }
        public string artManufacturerArticleNo { get; set; }
        public int artManufacturerId { get; set; }
        public int artSupplierId { get; set; }
        public string artDescription { get; set; }
        public string artModel { get; set; }
        public string artColorCode { get; set; }
        public string artColorName { get; set; }
        public string artBrand { get; set; }
        public string artMaterial { get; set; }
        public int artEasColor { get; set; }
        public int artEasGroup { get; set; }
        public int artSeasonEcc { get; set; }
        public List<objectAttribute> attributes { get; set; }
        public List<objectArtChannels> channels { get; set; }

        /// <summary>
        /// Size is this file's own type in the TorveRo namespace, with six fields.
        /// </summary>
        public List<Size> sizes { get; set; }
    }

    public class objectAttribute
    {
        public string groupId { get; set; }
        public string groupName { get; set; }
        /// <summary>
        /// A jagged array, so the JSON holds an array of string arrays per attribute group, and the
        /// inner arrays may differ in length.
        /// </summary>
        public string[][] values { get; set; }
    }

    public class postArticleReqBodyList
    {
        /// <summary>
        /// Wraps many article bodies under the single key positions.
        /// </summary>
        public postArticleReqBody[] positions { get; set; }
    }

    public class Size
    {
        public int sizeId { get; set; }
        public int workSize { get; set; }
        public int sortId { get; set; }
        public string displaySize { get; set; }
        public string labelSize { get; set; }
        public string ean { get; set; }
    }

    public class postPriceDataBody
    {
        /// <summary>
        /// A reset-flag header followed by the per-article price data. Each article splits into
        /// store prices and cug prices.
        /// </summary>
        public Priceupdateinfo priceUpdateInfo { get; set; }
        public Pricedata[] pricedata { get; set; }
    }

    public class priceArticleCugReqBodyRetailer
    {
        /// <summary>
        /// Identifies the cug by spoccCugId, not by a customer store id.
        /// </summary>
        public int spoccCugId { get; set; }
        public priceArticleCugSizeReqBodyRetailer[] items { get; set; }
    }

    public class Pricedata
    {
        public int customerArticleId { get; set; }
        public priceArticleStoreReqBodyRetailer[] stores { get; set; }
        public priceArticleCugReqBodyRetailer[] cugs { get; set; }
    }
        

    public class parcelInfoReqBody
    {
       public int parcelId { get; set; }
       /// <summary>
       /// parcelType and carrier are strings in this request shape but ints in
       /// responseGetAvailableShippingInfos, so values cannot be copied across unchanged.
       /// </summary>
       public string parcelType { get; set; }
       public string carrier { get; set; }
       public int weight { get; set; }
       public int length { get; set; }
       public int width { get; set; }
       public int height { get; set; }
    }

    public class shippingChannelReqBodyList
    {
        /// <summary>
        /// Wraps parcel entries under the key parcelInfoBody.
        /// </summary>
        public parcelInfoReqBody[] parcelInfoBody{ get; set; }
    }

    public class periodObject
    {
        public int idx { get; set; }
        /// <summary>
        /// Start and end dates stay strings, and nothing here checks their order or format.
        /// </summary>
        public string startDate { get; set; }
        public string endDate { get; set; }
    }

    public class pixelSizes
    {
        /// <summary>
        /// A C# name cannot start with a digit, hence the leading underscore. With no renaming
        /// attribute, each property binds to a JSON key spelled with the underscore.
        /// </summary>
        public string _64 { get; set; }
        public string _150 { get; set; }
        public string _300 { get; set; }
        public string _960 { get; set; }
        public string original { get; set; }
    }

    public class postCheckEanBody
    {
        public string ean { get; set; }
        public int quantityToCheck { get; set; }
    }

    public class Priceupdateinfo
    {
        /// <summary>
        /// Two reset flags sent with the body, with the same shape as Stockupdateinfo.
        /// </summary>
        public Boolean articleReset { get; set; }
        public Boolean storeReset { get; set; }
    }

    public class Stockdata
    {
        public int customerArticleId { get; set; }
        /// <summary>
        /// Stock posts nest article, then store, then size item, each level keyed by a customer id.
        /// </summary>
        public Store[] stores { get; set; }
    }

    public class Stockupdateinfo
    {
        public Boolean articleReset { get; set; }
        public Boolean storeReset { get; set; }
    }

    public class Store
    {
        public int customerStoreId { get; set; }
        public Item[] items { get; set; }
    }

    public class Item
    {
        public int customerSizeId { get; set; }
        public int indicatedQuantity { get; set; }
        /// <summary>
        /// Each item carries both quantities and five prices. Omitted numbers serialize as 0, not
        /// as absent keys.
        /// </summary>
        public int realQuantity { get; set; }
        public double retailPrice { get; set; }
        public double targetPrice { get; set; }
        public double recommendedRetailPrice { get; set; }
        public double priceToConsumer { get; set; }
        public double priceToRetailer { get; set; }
    }

    public class postRetailerStockBody
    {
        /// <summary>
        /// The reset flags travel once per body and apply alongside the whole stockdata array.
        /// </summary>
        public Stockupdateinfo stockUpdateInfo { get; set; }
        public Stockdata[] stockdata { get; set; }
    }

    public class postStoreDataBody
    {
        public int storeId { get; set; }
        /// <summary>
        /// Active and storeLocationType are ints here, while storeNumber is an int unlike the
        /// string in getStoreDataBodyStore.
        /// </summary>
        public int active { get; set; }
        public int storeNumber { get; set; }
        public string storeGln { get; set; }
        public string storeName { get; set; }
        public string storeShortText { get; set; }
        public string storeCountry { get; set; }
        public string storeCurrency { get; set; }
        public string storeCity { get; set; }
        public string storePostalCode { get; set; }
        public string storeStreet { get; set; }
        public string storeHouseNo { get; set; }
        public string storePhone { get; set; }
        public string storeEMail { get; set; }
        public string storeNotation { get; set; }
        public int storeSalesArea { get; set; }
        public string storeArea { get; set; }
        public int storeLocationType { get; set; }
        public Deliverydata deliveryData { get; set; }
    }

    public class Deliverydata
    {
        public Boolean consumerDelivery { get; set; }
        public int deliveryDays { get; set; }
        public int deliveryDaysLatest { get; set; }
        public int deliveryDaysEarliest { get; set; }
        /// <summary>
        /// Delivery day counts and shipping costs are whole ints, so a fractional cost cannot be
        /// expressed.
        /// </summary>
        public int shippingCosts { get; set; }
        /// <summary>
        /// Dispatch days are a plain int array, and an absent key leaves it null.
        /// </summary>
        public int[] dispatchDays { get; set; }
    }

    public class postSupplierDataBody
    {
        public int customerSupplierId { get; set; }
        public int customerSupplierEccId { get; set; }
        public string customerSupplierShortName { get; set; }
        public string customerSupplierGln { get; set; }
        public string customerSupplierCountry { get; set; }
        public string customerSupplierCity { get; set; }
        public string customerSupplierPostalCode { get; set; }
        public string customerSupplierStreet { get; set; }
        public string customerSupplierHouseNo { get; set; }
    }

    public class supplierPricatInfoObject
    {
        /// <summary>
        /// The pricat indicators are ints rather than bools, and lastChg, lastSeason and countries
        /// stay raw strings.
        /// </summary>
        public int existsOwnPrivatePricat { get; set; }
        public int hasPrivatePricat { get; set; }
        public int hasPublicPricat { get; set; }
        public int seasonal { get; set; }
        public int seasonStandard { get; set; }
        public string lastChg { get; set; }
        public string lastSeason { get; set; }
        public string countries { get; set; }
    }


    public class ProductGroup
    {
        /// <summary>
        /// A group number with its layer and a text definition, all taken as sent.
        /// </summary>
        public int productGroup { get; set; }
        public int productGroupLayer { get; set; }
        public string productGroupDefinition { get; set; }
    }

    public class productTypeObject
    {
        public int id { get; set; }
        public string value { get; set; }
    }

    public class responseGetAvailableShippingInfos
    {
        /// <summary>
        /// Every field is an int, including parcelType and carrier, unlike the string fields in
        /// parcelInfoReqBody.
        /// </summary>
        public int salesChannelId { get; set; }
        public int parcelId { get; set; }
        public int parcelType { get; set; }
        public int carrier { get; set; }
        public int weight { get; set; }
        public int length { get; set; }
        public int width { get; set; }
        public int height { get; set; }
    }

    public class responseGetAvailableShippingInfosList
    {
        /// <summary>
        /// Wraps the shipping info entries under the key responseAvailableShippingInfos.
        /// </summary>
        public responseGetAvailableShippingInfos[] responseAvailableShippingInfos { get; set; }
    }

    public class responseGetAvailableStores
    {
        /// <summary>
        /// Store entries for one sales channel, each with a channel store id, a numeric store
        /// number and a display name.
        /// </summary>
        public int salesChannelId { get; set; }
        public int salesChannelStoreId { get; set; }
        public int custStoreNumber { get; set; }
        public string salesChannelStoreName { get; set; }
    }
}
