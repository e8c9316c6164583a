using System; using System.Diagnostics; using System.Text; using System.Data; using System.Windows.Forms; using System.Runtime.CompilerServices; using System.Runtime.InteropServices; using System.Runtime.ExceptionServices; using System.Security; using System.Security.Permissions; namespace MiroRo.Filter   {

// Summary:
//     Klasse zum Filtern von Artikeln.
// Remarks:
//     Einmal angelegt können viele Artikel damit gefiltert werden. Intern wird die C++-Klasse AI_Filter verwendet. Um das Filtern zu beschleunigen kann unmittelbar nach der Erzeugung mit AI_Filter die Funktion AI_Filter.speichereFilterErg aufgerufen werden, um eine Liste der gültigen Artikel zu erhalten.

unsafe public partial class AI_Filter : MiroRo.MDL_WrapperBase
{

  private CAI_Filter * m_pFilter;

  private void Destruct()
  { 
  	 ReleaseNative();
  }


    // Destruktor
  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose ( [MarshalAsAttribute( UnmanagedType.U1)] Boolean b  )
  {
            // Same release order as AI_Herkunft. The native release runs first, and base.Dispose
            // always follows in finally, whatever the flag is.
            if (b) 
            {
                try 
                {
  			       Destruct();
                }
                finally 
                {
                    base.Dispose(true);
                }
            }
            else 
            {
                try 
                {
                     ReleaseNative();
                }
                finally 
                {
                    base.Dispose(false);
                }
            }
  }

  /// <summary>
  /// Unlike AI_Herkunft, there is no ownership flag here; init only clears the pointer.
  /// </summary>
  protected override  void init()
  {
            m_pFilter=null;
  }

  protected  void checkPtr() 
  {
  }

  /// <summary>
  /// Range-or-list criterion with string bounds. m_bAlle defaults to true, so a fresh instance
  /// holds no restriction until it is set to false.
  /// </summary>
  public class strVonBisListe
  {
    public string m_strVon;
    public string m_strBis;
    public Boolean m_bAlle=true;
    public Boolean m_bInv;
    public Boolean m_bAuswahl;
    public string[] m_vstrAuswahl;
  }

  /// <summary>
  /// Same layout as strVonBisListe, with int bounds and int choices.
  /// </summary>
  public class lVonBisListe
  {
    public int m_lVon;
    public int m_lBis;
    public Boolean m_bAlle=true;
    public Boolean m_bInv;
    public Boolean m_bAuswahl;

    public int[] m_vlAuswahl;
  }

  /// <summary>
  /// Same layout as strVonBisListe, with double bounds and double choices.
  /// </summary>
  public class dVonBisListe
  {
    public double m_dVon;
    public double m_dBis;
    public Boolean m_bAlle=true;
    public Boolean m_bInv;
    public Boolean m_bAuswahl;
    public double[] m_vdAuswahl;
  }

  /// <summary>
  /// bToManaged selects the direction of the copy between the native InfoVector and the managed
  /// INFO_STRUCT array.
  /// </summary>
  private static void copyData(std.InfoVector * vInfos, out MiroRo.Filter.AI_Filter.INFO_STRUCT [] rfVInfos, Boolean bToManaged)
  {
         AI_HisInterop.copyData(vInfos, out rfVInfos, bToManaged);
  }

  public Boolean getLogischOR()
  {
      Boolean _retval_ = getLogischOR(false);
      return _retval_;
  }

  /// <summary>
  /// Shortest overload. It combines criteria with AND, leaves bMitSet off, shows the wait window
  /// and passes no parent window.
  /// </summary>
  public Boolean erzeugeFilter(out MiroRo.Filter.AI_Filter.FILTER [] rfFilter, INFO_STRUCT[] infos)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter, false, infos,false,true,null);
      return _retval_;
  }

  /// <summary>
  /// AND combination, with the caller choosing bMitSet and whether the wait window is shown. No
  /// parent window is passed.
  /// </summary>
  public Boolean erzeugeFilter( out MiroRo.Filter.AI_Filter.FILTER[]  rfFilter, INFO_STRUCT[]  infos, [MarshalAsAttribute( UnmanagedType.U1)] Boolean bMitSet  , [MarshalAsAttribute( UnmanagedType.U1)] Boolean bShowWaitWindow)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter,false,infos,bMitSet,bShowWaitWindow,null);
      return _retval_;
  }

  /// <summary>
  /// The only overload that passes a parent window through; the combination is AND.
  /// </summary>
  public Boolean erzeugeFilter( out MiroRo.Filter.AI_Filter.FILTER[]  rfFilter, INFO_STRUCT[]  infos, [MarshalAsAttribute( UnmanagedType.U1)] Boolean bMitSet  , [MarshalAsAttribute( UnmanagedType.U1)] Boolean bShowWaitWindow, IWin32Window rfParentWnd)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter, false, infos, bMitSet, bShowWaitWindow, rfParentWnd);
      return _retval_;
  }

  /// <summary>
  /// The caller chooses AND or OR. The other defaults match the shortest overload: no bMitSet, wait
  /// window shown, no parent window.
  /// </summary>
  public Boolean erzeugeFilter( out MiroRo.Filter.AI_Filter.FILTER[]  rfFilter,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bOR, INFO_STRUCT[]  infos)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter, bOR, infos, false, true, null);
      return _retval_;
  }

  /// <summary>
  /// The wait window is always shown here, and there is no parent window.
  /// </summary>
  public Boolean erzeugeFilter( out MiroRo.Filter.AI_Filter.FILTER[]  rfFilter,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bOR, INFO_STRUCT[]  infos ,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bMitSet)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter,bOR,infos,bMitSet,true,null);
      return _retval_;
  }

  /// <summary>
  /// Same as the overload above, but the caller also decides whether the wait window is shown.
  /// </summary>
  public Boolean erzeugeFilter( out MiroRo.Filter.AI_Filter.FILTER[]  rfFilter,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bOR, INFO_STRUCT[]  infos ,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bMitSet    , [MarshalAsAttribute( UnmanagedType.U1)] Boolean bShowWaitWindow)
  {
      Boolean _retval_ = erzeugeFilter(out rfFilter,bOR,infos,bMitSet,bShowWaitWindow,null);
      return _retval_;
  }


  /// <summary>
  /// Forwards only the article number, with null as the second argument. The criteria and
  /// combination mode come from the overload that takes that argument.
  /// </summary>
  public Boolean filterArtikel(string  strNr)
  {
      Boolean _retval_ = filterArtikel(strNr, null);
      return _retval_;
  }

 [return: MarshalAsAttribute( UnmanagedType.U1)]  public Boolean filterArtikel ( string strNr  ,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bLogischOR, INFO_STRUCT[]  infos ,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bMitSet  )
  {
      Boolean _retval_ = filterArtikel(strNr, bLogischOR, infos, bMitSet, null);
      return _retval_;
  }

  /// <summary>
  /// bMitSet defaults to false.
  /// </summary>
  public Boolean filterArtikel(string  strNr,   [MarshalAsAttribute( UnmanagedType.U1)] Boolean  bLogischOR, INFO_STRUCT[] infos)
  {
      Boolean _retval_ = filterArtikel(strNr, bLogischOR, infos,false);
      return _retval_;
  }


    // Summary:
    //     Attributwert für einen Filter.
    public struct FILTER
    {
      /// <summary>
      /// m_lRecNo carries the record number of a matched article. The two strings carry its article
      /// numbers as passed back by erzeugeFilter.
      /// </summary>
      public int m_lRecNo;

      public string m_rfStrIArtNr;

      public string m_rfStrArtikNr;
    };



    /// <summary>
    /// Summary:
    ///     Info-Variantentyp.
    /// Elements:
    ///   MiroRo.Filter.AI_Filter.FIL_HERSTELL: Herstell-Nr
    ///   MiroRo.Filter.AI_Filter.FIL_WARENGRP: WGr
    ///   MiroRo.Filter.AI_Filter.FIL_ZIELGRP: ZGR
    ///   MiroRo.Filter.AI_Filter.FIL_FARBE: Farbe
    ///   MiroRo.Filter.AI_Filter.FIL_SAISON: Saison
    ///   MiroRo.Filter.AI_Filter.FIL_WEITE: Weite
    ///   MiroRo.Filter.AI_Filter.FIL_MATERIAL: Material
    ///   MiroRo.Filter.AI_Filter.FIL_FORM: Form
    ///   MiroRo.Filter.AI_Filter.FIL_SIGNAL: Signal
    ///   MiroRo.Filter.AI_Filter.FIL_PREISKL: Preisklasse
    ///   MiroRo.Filter.AI_Filter.FIL_ARTIART:
    ///     Summary:
    ///         Artikelart
    ///   MiroRo.Filter.AI_Filter.FIL_LIEF: Lief-Nr
    ///   MiroRo.Filter.AI_Filter.FIL_FABART: Fabrikat
    ///   MiroRo.Filter.AI_Filter.FIL_PREISAKTION: Preisaktion
    ///   MiroRo.Filter.AI_Filter.FIL_FILIALE: Filialnummer
    ///   MiroRo.Filter.AI_Filter.FIL_FIRMA: Firmennummer
    ///   MiroRo.Filter.AI_Filter.FIL_FEDAS_KAT: Fedaskategorie
    ///   MiroRo.Filter.AI_Filter.FIL_FEDAS_ERLEB: Fedaserlebniswelt
    ///   MiroRo.Filter.AI_Filter.FIL_FEDAS_HAUPT: Fedashauptsortiment
    ///   MiroRo.Filter.AI_Filter.FIL_FEDAS_UNTER: Fedasuntersortiment
    ///   MiroRo.Filter.AI_Filter.FIL_EASWARENGRP: EANWarengruppe
    ///   MiroRo.Filter.AI_Filter.FIL_ISHOPS: iShops Artikel
    ///   MiroRo.Filter.AI_Filter.FIL_LAGERORT: Lagerort (dazu muss die filiale gechached sein!)
    ///   MiroRo.Filter.AI_Filter.FIL_ISHOP_KATEGORIE:
    ///     Summary:
    ///         mit MiroRo.Filter.AI_Filter.FIL_TEXT lassen sich auch die Hierarchieebenen der
    ///         Warengruppen Kleidung, Laufsport, Outdoor und Rachets abfragen, indem man als
    ///         Kennung der gewünschten Ebene vor dem Sucheingabetext mit angibt.  Kennung für
    ///         Warenart: Ebene1
    ///   MiroRo.Filter.AI_Filter.FIL_ISHOP_WARENGRUPPE:
    ///     Summary:
    ///         mit MiroRo.Filter.AI_Filter.FIL_TEXT lassen sich auch die Hierarchieebenen der
    ///         Warengruppen Kleidung, Laufsport, Outdoor und Rachets abfragen, indem man als
    ///         Kennung der gewünschten Ebene vor dem Sucheingabetext mit angibt.  Kennung für
    ///         Warengruppe : Ebene2
    ///   MiroRo.Filter.AI_Filter.FIL_ISHOP_FARBE:
    ///     Summary:
    ///         mit MiroRo.Filter.AI_Filter.FIL_TEXT lassen sich auch die Hierarchieebenen der
    ///         Warengruppen Kleidung, Laufsport, Outdoor und Rachets abfragen, indem man als
    ///         Kennung der gewünschten Ebene vor dem Sucheingabetext mit angibt.  Kennung für
    ///         Farbe: Ebene3
    ///   MiroRo.Filter.AI_Filter.FIL_ISHOP_MATERIAL:
    ///     Summary:
    ///         mit MiroRo.Filter.AI_Filter.FIL_TEXT lassen sich auch die Hierarchieebenen der
    ///         Warengruppen Kleidung, Laufsport, Outdoor und Rachets abfragen, indem man als
    ///         Kennung der gewünschten Ebene vor dem Sucheingabetext mit angibt.  Kennung für
    ///         Fertigung : Ebene4
    ///   MiroRo.Filter.AI_Filter.FIL_GROESSE: Größe
    ///   MiroRo.Filter.AI_Filter.FIL_GES_GROESSE: Gesamtgröße
    ///   MiroRo.Filter.AI_Filter.FIL_EINHEIT: Einheit
    ///   MiroRo.Filter.AI_Filter.FIL_MANDANT: Mandant
    ///   MiroRo.Filter.AI_Filter.FIL_MARKE: Marke
    ///   MiroRo.Filter.AI_Filter.FIL_FILIALE_FILIALEN:
    ///     Summary:
    ///         MiroRo.Basisdaten.AI_Filiale::FILIALEN_STRUCT
    ///   MiroRo.Filter.AI_Filter.FIL_FILIALE_FIRMA: MiroRo.Basisdaten.AI_Filiale::FIRMEN_STRUCT
    ///   MiroRo.Filter.AI_Filter.FIL_FILIALE_FGRUPPEN: MiroRo.Basisdaten.AI_Filiale::FILIALENGRUPPEN_STRUCT
    ///   MiroRo.Filter.AI_Filter.FIL_HERKUNFT: Herkunft


    public enum INFO_TYP : int
    {
        /// <summary>
        /// These values cross the native boundary as plain ints, so existing numbers must not be
        /// changed or reused. Values 101 to 136 are attribute criteria; 199 is the custom property,
        /// which needs PropertyID.
        /// </summary>
        FIL_HERSTELL = 101,
        FIL_WARENGRP = 102,
        FIL_ZIELGRP = 103,
        FIL_FARBE = 104,
        FIL_SAISON = 105,
        FIL_WEITE = 106,
        FIL_MATERIAL = 107,
        FIL_FORM = 108,
        FIL_SIGNAL = 109,
        FIL_PREISKL = 110,
        FIL_ARTIART = 111,
        FIL_LIEF = 112,
        FIL_FABART = 113,
        FIL_PREISAKTION = 114,
        FIL_FILIALE = 115,
        FIL_FIRMA = 116,
        FIL_FEDAS_KAT = 117,
        FIL_FEDAS_ERLEB = 118,
        FIL_FEDAS_HAUPT = 119,
        FIL_FEDAS_UNTER = 120,
        FIL_EASWARENGRP = 121,
        FIL_ISHOPS = 122,
        FIL_LAGERORT = 123,
        FIL_ISHOP_KATEGORIE = 124,
        FIL_ISHOP_WARENGRUPPE = 125,
        FIL_ISHOP_FARBE = 126,
        FIL_ISHOP_MATERIAL = 127,
        FIL_GROESSE = 128,
        FIL_GES_GROESSE = 129,
        FIL_EINHEIT = 130,
        FIL_MANDANT = 131,
        FIL_MARKE = 132,
        FIL_FILIALE_FILIALEN = 133,
        FIL_FILIALE_FIRMA = 134,
        FIL_FILIALE_FGRUPPEN = 135,
        FIL_HERKUNFT = 136,
        FIL_CUSTPROP = 199,
        /// <summary>
        /// Values 200 to 203 are marker, catalogue and text searches. Values 300 and up are stock,
        /// sales and disposition criteria.
        /// </summary>
        FIL_MERKER = 200,
        FIL_KATNR = 201,
        FIL_TEXT = 202,
        FIL_TEXT2 = 203,
        FIL_MINDEST = 300,
        FIL_BESTANDSLUECKE = 301,
        FIL_VKZEITRAUM = 302,
        FIL_BESTAND = 303,
        FIL_WARENEINGANG = 304,
        FIL_WARENDISPO = 305,
        FIL_RENNERPENNER = 306,
        FIL_ARTIKELTYP = 307,
        FIL_ERFASSZEITRAUM = 308,
        FIL_DISPOSAISON = 309,
        FIL_AUTODISPO = 310,
        FIL_DIFF_AQ = 311,
        FIL_INTERNET = 312,
        FIL_KUNDENAUSW = 313,
        FIL_EANCODE = 314,
        FIL_PREISLAGEN = 315,
        FIL_PREISAKTIV = 316,
        FIL_FILIALPREIS = 317,
        FIL_ARTIKELBILD = 318,
        FIL_LUG = 319,
        FIL_WARENEINGANG_NR = 320,
        FIL_EINZELGROESSEN = 321,
        FIL_NOS_ARTIKEL = 322
    };

    /// <summary>
    /// Summary:
    ///     Filterstruktur für MiroRo.Filter.AI_Filter::erzeugeFilter.
    /// Remarks:
    ///     Für die Funktion wird ein Vektor solcher Strukturen benötigt. Das Feld MiroRo.Filter.AI_Filter.INFO_STRUCT::infoTyp
    ///     bezeichent die Art des Wert. In Abhängigkeit davon, ist auch der dynamische Typ
    ///     des Felds MiroRo.Filter.AI_Filter.INFO_STRUCT::rfInfo auszulegen (einfache int- ,
    ///     double- oder strVon/BisListe-Werte). Das Feld MiroRo.Filter.AI_Filter.INFO_STRUCT::PropertyID
    ///     ist nur nötig, wenn infoTyp gleich MiroRo.Filter.AI_Filter.FIL_CUSTPROP
    /// </summary>
    public struct INFO_STRUCT
    {
        /// <summary>
        /// infoTyp sets the runtime type expected in rfInfo: a plain int or double, or one of the
        /// VonBisListe classes.
        /// </summary>
        public INFO_TYP infoTyp;
        public object rfInfo;
        /// <summary>
        /// PropertyID is only needed when infoTyp is FIL_CUSTPROP.
        /// </summary>
        public string PropertyID;
    };
// Ende class AI_Filter
    }
// Ende namespace MiroRo.Filter
}
