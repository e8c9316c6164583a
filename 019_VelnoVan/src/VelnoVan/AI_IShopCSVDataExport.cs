using System;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan

{
	/// <summary>
	/// Summary description for AI_IShopCSVDataExport.
	/// </summary>
	[XmlRootAttribute("HISEXPORT")]
	public class AI_IShopCSVDataExport
	{
		/// <summary>Datenknoten für Shopdaten</summary>
		[XmlElementAttribute("Shopdaten", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVDaten ShopDaten;

		/// <summary>Datenknoten für Artikeldaten</summary>
		[XmlElementAttribute("Artikeldaten", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikeldaten Artikeldaten;
	}

	// ** Shopdaten
	public class AI_IShopCSVDaten
	{
		/// <summary>
		/// Shop header fields; with IsNullable=true a null value is written as an element with
		/// xsi:nil instead of being left out.
		/// </summary>
		[XmlElementAttribute("ShopNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string ShopNr;
		[XmlElementAttribute("ShopFiliale", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string FilialNr;				// jetzt einfach Filial-Nr
		[XmlElementAttribute("ShopKurztext", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string Kurztext;
		[XmlElementAttribute("ShopName1", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string Name1;
		[XmlElementAttribute("ShopName2", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  	
		public string Name2;

		[XmlElementAttribute("ShopSprachen", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVSprachen Sprachen;
	}

	// ** Sprachliste
	public class AI_IShopCSVSprachen
	{
		/// <summary>
		/// Each array item is written as a repeated ShopSprache element with no wrapper; a null
		/// array writes no ShopSprache element.
		/// </summary>
		[XmlElementAttribute("ShopSprache", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVSprache[]  Sprache;
	}

	// ** Aufhängung für die verwendete Sprache. Wird in im Prog. als String "Verw.Sprachnr" aufgebaut
	// **Null-Fälle sind nicht zu beachten: falls "25" im CSV-File stehen würde, würden die Null-Fälle 
	// **abgefangen und es würde 01, 1 oder 001 ins Globalfile gestellt werden (gibt ja in der Datenbank auch so viele dieser Sprachen)
	// **Jedoch wird die Sprache 25 (xy) dann immer noch von AI_IShopCSVSprachen erfasst und ins XML-File gebracht werden.
	public class AI_IShopCSVSprache 
	{
		/// <summary>
		/// Written as the attribute Index of ShopSprache, while SprachNr becomes the element text.
		/// </summary>
		[XmlAttribute]
		public string Index;				// Numerierung 1 - 25
		[XmlText] 
		public string SprachNr;				// 1(01) - 25(xy)
	}

	// ** Artikeldaten
	public class AI_IShopCSVArtikeldaten
	{
		[XmlElementAttribute("Artikel", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikel[] Artikel;
	}

	// ** Artikelliste
	//  Es werden die Felder berücksichtigt, die man in der Detailansicht für einen Artikel angezeigt bekommt
	public class AI_IShopCSVArtikel
	{
		/// <summary>FIX für "Sperren von Artikeln in selektierten Shops". 1(ja) oder 0(nein)</summary>
		[XmlAttributeAttribute("Aktiv",Form=XmlSchemaForm.Unqualified)]	
		public int iAktiv;
		/// <summary>Artikelnummer</summary>
		[XmlElementAttribute("ArtikelNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string ArtikelNr;
		/// <summary>Fabrikartikelnummer</summary>
		[XmlElementAttribute("FabrikartikelNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string FabrikArtikelNr;
		/// <summary>Fabrikbezeichnung, Text der aus der Datenbank unverändert genommen wird. Außerdem werden die Name der
		/// Attribute zurückgegeben.</summary>
		[XmlElementAttribute("Fabrikbezeichnung", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string Fabrikbezeichnung;
		/// <summary>Bildnummer</summary>
		[XmlElementAttribute("BildNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string BildNr;							
		/// <summary>IShopWarengruppenNr</summary>
		[XmlElementAttribute("WarengruppenNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string WarengruppenNr;
		/// <summary>IShop WARENGRUPPEN ID (listensprechend)</summary>
		[XmlElementAttribute("WarengruppenID", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string WarengruppenID;
		/// <summary>IShopFarbe Nr</summary>
		[XmlElementAttribute("FarbeNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string FarbNr;
		/// <summary>IShopFarben ID(listensprechend)</summary>
		[XmlElementAttribute("FarbeID", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string FarbID;
		/// <summary>IShopMaterialNr</summary>
		[XmlElementAttribute("MaterialNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string MaterialNr;
		/// <summary>IShopMaterial ID</summary>
		[XmlElementAttribute("MaterialID", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string MaterialID;
		/// <summary>IShopHerstellerNr</summary>
		[XmlElementAttribute("HerstellerNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string HerstellerNr;
		/// <summary>IShopHerstellerName</summary>
		[XmlElementAttribute("HerstellerName", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string HerstellerName;
		/// <summary>Größengangnummer</summary>
		[XmlElementAttribute("GroessengangNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string GroessengangNr;
		/// <summary>IShopGroessengang</summary>
		[XmlElementAttribute("Groessengang", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelGroessengang Groessengang;					// IShopGroessengang
		/// <summary>Mehrwertsteuersatz</summary>
		[XmlElementAttribute("Mehrwertsteuersatz", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string Mehrwertsteuersatz;
		/// <summary>IShopPreisgruppen</summary>
		[XmlElementAttribute("Preisgruppen", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelPreisgruppen Preisgruppen;					// IShopPreisgruppen
		/// <summary>IShopVKPreise</summary>
		[XmlElementAttribute("VKPreise", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelVKPreise VKPreise;
		/// <summary>IShopKurzbeschreibungen</summary>
		[XmlElementAttribute("Kurzbeschreibungen", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelKurzbeschreibungen Kurzbeschreibungen;
		/// <summary>IShopBeschreibungen</summary>
		[XmlElementAttribute("Beschreibungen", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelBeschreibungen Beschreibungen;
		/// <summary>Artikelkategorien</summary>
		[XmlElementAttribute("ArtikelKategorien", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelKategorien Kategorien;
		/// <summary>Bestände</summary>
		[XmlElementAttribute("Bestaende", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelBestaende Bestaende;

		// Warengruppe
		/// <summary>HISWarengruppenNr</summary>
		[XmlElementAttribute("HisWarengruppenNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisWarengruppenNr;
		/// <summary>HISWarengruppenText</summary>
		[XmlElementAttribute("HisWarengruppenText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisWarengruppenText;

		//Farbe
		/// <summary>HISFarbenNr</summary>
		[XmlElementAttribute("HisFarbeNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFarbNr;
		/// <summary>HISFarbenText</summary>
		[XmlElementAttribute("HisFarbeText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFarbText;
		/// <summary>HISFarbenTextErweitert</summary>
		[XmlElementAttribute("HisFarbeTextErweitert", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFarbTextErweitert;

		//Material
		/// <summary>HISMaterialNr</summary>
		[XmlElementAttribute("HisMaterialNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisMaterialNr;
		/// <summary>HISMaterialText</summary>
		[XmlElementAttribute("HisMaterialText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisMaterialText;
		/// <summary>HISMaterialTextErweitert</summary>
		[XmlElementAttribute("HisMaterialTextErweitert", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisMaterialTextErweitert;

		//Form
		/// <summary>HISFormenNr</summary>
		[XmlElementAttribute("HisFormNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFormNr;
		/// <summary>HISFormenText</summary>
		[XmlElementAttribute("HisFormText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFormText;
		/// <summary>HISFormenTextErweitert</summary>
		[XmlElementAttribute("HisFormTextErweitert", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisFormTextErweitert;

		//Weite
		/// <summary>HISWeitenNr</summary>
		[XmlElementAttribute("HisWeiteNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisWeiteNr;
		/// <summary>HISWeitenText</summary>
		[XmlElementAttribute("HisWeiteText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisWeiteText;
		/// <summary>HISWeitenTextErweitert</summary>
		[XmlElementAttribute("HisWeiteTextErweitert", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisWeiteTextErweitert;

		// Saison
		/// <summary>HISSaisonenNr</summary>
		[XmlElementAttribute("HisSaisonNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisSaisonNr;
		/// <summary>HISSaisonenText</summary>
		[XmlElementAttribute("HisSaisonText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisSaisonText;

		// Zielgruppe
		/// <summary>HISZielgruppenNr</summary>
		[XmlElementAttribute("HisZielgruppenNr", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisZielgruppenNr;
		/// <summary>HISZielgruppenText</summary>
		[XmlElementAttribute("HisZielgruppenText", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisZielgruppenText;

		// Benutzertext
		/// <summary>Text des Benutzertextes 1</summary>
		[XmlElementAttribute("HisBenutzerText1", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisBenutzerText1;
		/// <summary>Text des Benutzertextes 2</summary>
		[XmlElementAttribute("HisBenutzerText2", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisBenutzerText2;
		/// <summary>Text des Benutzertextes 3</summary>
		[XmlElementAttribute("HisBenutzerText3", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisBenutzerText3;
		/// <summary>Text des Benutzertextes 4</summary>
		[XmlElementAttribute("HisBenutzerText4", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisBenutzerText4;
		/// <summary>Text des Benutzertextes 5</summary>
		[XmlElementAttribute("HisBenutzerText5", IsNullable=false, Form=XmlSchemaForm.Unqualified)]  
		public string HisBenutzerText5;

		/// <summary>Cross-Selling</summary>
		[XmlElementAttribute("CrossSelling", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public AI_IShopCSVArtikelCrossSelling CrossSelling;
	}

	// ** Artikelbeschreibungen
	public class AI_IShopCSVArtikelBeschreibungen
	{
		/// <summary>
		/// Each description is written as a repeated Beschreibung element; Sprache must match the
		/// Index of a ShopSprache entry.
		/// </summary>
		[XmlElementAttribute("Beschreibung", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelBeschreibung[] Beschreibung;
	}

	// ** Artikelbeschreibung
	public class AI_IShopCSVArtikelBeschreibung
	{
		/// <summary>
		/// Holds the language index used in ShopSprachen, not the language number itself.
		/// </summary>
		[XmlAttribute]
		public string Sprache;	// Sprachnummer / Zählung !
		[XmlText]
		public string Text;
	}

	// ** Artikelkurzbeschreibungen
	public class AI_IShopCSVArtikelKurzbeschreibungen
	{
		[XmlElementAttribute("Kurzbeschreibung", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelKurzbeschreibung[] Kurzbeschreibung;
	}

	// ** Artikelkurzbeschreibung
	public class AI_IShopCSVArtikelKurzbeschreibung
	{
		/// <summary>
		/// Holds the language index used in ShopSprachen, not the language number itself, as with
		/// Beschreibung.
		/// </summary>
		[XmlAttribute]
		public string Sprache;	// Sprachnummer / Zählung  !
		[XmlText]
		public string Text;
	}

	// ** Artikelkategorien
	// Format: "aa,bb,cc,dd", wobei für aa-dd je nach Verwendung die Listennummern bzw IDs eingetragen werden
	// Listennummern: bei der IShop-Admin-Zahl muss die entsprechend mitübergeben werden
	// ebenso bei der IShop-Matchcode-Zahl. Beides kann man bereits in der HIS Datenbank an diese Stelle speichern.
	public class AI_IShopCSVArtikelKategorien
	{
		[XmlElementAttribute("ArtikelKategorie", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelKategorie[] Kategorie;
	}

	// ** Artikelkategorie
	public class AI_IShopCSVArtikelKategorie
	{
		/// <summary>
		/// KategorieNr is written as the element text and KategorieID as an attribute, since
		/// XmlSerializer allows only one text member per type.
		/// </summary>
		[XmlAttribute]
		public string Index;
		[XmlText]
		public string KategorieNr;
		[XmlAttribute]
		public string KategorieID;
	}

	// ** Preisgruppen
	public class AI_IShopCSVArtikelPreisgruppen
	{
		/// <summary>
		/// Each price group is written as a repeated Preisgruppe element; the Von/Bis members give
		/// the size range the price applies to.
		/// </summary>
		[XmlElementAttribute("Preisgruppe", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelPreisgruppe[] Preisgruppe;
	}

	// ** Preisgruppe
	public class AI_IShopCSVArtikelPreisgruppe
	{
		[XmlElementAttribute("GruppenNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string GruppenNr;
		[XmlElementAttribute("VonGrIndex", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string VonGrIndex;
		[XmlElementAttribute("BisGrIndex", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string BisGrIndex;
		[XmlElementAttribute("VonGroesse", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string VonGroesse;
		[XmlElementAttribute("BisGroesse", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string BisGroesse;
		[XmlElementAttribute("Waehrung", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string Waehrung;
		[XmlElementAttribute("VKPreis", IsNullable=true, Form=XmlSchemaForm.Unqualified)]
		public string VKPreis;
	}

	// ** Artikelbestände
	public class AI_IShopCSVArtikelBestaende
	{
		[XmlElement("Bestand", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelBestand[] Bestand;
	}

	// ** Artikelbestand
	public class AI_IShopCSVArtikelBestand
	{
		/// <summary>
		/// GrIndex ties a stock entry to the Groesse with the same GrIndex in Groessengang.
		/// </summary>
		[XmlAttribute]
		public string GrIndex;
		[XmlAttribute]
		public string GrTxt;
		/// <summary>
		/// Being a uint, the stock count can never be negative, and the XML text must parse as an
		/// unsigned integer when read back.
		/// </summary>
		[XmlText]
		public uint Menge;
	}

	// ** Artikelverkaufspreise
	public class AI_IShopCSVArtikelVKPreise
	{
		[XmlElementAttribute("VKPreis", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelVKPreis[] VKPreis;
	}

	// ** Artikelverkaufspreis
	public class AI_IShopCSVArtikelVKPreis
	{
		/// <summary>
		/// GrIndex ties the price to a size in Groessengang; VK1 to VK3 are extra price attributes
		/// beside the text VKPreis.
		/// </summary>
		[XmlAttribute]
		public string GrIndex;
		[XmlAttribute]
		public string Waehrung;
		[XmlAttribute]
		public string VK1;
		[XmlAttribute]
		public string VK2;
		[XmlAttribute]
		public string VK3;
		[XmlText]
		public string VKPreis;
	}

	// ** Artikelgrössengang
	public class AI_IShopCSVArtikelGroessengang
	{
		/// <summary>
		/// Element names here are spelled "Grossengang" without the e, unlike GroessengangNr on the
		/// article; readers must use these exact names.
		/// </summary>
		[XmlElementAttribute("GrossengangNr", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string GroessengangNr;
		[XmlElementAttribute("GrossengangTxt", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public string GroessengangTxt;
		[XmlElementAttribute("Groesse", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelGroesse[] Groesse;
	}
	// ** Artikelgrösse im Artikelgrössengang
	public class AI_IShopCSVArtikelGroesse
	{
		/// <summary>
		/// GrIndex is the key used by Bestand and VKPreis to refer to this size.
		/// </summary>
		[XmlAttribute]
		public string GrIndex;
		[XmlAttribute]
		public string EAN;
		[XmlText]
		public string Text;
	}

	// ** Artikel Cross-Selling
	public class AI_IShopCSVArtikelCrossSelling
	{
		/// <summary>
		/// Each referenced article is written as a repeated CSArtikel element, with all of its
		/// identifiers as attributes.
		/// </summary>
		[XmlElementAttribute("CSArtikel", IsNullable=true, Form=XmlSchemaForm.Unqualified)]  
		public AI_IShopCSVArtikelCrossSellingArtikel[] CSArtikel;
	}

	// Cross-Selling Artikel
	public class AI_IShopCSVArtikelCrossSellingArtikel
	{
		[XmlAttribute]
		public string Index;
		[XmlAttribute]
		public string BildNr;
		[XmlAttribute]
		public string ArtikelNr;
		[XmlAttribute]
		public string FabrikartikelNr;
	}

}
