/*
 * Holds the article data model, which is written and read as XML through XmlSerializer and as JSON
 * through Newtonsoft Json.NET. Each collection wrapper holds one array of entries, and each entry
 * carries its keys as XML attributes and usually one main value as element text. XmlElement and
 * XmlAttribute attributes fix the XML shape and JsonProperty names fix the JSON keys; in several
 * places these differ from the C# property names. Output is trimmed by ShouldSerialize methods,
 * which both libraries match to the C# property name, and by ...Specified flags whose defaults
 * differ from type to type. No state is shared between instances; each object stores only what is
 * assigned to it.
 */
namespace VelnoVan {
	using System;
	using System.Xml.Serialization;
	using System.Xml;
	using Newtonsoft.Json;
	using System.Xml.Schema;

	/// <remarks/>
	public class AI_IShopArtikelBilder {
		
		/// <summary>
		/// XmlElement is placed on an array, so the entries become repeated Bild elements directly
		/// under the owning element with no extra wrapper. Because IsNullable is true, a null entry
		/// inside the array is still written, as an element with xsi:nil="true".
		/// </summary>
		private AI_IShopArtikelBild[] bildField;

		/// <summary>
		/// Leaves the property out of both XML and JSON when the array is null or empty. An empty
		/// array writes no elements to XML anyway, so the length check matters for JSON, where an
		/// empty array would otherwise appear as "Bild": [] instead of being omitted.
		/// </summary>
		public bool ShouldSerializeBild() { return Bild != null && Bild.Length > 0; }
		
