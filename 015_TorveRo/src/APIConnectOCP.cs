/*
 * Plain property-bag classes for the requests and responses of an article data service: addresses,
 * full and simple article records, paged article lists, per-country assortment rows with price
 * validity lists, attribute descriptors, bookmark requests and responses, and catalog filter
 * results. The classes hold no logic of their own and nest into one another. An
 * articleDataResponseList holds articleDataResponse items, each item holds an
 * assortmentObjectList, and its per-country arrays hold assortmentObject rows that carry their own
 * retail-price and prime-cost validity lists. Members that are never set keep the C# defaults: 0
 * for numbers and null for strings, arrays and lists. Consumers therefore cannot tell an absent
 * number from a real zero, and must null-check every reference before use.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using RestSharp;
using Newtonsoft.Json;
using RestSharp.Authenticators;
using RestSharp.Deserializers;
using RestSharp.Extensions;
using System.Windows.Forms;

namespace  TorveRo
{

    /// <summary>
    /// Simple Object to get the data (contact adress object)
    /// </summary>
    public class addressObj
    {
        /// <summary>
        /// Reference to search address information. Allowed values are: 'BILLING, 'RETURN', 'DELIVERY'
        /// </summary>
        public string addressType { get; set; }

        /// <summary>
        /// Reference to the consumple number becaus the search is for your own consumer only, it will be your own consumple number
        /// </summary>
        public int consumerId { get; set; }

        /// <summary>
        /// Address saluation
        /// </summary>
        public string salutation { get; set; }

        /// <summary>
        /// Address title
        /// </summary>
        public string title { get; set; }

        /// <summary>
        /// The address company
        /// </summary>
        public string company { get; set; }

        /// <summary>
        /// Address surname
        /// </summary>
        public string lastName { get; set; }

        /// <summary>
        /// Address first name
        /// </summary>
        public string firstName { get; set; }

        /// <summary>
        /// Address street
        /// </summary>
        public string street { get; set; }

        /// <summary>
        /// Address street number
        /// </summary>
        public string streetNumber { get; set; }

        /// <summary>
        /// Address country
        /// </summary>
        public string country { get; set; }

        /// <summary>
        /// Address post code
        /// </summary>
        public string postcode { get; set; }

        /// <summary>
        /// Address City
        /// </summary>
        public string town { get; set; }

        /// <summary>
        /// Address phone number
        /// </summary>
        public string phoneNumber { get; set; }

        /// <summary>
        /// Address  mobile phone number
        /// </summary>
        public string mobileNumber { get; set; }

        /// <summary>
        /// Address email address
        /// </summary>
        public string email { get; set; }
    }

    /// <summary>
    /// Result object containing all articel specific infromation of the request
    /// </summary>
    public class articleDataResponse
    {
        /// <summary>
        /// artHeadId and artVariantId are separate ints, so one record names both a head id and a
        /// variant id. Nothing here checks that the two belong together. An unset value reads as 0,
        /// which looks the same as a real id of 0.
        /// </summary>
        public int artHeadId { get; set; }

        public int artVariantId { get; set; }

        /// <summary>
        /// The su, mf and by blocks each pair an int id with a name and a GLN string. Keeping the
        /// GLN as a string preserves leading zeros: stored as a number, a value such as
        /// 0401234000005 would become 401234000005 and no longer match the text form.
        /// </summary>
        public int suId { get; set; }

        public string suName { get; set; }

        public string suGln { get; set; }

        public int mfId { get; set; }

        public string mfName { get; set; }

        public string mfGln { get; set; }

        public int byId { get; set; }

        public string byGln { get; set; }

        public string byName { get; set; }

        /// <summary>
        /// producer and supplier are ints of their own, apart from suId and mfId. The class never
        /// copies one into the other, so code that needs an id must pick the member it means
        /// instead of assuming the two agree.
        /// </summary>
        public int producer { get; set; }

        public int supplier { get; set; }

        public int sabuSorting1 { get; set; }

        public int sabuSorting2 { get; set; }

        /// <summary>
        /// shooksPicDate is an int, while deliveryFrom and the other members with date-like names
        /// below are strings. The two kinds cannot be compared without a conversion, and this class
        /// offers none.
        /// </summary>
        public int shooksPicDate { get; set; }

        public string shooksSeason { get; set; }

        public string mfArticleHead { get; set; }

        public string brand { get; set; }

        public string model { get; set; }

        public string articleName { get; set; }

        /// <summary>
        /// originCountry, articleType, heelType, fastener, shoeTip, shoeBottom, fashionType,
        /// productType, season, easColor, gender and usage are object references. Each stays null
        /// when not set, so reading a member of one without a null check throws
        /// NullReferenceException. Several of them have a string twin ending in Original beside
        /// them, and the class keeps no link between the pair.
        /// </summary>
        public origincountryObject originCountry { get; set; }

        public string customsTariffNumber { get; set; }

        /// <summary>
        /// isInFixedAssortment, nos and the group members accept any Int32 value. The class
        /// enforces no range, so callers must decide for themselves what an unexpected value such
        /// as 2 or -1 means.
        /// </summary>
        public int isInFixedAssortment { get; set; }

        public int nos { get; set; }

        public int bleGroup { get; set; }

        public int dtbGroup { get; set; }

        public int easGroup { get; set; }

        public int fedasGroup { get; set; }

        public int ermGroup { get; set; }

        /// <summary>
        /// width is a string, while shaftWidth and heelWidth are ints. Comparing width with the
        /// others needs a parse first, and a text that is not a number fails int.TryParse.
        /// </summary>
        public string width { get; set; }

        /// <summary>
        /// orderQuantity and package are ints with no lower bound here, so 0 or a negative value is
        /// stored unchanged. Any check that a quantity is positive has to happen where the value is
        /// used.
        /// </summary>
        public int orderQuantity { get; set; }

        public int package { get; set; }

        public string productLine { get; set; }

        public string projectName { get; set; }

        public string customsTariffNumDesc { get; set; }

        public articletypeObject articleType { get; set; }

        public int allSeason { get; set; }

        public int serialNo { get; set; }

        public int RFID { get; set; }

        public int bteGroup { get; set; }

        public string orgGroup { get; set; }

        public string orgGroupDesc { get; set; }

        /// <summary>
        /// shaftHeight, shaftWidth, heelWidth, heelHeight and verticalHeight are whole numbers with
        /// no unit in the type. A fractional measurement such as 2.5 cannot be held and must be
        /// scaled or rounded before it is assigned.
        /// </summary>
        public int shaftHeight { get; set; }

        public int shaftWidth { get; set; }

        public string shaftWidthType { get; set; }

        public heeltypeObject heelType { get; set; }

        public string heelTypeOriginal { get; set; }

        public int heelWidth { get; set; }

        public int heelHeight { get; set; }

        public fastenerObject fastener { get; set; }

        public string fastenerOriginal { get; set; }

        public shoetipObject shoeTip { get; set; }

        public string shoeTipOriginal { get; set; }

        public int verticalHeight { get; set; }

        public string absorptionFF { get; set; }

        public string absorptionHF { get; set; }

        public string toeBox { get; set; }

        public string technology { get; set; }

        public string technologySole { get; set; }

        public string technologyHeel { get; set; }

        public string function { get; set; }

        public int changeFootbed { get; set; }

        public int orthoticInsoles { get; set; }

        public int walkLearnShoe { get; set; }

        public shoebottomObject shoeBottom { get; set; }

        public string customMade { get; set; }

        /// <summary>
        /// height, length, volume and weight are ints as well, so the same limit applies: no unit
        /// is attached and no fraction survives. For example, 1.5 only fits once it is expressed in
        /// a smaller unit such as 15.
        /// </summary>
        public int height { get; set; }

        public int length { get; set; }

        public int volume { get; set; }

        public int weight { get; set; }

        public string quality { get; set; }

        public string qualityType { get; set; }

        public string hazardousGoods { get; set; }

        public string hazardousGoodsDesc { get; set; }

        public string sportartOriginal { get; set; }

        public fashiontypeObject fashionType { get; set; }

        public string fashionTypeOriginal { get; set; }

        public string packageUnit { get; set; }

        public string packageUnitDesc { get; set; }

        public string salesUnit { get; set; }

        public string salesUnitDesc { get; set; }

        public string shoeBottomOriginal { get; set; }

        public productTypeObject productType { get; set; }

        public string consumerUnit { get; set; }

        public int notOrderable { get; set; }

        public string shaftWidthTypeOriginal { get; set; }

        public string sabuBrand { get; set; }

        public string shaftFunction { get; set; }

        public string descriptionHead { get; set; }

        public string mfArticleNumber { get; set; }

        public int eccId { get; set; }

        public seasonObject season { get; set; }

        public string orgFabart { get; set; }

        public eascolorObject easColor { get; set; }

        public string colorCode { get; set; }

        public string colorName { get; set; }

        public int easMaterial { get; set; }

        public string materialName { get; set; }

        /// <summary>
        /// deliveryFrom, deliveryTo and the other From/To members are strings, not DateTime. No
        /// parsing or time zone handling happens here. Comparing two of them compares text, which
        /// orders correctly only when both use the same fixed-width layout; ordinally the text 9
        /// sorts after 10.
        /// </summary>
        public string deliveryFrom { get; set; }

        public string deliveryTo { get; set; }

        public string orgColor { get; set; }

        public int externVariantId { get; set; }

        public string supplierArtNo { get; set; }

        public string catalogArtNo { get; set; }

        public string customerArtNo { get; set; }

        public string shortDescription { get; set; }

        public string description { get; set; }

        public string orgSeason { get; set; }

        public string sabuCategory { get; set; }

        public string upperMaterial { get; set; }

        public string outerSole { get; set; }

        public string innerMaterial { get; set; }

        public string innerSole { get; set; }

        public string warmliningShaft { get; set; }

        public string warmliningCollar { get; set; }

        public string warmliningFootpart { get; set; }

        public string warmliningMainLining { get; set; }

        public string warmliningSocklining { get; set; }

        public int warmlining { get; set; }

        public string membrane { get; set; }

        public string heelMaterial { get; set; }

        public string age { get; set; }

        public genderObject gender { get; set; }

        public string trimming { get; set; }

        public string trimmingDesc { get; set; }

        public usageObject usage { get; set; }

        public string usageOriginal { get; set; }

        public int deliveryDays { get; set; }

        /// <summary>
        /// Each From/To pair is two independent strings. Nothing ensures that the From value is
        /// earlier than the To value, or that either is present, so an open or reversed range is
        /// passed on as received.
        /// </summary>
        public string orderFrom { get; set; }

        public string orderTo { get; set; }

        public string salestopFrom { get; set; }

        public string salestopTo { get; set; }

        public string extArtPublicizeFrom { get; set; }

        public string picPublicizeFrom { get; set; }

        public int notAvailable { get; set; }

        public string salesDistribution1 { get; set; }

        public string salesDistribution2 { get; set; }

        public string sizeRangeOriginal { get; set; }

        public string materialComposition { get; set; }

        public string genderOriginal { get; set; }

        /// <summary>
        /// media and images are arrays that stay null when no data is given, not empty. A foreach
        /// over either without a null check throws; using images ??
        /// Array.Empty&lt;imagesObject&gt;() avoids that.
        /// </summary>
        public mediaObject[] media { get; set; }

        public imagesObject[] images { get; set; }

        /// <summary>
        /// assortment is a single assortmentObjectList that holds per-country arrays, whereas
        /// setAssortments and fixAssortments are flat arrays of setFixAssortmentObject. Code
        /// walking all assortment data must therefore handle two different shapes.
        /// </summary>
        public assortmentObjectList assortment { get; set; }

        public setFixAssortmentObject[] setAssortments { get; set; }

        public setFixAssortmentObject[] fixAssortments { get; set; }

        /// <summary>
        /// orderPeriods and deliveryPeriods are arrays of periodObject that exist alongside the
        /// single orderFrom/orderTo and deliveryFrom/deliveryTo strings. The class does not keep
        /// the arrays and the single values consistent with each other.
        /// </summary>
        public periodObject[] orderPeriods { get; set; }

        public periodObject[] deliveryPeriods { get; set; }

        /// <summary>
        /// metalFreeMake, leatherFreeMake, insoleSuitableDGUV, finishingDGUV and
        /// passThroughProtection are plain ints. Like the other numeric members, an absent value
        /// reads as 0.
        /// </summary>
        public int metalFreeMake { get; set; }

        public int leatherFreeMake { get; set; }

        public int insoleSuitableDGUV { get; set; }

        public int finishingDGUV { get; set; }

        public int passThroughProtection { get; set; }

        public string brandOriginal { get; set; }

        public string articleTypeOriginal { get; set; }

        public int shoulderStrapLength { get; set; }

        public int handleLength { get; set; }

        public string protectionCapOriginal { get; set; }

        public string styleNo { get; set; }

        public string washingInstructions { get; set; }

        public int chemicalCleaning { get; set; }

        public int tumbleDryer { get; set; }

        public int bleaching { get; set; }

        public string safetyClass { get; set; }

        public string additionalSafetyRequirement { get; set; }

        public string isoNorm { get; set; }

        public int electroStaticDischargeShoe { get; set; }

        public string producerArtNo { get; set; }

        public string colorDesignOriginal { get; set; }

        /// <summary>
        /// eCommerceCategory and catalogName are arrays, so one article can carry several entries
        /// of each. Both are null when unset.
        /// </summary>
        public eCommerceCategoryObject[] eCommerceCategory { get; set; }

        public catalogNameObject[] catalogName { get; set; }

    }

    /// <summary>
    /// Contains the result information for an article search
    /// </summary>
    public class articleDataResponseList
    {
        /// <summary>
        /// The list's numeric members are independent ints. count is not computed from
        /// articles.Length, and page is not checked against pageTotal, so a page past the end, or a
        /// count larger than the array, is kept exactly as given.
        /// </summary>
        public int currentChangeIdTo { get; set; }

        public int page { get; set; }

        public int pageTotal { get; set; }

        public int count { get; set; }

        /// <summary>
        /// articles is null rather than empty when no array was assigned. With count 0 and articles
        /// null, articles.Length throws while count reads fine.
        /// </summary>
        public articleDataResponse[] articles { get; set; }
    }

    /// <summary>
    /// Combination of the standardized article data
    /// </summary>
    public class articleDataSimpleResponse
    {
        /// <summary>
        /// eccId has the same name and int type as articleDataResponse.eccId, so values from the
        /// simple and full shapes can be compared directly without conversion.
        /// </summary>
        public int eccId { get; set; }

        /// <summary>
        /// Id of the supplier
        /// </summary>
        public int suId { get; set; }

        /// <summary>
        /// Anme of the supplier
        /// </summary>
        public string suName { get; set; }

        /// <summary>
        /// GLN of the supplier
        /// </summary>
        public string suGln { get; set; }

        /// <summary>
        /// ID of the manufacturer
        /// </summary>
        public int mfId { get; set; }

        /// <summary>
        /// Name of the manufacturer
        /// </summary>
        public string mfName { get; set; }

        /// <summary>
        /// GLN of the manufacturer
        /// </summary>
        public string mfGln { get; set; }

        /// <summary>
        /// Article number of the manufacturer
        /// </summary>
        public string mfArticleNumber { get; set; }

        /// <summary>
        /// GS1 EAN/UPC, when a variant of an artilce is present
        /// </summary>
        public string ean { get; set; }

        /// <summary>
        /// Shoe size, when a variant of an artilce is present
        /// </summary>
        public string size { get; set; }
    }

    /// <summary>
    /// Standardized list article information
    /// </summary>
    public class articleDataSimpleResponseList
    {
        /// <summary>
        /// Reference to the atricle list
        /// </summary>
        public articleDataSimpleResponse[] article { get; set; }
    }

    /// <summary>
    /// Contains the response artould id uploaded image into the cloud
    /// </summary>
    public class articleImageId
    {

        /// <summary>
        /// imageId is an int, the same type as bookmarkArticlesReqBody.imageId, so the value can be
        /// assigned across without a cast.
        /// </summary>
        public int imageId { get; set; }
    }

    /// <summary>
    /// Article type
    /// </summary>
    public class articletypeObject
    {
        /// <summary>
        /// id is a string, not an int, so non-numeric ids are kept as is. Equality is a string
        /// comparison, which is case-sensitive with ==.
        /// </summary>
        public string id { get; set; }

        public string value { get; set; }
    }

    /// <summary>
    /// Child object which hold the correct assortment object for each country
    /// </summary>
    public class assortmentObject
    {
        /// <summary>
        /// ean and upc are strings, so a code such as 0012345678905 keeps its leading zeros. No
        /// check digit or length is validated here.
        /// </summary>
        public string ean { get; set; }

        public string size { get; set; }

        /// <summary>
        /// sortIdx is stored with each row, but the class itself never orders the array by it.
        /// </summary>
        public int sortIdx { get; set; }

        /// <summary>
        /// primeCost and retailPrice are doubles, while the validity entries below use float. A
        /// float carries about seven significant digits, so 123456.789 is stored as 123456.7890625.
        /// Copying between the two types can therefore change values that a double would hold more
        /// closely.
        /// </summary>
        public double primeCost { get; set; }

        public double retailPrice { get; set; }

        public string upc { get; set; }

        /// <summary>
        /// currency and currencyNTP are both currencyObject references and are set independently.
        /// Either can be null even when prices are present, so reading .id needs a null check.
        /// </summary>
        public currencyObject currency { get; set; }

        public currencyObject currencyNTP { get; set; }

        /// <summary>
        /// size1 to size5 each have a matching _code member, giving five independent text pairs.
        /// Nothing requires a code when a size is set, or the other way round.
        /// </summary>
        public string size1 { get; set; }

        public string size1_code { get; set; }

        public string size2 { get; set; }

        public string size2_code { get; set; }

        public string size3 { get; set; }

        public string size3_code { get; set; }

        public string size4 { get; set; }

        public string size4_code { get; set; }

        public string size5 { get; set; }

        public string size5_code { get; set; }

        public string wms { get; set; }

        public string wmsDesc { get; set; }

        /// <summary>
        /// displaySize, size, sizeOriginal and sizeCleared are four separate strings. None is
        /// derived from another, so changing one leaves the rest as they were.
        /// </summary>
        public string displaySize { get; set; }

        /// <summary>
        /// footLength is an int with no unit in the type, so fractions cannot be stored.
        /// </summary>
        public int footLength { get; set; }

        public string size_code { get; set; }

        public string sizeOriginal { get; set; }

        public string sizeCleared { get; set; }

        /// <summary>
        /// These validity collections are List&lt;T&gt; rather than arrays, unlike most collections
        /// here, so entries can be appended after creation. Both are null until assigned, and Add
        /// on a null list throws.
        /// </summary>
        public List<retailPriceValiditiesObj> retailPriceValidities { get; set; }

        public List<primeCostValiditiesObj> primeCostValidities { get; set; }


    }


    /// <summary>
    /// Currency object 
    /// </summary>
    public class currencyObject
    {
        /// <summary>
        /// id and value are both strings with no rule tying one to the other. An object can carry
        /// an id with an empty value, or the reverse.
        /// </summary>
        public string id { get; set; }

        public string value { get; set; }
    }

    /// <summary>
    /// retail Price Validities Details
    /// </summary>
    public class retailPriceValiditiesObj
    {

        /// <summary>
        /// retailPrice here is a float, narrower than the double in assortmentObject. validFrom and
        /// validTo are strings, so the validity range is neither parsed nor checked for order.
        /// </summary>
        public float retailPrice { get; set; }
        public string validFrom { get; set; }
        public string validTo { get; set; }

    }

    /// <summary>
    /// prime Cost Validities Details
    /// </summary>
    public class primeCostValiditiesObj
    {

        /// <summary>
        /// primeCost here is a float as well, with the same seven-digit precision limit. The same
        /// string-typed, unchecked validity range applies.
        /// </summary>
        public float primeCost { get; set; }
        public string validFrom { get; set; }
        public string validTo { get; set; }

    }

    /// <summary>
    /// Object holds the arrays with data for each country.
    /// </summary>
    public class assortmentObjectList
    {
        /// <summary>
        /// Each of the 23 two-letter members holds its own array. There is no indexer, so choosing
        /// a member by a code known only at run time needs an explicit switch or reflection. A
        /// member with no data stays null, not empty.
        /// </summary>
        public assortmentObject[] de { get; set; }

        public assortmentObject[] at { get; set; }

        public assortmentObject[] ch { get; set; }

        public assortmentObject[] be { get; set; }

        public assortmentObject[] cz { get; set; }

        public assortmentObject[] dk { get; set; }

        public assortmentObject[] ee { get; set; }

        public assortmentObject[] es { get; set; }

        public assortmentObject[] fi { get; set; }

        public assortmentObject[] fr { get; set; }

        public assortmentObject[] gb { get; set; }

        public assortmentObject[] hu { get; set; }

        public assortmentObject[] ie { get; set; }

        public assortmentObject[] ir { get; set; }

        public assortmentObject[] it { get; set; }

        public assortmentObject[] lu { get; set; }

        public assortmentObject[] nl { get; set; }

        public assortmentObject[] no { get; set; }

        public assortmentObject[] pl { get; set; }

        public assortmentObject[] ru { get; set; }

        public assortmentObject[] se { get; set; }

        public assortmentObject[] sk { get; set; }

        public assortmentObject[] us { get; set; }
    }

    /// <summary>
    /// Describes the available attributes and the supported file format for import (in articleDataSearchRequest and articleDataWriteRequest)
    /// </summary>
    public class attributObject
    {
        /// <summary>
        /// attrName holds the attribute's name as text. It is not tied by the compiler to any
        /// property of the other classes.
        /// </summary>
        public string attrName { get; set; }

        /// <summary>
        /// extendedField and layerIdx are ints, while layer beside them is a string. The class does
        /// not require layerIdx and layer to describe the same thing.
        /// </summary>
        public int extendedField { get; set; }

        public int layerIdx { get; set; }

        public string layer { get; set; }

        /// <summary>
        /// fieldType, fieldValueRequire, fieldValueRequireExport and fieldMaxLength are all
        /// strings. A length check must first parse fieldMaxLength with int.TryParse, and text that
        /// is not a number fails that parse.
        /// </summary>
        public string fieldType { get; set; }

        public string fieldValueRequire { get; set; }

        public string fieldValueRequireExport { get; set; }

        public string fieldMaxLength { get; set; }

        public string txt { get; set; }

        public string descriptionShort { get; set; }

        public string descriptionLong { get; set; }

        /// <summary>
        /// exportFieldSince is an int and, like the other ints, reads 0 when absent.
        /// </summary>
        public int exportFieldSince { get; set; }
    }

    /// <summary>
    /// Combination of attribute input with configuration and the supported file format for import.
    /// </summary>
    public class attributesResponse
    {
        /// <summary>
        /// One attributObject per field name, covering head-level members such as brand alongside
        /// assortment-level ones such as size, ean and primeCost. The set is not one-to-one with
        /// articleDataResponse: some names exist only here and some article members have no entry,
        /// so a lookup by name needs a null check.
        /// </summary>
        public attributObject suGln { get; set; }

        public attributObject suId { get; set; }

        public attributObject suName { get; set; }

        public attributObject mfId { get; set; }

        public attributObject mfName { get; set; }

        public attributObject mfGln { get; set; }

        public attributObject byGln { get; set; }

        public attributObject byId { get; set; }

        public attributObject byName { get; set; }

        public attributObject artHeadId { get; set; }

        public attributObject mfArticleHead { get; set; }

        public attributObject brand { get; set; }

        public attributObject model { get; set; }

        public attributObject articleName { get; set; }

        public attributObject originCountry { get; set; }

        public attributObject customsTariffNumber { get; set; }

        public attributObject isInFixedAssortment { get; set; }

        public attributObject nos { get; set; }

        public attributObject bleGroup { get; set; }

        public attributObject dtbGroup { get; set; }

        public attributObject easGroup { get; set; }

        public attributObject fedasGroup { get; set; }

        public attributObject ermGroup { get; set; }

        /// <summary>
        /// shoeWidth has an entry here but no matching member in articleDataResponse, which carries
        /// width instead.
        /// </summary>
        public attributObject shoeWidth { get; set; }

        public attributObject width { get; set; }

        public attributObject orderQuantity { get; set; }

        public attributObject package { get; set; }

        public attributObject metalFreeMake { get; set; }

        public attributObject leatherFreeMake { get; set; }

        public attributObject insoleSuitableDGUV { get; set; }

        public attributObject finishingDGUV { get; set; }

        public attributObject passThroughProtection { get; set; }

        public attributObject brandOriginal { get; set; }

        public attributObject productLine { get; set; }

        public attributObject projectName { get; set; }

        public attributObject customsTariffNumDesc { get; set; }

        public attributObject articleType { get; set; }

        public attributObject allSeason { get; set; }

        public attributObject serialNo { get; set; }

        public attributObject RFID { get; set; }

        public attributObject bteGroup { get; set; }

        public attributObject orgGroup { get; set; }

        public attributObject orgGroupDesc { get; set; }

        public attributObject shaftHeight { get; set; }

        public attributObject shaftWidth { get; set; }

        public attributObject shaftWidthType { get; set; }

        public attributObject heelType { get; set; }

        public attributObject heelTypeOriginal { get; set; }

        public attributObject heelWidth { get; set; }

        public attributObject heelHeight { get; set; }

        public attributObject fastener { get; set; }

        public attributObject fastenerOriginal { get; set; }

        public attributObject shoeTip { get; set; }

        public attributObject shoeTipOriginal { get; set; }

        public attributObject verticalHeight { get; set; }

        public attributObject absorptionFF { get; set; }

        public attributObject absorptionHF { get; set; }

        public attributObject toeBox { get; set; }

        public attributObject technology { get; set; }

        public attributObject technologySole { get; set; }

        public attributObject technologyHeel { get; set; }

        public attributObject function { get; set; }

        public attributObject changeFootbed { get; set; }

        public attributObject orthoticInsoles { get; set; }

        public attributObject walkLearnShoe { get; set; }

        public attributObject shoeBottom { get; set; }

        public attributObject customMade { get; set; }

        public attributObject height { get; set; }

        public attributObject length { get; set; }

        public attributObject volume { get; set; }

        public attributObject weight { get; set; }

        public attributObject quality { get; set; }

        public attributObject qualityType { get; set; }

        public attributObject hazardousGoods { get; set; }

        public attributObject hazardousGoodsDesc { get; set; }

        public attributObject sportart { get; set; }

        public attributObject sportartOriginal { get; set; }

        public attributObject fashionType { get; set; }

        public attributObject fashionTypeOriginal { get; set; }

        public attributObject packageUnit { get; set; }

        public attributObject packageUnitDesc { get; set; }

        public attributObject salesUnit { get; set; }

        public attributObject salesUnitDesc { get; set; }

        public attributObject shoeBottomOriginal { get; set; }

        public attributObject productType { get; set; }

        public attributObject consumerUnit { get; set; }

        public attributObject notOrderable { get; set; }

        public attributObject shaftWidthTypeOriginal { get; set; }

        public attributObject sabuBrand { get; set; }

        public attributObject shaftFunction { get; set; }

        public attributObject descriptionHead { get; set; }

        public attributObject articleTypeOriginal { get; set; }

        public attributObject shoulderStrapLength { get; set; }

        public attributObject handleLength { get; set; }

        public attributObject protectionCapOriginal { get; set; }

        public attributObject styleNo { get; set; }

        /// <summary>
        /// needleArticleType, needleBrand and the other needle-prefixed entries have no counterpart
        /// member in articleDataResponse.
        /// </summary>
        public attributObject needleArticleType { get; set; }

        public attributObject needleBrand { get; set; }

        public attributObject washingInstructions { get; set; }

        public attributObject chemicalCleaning { get; set; }

        public attributObject tumbleDryer { get; set; }

        public attributObject bleaching { get; set; }

        public attributObject suArticleNumber { get; set; }

        public attributObject mfArticleNumber { get; set; }

        public attributObject eccId { get; set; }

        public attributObject season { get; set; }

        public attributObject artVariantId { get; set; }

        public attributObject vpe { get; set; }

        public attributObject orgFabart { get; set; }

        public attributObject shortDescription { get; set; }

        public attributObject easColor { get; set; }

        public attributObject colorCode { get; set; }

        public attributObject colorName { get; set; }

        public attributObject easMaterial { get; set; }

        public attributObject materialName { get; set; }

        public attributObject deliveryFrom { get; set; }

        public attributObject deliveryTo { get; set; }

        public attributObject currency { get; set; }

        public attributObject orgColor { get; set; }

        public attributObject externVariantId { get; set; }

        public attributObject safetyClass { get; set; }

        public attributObject additionalSafetyRequirement { get; set; }

        public attributObject isoNorm { get; set; }

        /// <summary>
        /// The fedas-prefixed entries also appear only here; articleDataResponse carries fedasGroup
        /// but no fedasColor, fedasGender, fedasAgeGroup or fedasSizeGrid.
        /// </summary>
        public attributObject fedasColor { get; set; }

        public attributObject fedasGender { get; set; }

        public attributObject fedasAgeGroup { get; set; }

        public attributObject fedasSizeGrid { get; set; }

        public attributObject isOrderUnit { get; set; }

        public attributObject catalogName { get; set; }

        public attributObject shortDesc { get; set; }

        public attributObject seasonYear { get; set; }

        public attributObject supplierArtNo { get; set; }

        public attributObject catalogArtNo { get; set; }

        public attributObject customerArtNo { get; set; }

        public attributObject description { get; set; }

        public attributObject orgSeason { get; set; }

        public attributObject eCommerceCategory { get; set; }

        public attributObject upperMaterial { get; set; }

        public attributObject outerSole { get; set; }

        public attributObject innerMaterial { get; set; }

        public attributObject innerSole { get; set; }

        public attributObject warmliningShaft { get; set; }

        public attributObject warmliningCollar { get; set; }

        public attributObject warmliningFootpart { get; set; }

        public attributObject warmliningMainLining { get; set; }

        public attributObject warmliningSocklining { get; set; }

        public attributObject warmlining { get; set; }

        public attributObject membrane { get; set; }

        public attributObject heelMaterial { get; set; }

        public attributObject age { get; set; }

        public attributObject gender { get; set; }

        public attributObject trimming { get; set; }

        public attributObject trimmingDesc { get; set; }

        public attributObject usage { get; set; }

        public attributObject usageOriginal { get; set; }

        public attributObject deliveryDays { get; set; }

        public attributObject orderFrom { get; set; }

        public attributObject orderTo { get; set; }

        public attributObject salestopFrom { get; set; }

        public attributObject salestopTo { get; set; }

        public attributObject extArtPublicizeFrom { get; set; }

        public attributObject picPublicizeFrom { get; set; }

        public attributObject images { get; set; }

        public attributObject notAvailable { get; set; }

        public attributObject salesDistribution1 { get; set; }

        public attributObject salesDistribution2 { get; set; }

        public attributObject sizeRangeOriginal { get; set; }

        public attributObject materialComposition { get; set; }

        public attributObject genderOriginal { get; set; }

        public attributObject electroStaticDischargeShoe { get; set; }

        public attributObject needlePrimaryCategory { get; set; }

        public attributObject needleCategory { get; set; }

        public attributObject producerArtNo { get; set; }

        public attributObject colorDesignOriginal { get; set; }

        public attributObject needleMaterial { get; set; }

        public attributObject needleColor { get; set; }

        public attributObject needleUsageStyle { get; set; }

        public attributObject needleAdvertising { get; set; }

        /// <summary>
        /// From here the entries mirror assortmentObject members such as size, sortIdx, ean and the
        /// size1 to size5 pairs, so one attributesResponse describes both head and per-size data.
        /// </summary>
        public attributObject size { get; set; }

        public attributObject sortIdx { get; set; }

        public attributObject currencyNTP { get; set; }

        public attributObject ean { get; set; }

        public attributObject upc { get; set; }

        public attributObject primeCost { get; set; }

        public attributObject retailPrice { get; set; }

        public attributObject sizeOriginal { get; set; }

        public attributObject sizeCleared { get; set; }

        public attributObject size1 { get; set; }

        public attributObject size1_code { get; set; }

        public attributObject size2 { get; set; }

        public attributObject size2_code { get; set; }

        public attributObject size3 { get; set; }

        public attributObject size3_code { get; set; }

        public attributObject size4 { get; set; }

        public attributObject size4_code { get; set; }

        public attributObject size5 { get; set; }

        public attributObject size5_code { get; set; }

        public attributObject wms { get; set; }

        public attributObject wmsDesc { get; set; }

        public attributObject displaySize { get; set; }

        public attributObject footLength { get; set; }

        public attributObject size_code { get; set; }

        /// <summary>
        /// insideLength, insideHeight, insideWidth, orderQuantitySku and lotSizesSku have no
        /// matching member in the article or assortment classes declared here.
        /// </summary>
        public attributObject insideLength { get; set; }

        public attributObject insideHeight { get; set; }

        public attributObject insideWidth { get; set; }

        public attributObject orderQuantitySku { get; set; }

        public attributObject lotSizesSku { get; set; }
    }


    /// <summary>
    /// Container for a bookmark request containing all information to create a new bookmark
    /// </summary>
    public class bookmarkArticlesReqBody
    {
        /// <summary>
        /// Unique id of the application, if the request is not send from the buiness application use appId 0.
        /// </summary>
        public int appId { get; set; }

        /// <summary>
        /// Comment for the bookmark
        /// </summary>
        public string comment { get; set; }

        /// <summary>
        /// Id of the iamge uploaded to the cloud
        /// </summary>
        public int imageId { get; set; }

        /// <summary>
        /// Container of the article that should be bookmarked
        /// </summary>
        public searchArticleReqBody articleInfos { get; set; }
    }

    /// <summary>
    ///Container for a articles bookmark response.
    /// </summary>
    public class bookmarkArticlesResponse
    {
        /// <summary>
        ///Id of the suppliers system
        /// </summary>
        public int appId { get; set; }

        /// <summary>
        /// Reference to a list link of bookmarked artikels for each search term
        /// </summary>
        public bookmarkedArticlesObject[] bookmarkedArticles { get; set; }
    }

    /// <summary>
    /// Bookmarks required by the users.
    /// </summary>
    public class bookmarkArticlesResponseList
    {
        /// <summary>
        /// Reference to a link of bookmarked artikels for each search term in the shopping cart
        /// </summary>
        public bookmarkArticlesResponse[] bookmarkedListArticle { get; set; }
    }

    /// <summary>
    /// Contains information about reference added to the consumer application
    /// </summary>
    public class bookmarkedArticlesObject
    {
        /// <summary>
        /// Contains the search request of the submitted artilce
        /// </summary>
        public searchArticleReqBody submittedArticleInfos { get; set; }

        /// <summary>
        /// Contains a customer comment
        /// </summary>
        public string comment { get; set; }

        /// <summary>
        /// Container of response information from the search
        /// </summary>
        public articleDataResponseList[] assignedToArticles { get; set; }
    }


    /// <summary>
    /// Provides all filter groups and filters belonging to the filer request
    /// </summary>
    public class catalogFilterResponse
    {
        /// <summary>
        /// eccCatId is an int, while catalogId is a string, so the two ids are compared in
        /// different ways.
        /// </summary>
        public int eccCatId { get; set; }

        public string catalogId { get; set; }

        public string catalogName { get; set; }

        public int suId { get; set; }

        public string suGln { get; set; }

        public string suName { get; set; }

        /// <summary>
        /// lastChgDate and lastChgDateUtc are separate DateTime members, and the same holds for the
        /// creation pair. Neither is computed from the other, so they agree only when both are set
        /// to matching values. An unset DateTime reads as DateTime.MinValue.
        /// </summary>
        public DateTime lastChgDate { get; set; }

        public DateTime lastChgDateUtc { get; set; }

        public DateTime creationDate { get; set; }

        public DateTime creationDateUtc { get; set; }

        /// <summary>
        /// validFrom and validTo are ints here but strings in the price validity classes. Comparing
        /// ranges across these types needs a conversion that this code does not provide.
        /// </summary>
        public int validFrom { get; set; }

        public int validTo { get; set; }

        public int countArticles { get; set; }

        public int countArticlesToExport { get; set; }

        /// <summary>
        /// saison, saisonTxt, saisonOrig and saisonJahr are four independent members. Setting one
        /// does not update the others.
        /// </summary>
        public int saison { get; set; }

        public string saisonTxt { get; set; }

        public string saisonOrig { get; set; }

        public int saisonJahr { get; set; }

        /// <summary>
        /// mfCount is not derived from mfGlns.Length, so the two can differ. mfGlns is null when
        /// unset, and mfCount then still reads whatever was assigned, 0 by default.
        /// </summary>
        public int mfCount { get; set; }

        public string[] mfGlns { get; set; }

        /// <summary>
        /// country is a single string here, whereas assortmentObjectList uses one member per
        /// country. Matching the two requires mapping this text to the right member.
        /// </summary>
        public string country { get; set; }

        public int retailerId { get; set; }

        public string retailerGln { get; set; }
    }

}
