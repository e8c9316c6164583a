/*
 * Describes one article record as a plain data holder that both XmlSerializer and Json.NET can
 * read and write. Each public field maps to an XML attribute or element and a JSON property,
 * sometimes under a name unlike the field's (FarbNr goes out as FarbeNr, Kategorien as
 * ArtikelKategorien). Most optional members have a bool {Member}Specified flag, hidden from both
 * formats, and a ShouldSerialize{Member} method that returns it; serializers match both by the C#
 * field name. Flags that start true make a member appear even when null, flags that start false
 * keep it out until a caller sets them, and Lagerort is gated by a null test.
 */
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace VelnoVan
{
    /// <remarks/>
    public class AI_IShopArtikel
    {
        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("AmazonCategory", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [JsonProperty("AmazonCategory")]
        public string AmazonCategory = "";

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("Aktiv", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [JsonProperty("Aktiv")]
        public int iAktiv;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("Produktupdate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [JsonProperty("Produktupdate")]
        public int Produktupdate;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ProduktupdateSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("Preisupdate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [JsonProperty("Preisupdate")]
        public int Preisupdate;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool PreisupdateSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("Bestandsupdate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [JsonProperty("Bestandsupdate")]
        public int Bestandsupdate;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool BestandsupdateSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool AmazonCategorySpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("ArtikelNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ArtikelNr")]
        public string ArtikelNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("FabrikartikelNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("FabrikartikelNr")]
        public string FabrikArtikelNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Lagerort", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("Lagerort")]
        public string Lagerort;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool LagerorteDetailsSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("LagerorteDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("LagerorteDetails")]
        public AI_IShopArtikelLagerorteDetails LagerorteDetails;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Fabrikbezeichnung", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Fabrikbezeichnung")]
        public string Fabrikbezeichnung;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("BildNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("BildNr")]
        public string BildNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("WarengruppenNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("WarengruppenNr")]
        public string WarengruppenNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool WarengruppenNrSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("FarbeNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("FarbeNr")]
        public string FarbNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool FarbNrSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("MaterialNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("MaterialNr")]
        public string MaterialNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool MaterialNrSpecified = true;

       
        
        /// <summary>
        /// Manufacturer number, written under the same name in XML and JSON. Because IsNullable is
        /// true, a null value whose flag is still true is not left out of the XML: it becomes an
        /// empty element marked xsi:nil, so a reader sees the element but gets no value from it.
        /// </summary>
        [System.Xml.Serialization.XmlElement("HerstellerNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("HerstellerNr")]
        public string HerstellerNr;

        
        /// <summary>
        /// Starts true, so HerstellerNr is emitted for every new instance unless a caller clears
        /// it. Set it to false to drop the element when there is no manufacturer number to send.
        /// The two ignore attributes keep the flag itself out of both formats.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool HerstellerNrSpecified = true;

        /// <summary>
        /// Supplier number. It follows the HerstellerNr pattern: nullable in XML, and gated by its
        /// own Specified flag and by ShouldSerializeLieferantenNr rather than by whether a value
        /// was assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElement("LieferantenNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("LieferantenNr")]
        public string LieferantenNr;


        /// <summary>
        /// Defaults to true. A new instance with LieferantenNr left null serializes to
        /// &lt;LieferantenNr xsi:nil="true" /&gt; in XML, and to "LieferantenNr": null in JSON
        /// under Json.NET's default null handling. Setting this flag to false removes the member
        /// from both formats.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool LieferantenNrSpecified = true;

        /// <summary>
        /// Brand number, another nullable string. Whether it appears in output depends on
        /// MarkenNrSpecified, not on whether a value was assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElement("MarkenNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("MarkenNr")]
        public string MarkenNr;

        /// <summary>
        /// Defaults to true. XmlSerializer reads a field with the Specified suffix by itself, and
        /// ShouldSerializeMarkenNr returns the same field. Both checks therefore always see the
        /// same value and cannot disagree about MarkenNr.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool MarkenNrSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("GroessengangNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("GroessengangNr")]
        public string GroessengangNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Mehrwertsteuersatz", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Mehrwertsteuersatz")]
        public string Mehrwertsteuersatz;
       
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool MehrwertsteuersatzSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Preisgruppen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Preisgruppen")]
        public AI_IShopArtikelPreisgruppen Preisgruppen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool PreisgruppenSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("VKPreise", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("VKPreise")]
        public AI_IShopArtikelVKPreise VKPreise;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool VKPreiseSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("ShopPreise", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ShopPreise")]
        public AI_IShopArtikelShopPreise ShopPreise;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ShopPreiseSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Kurzbeschreibungen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Kurzbeschreibungen")]
        public AI_IShopArtikelKurzbeschreibungen Kurzbeschreibungen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool KurzbeschreibungenSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Beschreibungen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Beschreibungen")]
        public AI_IShopArtikelBeschreibungen Beschreibungen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool BeschreibungenSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("TitelProduktListe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("TitelProduktListe")]
        public AI_IShopArtikelTitelProduktListe TitelProduktListe;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool TitelProduktListeSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("TitelGroesseListe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("TitelGroesseListe")]
        public AI_IShopArtikelTitelGroesseListe TitelGroesseListe;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool TitelGroesseListeSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("ArtikelKategorien", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ArtikelKategorien")]
        public AI_IShopArtikelKategorien Kategorien;
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool KategorienSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Bestaende", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Bestaende")]
        public AI_IShopArtikelBestaende Bestaende;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("BestaendeDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("BestaendeDetails")]
        public AI_IShopArtikelBestaendeFilialen BestaendeFilialen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool BarcodesSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Barcodes", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Barcodes")]
        public AI_IShopArtikelBarcodes Barcodes;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("EAN_Codes", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("EAN_Codes")]
        public AI_IShopArtikelEANCodes EANCodes;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("ASIN_Codes", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ASIN_Codes")]
        public AI_IShopArtikelASINCodes ASINCodes;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ASINCodesSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Modellfamilie", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Modellfamilie")]
        public AI_IShopArtikelModelle Modelle;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ModelleSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Reichweiten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Reichweiten")]
        public AI_IShopArtikelReichweiten Reichweiten;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ReichweitenSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisWarengruppenNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisWarengruppenNr")]
        public string HisWarengruppenNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisWarengruppenText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisWarengruppenText")]
        public string HisWarengruppenText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFarbeNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFarbeNr")]
        public string HisFarbNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFarbeText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFarbeText")]
        public string HisFarbText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFarbeTextErweitert", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFarbeTextErweitert")]
        public string HisFarbTextErweitert;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisMaterialNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisMaterialNr")]
        public string HisMaterialNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisMaterialText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisMaterialText")]
        public string HisMaterialText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisMaterialTextErweitert", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisMaterialTextErweitert")]
        public string HisMaterialTextErweitert;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFormNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFormNr")]
        public string HisFormNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFormText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFormText")]
        public string HisFormText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisFormTextErweitert", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisFormTextErweitert")]
        public string HisFormTextErweitert;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisWeiteNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisWeiteNr")]
        public string HisWeiteNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisWeiteText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisWeiteText")]
        public string HisWeiteText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisWeiteTextErweitert", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisWeiteTextErweitert")]
        public string HisWeiteTextErweitert;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSaisonNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSaisonNr")]
        public string HisSaisonNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSaisonText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSaisonText")]
        public string HisSaisonText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisZielgruppenNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisZielgruppenNr")]
        public string HisZielgruppenNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisZielgruppenText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisZielgruppenText")]
        public string HisZielgruppenText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText1")]
        public string HisBenutzerText1;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText2")]
        public string HisBenutzerText2;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText3", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText3")]
        public string HisBenutzerText3;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText4", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText4")]
        public string HisBenutzerText4;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText5", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText5")]
        public string HisBenutzerText5;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText6", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText6")]
        public string HisBenutzerText6;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText7", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText7")]
        public string HisBenutzerText7;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText8", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText8")]
        public string HisBenutzerText8;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText9", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText9")]
        public string HisBenutzerText9;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText10", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText10")]
        public string HisBenutzerText10;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText11", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText11")]
        public string HisBenutzerText11;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText12", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText12")]
        public string HisBenutzerText12;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText13", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText13")]
        public string HisBenutzerText13;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText14", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText14")]
        public string HisBenutzerText14;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisBenutzerText15", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisBenutzerText15")]
        public string HisBenutzerText15;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignal1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignal1")]
        public string HisSignal1;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignalText1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignalText1")]
        public string HisSignalText1;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignal2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignal2")]
        public string HisSignal2;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignalText2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignalText2")]
        public string HisSignalText2;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignal3", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignal3")]
        public string HisSignal3;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignalText3", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignalText3")]
        public string HisSignalText3;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignal4", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignal4")]
        public string HisSignal4;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisSignalText4", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisSignalText4")]
        public string HisSignalText4;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisEinheit", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisEinheit")]
        public string HisEinheit;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisEinheitText", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisEinheitText")]
        public string HisEinheitText;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisKatalogNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisKatalogNr")]
        public string HisKatalogNr;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisZusatztext", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisZusatztext")]
        public string HisZusatztext;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("HisIstAufschlag", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("HisIstAufschlag")]
        public string HisIstAufschlag;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("NOS", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("NOS")]
        public string NOS;
      
        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Erster_Dispotermin", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("Erster_Dispotermin")]
        public string Dispodatum_first;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Letzter_Dispotermin", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = false)]
        [JsonProperty("Letzter_Dispotermin")]
        public string Dispodatum_last;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Dispositionen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Dispositionen")]
        public AI_IShopArtikelDispositionen Dispositionen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool DispositionenSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("DispositionenDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("DispositionenDetails")]
        public AI_IShopArtikelDispositionenTermin DispositionenTermin;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool DispositionenTerminSpecified = true;
       
        /// <remarks/>
        [System.Xml.Serialization.XmlElement("CrossSelling", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("CrossSelling")]
        public AI_IShopArtikelCrossSelling CrossSelling;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool CrossSellingSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("CrossSelling2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("CrossSelling2")]
        public AI_IShopArtikelCrossSelling CrossSelling2;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool CrossSelling2Specified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("CrossSelling3", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("CrossSelling3")]
        public AI_IShopArtikelCrossSelling CrossSelling3;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool CrossSelling3Specified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Bilder", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Bilder")]
        public AI_IShopArtikelBilder Bilder;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool BilderSpecified = true;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Artikelerfassungsdatum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Artikelerfassungsdatum")]
        public string Erfassungsdatum;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ErfassungsdatumSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Erster_Wareneingang", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Erster_Wareneingang")]
        public string Wareneingang_first;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool Wareneingang_firstSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Letzter_Wareneingang", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Letzter_Wareneingang")]
        public string Wareneingang_last;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool Wareneingang_lastSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Herkunftsland", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Herkunftsland")]
        public string Herkunftsland;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool HerkunftslandSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Zolltarifnummer", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Zolltarifnummer")]
        public string Zolltarifnummer;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ZolltarifnummerSpecified;

        /// <summary>
        /// Replacement article reference, held as a string. Its flag starts false, unlike the
        /// number fields near the top of the class. So ErsatzArtikel reaches the output only after
        /// a caller sets ErsatzArtikelSpecified.
        /// </summary>
        [System.Xml.Serialization.XmlElement("ErsatzArtikel", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("ErsatzArtikel")]
        public string ErsatzArtikel;

        /// <summary>
        /// Default false, so assigning ErsatzArtikel alone does not make it appear. When
        /// XmlSerializer reads an ErsatzArtikel element, it sets this flag to true, so an article
        /// that is read and then written again keeps the element.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool ErsatzArtikelSpecified;

        /// <summary>
        /// Weight stored as text. No numeric format or unit is enforced here; whatever string is
        /// assigned is written unchanged once GewichtSpecified is true.
        /// </summary>
        [System.Xml.Serialization.XmlElement("Gewicht", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Gewicht")]
        public string Gewicht;

        /// <summary>
        /// Starts false, which keeps Gewicht out of XML and JSON by default. ShouldSerializeGewicht
        /// returns this value.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool GewichtSpecified;

        /// <summary>
        /// Custom-properties group. It is written as CustProperties in both formats, while the C#
        /// field is spelled Custproperties. ShouldSerializeCustproperties and
        /// CustpropertiesSpecified are matched by the field spelling, so renaming the field without
        /// renaming both of them would quietly stop the gating. The member would then always be
        /// written.
        /// </summary>
        [System.Xml.Serialization.XmlElement("CustProperties", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("CustProperties")]
        public AI_IShopArtikelCustProperties Custproperties;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool CustpropertiesSpecified = true;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Verkauf", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Verkauf")]
        public AI_IShopArtikelVerkauf Verkauf;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool VerkaufSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Verkaeufe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Verkaeufe")]
        public AI_IShopArtikelVerkaeufe Verkaeufe;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool VerkaeufeSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("VerkaeufeDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("VerkaeufeDetails")]
        public AI_IShopArtikelVerkaeufeFilialen VerkaeufeFilialen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool VerkaeufeFilialenSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Ruecknahme", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Ruecknahme")]
        public AI_IShopArtikelRuecknahme Ruecknahme;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool RuecknahmeSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("Ruecknahmen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("Ruecknahmen")]
        public AI_IShopArtikelRuecknahmen Ruecknahmen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool RuecknahmenSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("RuecknahmenDetails", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [JsonProperty("RuecknahmenDetails")]
        public AI_IShopArtikelRuecknahmenFilialen RuecknahmenFilialen;

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [JsonIgnoreAttribute()]
        public bool RuecknahmenFilialenSpecified;



        /// <remarks/>
        public bool ShouldSerializeProduktupdate()
        {
            // Produktupdate is an int XML attribute, and an attribute has no nil form. Without
            // this gate it would always be written, as 0 when never set. Returning
            // ProduktupdateSpecified, which is false by default, omits the attribute until a
            // caller flags it.
            return ProduktupdateSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializePreisupdate()
        {
            // Gates the Preisupdate attribute the same way as Produktupdate. With the flag left
            // false, no Preisupdate attribute or JSON property appears, even when the int holds a
            // nonzero value such as 1.
            return PreisupdateSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeBestandsupdate()
        {
            // Gates the Bestandsupdate attribute on BestandsupdateSpecified. With Bestandsupdate =
            // 5 and the flag false, nothing is written. With the flag true, XML gets
            // Bestandsupdate="5" and JSON gets "Bestandsupdate": 5.
            return BestandsupdateSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeAmazonCategory()
        {
            // AmazonCategory starts as an empty string rather than null, so a null test could not
            // tell set from unset; the separate flag does that instead. With the flag set and the
            // value untouched, XML gets AmazonCategory="" and JSON gets an empty string.
            return AmazonCategorySpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeLagerort()
        {
            // The one gate that tests the value itself: Lagerort has no Specified flag and is
            // written whenever it is non-null. An empty string still counts as present and is
            // written as an empty <Lagerort /> element.
            return Lagerort != null;
        }

        /// <remarks/>
        public bool ShouldSerializeLagerorteDetails()
        {
            // LagerorteDetails is declared with IsNullable = false and its flag defaults to false.
            // So the details block is omitted unless a caller both fills it and sets
            // LagerorteDetailsSpecified.
            return LagerorteDetailsSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeWarengruppenNr()
        {
            // WarengruppenNrSpecified starts true, so a freshly created article always carries a
            // WarengruppenNr member. If no value was assigned, that member is nil in XML and null
            // in JSON.
            return WarengruppenNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeFarbNr()
        {
            // Matched to the C# field name FarbNr, not to the wire name FarbeNr, because both
            // serializers look up ShouldSerialize methods by member name. Returns FarbNrSpecified,
            // which starts true, so the colour number is emitted by default.
            return FarbNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeMaterialNr()
        {
            // Returns MaterialNrSpecified, which is true by default, so MaterialNr is written even
            // when null.
            return MaterialNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeHerstellerNr()
        {
            // Returns HerstellerNrSpecified. Clearing that flag is the only way to drop the
            // HerstellerNr element, because a null value is written as nil rather than skipped.
            return HerstellerNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeLieferantenNr()
        {
            // Returns LieferantenNrSpecified, which defaults to true. Like HerstellerNr, a null
            // supplier number only disappears from output when this flag is cleared.
            return LieferantenNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeMarkenNr()
        {
            // Returns MarkenNrSpecified, which defaults to true.
            return MarkenNrSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeMehrwertsteuersatz()
        {
            // Mehrwertsteuersatz is a string, so the rate passes through as text with no numeric
            // check. It is written by default because its flag starts true.
            return MehrwertsteuersatzSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializePreisgruppen()
        {
            // Preisgruppen is emitted by default. A null group with the flag still true appears as
            // a nil element in XML rather than being omitted.
            return PreisgruppenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeVKPreise()
        {
            // VKPreise is emitted by default, unlike ShopPreise just below, whose flag starts
            // false. Code that fills both price groups must set only ShopPreiseSpecified to get
            // both into the output.
            return VKPreiseSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeShopPreise()
        {
            // Shop prices stay out of the output until ShopPreiseSpecified is set. Filling
            // ShopPreise without setting the flag sends nothing.
            return ShopPreiseSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeKurzbeschreibungen()
        {
            // Returns KurzbeschreibungenSpecified, which starts true, so the short-description
            // group is written even when null.
            return KurzbeschreibungenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeBeschreibungen()
        {
            // Returns BeschreibungenSpecified, which starts true, so the description group is
            // written even when null.
            return BeschreibungenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeTitelProduktListe()
        {
            // Off by default: TitelProduktListe appears only after a caller sets
            // TitelProduktListeSpecified.
            return TitelProduktListeSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeTitelGroesseListe()
        {
            // Off by default, like TitelProduktListe. The two title lists are gated separately, so
            // setting one flag does not bring in the other.
            return TitelGroesseListeSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeKategorien()
        {
            // Gates the field Kategorien, which is written as ArtikelKategorien. It is on by
            // default.
            return KategorienSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeBarcodes()
        {
            // Barcodes is off by default. EANCodes, declared beside it, has no flag or method of
            // its own and is nullable, so it is always written, as nil when null. Barcodes and EAN
            // codes therefore behave differently when left empty.
            return BarcodesSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeASINCodes()
        {
            // ASINCodes, written as ASIN_Codes, is emitted by default through ASINCodesSpecified.
            return ASINCodesSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeModelle()
        {
            // Modelle, written as Modellfamilie, is emitted by default through ModelleSpecified.
            return ModelleSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeReichweiten()
        {
            // Reichweiten is emitted by default through ReichweitenSpecified.
            return ReichweitenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeDispositionen()
        {
            // Dispositionen is emitted by default. The neighbouring Erster_Dispotermin and
            // Letzter_Dispotermin are plain strings with IsNullable = false and no gate, so
            // XmlSerializer writes them only when they are non-null.
            return DispositionenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeDispositionenTermin()
        {
            // Gates DispositionenTermin, which is written as DispositionenDetails. It is on by
            // default, matching Dispositionen, so both disposition blocks appear together unless
            // one flag is cleared.
            return DispositionenTerminSpecified;
        }
      

        /// <remarks/>
        public bool ShouldSerializeCrossSelling()
        {
            // The three cross-selling slots share one type, but each has its own flag, and all
            // three default to true. Clearing CrossSellingSpecified omits only the first slot.
            return CrossSellingSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeCrossSelling2()
        {
            // Returns CrossSelling2Specified; clearing it omits only the second slot.
            return CrossSelling2Specified;
        }

        /// <remarks/>
        public bool ShouldSerializeCrossSelling3()
        {
            // Returns CrossSelling3Specified; clearing it omits only the third slot.
            return CrossSelling3Specified;
        }

        /// <remarks/>
        public bool ShouldSerializeBilder()
        {
            // Bilder is emitted by default. BildNr, near the top of the class, has no gate and is
            // written whatever this flag says.
            return BilderSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeErfassungsdatum()
        {
            // Erfassungsdatum is a string written as Artikelerfassungsdatum. No date format is
            // applied here, so the caller's text goes out as it is, and the flag starts true.
            return ErfassungsdatumSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeWareneingang_first()
        {
            // Wareneingang_first, written as Erster_Wareneingang, is emitted by default as text.
            return Wareneingang_firstSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeWareneingang_last()
        {
            // Wareneingang_last, written as Letzter_Wareneingang, is emitted by default as text.
            return Wareneingang_lastSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeHerkunftsland()
        {
            // The flag for Herkunftsland starts false, so the country of origin is omitted until a
            // caller sets HerkunftslandSpecified.
            return HerkunftslandSpecified;
        }
       

        /// <summary>
        /// Zolltarifnummer is held as a string, so leading zeros in a tariff code are kept. It is
        /// off by default and appears only once ZolltarifnummerSpecified is set.
        /// </summary>
        public bool ShouldSerializeZolltarifnummer()
        {
            return ZolltarifnummerSpecified;
        }

        /// <summary>
        /// Returns ErsatzArtikelSpecified, which is false until set by a caller or by XmlSerializer
        /// reading the element.
        /// </summary>
        public bool ShouldSerializeErsatzArtikel()
        {
            return ErsatzArtikelSpecified;
        }

        /// <summary>
        /// Returns GewichtSpecified, which is false by default.
        /// </summary>
        public bool ShouldSerializeGewicht()
        {
            return GewichtSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeCustproperties()
        {
            // Returns CustpropertiesSpecified, which starts true, so the custom-properties group
            // is written even when null.
            return CustpropertiesSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeVerkauf()
        {
            // Verkauf is off by default. The sales and returns members from here to the end of the
            // class all start switched off, unlike most of the catalogue data above.
            return VerkaufSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeVerkaeufe()
        {
            // Verkaeufe is off by default and gated separately from Verkauf, so each sales block
            // needs its own flag.
            return VerkaeufeSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeVerkaeufeFilialen()
        {
            // VerkaeufeFilialen, written as VerkaeufeDetails, is off by default.
            return VerkaeufeFilialenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeRuecknahme()
        {
            // Ruecknahme is off by default, like its sales counterpart Verkauf.
            return RuecknahmeSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeRuecknahmen()
        {
            // Ruecknahmen is off by default and gated separately from Ruecknahme.
            return RuecknahmenSpecified;
        }

        /// <remarks/>
        public bool ShouldSerializeRuecknahmenFilialen()
        {
            // RuecknahmenFilialen, written as RuecknahmenDetails, is off by default. A caller
            // sending full return data must set all three Ruecknahme flags.
            return RuecknahmenFilialenSpecified;
        }
    }
}
