/*
 * Carries one shop article as plain data, with no logic of its own beyond holding values. Single
 * values sit in string or int fields, and groups such as info lines, notes, keywords, catalogue
 * texts and the per-size columns sit in string arrays sized by private static counts. The static
 * AnzSpalten_ getters publish those counts, so callers can loop over an array without relying on
 * its Length. Stock quantities sit in a sorted map from a string key to an int array. Every member
 * is a plain get/set over its field, so values are neither validated nor copied.
 */
using System.Xml.Serialization;
using System.Collections;
using System.Collections.Generic;


namespace HisValvizaImport
    {
    public class AI_ValvizaShopArtikel
    {

        private string m_strArtikelNummer = "";  
        private string m_strBestellNummer = "";
        private string m_strBestellBezeichnung = "";    
        private string m_strLieferantNummer = "";
        private string m_strLieferantName = "";
        private string m_strWarengruppenNummer = "";
        private string m_strWarengruppenBezeichnung = "";
        /// <summary>
        /// Int fields start at -1 rather than 0, so a caller can tell a field that was never set
        /// from one set to 0.
        /// </summary>
        private int m_iGroessenrasterNummer = -1;
        private string m_strBelegtVon = "";
        private string m_strBelegtBis = "";
        private string m_strFarbBezeichnung = "";   
        private string m_strMaterialBezeichnung = "";
        /// <summary>
        /// These counts are static, so every instance sizes its arrays alike. Static fields are
        /// initialised before any instance exists, so the array initialisers below always see these
        /// values.
        /// </summary>
        private static int m_iAnzSpalten_Info = 2;
        private static int m_iAnzSpalten_Vermerk = 3;         
        private static int m_iAnzSpalten_Schlagwort = 6;
        private static int m_iAnzSpalten_KatText = 6;
        private static int m_iAnzSpalten_Groessen = 25;
        /// <summary>
        /// Unlike the scalar strings, which start as "", every slot of these arrays starts as null
        /// until a caller fills it.
        /// </summary>
        private string [] m_vstrInfo = new string[m_iAnzSpalten_Info]; 
        private string [] m_vstrVermerk = new string[m_iAnzSpalten_Vermerk];
        private string [] m_vstrSchlagwort = new string[m_iAnzSpalten_Schlagwort];
        private string m_strBildDatei = ""; 
        private string [] m_vstrKatText = new string[m_iAnzSpalten_KatText];
        private string m_strWeite = "";           
        private int m_iReduzierungsKennung = -1;
        /// <summary>
        /// All eight per-size arrays get AnzSpalten_Groessen (25) slots. An index from 0 to 24 is
        /// therefore in range for each of them, unless a setter later swaps in a shorter array.
        /// </summary>
        private string [] m_vstrGrIndex = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrGrBez = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrEigenerEAN = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrHerstellerEAN = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrUVP = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrStandardPreis = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrReduzierterPreis = new string[m_iAnzSpalten_Groessen];
        private string [] m_vstrAktuellerPreis = new string[m_iAnzSpalten_Groessen];
        /// <summary>
        /// SortedList keeps its keys in order through the default string comparer. Adding a key
        /// that is already present throws, while assigning through the indexer overwrites the old
        /// value. The int[] values have no fixed length here.
        /// </summary>
        private SortedList <string,int[]> m_listBestandsMenge = new SortedList <string,int[]> ();
        private string m_strArtikelIdentnummer = "";

        private string m_strArtikelDetailText = "";
        private string m_strArtikelBeschreibung = "";
        private string m_strArtikelKurzBeschreibung = "";
        private string m_strArtikelKeywords = "";
        private string m_strArtikelZusatzbilder = "";
        /// <summary>
        /// Starts at -1 like the other int fields.
        /// </summary>
        private int m_iArtikelLoeschen = -1;
        private string m_strSaisonBezeichnung = "";

        public static int AnzSpalten_Info { get { return (m_iAnzSpalten_Info); } }
        public static int AnzSpalten_Vermerk { get { return (m_iAnzSpalten_Vermerk); } }
        public static int AnzSpalten_Schlagwort { get { return (m_iAnzSpalten_Schlagwort); } }
        public static int AnzSpalten_KatText { get { return (m_iAnzSpalten_KatText); } }
        public static int AnzSpalten_Groessen { get { return (m_iAnzSpalten_Groessen); } }


public string ArtikelNummer
{
	get { return m_strArtikelNummer; } 
	set {m_strArtikelNummer = value;}
}
public string BestellNummer
{
	get { return m_strBestellNummer; } 
	set {m_strBestellNummer = value;}
}
public string BestellBezeichnung
{
	get { return m_strBestellBezeichnung; } 
	set {m_strBestellBezeichnung = value;}
}
public string LieferantNummer
{
	get { return m_strLieferantNummer; } 
	set {m_strLieferantNummer = value;}
}
public string LieferantName
{
	get { return m_strLieferantName; } 
	set {m_strLieferantName = value;}
}
public string WarengruppenNummer
{
	get { return m_strWarengruppenNummer; } 
	set {m_strWarengruppenNummer = value;}
}
public string WarengruppenBezeichnung
{
	get { return m_strWarengruppenBezeichnung; } 
	set {m_strWarengruppenBezeichnung = value;}
}
public int GroessenrasterNummer
{
	get { return m_iGroessenrasterNummer; } 
	set {m_iGroessenrasterNummer = value;}
}
public string BelegtVon
{
	get { return m_strBelegtVon; } 
	set {m_strBelegtVon = value;}
}
public string BelegtBis
{
	get { return m_strBelegtBis; } 
	set {m_strBelegtBis = value;}
}
public string FarbBezeichnung
{
	get { return m_strFarbBezeichnung; } 
	set {m_strFarbBezeichnung = value;}
}
public string MaterialBezeichnung
{
	get { return m_strMaterialBezeichnung; } 
	set {m_strMaterialBezeichnung = value;}
}
/// <summary>
/// The getter hands out the field's own array, so writing to an element changes this article
/// directly. The setter replaces the array outright, and the new array's length need not match
/// AnzSpalten_Info.
/// </summary>
public string[] Info
{
	get { return m_vstrInfo; } 
	set {m_vstrInfo = value;}
}
public string[] Vermerk
{
	get { return m_vstrVermerk; } 
	set {m_vstrVermerk = value;}
}
public string[] Schlagwort
{
	get { return m_vstrSchlagwort; } 
	set {m_vstrSchlagwort = value;}
}
public string BildDatei
{
	get { return m_strBildDatei; } 
	set {m_strBildDatei = value;}
}
public string[] KatText
{
	get { return m_vstrKatText; } 
	set {m_vstrKatText = value;}
}
public string Weite
{
	get { return m_strWeite; } 
	set {m_strWeite = value;}
}
public int ReduzierungsKennung
{
	get { return m_iReduzierungsKennung; } 
	set {m_iReduzierungsKennung = value;}
}
/// <summary>
/// GrBez and the six arrays after it follow the same pattern: each hands back the stored array
/// itself. A replacement array of a different length breaks the equal-length layout of the size
/// columns.
/// </summary>
public string[] GrBez
{
	get { return m_vstrGrBez; } 
	set {m_vstrGrBez = value;}
}
public string[] EigenerEAN
{
	get { return m_vstrEigenerEAN; } 
	set {m_vstrEigenerEAN = value;}
}
public string[] HerstellerEAN
{
	get { return m_vstrHerstellerEAN; } 
	set {m_vstrHerstellerEAN = value;}
}
public string[] UVP
{
	get { return m_vstrUVP; } 
	set {m_vstrUVP = value;}
}
public string[] StandardPreis
{
	get { return m_vstrStandardPreis; } 
	set {m_vstrStandardPreis = value;}
}
public string[] ReduzierterPreis
{
	get { return m_vstrReduzierterPreis; } 
	set {m_vstrReduzierterPreis = value;}
}
public string[] AktuellerPreis
{
	get { return m_vstrAktuellerPreis; } 
	set {m_vstrAktuellerPreis = value;}
}
/// <summary>
/// Holds the same sorted map object, so anything added through this getter lands in the article
/// itself.
/// </summary>
public SortedList <string,int[]> BestandsMenge
{
	get { return m_listBestandsMenge; } 
	set {m_listBestandsMenge = value;}
}
public string ArtikelIdentnummer
{
	get { return m_strArtikelIdentnummer; } 
	set {m_strArtikelIdentnummer = value;}
}
public string ArtikelDetailText
{
	get { return m_strArtikelDetailText; } 
	set {m_strArtikelDetailText = value;}
}
public string ArtikelBeschreibung
{
	get { return m_strArtikelBeschreibung; } 
	set {m_strArtikelBeschreibung = value;}
}
public string ArtikelKurzBeschreibung
{
	get { return m_strArtikelKurzBeschreibung; } 
	set {m_strArtikelKurzBeschreibung = value;}
}
public string ArtikelKeywords
{
	get { return m_strArtikelKeywords; } 
	set {m_strArtikelKeywords = value;}
}
public string ArtikelZusatzbilder
{
	get { return m_strArtikelZusatzbilder; } 
	set {m_strArtikelZusatzbilder = value;}
}
public int ArtikelLoeschen
{
	get { return m_iArtikelLoeschen; } 
	set {m_iArtikelLoeschen = value;}
}
public string SaisonBezeichnung
{
	get { return m_strSaisonBezeichnung; } 
	set {m_strSaisonBezeichnung = value;}
}
/// <summary>
/// GrIndex is the only per-size array exposed through a method instead of a property, and it has no
/// setter. Callers can still fill its 25 slots in place through the returned reference, but they
/// cannot replace the array. Member-based serializers such as XmlSerializer read properties and
/// fields, not methods, so they do not pick it up.
/// </summary>
public string[] GrIndex()
{
	return m_vstrGrIndex;
	}


    }
}
