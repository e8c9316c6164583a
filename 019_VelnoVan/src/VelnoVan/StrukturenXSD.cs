/*
 * Defines the data shapes for the shop export: article storage locations, deleted articles, a
 * master-data tree, per-image processing records and the export settings. The master data hangs
 * from one root, AI_IShopStammdaten, which holds one wrapper object per section. Each wrapper
 * holds an array or list of entries, and the entries keep their per-language texts in the shared
 * AI_IShopStammdatenSprachTexte. XmlSerializer attributes fix the element, attribute and text-node
 * layout, and Newtonsoft.Json properties repeat the same names, so one object graph can be written
 * as XML or JSON. Optional members are switched by bool *Specified fields, read through
 * ShouldSerialize methods that both serializers call before writing a member. The settings classes
 * carry no serialization attributes and group export switches, transfer targets and limits as
 * public fields.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace VelnoVan
{
   /// <summary>
   /// Each of the five fields is written as an XML attribute of one element, so a location becomes
   /// a single element with no content. XmlSerializer leaves out an attribute whose string is null,
   /// so a partial location simply lacks that attribute. None of the fields has a JsonProperty, so
   /// Newtonsoft.Json names each JSON property after the field itself.
   /// </summary>
   public  class AI_IShopArtikelLagerortDetail
    {
        [XmlAttribute()]
        public string Filiale;

        [XmlAttribute()]
        public string Etage;

        [XmlAttribute()]
        public string Gang;

        [XmlAttribute()]
        public string Regal;

        [XmlAttribute()]
        public string Fach;

    }


  
    /// <summary>
    /// Wraps the deleted articles. The array is written as repeated DelArtikel elements directly
    /// under this object, with no element of its own around the array.
    /// </summary>
    public class AI_IShopGeloeschteArtikel
    {
        /// <summary>
        /// The field is named Artikel, but both serializers emit DelArtikel. Renaming the field
        /// leaves the output unchanged, while editing the name string changes it and must be done
        /// in both attributes. IsNullable=true makes a null entry inside the array appear as an
        /// xsi:nil element instead of being skipped.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("DelArtikel", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("DelArtikel")]
        public AI_IShopDelArtikel[] Artikel;

    }

   /// <summary>
   /// One deleted article: ArtikelNr is the element text and the other three fields are attributes.
   /// For example, GroessengangNr "5", VonGrIndex "2", BisGrIndex "4" and ArtikelNr "1234"
   /// serialize as &lt;DelArtikel GroessengangNr="5" VonGrIndex="2"
   /// BisGrIndex="4"&gt;1234&lt;/DelArtikel&gt;. All four are strings, and nothing here checks that
   /// they are numeric or that the from-index is not above the to-index.
   /// </summary>
   public class AI_IShopDelArtikel
    {
        [XmlAttribute()]
        public string GroessengangNr;

        [XmlAttribute()]
        public string VonGrIndex;

        [XmlAttribute()]
        public string BisGrIndex;
        
        [XmlText()]
        public string ArtikelNr;

    }

    /// <summary>
    /// Root of the master-data export. Each field is one section, and the *Specified flags with the
    /// ShouldSerialize methods below decide which sections are written at all.
    /// </summary>
    public class AI_IShopStammdaten
    {

        /// <summary>
        /// With IsNullable=true, a null section that is still switched on is written as an element
        /// with xsi:nil="true" in XML and as null in JSON. To drop a section completely, clear its
        /// Specified flag rather than setting the field to null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Sprachen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Sprachen")]
        public AI_IShopStammdatenSprachen Sprachen;

        [System.Xml.Serialization.XmlElementAttribute("Warengruppen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Warengruppen")]
        public AI_IShopStammdatenWarengruppen Warengruppen;

        [System.Xml.Serialization.XmlElementAttribute("Farben", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Farben")]
        public AI_IShopStammdatenFarben Farben;

        [System.Xml.Serialization.XmlElementAttribute("Materialien", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Materialien")]
        public AI_IShopStammdatenMaterialien Materialien;

        [System.Xml.Serialization.XmlElementAttribute("Kategorien", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Kategorien")]
        public AI_IShopStammdatenKategorien Kategorien;

        /// <summary>
        /// Groessengaenge has neither a Specified flag nor a ShouldSerialize method, so it is
        /// always written, as an xsi:nil element when it is null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Groessengaenge", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Groessengaenge")]
        public AI_IShopStammdatenGrossengaenge Groessengaenge;

        [System.Xml.Serialization.XmlElementAttribute("Hersteller", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Hersteller")]
        public AI_IShopStammdatenHersteller Hersteller;

        [System.Xml.Serialization.XmlElementAttribute("HerstellerInfos", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("HerstellerInfos")]
        public AI_IShopStammdatenHerstellerInfos HerstellerInfos;
        /// <summary>
        /// Unlike the other section flags, this one starts false, so manufacturer details are left
        /// out until a caller sets it to true. When XmlSerializer reads a document that contains
        /// HerstellerInfos, it sets this flag to true, so the section is kept if the object is
        /// written out again.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public bool HerstellerInfosSpecified;

        [System.Xml.Serialization.XmlElementAttribute("Bildkategorien", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Bildkategorien")]
        public AI_IShopStammdatenBildkategorien Bildkategorien;

    	/// <summary>
    	/// These flags default to true, so every section except HerstellerInfos is written unless a
    	/// caller turns it off. XmlIgnore and JsonIgnore keep the flags themselves out of the
    	/// output.
    	/// </summary>
    	[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool SprachenSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool WarengruppenSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool FarbenSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool MaterialienSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool KategorienSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool HerstellerSpecified = true ;
		[XmlIgnore]
	    [Newtonsoft.Json.JsonIgnore]
		public bool BildkategorienSpecified = true ;

		/// <summary>
		/// XmlSerializer and Newtonsoft.Json both look for a public ShouldSerialize method named
		/// after a member and skip the member when it returns false. Each method here just returns
		/// its flag, so setting SprachenSpecified to false removes both the Sprachen element and
		/// the Sprachen JSON property.
		/// </summary>
		public bool ShouldSerializeSprachen( )
		{
			return this.SprachenSpecified ;
		}

		public bool ShouldSerializeWarengruppen( )
		{
			return this.WarengruppenSpecified ;
		}

		public bool ShouldSerializeFarben( )
		{
			return this.FarbenSpecified ;
		}

		public bool ShouldSerializeMaterialien( )
		{
			return this.MaterialienSpecified ;
		}

		public bool ShouldSerializeKategorien( )
		{
			return this.KategorienSpecified ;
		}

		public bool ShouldSerializeHersteller( )
		{
			return this.HerstellerSpecified ;
		}
        /// <summary>
        /// Returns HerstellerInfosSpecified, whose default is false. Without an explicit assignment
        /// this returns false and the section is absent from both formats.
        /// </summary>
        public bool ShouldSerializeHerstellerInfos()
        {
            return this.HerstellerInfosSpecified;
        }

		public bool ShouldSerializeBildkategorien( )
		{
			return this.BildkategorienSpecified ;
		}
    }

    /// <summary>
    /// Wrapper for the language list. The array is flattened into repeated Sprache child elements
    /// with no extra container.
    /// </summary>
    public class AI_IShopStammdatenSprachen
    {

        [System.Xml.Serialization.XmlElementAttribute("Sprache", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Sprache")]
        public AI_IShopStammdatenSprache[] Sprache;
    }

    /// <summary>
    /// One language entry: SprachNr and Code become attributes and SprachTxt becomes the element
    /// text, as in &lt;Sprache SprachNr="1" Code="de"&gt;Deutsch&lt;/Sprache&gt;. In JSON, the
    /// three fields appear under their own field names because none has a JsonProperty.
    /// </summary>
    public class AI_IShopStammdatenSprache
    {

        [XmlAttribute()]
        public string SprachNr;
        [XmlAttribute()]
        public string Code;
        [XmlText()]
        public string SprachTxt;
    }

    public class AI_IShopStammdatenWarengruppen
    {

        [System.Xml.Serialization.XmlElementAttribute("Warengruppe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Warengruppe")]
        public AI_IShopStammdatenWarengruppe[] Warengruppe;
    }


    /// <summary>
    /// One product group: a number element followed by one WarengruppeTxt element per language,
    /// each built from AI_IShopStammdatenSprachTexte.
    /// </summary>
    public class AI_IShopStammdatenWarengruppe
    {

        /// <summary>
        /// The field is named WarengruppenNr, but both serializers write WarengruppeNr, so readers
        /// of the output must match the element name, not the field name.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("WarengruppeNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("WarengruppeNr")]
        public string WarengruppenNr;
        /// <summary>
        /// The array named Sprache is written as repeated WarengruppeTxt elements, each with a
        /// Sprache attribute and the text, for example &lt;WarengruppeTxt
        /// Sprache="2"&gt;Schuhe&lt;/WarengruppeTxt&gt;. Two entries with the same Sprache value
        /// are both written, because nothing here removes duplicates.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("WarengruppeTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("WarengruppeTxt")]
        public AI_IShopStammdatenSprachTexte[] Sprache;
    }


    /// <summary>
    /// A text paired with its language, shared by product groups, colours, materials and
    /// categories. The element name comes from the field that holds the array, so the same class
    /// appears as WarengruppeTxt, FarbeTxt, MaterialTxt or KategorieTxt.
    /// </summary>
    public class AI_IShopStammdatenSprachTexte
    {

        [XmlAttribute()]
        public string Sprache;
        [XmlText()]
        public string Text;
    }

    public class AI_IShopStammdatenFarben
    {

        [System.Xml.Serialization.XmlElementAttribute("Farbe", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Farbe")]
        public AI_IShopStammdatenFarbe[] Farbe;
    }


    /// <summary>
    /// One colour, laid out like a product group: a number element, then one FarbeTxt element per
    /// language.
    /// </summary>
    public class AI_IShopStammdatenFarbe
    {

        /// <summary>
        /// Written as FarbeNr, although the field is named FarbNr.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("FarbeNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("FarbeNr")]
        public string FarbNr;
        [System.Xml.Serialization.XmlElementAttribute("FarbeTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("FarbeTxt")]
        public AI_IShopStammdatenSprachTexte[] Sprache;
    }

    public class AI_IShopStammdatenMaterialien
    {

        [System.Xml.Serialization.XmlElementAttribute("Material", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Material")]
        public AI_IShopStammdatenMaterial[] Material;

    }


    /// <summary>
    /// One material: a MaterialNr element, then one MaterialTxt element per language entry.
    /// </summary>
    public class AI_IShopStammdatenMaterial
    {

        [System.Xml.Serialization.XmlElementAttribute("MaterialNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("MaterialNr")]
        public string MaterialNr;
        [System.Xml.Serialization.XmlElementAttribute("MaterialTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("MaterialTxt")]
        public AI_IShopStammdatenSprachTexte[] Sprache;
    }


    public class AI_IShopStammdatenKategorien
    {

        [System.Xml.Serialization.XmlElementAttribute("Kategorie", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Kategorie")]
        public AI_IShopStammdatenKategorie[] Kategorie;
    }

    /// <summary>
    /// One category, with an optional OberKatNr element that is written only when its flag is set.
    /// </summary>
    public class AI_IShopStammdatenKategorie
    {
        [System.Xml.Serialization.XmlElementAttribute("KategorieNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("KategorieNr")]
        public string KategorieNr;
        [System.Xml.Serialization.XmlElementAttribute("OberKatNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("OberKatNr")]
        public string OberKatNr;
        /// <summary>
        /// Starts false, so OberKatNr is left out even when it holds a value. A caller must set the
        /// flag for the number to be written, and XmlSerializer sets it when it reads an OberKatNr
        /// element.
        /// </summary>
        [XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public bool OberKatNrSpecified;
        [System.Xml.Serialization.XmlElementAttribute("KategorieTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("KategorieTxt")]
        public AI_IShopStammdatenSprachTexte[] Sprache;

        /// <summary>
        /// Gives both serializers the value of OberKatNrSpecified. When it is false, OberKatNr is
        /// omitted rather than written as nil, so readers see no OberKatNr element at all.
        /// </summary>
        public bool ShouldSerializeOberKatNr()
        {
            return OberKatNrSpecified;
        }
    }




    public class AI_IShopStammdatenGrossengaenge
    {

        [System.Xml.Serialization.XmlElementAttribute("Groessengang", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Groessengang")]
        public AI_IShopStammdatenGroessengang[] Groessengang;
    }

    /// <summary>
    /// One size run: its number, its text, the sizes it contains and any per-manufacturer shop
    /// sizes.
    /// </summary>
    public class AI_IShopStammdatenGroessengang
    {
        /// <summary>
        /// The element name is GrossengangNr, spelled without the "e" that the field name has;
        /// GrossengangTxt below is spelled the same way. The output uses these strings, so they
        /// must be kept as they are for anything that reads the files.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("GrossengangNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("GrossengangNr")]
        public string GroessengangNr;
        [System.Xml.Serialization.XmlElementAttribute("GrossengangTxt", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("GrossengangTxt")]
        public string GroessengangTxt;
        /// <summary>
        /// Groessen is a single wrapper object, so all sizes sit inside one Groessen element.
        /// ShopGroessen below is an array, so it is written as repeated ShopGroessen elements
        /// directly under the size run.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Groessen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Groessen")]
        public AI_IShopStammdatenGroessen Groessen;
        [System.Xml.Serialization.XmlElementAttribute("ShopGroessen", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("ShopGroessen")]
        public AI_IShopStammdatenShopGroessen[] ShopGroessen;
    }

    public class AI_IShopStammdatenGroessen
    {
        [System.Xml.Serialization.XmlElementAttribute("Groesse", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Groesse")]
        public AI_IShopStammdatenGroesse[] Groesse;
    }

    /// <summary>
    /// One size: GrIndex, Drucktext and GesamtGGText are always-present attributes when non-null,
    /// and Text is the element text. ShopText is written as an attribute only when
    /// ShopTextSpecified is true.
    /// </summary>
    public class AI_IShopStammdatenGroesse
    {
        [XmlAttribute()]
        public string GrIndex;
        [XmlAttribute()]
        public string Drucktext;
        [XmlAttribute()]
        public string GesamtGGText;
        [XmlAttribute()]
        public string ShopText;
        /// <summary>
        /// Defaults to false, so ShopText is dropped even when filled. XmlSerializer already omits
        /// null attributes, so this flag only matters when ShopText is non-null.
        /// </summary>
        [XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public bool ShopTextSpecified;
        [XmlText()]
        public string Text;
        /// <summary>
        /// Both serializers call this method before writing ShopText, so the flag alone decides
        /// whether the attribute appears.
        /// </summary>
        public bool ShouldSerializeShopText(  )
		{
			return this.ShopTextSpecified ;
		}

    }

    /// <summary>
    /// Shop sizes for one manufacturer: HerstellerNr becomes an attribute, followed by one
    /// ShopGroesse element per entry.
    /// </summary>
    public class AI_IShopStammdatenShopGroessen
    {
        [XmlAttribute()]
        public string HerstellerNr;
        [System.Xml.Serialization.XmlElementAttribute("ShopGroesse", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("ShopGroesse")]
        public AI_IShopStammdatenShopGroesse[] ShopGroesse;
    }

    /// <summary>
    /// Maps a size index to a shop-specific label, for example &lt;ShopGroesse
    /// GrIndex="3"&gt;M&lt;/ShopGroesse&gt;.
    /// </summary>
    public class AI_IShopStammdatenShopGroesse
    {

        [XmlAttribute()]
        public string GrIndex;
        [XmlText()]
        public string Text;
    }

    public class AI_IShopStammdatenHersteller
    {

        /// <summary>
        /// This is a List rather than an array, but XmlSerializer treats it the same way: it writes
        /// one HerstellerItem element per entry, with no surrounding list element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("HerstellerItem", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("HerstellerItem")]
        public List<AI_IShopStammdatenHerstellerItem> HerstellerItem;
    }

    public class AI_IShopStammdatenHerstellerItem
    {
        [XmlAttribute()]
        public string HerstellerNr;
        [XmlText()]
        public string Text;
    }

    public class AI_IShopStammdatenHerstellerInfos
    {

        [System.Xml.Serialization.XmlElementAttribute("HerstellerInfo", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("HerstellerInfo")]
        public List<AI_IShopStammdatenHerstellerInfo> HerstellerInfo;
    }

    /// <summary>
    /// Manufacturer detail record. The string fields start as empty strings, so an unset value is
    /// written as an empty element rather than as xsi:nil. The two object fields start as null and
    /// are written as nil elements until they are assigned.
    /// </summary>
    public class AI_IShopStammdatenHerstellerInfo
    {
        [System.Xml.Serialization.XmlElementAttribute("Nummer", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Nummer")]
        public string Nummer = "";
        [System.Xml.Serialization.XmlElementAttribute("NameIShop", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("NameIShop")]
        public string NameIShop = "";
        [System.Xml.Serialization.XmlElementAttribute("Name", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Name")]
        public string Name = "";
        [System.Xml.Serialization.XmlElementAttribute("Anschrift", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Anschrift")]
        public string Anschrift = "";
        /// <summary>
        /// Null by default. With IsNullable=true, an unset address detail appears as
        /// &lt;AnschriftDetail xsi:nil="true" /&gt; in XML and as null in JSON.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("AnschriftDetail", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("AnschriftDetail")]
        public AI_AnschriftDetail AnschriftDetail;
        [System.Xml.Serialization.XmlElementAttribute("Land_ISO3166_A2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Land_ISO3166_A2")]
        public string Land_ISO3166_A2 = "";
        [System.Xml.Serialization.XmlElementAttribute("EMail1", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("EMail1")]
        public string EMail1 = "";
        [System.Xml.Serialization.XmlElementAttribute("EMailGPSR", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("EMailGPSR")]
        public string EMailGPSR = "";
        /// <summary>
        /// A nested record with its own name, address, address detail and e-mail. It is null until
        /// assigned and then produces the same nil output as AnschriftDetail.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("EUWirtschaftsakteur", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("EUWirtschaftsakteur")]
        public AI_EUWirtschaftsakteur EUWirtschaftsakteur; // 20.01.25 #Webshop-Texte-2025-Verordnung
    }

    /// <summary>
    /// Structured address used both by the manufacturer record and by AI_EUWirtschaftsakteur. Every
    /// field defaults to an empty string.
    /// </summary>
    public class AI_AnschriftDetail
	{
        /// <summary>
        /// Overwrites all five fields in one call, in parameter order, without any checks. A null
        /// argument replaces the empty-string default with null, and that field is then written as
        /// an xsi:nil element instead of an empty one.
        /// </summary>
        public void setAnschrift(string strStrasse, string strPLZ, string strOrt, string strLand, string strLand_ISO3166_A2)
        {
			Strasse = strStrasse;
			PLZ = strPLZ;
			Ort = strOrt;
			Land = strLand;
			Land_ISO3166_A2 = strLand_ISO3166_A2;
        }

        [System.Xml.Serialization.XmlElementAttribute("Strasse", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Strasse")]
        public string Strasse = "";
        [System.Xml.Serialization.XmlElementAttribute("PLZ", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("PLZ")]
        public string PLZ = "";
        [System.Xml.Serialization.XmlElementAttribute("Ort", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Ort")]
        public string Ort = "";
        [System.Xml.Serialization.XmlElementAttribute("Land", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Land")]
        public string Land = "";
        [System.Xml.Serialization.XmlElementAttribute("Land_ISO3166_A2", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Land_ISO3166_A2")]
        public string Land_ISO3166_A2 = "";
    }

    /// <summary>
    /// Every string field starts empty and AnschriftDetail starts null. A newly created instance
    /// therefore serializes with empty Name, Anschrift and EMail elements and a nil
    /// AnschriftDetail.
    /// </summary>
    public class AI_EUWirtschaftsakteur
    {
        [System.Xml.Serialization.XmlElementAttribute("Name", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Name")]
        public string Name = "";
        [System.Xml.Serialization.XmlElementAttribute("Anschrift", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Anschrift")]
        public string Anschrift = "";
        [System.Xml.Serialization.XmlElementAttribute("AnschriftDetail", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("AnschriftDetail")]
        public AI_AnschriftDetail AnschriftDetail;
        [System.Xml.Serialization.XmlElementAttribute("EMail", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("EMail")]
        public string EMail = "";
    }

    public class AI_IShopStammdatenBildkategorien
    {

        [System.Xml.Serialization.XmlElementAttribute("Bildkategorie", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        [Newtonsoft.Json.JsonProperty("Bildkategorie")]
        public AI_IShopStammdatenBildkategorie[] Bildkategorie;
    }

    /// <summary>
    /// One image category, with its number as an attribute and its name as the element text.
    /// </summary>
    public class AI_IShopStammdatenBildkategorie
    {

        [XmlAttribute()]
        public string BildkategorieNr;

        [XmlText()]
        public string Text;
    }
    /// <summary>
    /// A per-image processing record with no serialization attributes. Its fields track one file
    /// and whether handling that file succeeded.
    /// </summary>
    public class AI_IShopBilder
    {

        public Boolean bStatusOK; // Verarbeitungsstatus
        public String strIArtNr; // InterneArtikelNr
        public String strDateiMitPfad; // Dateiname mit Pfad
        public String strDatei; // Dateiname ohne Pfad
        public long lTicks; // Ticks der letzten Dateirverarbeitung

    }



    // Einstellungs-Objekt
    public class AI_IShopEinstellungen
    {

        /// <summary>
        /// Fields without an initializer start at 0, false or null. No Boolean in this class has an
        /// initializer, so a freshly constructed settings object has every switch off until it is
        /// filled in.
        /// </summary>
        public Boolean bBildinfoInXML; // Flag für Bildinfo in XML-Datei enthalten/ nicht enthalten #15631

        // Artikelexport
        public Boolean bNurAktiveArtikel; // nur aktive Artikel exportieren
        public Boolean bNurArtikelMitBestand; // nur Artikel mit Bestand exportieren
        public int iExportMinBestandGroesse;
        public int iExportMinBestandArtikel;
        public Boolean bExportBestandSummeMinus; // #31213
        public Boolean bVorhandeneDispoBeruecksichtigen; //#32629
        public Boolean bFilialBestaende;
        public Boolean bNurFilialenMitBestand;
        public Boolean bDispoDetail; // #32184
        public int iDispoMaxTage;
        public Boolean bErweiterterArtikelexport;
        public Boolean bShopGroessenExport;
        public Boolean bOberKatExport;
        public Boolean bBarcodeExport;
        public Boolean bHerkunfslandExport;
        public Boolean bZolltarifExport;
        public Boolean bAltPreisPAngVExport;
        public Boolean bErsatzArtikelExport;
        public Boolean bHerstellerInfosExport;
        public Boolean bGewichtExport;
        /// <summary>
        /// Nothing in this class limits the value to the listed modes. Any other number is stored
        /// as given.
        /// </summary>
        public int iCustPropExport; // Export CustomProperties: 0-Nein; 1-Alle; 2-Whitelist; 3-Blacklist #15705
        public String strCustPropExportIDs; // Whitelist bzw. Blacklist Export kommaseparierte CustomPropertyIDs #15705

        public Boolean bAktivExport;

        // Dateiexport Netzlaufwerk
        public Boolean bAustauschNetz;
        public String strNetzPfad;

        // für Übertragung mehrerer Dateiformate für Update-Export
        public int iFTPAnzahl; //Anzahl Übertragungen
        /// <summary>
        /// Null until assigned, and held separately from iFTPAnzahl. This class does not keep the
        /// count and the array length in step, so the two can differ.
        /// </summary>
        public AI_IShopEinstellungen_FTP[] voEinstellungenFTP; // Einstellungsobjekt FTP-Ausgabe

        // XML-ZIP-Bearbeitung
        public Boolean bZipXML;
        public Boolean bBackupXML;
        public int iBackupXML_Tage;
        public String strBackupXML_Verzeichnis;
        public String strBackupXML_BereiniungTimeStamp;

        public Boolean bURLTrigger;
        public String strURLTrigger;

        public String strSortierung; // Single- oder MultiWriteXML-Export per Schalter und TimeStamp; #15674

        // Bildübertragung
        public Boolean bBilduebertragung;
        public Boolean bKompBildKatModus;
        public Boolean bBildKat2Stellig;
        public Boolean bNurDefinierteAufloesung;
        public Boolean bResetBildExport; // #HIS16528-124 17.08.2017
        /// <summary>
        /// Initialized to an empty list, so it is not null unless it is reassigned; the other list
        /// fields with initializers behave the same way.
        /// </summary>
        public List<string> listBildKategorien = new List<string>(); // #HIS18678

        // neu für Solsaren
        // für ZIP - nur vorhanden
        public Boolean bFTPSolsarenAktiv;

        // neu für Bilder
        public Boolean bFTPSolsarenAustauschNetz;
        public String strFTPSolsarenNetzVerzeichnis;

        public int iFTPSolsarenArt;// 0-nichts; 1-FTP; 2-FTPs; 3-SFTP

        public string strFTPSolsarenServer;
        public string strFTPSolsarenBenutzer;
        public string strFTPSolsarenPasswort;
        public int iFTPSolsarenPort;

        public Boolean bFTPSolsarenPassiv;

        public string strFTPSolsarenVerzeichnis;

        public string strFTPSolsarenFingerprint;
        public int iFTPSolsarenTimeout;

        public int iFTPSolsarenStandardBildNr;
        public Boolean bFTPSolsarenStandardBildVerkleinerung;

        /// <summary>
        /// Starts at 1 rather than 0, so an object that is never configured still carries 1 here.
        /// The matching field in the next block has the same default.
        /// </summary>
        public int iFTPSolsarenLaengeBildKatategorie = 1; // #HIS18678

        public Boolean bFTPSolsarenArtikelNummer;
        public Boolean bFTPSolsarenBildumrechnung;
        public Boolean bFTPSolsarenStandardBildUeberspringen;

        // Fotobox (Shoedex): Bilder per FTP oder aus einem Netzverzeichnis
        public Boolean bFTPShoedexAktiv;
        public Boolean bFTPShoedexAustauschNetz;
        public String strFTPShoedexNetzVerzeichnis;
        public int iFTPShoedexArt;// 0-nichts; 1-FTP; 2-FTPs; 3-SFTP
        public string strFTPShoedexServer;
        public string strFTPShoedexBenutzer;
        public string strFTPShoedexPasswort;
        public int iFTPShoedexPort;
        public Boolean bFTPShoedexPassiv;
        public string strFTPShoedexVerzeichnis;
        public string strFTPShoedexFingerprint;
        public int iFTPShoedexTimeout;
        public int iFTPShoedexStandardBildNr;
        public Boolean bFTPShoedexStandardBildVerkleinerung;
        public int iFTPShoedexLaengeBildKatategorie = 1;
        public Boolean bFTPShoedexArtikelNummer;
        public Boolean bFTPShoedexBildumrechnung;
        public Boolean bFTPShoedexStandardBildUeberspringen;

        // Sabu-CSV
        public Boolean bSabuCSV;
        public Boolean bSabuVK2Bezug;

        public Boolean bCSVExportSchroeder;
        public Boolean bPettrup;

        // EK-Behandlung #3634
        public Boolean bIstAufschlag;

        public int iBlockFilialbestand;
        public int iBlockFilialbestand_AnzahlTage;
        /// <summary>
        /// The explicit 0 equals the default an int would have anyway; iExportVerkauf_ModusFilialen
        /// below does the same.
        /// </summary>
        public int iBlockFilialbestand_ModusFilialen = 0;
        public string strBlockFilialbestand_Filialen;

        // Verkaufszahlen exportieren
        public int iExportVerkauf;
        public int iExportVerkauf_AnzahlTage;
        public Boolean bExportVerkauf_VerkaufRuecknahmeGetrennt;
        public int iExportVerkauf_ModusFilialen = 0;
        public string strExportVerkauf_Filialen;

        // EK Preis exportieren
        public int iExportEKPreis;

        // Lagerort exportieren
        public int iExportLagerort;

        public int iExportBeschreibungCDATA;

        /// <summary>
        /// These three sorted lists are null until assigned, and each value is a pair of strings.
        /// SortedList enumerates entries in ascending int-key order, so the key fixes the order of
        /// the entries. Adding a second entry with an existing key throws ArgumentException.
        /// </summary>
        public SortedList<int, KeyValuePair<string, string>> slistReplaceHTMLChars_Beschreibung; // #16622-1
        public SortedList<int, KeyValuePair<string, string>> slistReplaceHTMLChars_CustProperty; // #16622-2
        public SortedList<int, KeyValuePair<string, string>> slistReplaceHTMLChars_Fabrikbezeichnung; // #16622-3

        // auf Update umgestellte Exporte
        public Boolean bUpdateNeuanlageAusspielen;
        public Boolean bUpdateBestaende;
        public Boolean bUpdatePreise;
        public Boolean bUpdateTexte;
        public Boolean bUpdateArtikel;
        public Boolean bUpdateBilder;

        // TimeStamp
        public String strUpdateTimeStamp;
        public Boolean bUpdateTimeStampBeiKomplettexport;

        // TimeStamp Bestand #33424
        public Boolean bUpdateBestand_ExportHersteller;
        public Boolean bUpdateBestand_LastExportLeerAusspielen;
        public String strUpdateTimeStampBestand;
        public Boolean bUpdateTimeStampBestandBeiKomplettexport;
        public Boolean bUpdateTimeStampBestandBeiUpdatexport;

        // Shopware
        public Boolean bUpdateShopwareModus;
        public int iUpdateShopwareAnzahlAlt;

        // G-Bahn
        public Boolean bAlleAuchOhneEAN;

        // Spezialexporte
        public Boolean bArtikelnummerCyvimex; // #15731

        // VK-Preise vom Bildschirm verwenden

        public string strAusgabeVKPreiseFuerShop;
        public int iAusgabeVKPreiseFuerShopNurMitKategorie;
        public string strAusgabeVKPreiseFuerShopNurMitKategoriePrefix;

        // 2015-11-10: für E-Mail-Benachrichtigung nach erfolgreichen Transfers hinzugefügt
        public int iErfolgEMailSenden;
        public int iFehlerEMailSenden;
        public String strErfolgEMailEmpfaenger;
        public String strErfolgEMailKopie;
        public String strErfolgEMailAbsender;
        public String strErfolgEMailSMTPServer;
        public String strErfolgEMailAnmeldename;
        public String strErfolgEMailPasswort;
        public int iErfolgEMailSMTPPort;
        public Boolean bErfolgEMailSMTPSSL;

        public Boolean bDratafen; // #15730

        public Boolean bIXBEVIO; // #15732

        public Boolean bNurHauptbilder; // #15855

        public Boolean bCSVExportRenmebex; // #15965

        public Boolean bCSVMifitto; // #16382

        public Boolean bObdemexCSV; // #17273
        public Boolean bObdemexVK2Bezug; // #17272

        // Eigenes CSV Export-Layout #15915
        public int iCSVExportAllgemein;
        public string strCSVExportAllgemein_KonfigDatei = "";
        public string strCSVExportArendicom_HerstellerCustPropID = "";
        public string strCSVExportArendicom_MerchantID = "";

        // Export Formatierung
        // 0 - XML
        // 1 - CSV
        // 2 - XML-Base64
        // 3 - Json-Base64
        public int iExportFormat;
        /// <summary>
        /// Returns true only when iExportFormat is 2 or 3. For example, 3 gives true, while 1 gives
        /// false, and so does 0, a negative number or any value above 3.
        /// </summary>
        public Boolean ExportFormatIsJson() { return iExportFormat == 2 || iExportFormat == 3; } //  Exportformat JSON (Base64 optional) #HIS18694
        public string strTradeX_ID = ""; // TX Nummer #17676
        public string strTradeX_ExportModusArtikel = ""; // TX Export-Modus Artikel #17676
        public Boolean bTradeX_IstAmazon; // TX Amazon
        public List<string> listTradeX_CustPropIDs = new List<string>();
        /// <summary>
        /// Sorted with the default string comparer, which compares culture-sensitively. Add throws
        /// ArgumentException on a duplicate key, while assigning through the indexer replaces the
        /// existing value.
        /// </summary>
        public SortedList<string, string> slistTradeX_SpezialCustPropIDs = new SortedList<string, string>(); // TX Amazon CustProp Mapping

        // Im Debugexport begrenzen wir die Artikelanzahl 1-100 auf einen Wert, wenn gewünscht
        public int iDebugExport_ProtIArtNr;
        // Artikelnr-Start und Artikelnr-Ende für Debugexport #16400
        public string strDebugExport_IArtNrStart = "";
        /// <summary>
        /// Both bounds start as empty strings rather than null.
        /// </summary>
        public string strDebugExport_IArtNrEnde = "";
        public int iDebugExport_MaxAnzahl;

        // Im Komplettexport begrenzen wir die Artikelanzahl auf einen Wert, wenn gewünscht
        public int iKomplettExport_MaxAbweichungProzent;
        public int iKomplettExport_LetzteAnzahlArtikel;

        // Im Updateexport begrenzen wir die Artikelanzahl auf einen Wert, wenn gewünscht
        public int iUpdateExport_MaxAnzahlArtikel;
        public int iUpdateExport_MaxMinutenSuche;

        // Im UpdateBestandexport begrenzen wir die Artikelanzahl auf einen Wert, wenn gewünscht #33424
        public int iUpdateBestandExport_MaxAnzahlArtikel;
        public int iUpdateBestandExport_MaxMinutenSuche;

        // ISHOPART_ID 0-nicht gefunden; 1-mit Bestand; 2-ohne Bestand #15902
        public int iISHOPART_StatusKomplett = 1;
        public int iISHOPART_StatusUpdate = 1;
        public int iISHOPART_StatusUpdateBestand = 1;

    }


    // EinstellungenFTP-Objekt
    public class AI_IShopEinstellungen_FTP
    {
        /// <summary>
        /// One entry of voEinstellungenFTP. Like the main settings, every field starts at 0, false
        /// or null.
        /// </summary>
        public int iFTPArt;// 0-nichts; 1-FTP; 2-FTPs

        public string strFTPServer;
        public string strFTPBenutzer;
        public string strFTPPasswort;
        public int iFTPPort;

        public Boolean bFTPPassiv;

        public string strFTPVerzeichnis;
        public string strFTPDatenVerzeichnis;
        public string strFTPBilderVerzeichnis;

        public string strFTPFingerprint;
        public int iFTPTimeout;

        // eigene Übertragungen dieses Formats
        public Boolean bFTPKomplettExport;
        public Boolean bFTPUpdateExport;
        public Boolean bFTPUpdateBestandExport; // #33424 26.09.2023
        public Boolean bFTPKomplettBestandExport; // #HIS21169 22.09.2020
        public Boolean bFTPBilduebertragung;
        public Boolean bFTPRenameFile;
        public Boolean bFTPCheckUpload; // #25125
    }

    // Einstellungsobjekt CSV #15915
    public class AI_IShopEinstellungenCSV
    {
        // Bildübertragung
        public Boolean bBilduebertragung;
        public Boolean bKompBildKatModus;
        public Boolean bBildKat2Stellig;
        public Boolean bNurDefinierteAufloesung;
        /// <summary>
        /// The only initialized member of the CSV settings; all other fields start at 0, false or
        /// null. The transfer fields mirror those of AI_IShopEinstellungen_FTP, partly under
        /// different names such as iPort and bPassiv.
        /// </summary>
        public List<string> listBildKategorien = new List<string>(); // #HIS18678

        // Dateiübertragens
        public Boolean bAustauschNetz;
        public String strNetzPfad;
        public Boolean bAustauschFTP;
        public int iFTPArt;// 0-nichts; 1-FTP; 2-FTPs
        public string strFTPServer;
        public string strFTPBenutzer;
        public string strFTPPasswort;
        public int iPort;
        public Boolean bPassiv;
        public string strFTPVerzeichnis;
        public string strFTPDatenVerzeichnis;
        public string strFTPBilderVerzeichnis;
        public string strFTPFingerprint;
        public int iFTPTimeout;
        /// <summary>
        /// The complete and update exports each have their own file-name field. Both start as null.
        /// </summary>
        public string strDateinameKomplettExport;
        public string strDateinameUpdateExport;
        public Boolean bZipCSV;
        public Boolean bFTPRenameFile;
        public Boolean bFTPCheckUpload;
    }
}