		/// <remarks/>
		[XmlElement("Bild", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Bild")]
		public AI_IShopArtikelBild[] Bild {
			get {
				return this.bildField;
			}
			set {
				this.bildField = value;
			}
		}

	}
	
	/// <remarks/>
	public class AI_IShopArtikelBild {
		
		/// <summary>
		/// Index becomes an attribute and valueField becomes the element text through the Name
		/// property, so Index "1" with Name "a.jpg" is written as &lt;Bild
		/// Index="1"&gt;a.jpg&lt;/Bild&gt;. Neither property has a JsonProperty name, so the JSON
		/// keys are Index and Name.
		/// </summary>
		private string indexField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Index {
			get {
				return this.indexField;
			}
			set {
				this.indexField = value;
			}
		}
		
		/// <remarks/>
		[XmlText()]
		public string Name {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBeschreibungen {

		/// <summary>
		/// The same descriptions can be held in two arrays. Beschreibung writes each text as plain
		/// element content, and BeschreibungCDATA wraps each text in a CDATA section. Which of the
		/// two is written depends on the two flags below.
		/// </summary>
		private AI_IShopArtikelBeschreibung[] beschreibungField;

		private AI_IShopArtikelBeschreibungCDATA[] beschreibungCdataField;

		/// <summary>
		/// Starts false, so the CDATA array is left out of the output until a caller sets
		/// BeschreibungCDATASpecified to true, even when the array is filled.
		/// </summary>
		private bool beschreibungCdataFieldSpecified = false;

		/// <summary>
		/// This is a public field, not a property, and it starts true, so plain descriptions are
		/// written whenever the array is non-null. Setting it to false suppresses them, for example
		/// when the same texts go out through BeschreibungCDATA instead.
		/// </summary>
		[XmlIgnore] [JsonIgnore]
		public bool BeschreibungSpecified = true;

		/// <summary>
		/// Both conditions must hold: with BeschreibungSpecified true but Beschreibung null,
		/// nothing is written. Unlike the Bild wrapper there is no length check, so an empty array
		/// still reaches JSON as an empty list.
		/// </summary>
		public bool ShouldSerializeBeschreibung() { return BeschreibungSpecified && Beschreibung != null; }
		/// <summary>
		/// With the default flag value of false this returns false whatever the array holds.
		/// Writing CDATA output needs both the flag set to true and a non-null array.
		/// </summary>
		public bool ShouldSerializeBeschreibungCDATA() { return BeschreibungCDATASpecified && BeschreibungCDATA != null; }

		/// <remarks/>
		[XmlElement("Beschreibung", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Beschreibung")]
		public AI_IShopArtikelBeschreibung[] Beschreibung {
			get {
				return this.beschreibungField;
			}
			set {
				this.beschreibungField = value;
			}
		}

		/// <remarks/>
		[XmlElement("BeschreibungCDATA", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("BeschreibungCDATA")]
		public AI_IShopArtikelBeschreibungCDATA[] BeschreibungCDATA {
			get {
				return this.beschreibungCdataField;
			}
			set {
				this.beschreibungCdataField = value;
			}
		}

		[XmlIgnore] [JsonIgnore]
		public bool BeschreibungCDATASpecified {
			get {
				return this.beschreibungCdataFieldSpecified;
			}
			set {
				this.beschreibungCdataFieldSpecified = value;
			}
		}

	}
	
	/// <remarks/>
	public class AI_IShopArtikelBeschreibung {
		
		/// <summary>
		/// Sprache becomes an attribute and the text becomes element content, for example
		/// &lt;Beschreibung Sprache="de"&gt;Text&lt;/Beschreibung&gt;. Kurzbeschreibung,
		/// TitelProdukt, TitelGroesse and CustPropertyValue2 follow the same attribute-plus-text
		/// shape.
		/// </summary>
		private string spracheField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlText()]
		public string Text {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBeschreibungCDATA {
		
		/// <summary>
		/// One string field backs two views. strBeschreibung is skipped by XML and sent to JSON
		/// under the key Beschreibung. The Beschreibung property is skipped by JSON and sent to XML
		/// as a CDATA child element, so both formats use the same name for the same text.
		/// </summary>
		private string spracheField;
		
		private string beschreibungField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()][JsonProperty("Beschreibung")]
		public string strBeschreibung {
			get {
				return this.beschreibungField;
			}
			set {
				this.beschreibungField = value;
			}
		}

		/// <remarks/>
		[XmlElement()][JsonIgnore]
		public XmlCDataSection Beschreibung {
			get {
				// Each read builds a new XmlDocument only to act as a factory for the node. The
				// returned section is therefore a new, detached object on every call, and changing
				// it leaves strBeschreibung unchanged.
				XmlDocument xmlDocument = new XmlDocument();
				// The text is placed inside the CDATA markers without entity escaping, so "a < b"
				// is written as <![CDATA[a < b]]> rather than as "a &lt; b".
				XmlCDataSection cData = xmlDocument.CreateCDataSection(strBeschreibung);
				return cData;
			}
			set {
				// Only the Value string of the assigned section is kept, and the node itself is
				// discarded. The assigned section must be non-null, because its Value is read.
				this.strBeschreibung = value.Value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelKurzbeschreibungen {
		
		/// <summary>
		/// Short descriptions use the same Sprache-plus-text entries as the long descriptions, but
		/// there is no CDATA variant and no Specified flag.
		/// </summary>
		private AI_IShopArtikelKurzbeschreibung[] kurzbeschreibungField;

		/// <summary>
		/// Checks only for null, so an empty array is still written to JSON as an empty list; XML
		/// writes no elements for it.
		/// </summary>
		public bool ShouldSerializeKurzbeschreibung() { return Kurzbeschreibung != null; }
		
		/// <remarks/>
		[XmlElement("Kurzbeschreibung", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Kurzbeschreibung")]
		public AI_IShopArtikelKurzbeschreibung[] Kurzbeschreibung {
			get {
				return this.kurzbeschreibungField;
			}
			set {
				this.kurzbeschreibungField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelKurzbeschreibung {
		
		private string spracheField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlText()]
		public string Text {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelTitelProduktListe {
		
		/// <summary>
		/// There is no ShouldSerialize method here. A null array writes nothing to XML, but with
		/// default Json.NET settings it appears in JSON as "TitelProdukt": null.
		/// </summary>
		private AI_IShopArtikelTitelProdukt[] titelProduktField;
		
		/// <remarks/>
		[XmlElementAttribute("TitelProdukt", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("TitelProdukt")]
		public AI_IShopArtikelTitelProdukt[] TitelProdukt {
			get {
				return this.titelProduktField;
			}
			set {
				this.titelProduktField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelTitelProdukt {
		
		private string spracheField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlText()]
		public string Text {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelTitelGroesseListe {
		
		/// <summary>
		/// Same shape as the product title list: one TitelGroesse element per entry, and no check
		/// for null or empty arrays.
		/// </summary>
		private AI_IShopArtikelTitelGroesse[] titelGroesseField;
		
		/// <remarks/>
		[XmlElementAttribute("TitelGroesse", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("TitelGroesse")]
		public AI_IShopArtikelTitelGroesse[] TitelGroesse {
			get {
				return this.titelGroesseField;
			}
			set {
				this.titelGroesseField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelTitelGroesse {
		/// <summary>
		/// Each size title pairs a Sprache attribute with the title as element text, so one size
		/// can carry one entry per language.
		/// </summary>
		private string spracheField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlText()]
		public string Text {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelKategorien {
		
		/// <summary>
		/// The C# name is Kategorie, but XML and JSON both use ArtikelKategorie.
		/// ShouldSerializeKategorie is matched to the C# name, so renaming the property means
		/// renaming that method as well, or the check silently stops applying.
		/// </summary>
		private AI_IShopArtikelKategorie[] kategorieField;

		public bool ShouldSerializeKategorie() { return Kategorie != null; }
		
		/// <remarks/>
		[XmlElementAttribute("ArtikelKategorie", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("ArtikelKategorie")]
		public AI_IShopArtikelKategorie[] Kategorie {
			get {
				return this.kategorieField;
			}
			set {
				this.kategorieField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelKategorie {
		
		/// <summary>
		/// Index is kept as a string attribute and the category number as element text, for example
		/// &lt;ArtikelKategorie Index="1"&gt;42&lt;/ArtikelKategorie&gt;. In JSON the keys are
		/// Index and KategorieNr.
		/// </summary>
		private string indexField;
		
		private string nrField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Index {
			get {
				return this.indexField;
			}
			set {
				this.indexField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string KategorieNr {
			get {
				return this.nrField;
			}
			set {
				this.nrField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelPreisgruppen {
		
		/// <summary>
		/// There is no ShouldSerialize method, so with default Json.NET settings a null array is
		/// written to JSON as null, while XML omits it.
		/// </summary>
		private AI_IShopArtikelPreisgruppe[] preisgruppenField;
		
		/// <remarks/>
		[XmlElementAttribute("Preisgruppe", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Preisgruppe")]
		public AI_IShopArtikelPreisgruppe[] Preisgruppe {
			get {
				return this.preisgruppenField;
			}
			set {
				this.preisgruppenField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelPreisgruppe {
		
		/// <summary>
		/// Every price-group value is a string written as a child element, so amounts and size
		/// bounds are stored exactly as given and are neither parsed nor checked. Because
		/// IsNullable is true, an unset value such as GruppenNr still appears in XML as
		/// &lt;GruppenNr xsi:nil="true" /&gt; rather than being omitted.
		/// </summary>
		private string gruppenNrField;
		
		private string vonGrIndexField;
		
		private string bisGrIndexField;
		
		private string vonGroesseField;
		
		private string bisGroesseField;
		
		private string waehrungField;
		
		private string eKBruttoField;
		
		private string eKNettoField;
		
		private string vKPreisField;

		/// <summary>
		/// Both purchase-price flags start false, so EKBrutto and EKNetto stay out of XML and JSON
		/// until a caller sets the matching ...Specified property to true, even when the strings
		/// hold values.
		/// </summary>
		private bool eKBruttoSpecifiedField = false;

		private bool eKNettoSpecifiedField = false;

		/// <summary>
		/// These checks take precedence over IsNullable: when a flag is false, not even an xsi:nil
		/// element is written for that price.
		/// </summary>
		public bool ShouldSerializeEKBrutto() { return EKBruttoSpecified; }
		public bool ShouldSerializeEKNetto() { return EKNettoSpecified; }

		/// <remarks/>
		[XmlElementAttribute("GruppenNr", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("GruppenNr")]
		public string GruppenNr {
			get {
				return this.gruppenNrField;
			}
			set {
				this.gruppenNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("VonGrIndex", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VonGrIndex")]
		public string VonGrIndex {
			get {
				return this.vonGrIndexField;
			}
			set {
				this.vonGrIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("BisGrIndex", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("BisGrIndex")]
		public string BisGrIndex {
			get {
				return this.bisGrIndexField;
			}
			set {
				this.bisGrIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("VonGroesse", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VonGroesse")]
		public string VonGroesse {
			get {
				return this.vonGroesseField;
			}
			set {
				this.vonGroesseField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("BisGroesse", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("BisGroesse")]
		public string BisGroesse {
			get {
				return this.bisGroesseField;
			}
			set {
				this.bisGroesseField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("Waehrung", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Waehrung")]
		public string Waehrung {
			get {
				return this.waehrungField;
			}
			set {
				this.waehrungField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("EKBrutto", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("EKBrutto")]
		public string EKBrutto {
			get {
				return this.eKBruttoField;
			}
			set {
				this.eKBruttoField = value;
			}
		}

		[XmlIgnore] [JsonIgnore]
		public bool EKBruttoSpecified {
			get {
				return this.eKBruttoSpecifiedField;
			}
			set {
				this.eKBruttoSpecifiedField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("EKNetto", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("EKNetto")]
		public string EKNetto {
			get {
				return this.eKNettoField;
			}
			set {
				this.eKNettoField = value;
			}
		}

		[XmlIgnore] [JsonIgnore]
		public bool EKNettoSpecified {
			get {
				return this.eKNettoSpecifiedField;
			}
			set {
				this.eKNettoSpecifiedField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("VKPreis", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VKPreis")]
		public string VKPreis {
			get {
				return this.vKPreisField;
			}
			set {
				this.vKPreisField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBestaende {
		
		/// <summary>
		/// There is no ShouldSerialize method here, so a null array appears in JSON as null. Each
		/// entry becomes a Bestand element.
		/// </summary>
		private AI_IShopArtikelBestand[] bestandField;
		
		/// <remarks/>
		[XmlElementAttribute("Bestand", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Bestand")]
		public AI_IShopArtikelBestand[] Bestand {
			get {
				return this.bestandField;
			}
			set {
				this.bestandField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBestand {
		
		private string indexField;
		
		private string grTxtField;
		
		/// <summary>
		/// A uint keeps stock quantities non-negative. Reading "-1" from XML fails because it
		/// cannot be converted, and a value of 12 for size index 3 is written as &lt;Bestand
		/// GrIndex="3"&gt;12&lt;/Bestand&gt;.
		/// </summary>
		private uint mengeField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.indexField;
			}
			set {
				this.indexField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrTxt {
			get {
				return this.grTxtField;
			}
			set {
				this.grTxtField = value;
			}
		}
		/// <summary>
		/// XmlSerializer already skips attributes that are null, so this check mainly keeps a null
		/// GrTxt out of JSON. GrIndex has no such check and appears there as null when it is unset.
		/// </summary>
		public bool ShouldSerializeGrTxt() { return GrTxt != null; }

		/// <remarks/>
		[XmlTextAttribute()]
		public uint Menge {
			get {
				return this.mengeField;
			}
			set {
				this.mengeField = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelBestaendeFilialen {
		
		/// <summary>
		/// The XML and JSON name is BestaendeDetail, while this method follows the C# name
		/// BestandFiliale. Null arrays are left out, but empty ones still reach JSON as an empty
		/// list.
		/// </summary>
		private AI_IShopArtikelBestandFiliale[] bestandfilialeField;

		public bool ShouldSerializeBestandFiliale() { return BestandFiliale != null; }
		
		/// <remarks/>
		[XmlElementAttribute("BestaendeDetail", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("BestaendeDetail")]
		public AI_IShopArtikelBestandFiliale[] BestandFiliale {
			get {
				return this.bestandfilialeField;
			}
			set {
				this.bestandfilialeField = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelBestandFiliale {
		
		/// <summary>
		/// Each branch entry carries Filiale and GLN as attributes and nests its own Bestand
		/// elements by reusing AI_IShopArtikelBestand. The GrTxt null check and the uint quantity
		/// rule therefore apply per branch too.
		/// </summary>
		private string filialeField;

		private string glnField;

		private AI_IShopArtikelBestand[] bestandField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GLN {
			get {
				return this.glnField;
			}
			set {
				this.glnField = value;
			}
		}

		/// <remarks/>
		[XmlElementAttribute("Bestand", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
		[JsonProperty("Bestand")]
		public AI_IShopArtikelBestand[] Bestand {
			get {
				return this.bestandField;
			}
			set {
				this.bestandField = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelShopPreise {
		
		/// <summary>
		/// Each VKPreise element groups the sale prices of one shop. There is no ShouldSerialize
		/// method, so a null array appears in JSON as null.
		/// </summary>
		private AI_IShopArtikelShopVKPreise[] vkpreiseField;
		
		/// <remarks/>
		[XmlElementAttribute("VKPreise", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VKPreise")]
		public AI_IShopArtikelShopVKPreise[] ShopVKPreise {
			get {
				return this.vkpreiseField;
			}
			set {
				this.vkpreiseField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelShopVKPreise {
		
		/// <summary>
		/// Shop and Waehrung sit on the group, so every VKPreis inside shares one shop and one
		/// currency. The entries below have no currency of their own, unlike
		/// AI_IShopArtikelVKPreis.
		/// </summary>
		private string shopField;
		
		private string waehrungField;
		
		private AI_IShopArtikelShopVKPreis[] vkpreisField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Shop {
			get {
				return this.shopField;
			}
			set {
				this.shopField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Waehrung {
			get {
				return this.waehrungField;
			}
			set {
				this.waehrungField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("VKPreis", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VKPreis")]
		public AI_IShopArtikelShopVKPreis[] ShopVKPreis {
			get {
				return this.vkpreisField;
			}
			set {
				this.vkpreisField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelShopVKPreis {
		
		/// <summary>
		/// The price is element text, while GrIndex and VK1 to VK3 are attributes. XmlSerializer
		/// leaves those attributes out when they are null, but JSON still lists them as null.
		/// </summary>
		private string grIndexField;
		
		private string valueField;

		private string vk1Field;

		private string vk2Field;

		private string vk3Field;

		private string altpreispangvField;

		/// <summary>
		/// Starts false, so AltPreisPAngV is omitted from XML and JSON until AltPreisPAngVSpecified
		/// is set to true, whatever the string holds.
		/// </summary>
		private bool altpreispangvSpecifiedField = false;

		public bool ShouldSerializeAltPreisPAngV() { return AltPreisPAngVSpecified; }

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK1 {
			get {
				return this.vk1Field;
			}
			set {
				this.vk1Field = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK2 {
			get {
				return this.vk2Field;
			}
			set {
				this.vk2Field = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK3 {
			get {
				return this.vk3Field;
			}
			set {
				this.vk3Field = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute("AltPreisPAngV", Form = XmlSchemaForm.Unqualified)]
		[JsonProperty("AltPreisPAngV")]
		public string AltPreisPAngV {
			get {
				return this.altpreispangvField;
			}
			set {
				this.altpreispangvField = value;
			}
		}

		[XmlIgnore] [JsonIgnore]
		public bool AltPreisPAngVSpecified {
			get {
				return this.altpreispangvSpecifiedField;
			}
			set {
				this.altpreispangvSpecifiedField = value;
			}
		}

		/// <remarks/>
		[XmlTextAttribute()]
		public string VKPreis {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelDispositionen {
		
		/// <summary>
		/// Written as Dispo elements, while the method name follows the C# property Disposition.
		/// Only a null array is left out.
		/// </summary>
		private AI_IShopArtikelDisposition[] dispositionField;

		public bool ShouldSerializeDisposition() { return Disposition != null; }
		
		/// <remarks/>
		[XmlElementAttribute("Dispo", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Dispo")]
		public AI_IShopArtikelDisposition[] Disposition {
			get {
				return this.dispositionField;
			}
			set {
				this.dispositionField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelDisposition {
		
		private string grIndexField;
		
		private string grTxtField;
		
		/// <summary>
		/// The quantity is a uint element text, as in AI_IShopArtikelBestand, so negative values
		/// cannot be stored or read. Unlike the stock entry, GrTxt has no null check here and
		/// reaches JSON as null.
		/// </summary>
		private uint mengeField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrTxt {
			get {
				return this.grTxtField;
			}
			set {
				this.grTxtField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public uint Menge {
			get {
				return this.mengeField;
			}
			set {
				this.mengeField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelDispositionenTermin {
		
		/// <summary>
		/// Entries are written as DispoDetail elements. The method follows the C# name
		/// DispositionTermin.
		/// </summary>
		private AI_IShopArtikelDispositionTermin[] dispoTerminField;

		public bool ShouldSerializeDispositionTermin() { return DispositionTermin != null; }
		
		/// <remarks/>
		[XmlElementAttribute("DispoDetail", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("DispoDetail")]
		public AI_IShopArtikelDispositionTermin[] DispositionTermin {
			get {
				return this.dispoTerminField;
			}
			set {
				this.dispoTerminField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelDispositionTermin {
		
		/// <summary>
		/// Filiale and Termin are plain string attributes, so no date format is enforced here. The
		/// nested Dispo entries reuse AI_IShopArtikelDisposition, which gives each branch and
		/// Termin its own per-size quantities.
		/// </summary>
		private string filialeField;
		
		private string terminField;
		
		private AI_IShopArtikelDisposition[] dispositionField;

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Termin {
			get {
				return this.terminField;
			}
			set {
				this.terminField = value;
			}
		}

		/// <remarks/>
		[XmlElementAttribute("Dispo", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
		[JsonProperty("Dispo")]
		public AI_IShopArtikelDisposition[] Disposition {
			get {
				return this.dispositionField;
			}
			set {
				this.dispositionField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBarcodes {
		
		/// <summary>
		/// The Barcode, EAN and ASIN wrappers share one shape: an array of entries keyed by GrIndex
		/// with the code as element text. None of them has a ShouldSerialize method, so a null
		/// array reaches JSON as null.
		/// </summary>
		private AI_IShopArtikelBarcode[] barcodeField;
		
		/// <remarks/>
		[XmlElementAttribute("Barcode", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Barcode")]
		public AI_IShopArtikelBarcode[] Barcode {
			get {
				return this.barcodeField;
			}
			set {
				this.barcodeField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelBarcode {
		
		/// <summary>
		/// The code is kept as a string, so leading zeros survive, for example &lt;Barcode
		/// GrIndex="2"&gt;0012345&lt;/Barcode&gt;.
		/// </summary>
		private string grIndexField;
		
		private string barcodeField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string Barcode {
			get {
				return this.barcodeField;
			}
			set {
				this.barcodeField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelEANCodes {
		
		private AI_IShopArtikelEAN[] eanField;
		
		/// <remarks/>
		[XmlElementAttribute("EAN", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("EAN")]
		public AI_IShopArtikelEAN[] EAN {
			get {
				return this.eanField;
			}
			set {
				this.eanField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelEAN {
		
		/// <summary>
		/// Same shape as the barcode entry. The EAN text is stored and written unchanged, with no
		/// check digit or length validation.
		/// </summary>
		private string grIndexField;
		
		private string eanField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string EAN {
			get {
				return this.eanField;
			}
			set {
				this.eanField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelASINCodes {
		
		private AI_IShopArtikelASIN[] asinField;
		
		/// <remarks/>
		[XmlElementAttribute("ASIN", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("ASIN")]
		public AI_IShopArtikelASIN[] ASIN {
			get {
				return this.asinField;
			}
			set {
				this.asinField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelASIN {
		
		/// <summary>
		/// Same shape as the barcode entry, with the ASIN as element text and GrIndex linking it to
		/// one size.
		/// </summary>
		private string grIndexField;
		
		private string asinField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string ASIN {
			get {
				return this.asinField;
			}
			set {
				this.asinField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelVKPreise {
		
		/// <summary>
		/// The wrapper for per-size sale prices. Entries are written as VKPreis elements, and null
		/// arrays are not filtered out.
		/// </summary>
		private AI_IShopArtikelVKPreis[] vkpreiseField;
		
		/// <remarks/>
		[XmlElementAttribute("VKPreis", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VKPreis")]
		public AI_IShopArtikelVKPreis[] VKPreis {
			get {
				return this.vkpreiseField;
			}
			set {
				this.vkpreiseField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelVKPreis {
		
		/// <summary>
		/// Unlike AI_IShopArtikelShopVKPreis, each entry carries its own Waehrung attribute, so
		/// entries in one list may name different currencies.
		/// </summary>
		private string grIndexField;
		
		private string waehrungField;
		
		private string valueField;

		private string vk1Field;

		private string vk2Field;

		private string vk3Field;

		private string altPreisPAngVField;

		/// <summary>
		/// Groesse, GroesseDruck, GroesseShop, EKBrutto and EKNetto are marked both XmlIgnore and
		/// JsonIgnore, so they exist only in memory. Values set on them are lost on any XML or JSON
		/// round trip.
		/// </summary>
		private string groesseField;

		private string groesseDruckField;

		private string groesseShopField;

		private string eKBruttoField;

		private string eKNettoField;

		/// <summary>
		/// Starts false, so AltPreisPAngV stays out of both formats until a caller sets
		/// AltPreisPAngVSpecified to true.
		/// </summary>
		private bool altPreisPAngVSpecifiedField = false;

		public bool ShouldSerializeAltPreisPAngV() { return AltPreisPAngVSpecified; }
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Waehrung {
			get {
				return this.waehrungField;
			}
			set {
				this.waehrungField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK1 {
			get {
				return this.vk1Field;
			}
			set {
				this.vk1Field = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK2 {
			get {
				return this.vk2Field;
			}
			set {
				this.vk2Field = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VK3 {
			get {
				return this.vk3Field;
			}
			set {
				this.vk3Field = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute("AltPreisPAngV", Form = XmlSchemaForm.Unqualified)]
		[JsonProperty("AltPreisPAngV")]
		public string AltPreisPAngV {
			get {
				return this.altPreisPAngVField;
			}
			set {
				this.altPreisPAngVField = value;
			}
		}

		[XmlIgnore] [JsonIgnore]
		public bool AltPreisPAngVSpecified {
			get {
				return this.altPreisPAngVSpecifiedField;
			}
			set {
				this.altPreisPAngVSpecifiedField = value;
			}
		}

		/// <remarks/>
		[XmlTextAttribute()]
		public string VKPreis {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore()]
		public string Groesse {
			get {
				return this.groesseField;
			}
			set {
				this.groesseField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore()]
		public string GroesseDruck {
			get {
				return this.groesseDruckField;
			}
			set {
				this.groesseDruckField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore()]
		public string GroesseShop {
			get {
				return this.groesseShopField;
			}
			set {
				this.groesseShopField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore()]
		public string EKBrutto {
			get {
				return this.eKBruttoField;
			}
			set {
				this.eKBruttoField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore()]
		public string EKNetto {
			get {
				return this.eKNettoField;
			}
			set {
				this.eKNettoField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelModelle {
		
		/// <summary>
		/// HerstellerNr and Modellname are attributes of the wrapper itself, so they apply to every
		/// Modell entry nested below it.
		/// </summary>
		private string herstellerNrField;

		private string modellnameField;

		private AI_IShopArtikelModell[] modellField;

		/// <summary>
		/// The two attribute checks chiefly keep nulls out of JSON, because XmlSerializer already
		/// skips null attributes. The Modell check drops a null array from JSON; an empty array
		/// still appears as an empty list.
		/// </summary>
		public bool ShouldSerializeHerstellerNr() { return HerstellerNr != null; }
		public bool ShouldSerializeModellname() { return Modellname != null; }
		public bool ShouldSerializeModell() { return Modell != null; }
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string HerstellerNr {
			get {
				return this.herstellerNrField;
			}
			set {
				this.herstellerNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Modellname {
			get {
				return this.modellnameField;
			}
			set {
				this.modellnameField = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("Modell", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Modell")]
		public AI_IShopArtikelModell[] Modell {
			get {
				return this.modellField;
			}
			set {
				this.modellField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelModell {
		
		/// <summary>
		/// A model entry holds only attributes, so each Modell element is written empty and all its
		/// data sits in BildNr, FabrikartikelNr and ArtikelNr.
		/// </summary>
		private string bildNrField;
		
		private string fabrikartikelNrField;
		
		private string artikelNrField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string BildNr {
			get {
				return this.bildNrField;
			}
			set {
				this.bildNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string FabrikartikelNr {
			get {
				return this.fabrikartikelNrField;
			}
			set {
				this.fabrikartikelNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string ArtikelNr {
			get {
				return this.artikelNrField;
			}
			set {
				this.artikelNrField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCrossSelling {
		
		/// <summary>
		/// Only null is filtered out, so an empty CSArtikel array still reaches JSON as an empty
		/// list.
		/// </summary>
		private AI_IShopArtikelCrossSellingArtikel[] cSArtikelField;

		public bool ShouldSerializeCSArtikel() { return CSArtikel != null; }
		
		/// <remarks/>
		[XmlElementAttribute("CSArtikel", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("CSArtikel")]
		public AI_IShopArtikelCrossSellingArtikel[] CSArtikel {
			get {
				return this.cSArtikelField;
			}
			set {
				this.cSArtikelField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCrossSellingArtikel {
		
		/// <summary>
		/// Cross-selling entries are attribute-only elements. Index and the three numbers stay
		/// strings, so no order or numeric range is enforced.
		/// </summary>
		private string indexField;
		
		private string bildNrField;
		
		private string artikelNrField;
		
		private string fabrikartikelNrField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Index {
			get {
				return this.indexField;
			}
			set {
				this.indexField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string BildNr {
			get {
				return this.bildNrField;
			}
			set {
				this.bildNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string ArtikelNr {
			get {
				return this.artikelNrField;
			}
			set {
				this.artikelNrField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string FabrikartikelNr {
			get {
				return this.fabrikartikelNrField;
			}
			set {
				this.fabrikartikelNrField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelReichweiten {
		
		/// <summary>
		/// Only a null array is dropped; each entry becomes a Reichweite element.
		/// </summary>
		private AI_IShopArtikelReichweite[] reichweiteField;

		public bool ShouldSerializeReichweite() { return Reichweite != null; }
		
		/// <remarks/>
		[XmlElementAttribute("Reichweite", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Reichweite")]
		public AI_IShopArtikelReichweite[] Reichweite {
			get {
				return this.reichweiteField;
			}
			set {
				this.reichweiteField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelReichweite {
		
		/// <summary>
		/// The value is string element text, so it is written exactly as assigned, with no numeric
		/// conversion.
		/// </summary>
		private string grIndexField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string Reichweite {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCustProperties {
		
		/// <summary>
		/// Null arrays are left out of both formats, while an empty array still reaches JSON as an
		/// empty list.
		/// </summary>
		private AI_IShopArtikelCustProperty[] custPropertyField;

		public bool ShouldSerializeCustProperty() { return CustProperty != null; }

		/// <remarks/>
		[XmlElementAttribute("CustProperty", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("CustProperty")]
		public AI_IShopArtikelCustProperty[] CustProperty {
			get {
				return this.custPropertyField;
			}
			set {
				this.custPropertyField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCustProperty {
		
		/// <summary>
		/// All of a custom property's metadata, including Laenge and Dez, is kept as string
		/// attributes and never parsed. The values themselves come either as the Value1 and Value2
		/// attributes or as a nested Values2 element holding per-language texts.
		/// </summary>
		private string iDField;
		
		private string kurztextField;
		
		private string textField;
		
		private string datatypField;
		
		private string laengeField;
		
		private string dezField;
		
		private string mitListeField;
		
		private string value1Field;
		
		private string value2Field;
		
		private AI_IShopArtikelCustPropertyValues2 values2Field;

		/// <summary>
		/// Starts false, so assigning Values2 alone produces no output. Values2Specified must also
		/// be set to true before the nested element is written.
		/// </summary>
		private bool values2SpecifiedField = false;

		public bool ShouldSerializeValues2() { return Values2Specified; }
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string ID {
			get {
				return this.iDField;
			}
			set {
				this.iDField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Kurztext {
			get {
				return this.kurztextField;
			}
			set {
				this.kurztextField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Text {
			get {
				return this.textField;
			}
			set {
				this.textField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Datatyp {
			get {
				return this.datatypField;
			}
			set {
				this.datatypField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Laenge {
			get {
				return this.laengeField;
			}
			set {
				this.laengeField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Dez {
			get {
				return this.dezField;
			}
			set {
				this.dezField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string MitListe {
			get {
				return this.mitListeField;
			}
			set {
				this.mitListeField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Value1 {
			get {
				return this.value1Field;
			}
			set {
				this.value1Field = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Value2 {
			get {
				return this.value2Field;
			}
			set {
				this.value2Field = value;
			}
		}
		
		/// <remarks/>
		[XmlElementAttribute("Values2", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Values2")]
		public AI_IShopArtikelCustPropertyValues2 Values2 {
			get {
				return this.values2Field;
			}
			set {
				this.values2Field = value;
			}
		}

		[XmlIgnore]
		[JsonIgnore]
		public bool Values2Specified {
			get {
				return this.values2SpecifiedField;
			}
			set {
				this.values2SpecifiedField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCustPropertyValues2 {
		
		/// <summary>
		/// Each Value2 entry pairs a Sprache attribute with its text, so one property value can be
		/// given in several languages.
		/// </summary>
		private AI_IShopArtikelCustPropertyValue2[] value2Field;
		
		/// <remarks/>
		[XmlElementAttribute("Value2", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Value2")]
		public AI_IShopArtikelCustPropertyValue2[] Value2 {
			get {
				return this.value2Field;
			}
			set {
				this.value2Field = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelCustPropertyValue2 {
		
		/// <summary>
		/// Same Sprache-plus-text shape as the descriptions, here for a single translated value of
		/// a custom property.
		/// </summary>
		private string spracheField;
		
		private string valueField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Sprache {
			get {
				return this.spracheField;
			}
			set {
				this.spracheField = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public string Text {
			get {
				return this.valueField;
			}
			set {
				this.valueField = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelVerkaeufe {
		
		/// <summary>
		/// Named itemsField but backs Verkauf. This check drops both null and empty arrays, so JSON
		/// leaves the key out instead of writing an empty list.
		/// </summary>
		private AI_IShopArtikelVerkauf[] itemsField;

		public bool ShouldSerializeVerkauf() { return Verkauf != null && Verkauf.Length > 0; }
		
		/// <remarks/>
		[XmlElementAttribute("Verkauf", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Verkauf")]
		public AI_IShopArtikelVerkauf[] Verkauf {
			get {
				return this.itemsField;
			}
			set {
				this.itemsField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelVerkauf {

		private string filialeField;

		/// <summary>
		/// FilialeSpecified and GLNSpecified start false, while GrIndexSpecified and GrTxtSpecified
		/// start true. A new sale therefore writes GrIndex, GrTxt, Menge and VKist but no branch
		/// attributes until those flags are set.
		/// </summary>
		private bool filialeFieldSpecified;

		private string glnField;

		private bool glnFieldSpecified;

		private string grIndexField;

		private bool grIndexFieldSpecified = true;

		private string grTxtField;

		private bool grTxtFieldSpecified = true;

		/// <summary>
		/// An int rather than the uint used for stock and dispositions, so negative quantities can
		/// be stored and written here.
		/// </summary>
		private int mengeField;

		/// <summary>
		/// string.Format without a format provider uses the current culture, so this default reads
		/// "0.00" under an English culture and "0,00" under a German one. The string is written as
		/// the VKist attribute exactly as stored.
		/// </summary>
		private string vKist = string.Format("{0:0.00}", 0);

		/// <summary>
		/// Each flag gates its attribute in both XML and JSON. With GrIndexSpecified false, for
		/// example, GrIndex is dropped even when it holds a value.
		/// </summary>
		public bool ShouldSerializeFiliale() { return FilialeSpecified; }
		public bool ShouldSerializeGLN() { return GLNSpecified; }
		public bool ShouldSerializeGrIndex() { return GrIndexSpecified; }
		public bool ShouldSerializeGrTxt() { return GrTxtSpecified; }
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool FilialeSpecified {
			get {
				return this.filialeFieldSpecified;
			}
			set {
				this.filialeFieldSpecified = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GLN {
			get {
				return this.glnField;
			}
			set {
				this.glnField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GLNSpecified {
			get {
				return this.glnFieldSpecified;
			}
			set {
				this.glnFieldSpecified = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GrIndexSpecified {
			get {return this.grIndexFieldSpecified;}
			set {this.grIndexFieldSpecified = value;}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrTxt {
			get {
				return this.grTxtField;
			}
			set {
				this.grTxtField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GrTxtSpecified {
			get {return this.grTxtFieldSpecified;}
			set {this.grTxtFieldSpecified = value;}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public int Menge {
			get {
				return this.mengeField;
			}
			set {
				this.mengeField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VKist {
			get {
				return this.vKist;
			}
			set {
				this.vKist = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelVerkaeufeFilialen {

		/// <summary>
		/// Written as VerkaeufeDetail elements; null and empty arrays are both left out.
		/// </summary>
		private AI_IShopArtikelVerkaufFiliale[] items1Field;
		
		public bool ShouldSerializeVerkaufFiliale() { return VerkaufFiliale != null && VerkaufFiliale.Length > 0; }

		/// <remarks/>
		[XmlElementAttribute("VerkaeufeDetail", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("VerkaeufeDetail")]
		public AI_IShopArtikelVerkaufFiliale[] VerkaufFiliale {
			get {
				return this.items1Field;
			}
			set {
				this.items1Field = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelVerkaufFiliale {

		/// <summary>
		/// The branch identity sits on this element as Filiale and GLN. The nested Verkauf entries
		/// keep their own Filiale and GLN flags false by default, so the branch is not repeated on
		/// each sale unless a caller switches those flags on.
		/// </summary>
		private string filialeField;

		private string glnField;

		private AI_IShopArtikelVerkauf[] verkaufField;

		/// <remarks/>
		[XmlAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlAttribute()]
		public string GLN {
			get {
				return this.glnField;
			}
			set {
				this.glnField = value;
			}
		}

		/// <remarks/>
		[XmlElement("Verkauf", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
		[JsonProperty("Verkauf")]
		public AI_IShopArtikelVerkauf[] Verkauf {
			get {
				return this.verkaufField;
			}
			set {
				this.verkaufField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelRuecknahmen {
		
		/// <summary>
		/// Mirrors the sales wrapper. Null and empty arrays are both omitted, so JSON writes no
		/// empty Ruecknahme list.
		/// </summary>
		private AI_IShopArtikelRuecknahme[] itemsField;
		
		public bool ShouldSerializeRuecknahme() { return Ruecknahme != null && Ruecknahme.Length > 0; }
		
		/// <remarks/>
		[XmlElementAttribute("Ruecknahme", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("Ruecknahme")]
		public AI_IShopArtikelRuecknahme[] Ruecknahme {
			get {
				return this.itemsField;
			}
			set {
				this.itemsField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelRuecknahme {
		
		/// <summary>
		/// Same layout and flag defaults as AI_IShopArtikelVerkauf: branch attributes are off and
		/// size attributes are on until a caller changes the ...Specified properties.
		/// </summary>
		private string filialeField;

		private bool filialeFieldSpecified;

		private string glnField;

		private bool glnFieldSpecified;

		private string grIndexField;

		private bool grIndexFieldSpecified = true;

		private string grTxtField;

		private bool grTxtFieldSpecified = true;

		/// <summary>
		/// Signed like the sales quantity, so negative values are kept as given.
		/// </summary>
		private int mengeField;

		/// <summary>
		/// As in the sale entry, the default depends on the current culture, for example "0.00" or
		/// "0,00", and is written as stored.
		/// </summary>
		private string vKist = string.Format("{0:0.00}", 0);
		
		/// <summary>
		/// The four flags gate their attributes. Filiale and GLN appear only after FilialeSpecified
		/// and GLNSpecified are set to true.
		/// </summary>
		public bool ShouldSerializeFiliale() { return FilialeSpecified; }
		public bool ShouldSerializeGLN() { return GLNSpecified; }
		public bool ShouldSerializeGrIndex() { return GrIndexSpecified; }
		public bool ShouldSerializeGrTxt() { return GrTxtSpecified; }
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool FilialeSpecified {
			get {
				return this.filialeFieldSpecified;
			}
			set {
				this.filialeFieldSpecified = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GLN {
			get {
				return this.glnField;
			}
			set {
				this.glnField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GLNSpecified {
			get {
				return this.glnFieldSpecified;
			}
			set {
				this.glnFieldSpecified = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrIndex {
			get {
				return this.grIndexField;
			}
			set {
				this.grIndexField = value;
			}
		}

		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GrIndexSpecified {
			get {
				return this.grIndexFieldSpecified;
			}
			set {
				this.grIndexFieldSpecified = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GrTxt {
			get {
				return this.grTxtField;
			}
			set {
				this.grTxtField = value;
			}
		}
		
		/// <remarks/>
		[XmlIgnore()]
		[JsonIgnore]
		public bool GrTxtSpecified {
			get {
				return this.grTxtFieldSpecified;
			}
			set {
				this.grTxtFieldSpecified = value;
			}
		}
		
		/// <remarks/>
		[XmlTextAttribute()]
		public int Menge {
			get {
				return this.mengeField;
			}
			set {
				this.mengeField = value;
			}
		}
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string VKist {
			get {
				return this.vKist;
			}
			set {
				this.vKist = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelRuecknahmenFilialen {
		
		/// <summary>
		/// Written as RuecknahmenDetail elements; null and empty arrays are both left out.
		/// </summary>
		private AI_IShopArtikelRuecknahmeFiliale[] items1Field;
		
		public bool ShouldSerializeRuecknahmeFiliale() { return RuecknahmeFiliale != null && RuecknahmeFiliale.Length > 0; }

		/// <remarks/>
		[XmlElementAttribute("RuecknahmenDetail", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("RuecknahmenDetail")]
		public AI_IShopArtikelRuecknahmeFiliale[] RuecknahmeFiliale {
			get {
				return this.items1Field;
			}
			set {
				this.items1Field = value;
			}
		}
	}

	/// <remarks/>
	public class AI_IShopArtikelRuecknahmeFiliale {
		
		/// <summary>
		/// Each branch entry carries Filiale and GLN once and nests its returns, which by default
		/// do not repeat the branch attributes.
		/// </summary>
		private string filialeField;

		private string glnField;

		private AI_IShopArtikelRuecknahme[] ruecknahmeField;
		
		/// <remarks/>
		[XmlAttributeAttribute()]
		public string Filiale {
			get {
				return this.filialeField;
			}
			set {
				this.filialeField = value;
			}
		}

		/// <remarks/>
		[XmlAttributeAttribute()]
		public string GLN {
			get {
				return this.glnField;
			}
			set {
				this.glnField = value;
			}
		}

		/// <remarks/>
		[XmlElementAttribute("Ruecknahme", Form = XmlSchemaForm.Unqualified, IsNullable = true)]
		[JsonProperty("Ruecknahme")]
		public AI_IShopArtikelRuecknahme[] Ruecknahme {
			get {
				return this.ruecknahmeField;
			}
			set {
				this.ruecknahmeField = value;
			}
		}
	}
	
	/// <remarks/>
	public class AI_IShopArtikelLagerorteDetails {
		
		/// <summary>
		/// Null and empty arrays are both left out of XML and JSON.
		/// </summary>
		private AI_IShopArtikelLagerortDetail[] lagerortDetailField;
		
		/// <summary>
		/// The method follows the C# name LagerortDetail. Renaming the property without renaming
		/// this method stops the empty-array filtering.
		/// </summary>
		public bool ShouldSerializeLagerortDetail() { return LagerortDetail != null && LagerortDetail.Length > 0; }

		/// <remarks/>
		[XmlElementAttribute("LagerortDetail", Form=XmlSchemaForm.Unqualified, IsNullable=true)]
		[JsonProperty("LagerortDetail")]
		public AI_IShopArtikelLagerortDetail[] LagerortDetail {
			get {
				return this.lagerortDetailField;
			}
			set {
				this.lagerortDetailField = value;
			}
		}
	}
}
