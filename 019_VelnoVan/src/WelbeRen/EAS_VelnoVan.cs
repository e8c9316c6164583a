/*
 * Maps an XML export whose root element is HISEXPORT onto classes with public fields, so that
 * XmlSerializer can read or write it. The root object holds header strings and three sections:
 * shop data with its languages, a list of deleted articles identified by article and image number,
 * and the article list. Each article nests price groups, sales prices, short and long
 * descriptions, categories, stock per branch, storage places, image URLs and custom properties.
 * Each of these is a thin wrapper class whose array becomes repeated child elements. Further types
 * describe master data and article details such as EAN codes, dispositions or cross selling in the
 * same attribute-plus-text style, and most numeric values and all prices are held as strings.
 */
namespace WelbeRen
{
    using System.Xml.Serialization;


    /// <summary>
    /// The root element name is fixed here, so a document whose top element is spelled differently
    /// cannot be read into this type. Every element in this file uses Form Unqualified, so child
    /// elements carry no namespace prefix. No constructor is declared, so the implicit public
    /// parameterless one satisfies XmlSerializer for this class and all the others.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute(ElementName = "HISEXPORT")]
    public class AI_dorraTorDataExport
    {

		/// <summary>
		/// IsNullable=true means a null here is written as an element marked xsi:nil="true" rather
		/// than left out, and the same holds for every member below that sets it. Datum and Zeit
		/// are kept as raw text, not DateTime, so their format is exactly what the export contains.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string dorraTor;

		[System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Datum;

	    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
	    public string Zeit;

		[System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Update;

        /// <summary>
        /// The XML name is "Shopdaten" with a lower-case d, while the field is ShopDaten; element
        /// names are case-sensitive, so the attribute's spelling is what must match the file.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Shopdaten", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorDaten ShopDaten;

		[System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorGeloeschteArtikel GeloeschteArtikel;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikeldaten Artikeldaten;
    }

    /// <summary>
    /// Because the array uses XmlElement, it is written flat: each item becomes its own Artikel
    /// element directly inside GeloeschteArtikel, with no extra list element in between.
    /// </summary>
    public class AI_dorraTorGeloeschteArtikel
    {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelLoeschen[] Artikel;
    }

    /// <summary>
    /// One deletion entry, carrying article number and image number as plain text; either may be
    /// nil.
    /// </summary>
    public class AI_dorraTorArtikelLoeschen
    {
        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ArtikelNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string BildNr;
    }

    /// <summary>
    /// Several fields here are renamed on the wire: FilialNr is read from ShopFiliale, Kurztext
    /// from ShopKurztext and Name1/Name2 from ShopName1/ShopName2, so searching the XML for the
    /// field name will not find them.
    /// </summary>
    public class AI_dorraTorDaten
    {

        [System.Xml.Serialization.XmlElementAttribute("OR_Firma", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string OR_Firma;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ShopNr;

        [System.Xml.Serialization.XmlElementAttribute("ShopFiliale", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string FilialNr;

        [System.Xml.Serialization.XmlElementAttribute("ShopKurztext", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string Kurztext;

		[System.Xml.Serialization.XmlElementAttribute("ShopName1", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Name1;

		[System.Xml.Serialization.XmlElementAttribute("ShopName2", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Name2;

		[System.Xml.Serialization.XmlElementAttribute("ShopSprachen", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorSprachen Sprachen;
    }

    public class AI_dorraTorSprachen
    {
        /// <summary>
        /// Repeated ShopSprache elements sit directly inside ShopSprachen.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ShopSprache", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorSprache[] Sprache;
    }

    /// <summary>
    /// A language entry keeps its position in an attribute and the language number as element text,
    /// e.g. &lt;ShopSprache Index="1"&gt;2&lt;/ShopSprache&gt; gives Index "1" and SprachNr "2".
    /// </summary>
    public class AI_dorraTorSprache
    {

        [System.Xml.Serialization.XmlAttribute]
        public string Index;

        [System.Xml.Serialization.XmlText]
        public string SprachNr;
    }

    public class AI_dorraTorArtikeldaten
    {
        /// <summary>
        /// Flat list of Artikel elements inside Artikeldaten, one per article.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikel[] Artikel;
	}

    public class AI_dorraTorArtikel
    {

        /// <summary>
        /// The Aktiv attribute is parsed as an int, so a non-integer value makes deserialization
        /// throw. Because int is a value type it is always written, as 0 when never set, and a
        /// missing attribute also leaves 0.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute("Aktiv", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int iAktiv;

        [System.Xml.Serialization.XmlElementAttribute("ArtikelNr", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ArtikelNr;

        [System.Xml.Serialization.XmlElementAttribute("FabrikartikelNr", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string FabrikArtikelNr;

        /// <summary>
        /// IsNullable=false: a null Lagerort is omitted on output instead of written as nil, and an
        /// empty element reads back as "" rather than null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public string Lagerort;

        /// <summary>
        /// Written only when LagerorteDetailsSpecified is true; see the flag below.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public AI_dorraTorArtikelLagerorteDetails LagerorteDetails;

        /// <summary>
        /// XmlSerializer treats a public bool named after a member plus "Specified" as that
        /// member's presence switch: the element is emitted only when the flag is true, and reading
        /// an existing element sets it to true. XmlIgnore keeps the flag itself out of the XML.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute]
		public bool LagerorteDetailsSpecified;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Fabrikbezeichnung;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string BildNr;

        /// <summary>
        /// This element is named BilderURL and contains repeated elements also named BilderURL (see
        /// AI_dorraTorBilderURL), so the same name appears at two nesting levels. It is emitted
        /// only when BilderURLSpecified is true, following the same convention as
        /// LagerorteDetailsSpecified.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public AI_dorraTorBilderURL BilderURL;

        [System.Xml.Serialization.XmlIgnoreAttribute]
		public bool BilderURLSpecified;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string EASWarengruppenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPWarengruppenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPWarengruppenName;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string EASFarbeNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPFarbeNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPFarbeName;

        /// <summary>
        /// The wire name is "HisFarbeTextErweitert" with "Farbe", while the field drops the e.
        /// Being non-nullable, a null value is left out instead of written as nil.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("HisFarbeTextErweitert", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public string HisFarbTextErweitert;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string EASMaterial;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPMaterialNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPMaterialName;

        /// <summary>
        /// Like the extended colour and width texts, this non-nullable element disappears from the
        /// output when null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public string HisMaterialTextErweitert;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string STDWeite;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
		public string HisWeiteTextErweitert;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string STDSaison;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPSaisonNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPSaisonName;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string HerstellerNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string HerstellerGLN;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string LieferantenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string LieferantenGLN;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPMarkeNr;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string ERPMarkeName;

        /// <summary>
        /// The VAT rate stays text; no parsing or range check happens here.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Mehrwertsteuersatz;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelPreisgruppen Preisgruppen;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelVKPreise VKPreise;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelKurzbeschreibungen Kurzbeschreibungen;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelBeschreibungen Beschreibungen;

        /// <summary>
        /// Read from ArtikelKategorien, not from an element named after the field.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ArtikelKategorien", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelKategorien Kategorien;

        /// <summary>
        /// Read from BestaendeDetails, holding stock grouped first by branch, then by size.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("BestaendeDetails", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelBestaendeFilialen BestaendeFilialen;

        /// <summary>
        /// Read from CustProperties, a list of ID/value attribute pairs.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("CustProperties", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelCustProperties Custproperties;

        /// <summary>
        /// Builds a key of the form "BildNr / ArtikelNr / FabrikArtikelNr", replacing null parts
        /// with empty text. The separators are always present, so each part keeps its position. For
        /// example, BildNr "7", ArtikelNr null and FabrikArtikelNr "F-1" give "7 /  / F-1".
        /// </summary>
        public string getKey4Reimport()
        {
            return string.Format("{0} / {1} / {2}", BildNr != null ? BildNr : "", ArtikelNr != null ? ArtikelNr : "", FabrikArtikelNr != null ? FabrikArtikelNr : "");
        }

        /// <summary>
        /// Returns "H-ArtikelNr " plus the article number, and appends " / H-IArtNr " plus BildNr
        /// only when the argument is exactly 0 and BildNr differs from string.Empty. For example,
        /// ArtikelNr "A1" and BildNr "B2" give "H-ArtikelNr A1 / H-IArtNr B2" for 0 and
        /// "H-ArtikelNr A1" for 1. The test compares only against string.Empty, so a null BildNr
        /// still appends the suffix with nothing after it. string.Format renders a null ArtikelNr
        /// as empty.
        /// </summary>
        public string getHaendlerArtikelIArtNrProt(int iBildNummerGleichArtikelNr)
        {
            return string.Format("H-ArtikelNr {0}{1}", ArtikelNr, (iBildNummerGleichArtikelNr == 0 && BildNr != string.Empty) ? string.Format(" / H-IArtNr {0}", BildNr) : "");
        }        
    }

    /// <summary>
    /// Image list as repeated Bild elements, each with an Index attribute and the image name as
    /// text.
    /// </summary>
    public class AI_dorraTorArtikelBilder
    {
        [System.Xml.Serialization.XmlElementAttribute("Bild", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelBild[] Bild;
    }

    public class AI_dorraTorArtikelBild
    {

        [System.Xml.Serialization.XmlAttribute()]
        public string Index;

        [System.Xml.Serialization.XmlText()]
        public string Name;
    }

    public class AI_dorraTorArtikelBeschreibungen
    {
        /// <summary>
        /// Repeated Beschreibung elements, one per language.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Beschreibung", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelBeschreibung[] Beschreibung;
    }

    /// <summary>
    /// The language is an attribute and the description is element text, e.g. &lt;Beschreibung
    /// Sprache="1"&gt;text&lt;/Beschreibung&gt;.
    /// </summary>
    public class AI_dorraTorArtikelBeschreibung
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Sprache;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Text;
    }

    /// <summary>
    /// Same shape as the long descriptions, under the element name Kurzbeschreibung.
    /// </summary>
    public class AI_dorraTorArtikelKurzbeschreibungen
    {
        [System.Xml.Serialization.XmlElementAttribute("Kurzbeschreibung", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelKurzbeschreibung[] Kurzbeschreibung;
    }

    public class AI_dorraTorArtikelKurzbeschreibung
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Sprache;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Text;
    }

    public class AI_dorraTorArtikelKategorien
    {
        /// <summary>
        /// Repeated ArtikelKategorie elements, each carrying an Index attribute and a category
        /// number as text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ArtikelKategorie", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelKategorie[] Kategorie;
    }

    public class AI_dorraTorArtikelKategorie
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Index;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string KategorieNr;
    }

    public class AI_dorraTorArtikelPreisgruppen
    {
        /// <summary>
        /// Repeated Preisgruppe elements directly inside Preisgruppen.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelPreisgruppe[] Preisgruppe;
	}

    /// <summary>
    /// All values, including EKBrutto, VKPreis and VK1 to VK3, are text, so decimal separators and
    /// currency formatting pass through unchanged. The Von/Bis size bounds are neither compared nor
    /// validated here.
    /// </summary>
    public class AI_dorraTorArtikelPreisgruppe
    {

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string GruppenNr;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string VonGrIndex;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string BisGrIndex;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string VonGroesse;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public string BisGroesse;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string Waehrung;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string EKBrutto;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string VKPreis;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string VK1;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string VK2;

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public string VK3;
	}

    public class AI_dorraTorArtikelBestaende
    {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelBestand[] Bestand;
    }

    /// <summary>
    /// Size index, size text and EAN are attributes, and the quantity is the element text.
    /// </summary>
    public class AI_dorraTorArtikelBestand
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrTxt;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string EAN;

        /// <summary>
        /// Menge is parsed as uint from the element text, so text that is negative, non-numeric or
        /// empty makes deserialization throw. For example, &lt;Bestand GrIndex="3"
        /// GrTxt="M"&gt;5&lt;/Bestand&gt; gives Menge 5.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public uint Menge;
    }

    public class AI_dorraTorArtikelBestaendeFilialen
    {

        /// <summary>
        /// Each BestaendeDetail element holds one branch, given by its Filiale attribute, with its
        /// Bestand entries nested inside.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("BestaendeDetail", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelBestandFiliale[] BestandFiliale;
	}

    public class AI_dorraTorArtikelBestandFiliale
    {
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Filiale;

        [System.Xml.Serialization.XmlElementAttribute("Bestand", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelBestand[] Bestand;
    }

    public class AI_dorraTorArtikelDispositionen
    {
        /// <summary>
        /// Repeated Dispo elements; the same uint rule as for stock applies to their quantity text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Dispo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelDisposition[] Disposition;
	}

    public class AI_dorraTorArtikelDisposition
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrTxt;

        /// <summary>
        /// The quantity parses as uint, so a negative or non-numeric value stops deserialization
        /// with an exception.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public uint Menge;
    }

    public class AI_dorraTorArtikelDispositionenTermin
    {

        /// <summary>
        /// Repeated DispoDetail elements, each grouping Dispo quantities for one branch and one
        /// Termin.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("DispoDetail", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelDispositionTermin[] DispositionTermin;
    }

    public class AI_dorraTorArtikelDispositionTermin
    {
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Filiale;

        /// <summary>
        /// Termin is kept as text, not as a date, so its format is not checked.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Termin;

        [System.Xml.Serialization.XmlElementAttribute("Dispo", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelDisposition[] Disposition;
    }

    public class AI_dorraTorArtikelEANCodes
    {
        /// <summary>
        /// Repeated EAN elements, each tying one code, given as text, to a size index attribute.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("EAN", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelEAN[] EAN;
	}

    public class AI_dorraTorArtikelEAN
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string EAN;
    }

    public class AI_dorraTorArtikelASINCodes
    {

        /// <summary>
        /// Same shape as the EAN list, with one ASIN element per size index.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ASIN", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelASIN[] ASIN;
    }

    public class AI_dorraTorArtikelASIN
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string ASIN;
    }

    public class AI_dorraTorArtikelVKPreise
    {
        [System.Xml.Serialization.XmlElementAttribute("VKPreis", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelVKPreis[] VKPreis;
	}

    /// <summary>
    /// Unlike AI_dorraTorArtikelPreisgruppe, every value except the main price is an attribute, and
    /// the main price is the element text. All of them are strings.
    /// </summary>
    public class AI_dorraTorArtikelVKPreis
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Groesse;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string EAN;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Waehrung;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK1;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK2;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string VK3;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string VKPreis;

        /// <summary>
        /// Ignored by XmlSerializer: it is never read from or written to XML, so after
        /// deserialization it stays null until code assigns it.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string ArtikelNrGroesse;
    }

    /// <summary>
    /// The manufacturer number and model name are attributes of the container, and the Modell
    /// children list the articles that belong to it.
    /// </summary>
    public class AI_dorraTorArtikelModelle
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string HerstellerNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Modellname;

        [System.Xml.Serialization.XmlElementAttribute("Modell", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelModell[] Modell;
	}

    /// <summary>
    /// Identifies an article by three attributes: image number, factory article number and article
    /// number.
    /// </summary>
    public class AI_dorraTorArtikelModell
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string BildNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string FabrikartikelNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ArtikelNr;
    }

    public class AI_dorraTorArtikelCrossSelling
    {

        /// <summary>
        /// Repeated CSArtikel elements, each naming a related article by index, image number,
        /// article number and factory article number.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("CSArtikel", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelCrossSellingArtikel[] CSArtikel;
	}

    public class AI_dorraTorArtikelCrossSellingArtikel
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Index;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string BildNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ArtikelNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string FabrikartikelNr;
    }

    public class AI_dorraTorArtikelReichweiten
    {

        /// <summary>
        /// Without an explicit name, the elements take the field name Reichweite; each carries a
        /// size index attribute and the value as text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorArtikelReichweite[] Reichweite;
	}

    public class AI_dorraTorArtikelReichweite
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string GrIndex;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Reichweite;
    }

    public class AI_dorraTorArtikelCustProperties
    {
        [System.Xml.Serialization.XmlElementAttribute("CustProperty", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorArtikelCustProperty[] CustProperty;
    }

    /// <summary>
    /// A custom property is only attributes, ID with Value1 and Value2, and has no text content.
    /// </summary>
    public class AI_dorraTorArtikelCustProperty
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ID;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Value1;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Value2;
    }

    public class AI_dorraTorArtikelLagerorteDetails
    {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public AI_dorraTorArtikelLagerortDetail[] LagerortDetail;
	}

    /// <summary>
    /// A storage place for one branch, broken down into Etage, Gang, Regal and Fach attributes, all
    /// kept as strings.
    /// </summary>
    public class AI_dorraTorArtikelLagerortDetail
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Filiale;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Etage;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Gang;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Regal;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Fach;
    }

    public class AI_dorraTorBilderURL
    {

        /// <summary>
        /// The inner elements are also called BilderURL, matching the outer element declared on
        /// AI_dorraTorArtikel.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("BilderURL", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
		public AI_dorraTorArtikelBildURL[] BildURL;
	}

    public class AI_dorraTorArtikelBildURL
    {

        /// <summary>
        /// Sortierung is a string, so ordering by it as text puts "10" before "2" unless it is
        /// parsed first.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Sortierung;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string OriginalName;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string URL;
    }

    /// <summary>
    /// Master data block. Each element name is given explicitly and equals the field name, so
    /// renaming a field does not change the XML.
    /// </summary>
    public class AI_dorraTorStammdaten
    {
        [System.Xml.Serialization.XmlElementAttribute("Sprachen", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenSprachen Sprachen;

        [System.Xml.Serialization.XmlElementAttribute("Warengruppen", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenWarengruppen Warengruppen;

        [System.Xml.Serialization.XmlElementAttribute("Farben", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenFarben Farben;

        [System.Xml.Serialization.XmlElementAttribute("Materialien", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenMaterialien Materialien;

        [System.Xml.Serialization.XmlElementAttribute("Kategorien", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenKategorien Kategorien;

        [System.Xml.Serialization.XmlElementAttribute("Groessengaenge", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenGrossengaenge Groessengaenge;

        [System.Xml.Serialization.XmlElementAttribute("Hersteller", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenHersteller Hersteller;

        [System.Xml.Serialization.XmlElementAttribute("Bildkategorien", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_dorraTorStammdatenBildkategorien Bildkategorien;
    }

    public class AI_dorraTorStammdatenSprachen
    {
        [System.Xml.Serialization.XmlElementAttribute("Sprache", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenSprache[] Sprache;
	}

    /// <summary>
    /// Language master entry: number and code are attributes and the display text is the element
    /// content.
    /// </summary>
    public class AI_dorraTorStammdatenSprache
    {

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string SprachNr;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Code;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string SprachTxt;
    }

    public class AI_dorraTorStammdatenWarengruppen
    {
        /// <summary>
        /// Repeated Warengruppe elements directly inside Warengruppen.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Warengruppe", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
		public AI_dorraTorStammdatenWarengruppe[] Warengruppe;
	}
}
