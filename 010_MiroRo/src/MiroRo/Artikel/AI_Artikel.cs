/*
 * Managed partial wrapper around a native article object that it holds through the pointer
 * m_pArtikel. init zeroes that pointer and the price-group array, Dispose runs the native release
 * before handing the same flag to the base class, and DisposeMembers disposes the held price
 * groups. Most public methods are convenience overloads: they fill in a default trailing flag
 * (usually false for getters and true for setters) or a default date of DateTime.Today, then
 * forward to a fuller overload of the same name. The price helpers turn the 1-based active level
 * from getVkPreise into an array index, and the stock helpers pick a branch list from the current
 * user, from all branches or from a shop. The static Attrib properties each pass
 * Module1.ArtikelAttribute() and a numeric key to Module1.gls or Module1.glr, and the nested types
 * carry branch prices, model families, custom-property export rows, fixed assortments, storage
 * places, branch labels and price validity periods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using MiroRo.Basisdaten;
using MiroRo.DrareFen;
using HisUsr;

namespace MiroRo.Artikel
{
#region AI_Artikel

  public partial class AI_Artikel : MDL_WrapperBase
  {
    /// <summary>
    /// Array of price-group wrappers owned by this object. init starts it as null, and
    /// DisposeMembers disposes each non-null element before resetting the field to null.
    /// </summary>
    protected AI_PreisGrp[] m_vPreisGrp;

    /// <exclude/>
    public enum CUSTPROP_DATATYPE_NET
    {
      /// <summary>
      /// The values are fixed explicitly from 0 to 3. Because ALPHA is 0, a default-initialized
      /// value reads as ALPHA, which matches the default that STRUCT_HISCustExport assigns.
      /// </summary>
      CUSTPROP_DATATYPE_ALPHA = 0,
      CUSTPROP_DATATYPE_NUM = 1,
      CUSTPROP_DATATYPE_DATE = 2,
      CUSTPROP_DATATYPE_BOOL = 3
    }

    private bool m_bDisposed;

    /// <summary>
    /// Release step for the Dispose(true) path. It performs only the native release, so both
    /// Dispose paths end up freeing the same native resources.
    /// </summary>
    private void ReleaseResources()
    {
      ReleaseNativeResources();
    }
    /// <summary>
    /// Raw pointer to the native article object. init sets it to zero, and each per-article Module1
    /// call in this file (getEkPreis, getRedSkonto, getEKPreisAktuell, getVKPreisAktuell) passes it
    /// unchanged.
    /// </summary>
    private unsafe CAI_Artikel *m_pArtikel;

    /// <summary>
    /// Both branches run the native release inside try, so base.Dispose still runs with the same
    /// flag if the release throws. The I1 marshalling makes b travel as a one-byte bool.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose([MarshalAs(UnmanagedType.I1)] bool b)
    {
      // The two paths differ only in two ways: whether the release goes through ReleaseResources,
      // and which flag is handed on to base.Dispose.
      if (b)
      {
        try
        {
          ReleaseResources();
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
          ReleaseNativeResources();
        }
        finally
        {
          base.Dispose(false);
        }
      }
    }

    /// <summary>
    /// Disposes every non-null price group in m_vPreisGrp, skipping null slots, and then drops the
    /// array. Once the field is null, a second call does nothing.
    /// </summary>
    protected void DisposeMembers()
    {
      if (m_vPreisGrp != null)
      {
        for (int i = 0; i < m_vPreisGrp.Length; i++)
        {
          if (m_vPreisGrp[i] != null)
          {
            m_vPreisGrp[i].Dispose();
          }
        }
        m_vPreisGrp = null;
      }
    }

    /// <summary>
    /// Puts the wrapper into an unloaded state: disposal flag cleared, native pointer zero and no
    /// price-group array. It only assigns fields and calls nothing on the previous values.
    /// </summary>
    protected override unsafe void init()
    {
      m_bDisposed = false;
      // Casting 0 to CAI_Artikel* gives the null pointer. Until another pointer is assigned, the
      // Module1 article calls receive a null article.
      m_pArtikel = (CAI_Artikel*)0;
      m_vPreisGrp = null;
    }

    private void checkPtr()
    {
    }

    #region Strukturen
    /// <summary>
    /// struct für mehrere Preisgruppen
    /// mehrere Filialen + Preis ( Fil01 à Fil02 ?? EURO | Fil06 à Fil10 ?? EURO )
    /// </summary>
    public class STRUCT_SFilialPreise
    {
      /// <summary>
      /// Repeats the field-initializer defaults, so a new instance has empty strings, price group 0
      /// and all nine prices at 0.0.
      /// </summary>
      public STRUCT_SFilialPreise()
      {
        strFil = string.Empty;

        strPreisAktivArtikel = string.Empty;
        strPreisAktiv = string.Empty;

        iPreisgruppe = 0;

        dVK1 = 0.0;
        dFilVK1 = 0.0;
        dWaehrVK1 = 0.0;

        dVK2 = 0.0;
        dFilVK2 = 0.0;
        dWaehrVK2 = 0.0;

        dVK3 = 0.0;
        dFilVK3 = 0.0;
        dWaehrVK3 = 0.0;

        strWaehrung = string.Empty;
      }

      public string strFil = string.Empty;

      public string strPreisAktivArtikel = string.Empty;
      public string strPreisAktiv = string.Empty; // entweder VK1, VK2 oder VK3

      public int iPreisgruppe = 0;

      /// <summary>
      /// Each of the three sale-price levels VK1, VK2 and VK3 has three values: the plain price, a
      /// Fil variant and a Waehr variant. strPreisAktiv names which level applies.
      /// </summary>
      public double dVK1 = 0.0;
      public double dFilVK1 = 0.0;
      public double dWaehrVK1 = 0.0;

      public double dVK2 = 0.0;
      public double dFilVK2 = 0.0;
      public double dWaehrVK2 = 0.0;

      public double dVK3 = 0.0;
      public double dFilVK3 = 0.0;
      public double dWaehrVK3 = 0.0;

      public string strWaehrung = string.Empty;
    };

    /// <summary>
    /// Plain data holder made of article keys, a branch, an int total lSumme, an unsigned size
    /// range uiGrAnf to uiGrEnd and an untyped ArrayList vSorti. vSorti starts as null, so callers
    /// must create the list before adding to it.
    /// </summary>
    public class STRUCT_Modellfamilie
    {
      /// <summary>
      /// Same defaults as the field initializers; vSorti stays null.
      /// </summary>
      public STRUCT_Modellfamilie()
      {
        strIArtNr = "";
        strArtikelNr = "";
        strFabArtNr = "";
        strFil = "";
        lSumme = 0;
        uiGrAnf = 0;
        uiGrEnd = 0;
        vSorti = null;
      } // end Konstruktor

      public string strIArtNr = "";
      public string strArtikelNr = "";
      public string strFabArtNr = "";
      public string strFil = "";
      /// <summary>
      /// lSumme is signed, while the range bounds are uint like those returned by getGrVon and
      /// getGrBis.
      /// </summary>
      public int lSumme = 0;
      public uint uiGrAnf = 0;
      public uint uiGrEnd = 0;
      public ArrayList vSorti = null;
    };

    /// <summary>
    /// struct für CustomerProperty-Export für den iShop
    /// </summary>
    public class STRUCT_HISCustExport
    {
      #region Konstruktor
      /// <summary>
      /// Matches the field initializers: empty strings, ALPHA type, zero length and decimals, no
      /// list, no translations and a null slSpracheToValue2.
      /// </summary>
      public STRUCT_HISCustExport()
      {
        ID = string.Empty;
        strKurzname = string.Empty;

        strName = string.Empty;
        datatype = CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_ALPHA;
        iLaenge = 0;
        iDez = 0;

        bMitListe = false;
        strValue1 = string.Empty;
        strValue2 = string.Empty;

        bTranslate = false;
        slSpracheToValue2 = null;
      }
      #endregion

      public string ID = string.Empty; //! ID

      public string strKurzname = string.Empty; //! Kurzname

      public string strName = string.Empty; //! Name
      public CUSTPROP_DATATYPE_NET datatype = CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_ALPHA; //! Datentype 
      public int iLaenge = 0; //! Laenge 
      public int iDez = 0; //! Dezimalstellen 

      public bool bMitListe = false;  //! Flag ob Liste vorhanden 
      public string strValue1 = string.Empty; //! 1. String aus der Liste z.B. 1|VALUE1 
      public string strValue2 = string.Empty;  //! 2. String z.B. 1|VALUE2 

      //! Übersetzungen vorhanden 
      public bool bTranslate = false;
      public SortedList slSpracheToValue2 = null; //! Zeiger auf die Stringliste mit Übersetzungen 
    };

    /// <summary>
    /// Value type. Copies are independent except for the two ArrayList fields, which copies share
    /// by reference. In a default instance bAktiv is false, the numbers are 0, and the strings and
    /// both lists are null.
    /// </summary>
    public struct STRUCT_ArtikelFestSorti
    {
      public bool bAktiv;			//! Artikel mit FestSortimenten aktiv
      public int iNr;				  //! Nr des Artikel FestSortiments
      public int iMenge;			//! Packmenge des Artikel FestSortiments
      public string strBez;		//! Bezeichnung des Artikel FestSortiments
      public string strEAN;		  //! EAN des Artikel FestSortiments
      public ArrayList aFestSorti;
      public ArrayList aFestEANs;
    };

    /// <summary>
    /// Value type with no constructor, so a default instance has null strings, zero quantities and
    /// DateTime.MinValue in dtErfDatZeit. getLagerorte(int) returns these values and setLagerort
    /// accepts one.
    /// </summary>
    public struct STRUCT_Lagerort
    {
      public string strFiliale;     //! Filiale des Lagerorts 
      public string strEtage;       //! Etage des Lagerorts
      public string strGang;        //! Gang des Lagerorts
      public string strRegal;       //! Regal des Lagerorts
      public string strFach;        //! Fach des Lagerorts
      public string strLagerFil;    //! Lagerfiliale des Artikels
      public int iMengeProGr;       //! Menge des Artikels pro Groesse oder MinusBestand
      public int iMengeSum;         //! Menge des Artikels pro Filiale
      public DateTime dtErfDatZeit; //! Erfassdatum und Zeit
    };

    /// <summary>
    /// Per-branch label settings. A default instance has a null strFil, iEtiArt 0 and bTrennen
    /// false.
    /// </summary>
    public struct STRUCT_SFilialEti
    {
      public string strFil;     //! Filialnummer
      public int iEtiArt;       //! Filialabweichende Etiketten 
      public bool bTrennen;     //! Filialabweichende Zwangstrennung
    };
    #endregion

    #region Preisgültigkeit
    /// <summary>
    /// Purchase and sale price of one group inside a validity period. The constructor restates the
    /// initializer defaults: an empty group name and 0.0 prices.
    /// </summary>
    public class STRUCT_PreisGueltigkeitGruppe
    {
      public STRUCT_PreisGueltigkeitGruppe()
      {
        strGruppe = string.Empty;
        dEKPreis = 0.0;
        dVKPreis = 0.0;
      }
      public string strGruppe = string.Empty; //! Preisgruppe
      public double dEKPreis = 0.0;           //! EK-Preis
      public double dVKPreis = 0.0;           //! VK-Preis
    }

    /// <summary>
    /// One validity period. Its dates are kept as strings, not DateTime, and the
    /// PreisGueltigkeitGruppen list is null until a caller assigns one.
    /// </summary>
    public class STRUCT_PreisGueltigkeitElement
    {
      public string strDatumAb = string.Empty;              //! Datum ab
      public string strDatumBis = string.Empty;             //! Datum Bis
      public ArrayList PreisGueltigkeitGruppen = null;      //! Preisgruppenarray
    }
    #endregion

    #region static
    /// <summary>
    /// Each BKorrArt property returns one Module1 field on every access without caching, so a
    /// change to that field shows at the next read.
    /// </summary>
    public static int BKorrArtManuell1
    {
      get
      {
        return Module1.bbw;
      } // end
    } // end BKorrArtManuell1
    public static int BKorrArtManuell2
    {
      get
      {
        return Module1.bbv;
      } // end
    } // end BKorrArtManuell2

    public static int BKorrArtAbgang
    {
      get
      {
        return Module1.bbu;
      } // end
    } // end BKorrArtAbgang
    public static int BKorrArtMinusBest
    {
      get
      {
        return Module1.bbt;
      } // end
    } // end BKorrArtMinusBest
    public static int BKorrArtXChangeVerk
    {
      get
      {
        return Module1.bbs;
      } // end
    } // end BKorrArtXChangeVerk
    public static int BKorrArtXChangeWV
    {
      get
      {
        return Module1.bbr;
      } // end
    } // end BKorrArtXChangeWV
    public static int BKorrArtXChangeOrchest
    {
      get
      {
        return Module1.bbq;
      } // end
    } // end BKorrArtXChangeOrchest
    public static int BKorrArtXChangeReklamation
    {
      get
      {
        return Module1.bbp;
      } // end
    } // end BKorrArtXChangeReklamation

    #region Attribute
    /// <summary>
    /// The Attrib properties come in Text and Aktiv pairs that pass Module1.ArtikelAttribute(), the
    /// same numeric key and false. The Text getter copies the returned characters into a new
    /// managed string, and the Aktiv getter returns a bool marshalled as one byte.
    /// </summary>
    public static string AttribTextFabArtNr
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2001, false));
        }
      }
    }
    /// <summary>
    /// Uses key 2001, the same as AttribTextFabArtNr, so the flag and the text refer to one
    /// attribute entry.
    /// </summary>
    public static bool AttribAktivFabArtNr
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2001, false);
        }
      }
    }
    public static string AttribTextKatNr
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2005, false));
        }
      }
    }
    public static bool AttribAktivKatNr
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2005, false);
        }
      }
    }
    public static string AttribTextEtiArt
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1021, false));
        }
      }
    }
    public static bool AttribAktivEtiArt
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1021, false);
        }
      }
    }
    public static string AttribTextFabArtBez
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2002, false));
        }
      }
    }
    public static bool AttribAktivFabArtBez
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2002, false);
        }
      }
    }
    public static string AttribTextZusatz
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2006, false));
        }
      }
    }
    public static bool AttribAktivZusatz
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2006, false);
        }
      }
    }
    public static string AttribTextGrundart
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2003, false));
        }
      }
    }
    public static bool AttribAktivGrundart
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2003, false);
        }
      }
    }
    public static string AttribTextKennNr
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1013, false));
        }
      }
    }
    public static bool AttribAktivKennNr
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1013, false);
        }
      }
    }
    public static string AttribTextSignal1
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1014, false));
        }
      }
    }
    public static bool AttribAktivSignal1
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1014, false);
        }
      }
    }
    public static string AttribTextSignal2
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1015, false));
        }
      }
    }
    public static bool AttribAktivSignal2
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1015, false);
        }
      }
    }
    public static string AttribTextSignal3
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1016, false));
        }
      }
    }
    public static bool AttribAktivSignal3
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1016, false);
        }
      }
    }
    /// <summary>
    /// Benutzer1 to Benutzer15 use consecutive keys 2008 to 2022, so BenutzerN reads key 2007 + N.
    /// For example, Benutzer10 reads 2017.
    /// </summary>
    public static string AttribTextBenutzer1
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2008, false));
        }
      }
    }
    public static bool AttribAktivBenutzer1
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2008, false);
        }
      }
    }
    public static string AttribTextBenutzer2
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2009, false));
        }
      }
    }
    public static bool AttribAktivBenutzer2
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2009, false);
        }
      }
    }
    public static string AttribTextBenutzer3
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2010, false));
        }
      }
    }
    public static bool AttribAktivBenutzer3
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2010, false);
        }
      }
    }
    public static string AttribTextBenutzer4
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2011, false));
        }
      }
    }
    public static bool AttribAktivBenutzer4
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2011, false);
        }
      }
    }
    public static string AttribTextBenutzer5
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2012, false));
        }
      }
    }
    public static bool AttribAktivBenutzer5
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2012, false);
        }
      }
    }
    public static string AttribTextBenutzer6
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2013, false));
        }
      }
    }
    public static bool AttribAktivBenutzer6
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2013, false);
        }
      }
    }
    public static string AttribTextBenutzer7
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2014, false));
        }
      }
    }
    public static bool AttribAktivBenutzer7
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2014, false);
        }
      }
    }
    public static string AttribTextBenutzer8
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2015, false));
        }
      }
    }
    public static bool AttribAktivBenutzer8
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2015, false);
        }
      }
    }
    public static string AttribTextBenutzer9
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2016, false));
        }
      }
    }
    public static bool AttribAktivBenutzer9
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2016, false);
        }
      }
    }
    public static string AttribTextBenutzer10
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2017, false));
        }
      }
    }
    public static bool AttribAktivBenutzer10
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2017, false);
        }
      }
    }
    public static string AttribTextBenutzer11
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2018, false));
        }
      }
    }
    public static bool AttribAktivBenutzer11
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2018, false);
        }
      }
    }
    public static string AttribTextBenutzer12
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2019, false));
        }
      }
    }
    public static bool AttribAktivBenutzer12
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2019, false);
        }
      }
    }
    public static string AttribTextBenutzer13
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2020, false));
        }
      }
    }
    public static bool AttribAktivBenutzer13
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2020, false);
        }
      }
    }
    public static string AttribTextBenutzer14
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2021, false));
        }
      }
    }
    public static bool AttribAktivBenutzer14
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2021, false);
        }
      }
    }
    public static string AttribTextBenutzer15
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2022, false));
        }
      }
    }
    public static bool AttribAktivBenutzer15
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2022, false);
        }
      }
    }
    public static string AttribTextEinheit
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1020, false));
        }
      }
    }
    public static bool AttribAktivEinheit
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1020, false);
        }
      }
    }
    /// <summary>
    /// Key 2007 lies directly below the Benutzer range; both Lagerort properties use it.
    /// </summary>
    public static string AttribTextLagerort
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2007, false));
        }
      }
    }
    public static bool AttribAktivLagerort
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2007, false);
        }
      }
    }
    public static string AttribTextNOS
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 1042, false));
        }
      }
    }
    public static bool AttribAktivNOS
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 1042, false);
        }
      }
    }
    public static string AttribTextErsatzartikel
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2004, false));
        }
      }
    }
    public static bool AttribAktivErsatzartikel
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2004, false);
        }
      }
    }
    /// <summary>
    /// The Zolltarif pair shares key 2025, keeping one key per attribute like every other pair.
    /// </summary>
    public static string AttribTextZolltarif
    {
      get
      {
        unsafe
        {
          return new string(Module1.gls((Module1.ArtikelAttribute()), 2025, false));
        }
      }
    }
    public static bool AttribAktivZolltarif
    {
      [return: MarshalAs(UnmanagedType.I1)]
      get
      {
        unsafe
        {
          return Module1.glr((Module1.ArtikelAttribute()), 2025, false);
        }
      }
    }
    #endregion
    #endregion

    #region überladene Methoden
    /// <summary>
    /// Forwards with false as the trailing flag, the same default most getter shortcuts below use.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool loadWithLieferantFabArtNr(string rfstrLieferant, string rfstrFabArtNr) { return (loadWithLieferantFabArtNr(rfstrLieferant, rfstrFabArtNr, false)); }
    /// <summary>
    /// Apart from the date getters, getAuswahlmenge and getIShopAktiv, every no-flag get shortcut
    /// in this region forwards with false as its last argument.
    /// </summary>
    public string getIArtNr()
    {
      return (getIArtNr(false)); // lese den intern strukturierten ArtNr-Schlüssel
    } // end getIArtNr

    public string getArtikel_Nr()
    {
      return (getArtikel_Nr(false));
    } // end getArtikel_Nr
    public string getErsatzArt()
    {
      return (getErsatzArt(false));
    }
    public string getLieferant() // Lieferantennummer ( org 5stellig )
    {
      return (getLieferant(false));
    } // end getLieferant
    public string getBezugNr() // Lief-Artikel-Nummer
    {
      return (getBezugNr(false));
    } // end getBezugNr
    public string getMarke() // Hersteller, Marke, Label
    {
      return (getMarke(false));
    } // end getMarke
    public string getLieferantBez() // Lieferanten-Bezeichnung ( org 20stellig )
    {
      return (getLieferantBez(false));
    } // end getLiefBez
    public string getLiefBez() // Lieferanten-Bezeichnung ( org 14stellig )
    {
      return (getLiefBez(false));
    } // end getLiefBez
    public string getWarGrp() // Warengruppe
    {
      return (getWarGrp(false));
    } // end getWarGrp
    public string getWarGrpBez() // Warengruppenbezeichnung
    {
      return (getWarGrpBez(false));
    } // end getWarGrpBez

    public string getFedKat() // EAS FEDAS Kategorie ( Sortimentskategorie A,B,C,D" )
    {
      return (getFedKat(false));
    } // end getFedKat
    public string getFedKatBez() // EAS Kategoriebezeichnung
    {
      return (getFedKatBez(false));
    } // end getFedKatBez
    public string getFedErleb() // EAS FEDAS EK-Erlebnisbereich ( Sortimentserlebnisbereich 01-99 )
    {
      return (getFedErleb(false));
    } // end getFedErleb
    public string getFedErlebBez() // EAS Erlebnisbereichsbezeichnung
    {
      return (getFedErlebBez(false));
    } // end getFedErlebBez
    public string getFedHaupt() // EAS FEDAS Hauptsortiment ( 00001-99999 )
    {
      return (getFedHaupt(false));
    } // end getFedHaupt
    public string getFedHauptBez() // EAS Hauptsortimentbezeichnung
    {
      return (getFedHauptBez(false));
    } // end getFedHauptBez
    public string getFedUnter() // EAS FEDAS Untersortiment ( 000-999 )
    {
      return (getFedUnter(false));
    } // end getFedUnter
    public string getFedUnterBez() // EAS Untersortimentbezeichnung
    {
      return (getFedUnterBez(false));
    } // end getFedUnterBez
    public string getFedasWarGrp() // FedaS Warengruppe aus Hauptsortiment
    {
      return (getFedasWarGrp(false));
    } // end getFedasWarGrp

    public int getArt() // Artikeltext-Art 1-99
    {
      return (getArt(false));
    } // end getArt
    public string getArtBez() // Artikeltext-Art-Bezeichnung max. 10stellig
    {
      return (getArtBez(false));
    } // end getArtBez
    public int getFarbe() // Farbnummer 1-99
    {
      return (getFarbe(false));
    } // end getFarbe
    public string getFarbeBez() // Farbnummer-Bezeichnung max. 10stellig
    {
      return (getFarbeBez(false));
    } // end getFarbeBez
    public int getSaison()
    {
      return (getSaison(false));
    } // end getSaison
    public string getSaisonBez()
    {
      return (getSaisonBez(false));
    } // end getSaisonBez
    public int getForm()
    {
      return (getForm(false));
    } // end getForm
    public string getFormBez()
    {
      return (getFormBez(false));
    } // end getFormBez
    public int getWeite()
    {
      return (getWeite(false));
    } // end getWeite
    public string getWeiteBez()
    {
      return (getWeiteBez(false));
    } // end getWeiteBez
    public int getMaterial()
    {
      return (getMaterial(false));
    } // end getMaterial
    public string getMaterialBez()
    {
      return (getMaterialBez(false));
    } // end getMaterialBez
    public string getZielGrp() // Zielgruppe max. 20stellig
    {
      return (getZielGrp(false));
    } // end getZielGrp
    public string getZielGrpBez() // Zielgruppe-Bez max. 20stellig
    {
      return (getZielGrpBez(false));
    } // end getZielGrpBez

    public string getArtikTyp() // 1 = Fertigwaren, 2= Accessory, 3= Gelbwaren
    {
      return (getArtikTyp(false));
    } // end getArtikTyp

    public string getKennNr() // max. 30 Zeichen
    {
      return (getKennNr(false));
    } // end getKennNr
    public string getKennNrBez() // ? max. 300 Zeichen ( Hauptetikettenkopf )
    {
      return (getKennNrBez(false));
    } // end getKennNrBez

    public string getSignal1() // Verkaufsderbeständern intern
    {
      return (getSignal1(false));
    } // end getSignal
    public string getSignal1Bez() // Verkaufsderbeständern intern
    {
      return (getSignal1Bez(false));
    } // end getSignal
    public string getSignal2() // Verkaufsderbeständern intern
    {
      return (getSignal2(false));
    } // end getSignal
    public string getSignal2Bez() // Verkaufsderbeständern intern
    {
      return (getSignal2Bez(false));
    } // end getSignal
    public string getSignal3() // Verkaufsderbeständern intern
    {
      return (getSignal3(false));
    } // end getSignal
    public string getSignal3Bez() // Verkaufsderbeständern intern
    {
      return (getSignal3Bez(false));
    } // end getSignal

    public string getLiefNr() // Kat-Liefer-Nr ( Orginal Liefer-Art-Nr. )
    {
      return (getLiefNr(false));
    } // end getLiefNr
    public string getBezeich() // Kat-Liefer-Artikelbezeichnung
    {
      return (getBezeich(false));
    } // end getBezeich
    public string getZusText() // Kat-Liefer-Artikelbezeichnung-Zusatztext ( Verkaufsderbeständern intern )
    {
      return (getZusText(false));
    } // end getZusText

    public int getGroess() //! Artikeltext-Größe 1-99
    {
      return (getGroess(false));
    } // end getGroess

    public int getPreisKlass() // 1-99
    {
      return (getPreisKlass(false));
    } // end getPreisKlass
    public string getPreisKlassBez()
    {
      return (getPreisKlassBez(false));
    } // end getPreisKlass
    public string getLagerort() // max 20stellig Feld 1-5
    {
      return (getLagerort(false));
    } // end getLagerort
    /// <summary>
    /// Per-size storage places as STRUCT_Lagerort values. The parameterless overload further down
    /// returns plain strings instead.
    /// </summary>
    public STRUCT_Lagerort[] getLagerorte(int iGrPos)
    {
      return (getLagerorte(iGrPos, false));
    } // end getLagerort

    public string[] getLagerorte()
    { // nur das erste Feld ( von bis )
      return (getLagerorte(false));
    } // end getLagerort

    /// <summary>
    /// The ECC, origin-country and customs getters read with false, while their setters below
    /// forward true.
    /// </summary>
    public string getECC_ID()
    {
      return (getECC_ID(false));
    } // end getECC_ID
    public string getECC_ArtNr()
    {
      return (getECC_ArtNr(false));
    } // end getECC_ArtNr
    public string getHerkunftlandISO()
    {
      return (getHerkunftlandISO(false));
    } // end getHerkunftlandISO
    public string getZollTarif()
    {
      return (getZollTarif(false));
    } // end getZollTarif
    /// <summary>
    /// Setter shortcuts forward with true as the trailing flag. setEAN_Code further down is the
    /// exception and passes false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setECC_ID(string rfECC_ID) { return (setECC_ID(rfECC_ID, true)); }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setECC_ArtNr(string rfECC_ArtNr) { return (setECC_ArtNr(rfECC_ArtNr, true)); }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setZollTarif(string rfZollTarif) { return (setZollTarif(rfZollTarif, true)); }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setHerkunftlandISO(string rfHerkunftlandISO) { return (setHerkunftlandISO(rfHerkunftlandISO, true)); }

    

    /// <summary>
    /// These four availability and ordering date getters forward with true, unlike the string and
    /// number getters above, which pass false.
    /// </summary>
    public DateTime getLieferbarAbDatum()
    {
      return (getLieferbarAbDatum(true));
    }
    public DateTime getLieferbarBisDatum()
    {
      return (getLieferbarBisDatum(true));
    }
    public DateTime getBestellbarAbDatum()
    {
      return (getBestellbarAbDatum(true));
    }
    public DateTime getBestellbarBisDatum()
    {
      return (getBestellbarBisDatum(true));
    }
    /// <summary>
    /// Fills in DateTime.Today (the current local date at midnight) and returns whatever the dated
    /// overload returns. getAktivPreis reads that value as the 1-based active price level.
    /// </summary>
    public int getVkPreise(string rfStrFil, string rfStrPrGr, out double[] vdPreise)
    {
      DateTime dt = DateTime.Today;

      return (getVkPreise(rfStrFil, rfStrPrGr, dt, out vdPreise));
    }

    /// <summary>
    /// Same as the price-group form, but selects by the size position iGroesseInGG instead of a
    /// price-group key.
    /// </summary>
    public int getVkPreise(string rfStrFil, int iGroesseInGG, out double[] vdPreise)
    {
      DateTime dt = DateTime.Today;
      return (getVkPreise(rfStrFil, iGroesseInGG, dt, out vdPreise));
    }
    /// <summary>
    /// Adds the currency as an extra out value; the int result passes through unchanged.
    /// </summary>
    public int getVkPreise(string rfStrFil, string rfStrPrGr, out string rfStrWaehrung, out double[] vdPreise)
    {
      DateTime dt = DateTime.Today;
      return (getVkPreise(rfStrFil, rfStrPrGr, dt, out rfStrWaehrung, out vdPreise));
    }
    public int getVkPreise(string rfStrFil, int iGroesseInGG, out string rfStrWaehrung, out double[] vdPreise)
    {
      DateTime dt = DateTime.Today;
      return (getVkPreise(rfStrFil, iGroesseInGG, dt, out rfStrWaehrung, out vdPreise));
    }

    /// <summary>
    /// Takes a Mandant key instead of a branch and, like the other shortcuts, prices for today.
    /// </summary>
    public int getVkPreiseMandant(string rfStrMandant, int iGroesseInGG, out string rfStrWaehrung, out double[] vdPreise)
    {
      DateTime dt = DateTime.Today;
      return (getVkPreiseMandant(rfStrMandant, iGroesseInGG, dt, out rfStrWaehrung, out vdPreise));
    }


    /// <summary>
    /// Only the currency out value and today's date are passed to the dated overload; no branch or
    /// group is given.
    /// </summary>
    public double getAktivPreis(out string rfStrWaehrung)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreis(out rfStrWaehrung, dt));
    }

    /// <summary>
    /// The return value of getVkPreise is the 1-based number of the active price level, and it
    /// indexes vdPreis. Example: a return of 2 with three prices gives vdPreis[1]. A level outside
    /// 1 to the array length (0: the article has no such price group) gives 0.0.
    /// </summary>
    public double getAktivPreis(string rfStrFil, string rfStrPrGr, DateTime dtDatum)
    {
      double[] vdPreis = null;
      int iPreisGr = getVkPreise(rfStrFil, rfStrPrGr, dtDatum, out vdPreis);
      if (iPreisGr >= 1 && iPreisGr <= vdPreis.Length)
        return vdPreis[iPreisGr - 1];
      else
        return 0.0;
    }
    /// <summary>
    /// Size-position counterpart of the method above, with the same 1-based level check. A level of
    /// 3 with prices {10, 12, 15} returns 15.
    /// </summary>
    public double getAktivPreis(string rfStrFil, int iGroesseInGG, DateTime dtDatum)
    {
      double[] vdPreis = null;
      int iPreisGr = getVkPreise(rfStrFil, iGroesseInGG, dtDatum, out vdPreis);
      if (iPreisGr >= 1 && iPreisGr <= vdPreis.Length)
        return vdPreis[iPreisGr - 1];
      else
        return 0.0;
    }

    /// <summary>
    /// Prices as of DateTime.Today via the dated overload.
    /// </summary>
    public double getAktivPreis(string rfStrFil, string rfStrPrGr)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreis(rfStrFil, rfStrPrGr, dt));
    }
    public double getAktivPreis(string rfStrFil, int iGroesseInGG)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreis(rfStrFil, iGroesseInGG, dt));
    }
    /// <summary>
    /// Same level check as above. rfStrWaehrung holds whatever getVkPreise set, even when 0.0 is
    /// returned for a level out of range.
    /// </summary>
    public double getAktivPreis(string rfStrFil, string rfStrPrGr, [Out] out string rfStrWaehrung, DateTime dtDatum)
    {
      double[] vdPreis = null;
      int iPreisGr = getVkPreise(rfStrFil, rfStrPrGr, dtDatum, out rfStrWaehrung, out vdPreis);
      if (iPreisGr >= 1 && iPreisGr <= vdPreis.Length)
        return (vdPreis[iPreisGr - 1]);
      else
        return 0.0;
    }
    public double getAktivPreis(string rfStrFil, int iGroesseInGG, out string rfStrWaehrung, DateTime dtDatum)
    {
      double[] vdPreis = null;
      int iPreisGr = getVkPreise(rfStrFil, iGroesseInGG, dtDatum, out rfStrWaehrung, out vdPreis);
      if (iPreisGr >= 1 && iPreisGr <= vdPreis.Length)
        return (vdPreis[iPreisGr - 1]);
      else
        return 0.0;
    }

    public double getAktivPreis(string rfStrFil, string rfStrPrGr, out string rfStrWaehrung)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreis(rfStrFil, rfStrPrGr, out rfStrWaehrung, dt));
    }
    public double getAktivPreis(string rfStrFil, int iGroesseInGG, out string rfStrWaehrung)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreis(rfStrFil, iGroesseInGG, out rfStrWaehrung, dt));
    }

    /// <summary>
    /// Mandant counterpart of the selection: a return of 1 with prices {20, 18} gives 20, while 0
    /// or any level above the array length gives 0.0.
    /// </summary>
    public double getAktivPreisMandant(string rfStrMandant, int iGroesseInGG, out string rfStrWaehrung, DateTime dtDatum)
    {
      double[] vdPreis = null;
      int iPreisGr = getVkPreiseMandant(rfStrMandant, iGroesseInGG, dtDatum, out rfStrWaehrung, out vdPreis);
      if (iPreisGr >= 1 && iPreisGr <= vdPreis.Length)
        return (vdPreis[iPreisGr - 1]);
      else
        return 0.0;
    }
    public double getAktivPreisMandant(string rfStrMandant, int iGroesseInGG, out string rfStrWaehrung)
    {
      DateTime dt = DateTime.Today;
      return (getAktivPreisMandant(rfStrMandant, iGroesseInGG, out rfStrWaehrung, dt));
    }

    public double getMehrwertSteuerProz()
    {
      return (getMehrwertSteuerProz(false));
    }
    /// <summary>
    /// Passes the native article pointer, the size position and bRefresh to Module1.ifo and returns
    /// its result. The one-argument overload below uses false for bRefresh.
    /// </summary>
    unsafe public double getEkPreis(int iGroesseInGG, [MarshalAs(UnmanagedType.I1)]bool bRefresh)
    {
        checkPtr();
        return Module1.ifo(m_pArtikel, iGroesseInGG, bRefresh);
    }
    unsafe public double getEkPreis(int iGroesseInGG)
    {
        checkPtr();
        return Module1.ifo(m_pArtikel, iGroesseInGG, false);
    }
    /// <summary>
    /// Same pattern as getEkPreis, but through Module1.ifn; the one-argument form passes false.
    /// </summary>
    unsafe public double getRedSkonto(int iGroesseInGG, [MarshalAs(UnmanagedType.I1)]bool bRefresh)
    {
        checkPtr();

        return Module1.ifn(m_pArtikel, iGroesseInGG, bRefresh);
    }
    unsafe public double getRedSkonto(int iGroesseInGG)
    {
        checkPtr();
        return Module1.ifn(m_pArtikel, iGroesseInGG, false);
    }
    public int getAnzPreisGrp()
    {
      return getAnzPreisGrp(false);
  }


		/// <summary>
		/// The array form returns all price groups. getPreisGrp(int) picks one by iNr, and the two
		/// size-based variants take iGroesseInGG.
		/// </summary>
		public AI_PreisGrp[] getPreisGrp()
		{
			return getPreisGrp(false);

		}
    public AI_PreisGrp getPreisGrp(int iNr)
    {
      return getPreisGrp(iNr, false);
    }
    public AI_PreisGrp getPreisGrpNachPos(int iGroesseInGG)
    {
      return getPreisGrpNachPos(iGroesseInGG, false);
    }
    public AI_PreisGrp getPreisGrpGroe(int iGroesseInGG)
    {
      return getPreisGrpGroe(iGroesseInGG, false);
    }
    /// <summary>
    /// Gives both size bounds through unsigned out values plus a bool result, whereas getGrVon and
    /// getGrBis each return one bound.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool getGroeVonBis(out uint riGrAnf, out uint riGrEnd)
    {
      return getGroeVonBis(out riGrAnf, out riGrEnd, false);
    }
    public uint getGrVon()
    {
      return getGrVon(false);
    }
    public uint getGrBis()
    {
      return getGrBis(false);
    }
    public string getGrVonTxt()
    {
      return getGrVonTxt(false);
    }
    public string getGrBisTxt()
    {
      return getGrBisTxt(false);
    }
    /// <summary>
    /// This overload also hands back an int array through viLenGroessen; the plain overload below
    /// returns only the names.
    /// </summary>
    public string[] getGroeBezAll(out int[] viLenGroessen)
    {
      return getGroeBezAll(out viLenGroessen, false);
    }
    public string[] getGroeBezAll()
    {
      return getGroeBezAll(false);

    } // end getGroeBezAll

    /// <summary>
    /// Both SortedLists are non-generic, so entries come back as object and callers must cast them.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool getAllFilBestVerk(out SortedList rfFilBest, out SortedList rfFilVerk)
		{
			return getAllFilBestVerk(out rfFilBest, out rfFilVerk, false);
		}

    /// <summary>
    /// bBenutzerFil chooses the branch list. True takes the branches of the current USR_User from
    /// USR_HisMandant.Exemplar(); false takes every branch from AI_Filiale.getStringVector(). The
    /// cast throws InvalidCastException if Exemplar returns another type.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll([MarshalAs(UnmanagedType.I1)]bool bNurMindern, [MarshalAs(UnmanagedType.I1)]bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.I1)]bool bBenutzerFil)
    {
      if ( bBenutzerFil)
        return getVirtuellBestAll(((USR_User)USR_HisMandant.Exemplar()).getFilialen(), bNurMindern, bUnbearbeitetBlocken);
      else
        return getVirtuellBestAll(AI_Filiale.getStringVector(), bNurMindern, bUnbearbeitetBlocken);
    }

    /// <summary>
    /// Without bBenutzerFil the list always comes from the current user, so this equals the
    /// three-flag overload with bBenutzerFil true.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll([MarshalAs(UnmanagedType.I1)]bool bNurMindern, [MarshalAs(UnmanagedType.I1)]bool bUnbearbeitetBlocken)
    {
      return getVirtuellBestAll(((USR_User)USR_HisMandant.Exemplar()).getFilialen(), bNurMindern, bUnbearbeitetBlocken);
    }

    /// <summary>
    /// Flags not given default to false: here bUnbearbeitetBlocken, and in the parameterless form
    /// below both flags.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll([MarshalAs(UnmanagedType.I1)]bool bNurMindern)
    {
      return getVirtuellBestAll(((USR_User)USR_HisMandant.Exemplar()).getFilialen(), bNurMindern, false);
    }

    public SortedList<string, int[]> getVirtuellBestAll()
    {
      return getVirtuellBestAll(((USR_User)USR_HisMandant.Exemplar()).getFilialen(), false, false);
    }

    /// <summary>
    /// A null shop, or one whose istGueltig() is false, yields a new empty SortedList instead of a
    /// lookup. The &amp;&amp; short-circuits, so istGueltig is never called on null. Otherwise
    /// getShopNr() selects the int overload.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll(AI_DrareFen pShop, [MarshalAs(UnmanagedType.I1)]bool bNurMindern, [MarshalAs(UnmanagedType.I1)]bool bUnbearbeitetBlocken)
    {
      if (pShop != null && pShop.istGueltig())
        return getVirtuellBestAll(pShop.getShopNr(), bNurMindern, bUnbearbeitetBlocken);
      return new SortedList<string, int[]>();
    }

    public SortedList<string, int[]> getVirtuellBestAll(AI_DrareFen pShop, [MarshalAs(UnmanagedType.I1)]bool bNurMindern)
    {
      return getVirtuellBestAll(pShop, bNurMindern, false);
    }

    public SortedList<string, int[]> getVirtuellBestAll(AI_DrareFen pShop)
    {
      return getVirtuellBestAll(pShop, false, false);
    }

    /// <summary>
    /// The shop-ID overloads leave bUnbearbeitetBlocken false, and also bNurMindern when it is not
    /// given.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll(int iShopID, [MarshalAs(UnmanagedType.I1)]bool bNurMindern)
    {
      return getVirtuellBestAll(iShopID, bNurMindern, false);
    }

    public SortedList<string, int[]> getVirtuellBestAll(int iShopID)
    {
      return getVirtuellBestAll(iShopID, false, false);
    }

    /// <summary>
    /// Overloads taking an explicit branch list; any flag not given defaults to false.
    /// </summary>
    public SortedList<string, int[]> getVirtuellBestAll(string[] vInPutFils, [MarshalAs(UnmanagedType.I1)]bool bNurMindern)
    {
      return getVirtuellBestAll(vInPutFils, bNurMindern, false);
    }

    public SortedList<string, int[]> getVirtuellBestAll(string[] vInPutFils)
    {
      return getVirtuellBestAll(vInPutFils, false, false);
    }

    /// <summary>
    /// Single-branch form that reports bKeinEintrag as the string "1" for true or "0" for false.
    /// The three overloads below call the bool form directly and discard that flag.
    /// </summary>
    public int[] getVirtuellBestAll(string rfStrFil, [MarshalAs(UnmanagedType.I1)]bool bMindern, [MarshalAs(UnmanagedType.I1)]bool bUnbearbeitetBlocken, out string strKeinEintrag)
    {
      int[] vi = getVirtuellBestAll(rfStrFil, bMindern, bUnbearbeitetBlocken, out bool bKeinEintrag);
      strKeinEintrag = bKeinEintrag ? "1" : "0";

      return vi;
    }
    public int[] getVirtuellBestAll(string rfStrFil, [MarshalAs(UnmanagedType.I1)]bool bMindern, [MarshalAs(UnmanagedType.I1)]bool bUnbearbeitetBlocken)
    {
      return getVirtuellBestAll(rfStrFil, bMindern, bUnbearbeitetBlocken, out bool bKeinEintrag);
    }

    public int[] getVirtuellBestAll(string rfStrFil, [MarshalAs(UnmanagedType.I1)]bool bMindern)
    {
      return getVirtuellBestAll(rfStrFil, bMindern, false, out bool bKeinEintrag);
    }

    public int[] getVirtuellBestAll(string rfStrFil)
    {
      return getVirtuellBestAll(rfStrFil, false, false, out bool bKeinEintrag);
    }

    /// <summary>
    /// Unlike the other no-flag getters, this one forwards with true.
    /// </summary>
    public void getAuswahlmenge(out SortedList rfFilMenge)
    {
      getAuswahlmenge(out rfFilMenge, true);
    }

    /// <summary>
    /// Uses DateTime.Now, which includes the time of day, rather than DateTime.Today like the price
    /// shortcuts. Both extra flags are passed as false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool korrigiereBestandDiff(string strFil, int[] viBestAend, string str1, string str2, int iArt)
    {
      DateTime dt = DateTime.Now; // heute
      return korrigiereBestandDiff(strFil, viBestAend, str1, str2, iArt, false, false, dt);
    }


    [return: MarshalAs(UnmanagedType.I1)]
    public bool korrigiereMinusBestand()
    {
      return korrigiereMinusBestand(false);
    }

    /// <summary>
    /// istNOS_Artikel and getNOS_Artikel both return getNOS_Artikel(false), so the two names always
    /// give the same answer.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool istNOS_Artikel()
    {
      return (getNOS_Artikel(false));
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public bool getNOS_Artikel()
    {
      return getNOS_Artikel(false);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool getBild()
    {
      return getBild(false);
    }
    public string getEASWarGrp()
    {
      return getEASWarGrp(false);
    }
    public string getFarbTxt()
    {
      return getFarbTxt(false);
    }
    public string getMaterialTxt()
    {
      return getMaterialTxt(false);
    }
    public string getFormTxt()
    {
      return getFormTxt(false);
    }
    public string getWeiteTxt()
    {
      return getWeiteTxt(false);
    }
    public string getKatNr()
    {
      return getKatNr(false);
    }
    public int getFestSorti(ArrayList FestSorti)
    {
      return getFestSorti(FestSorti, false);
    }
    public string getDekade()
    {
      return getDekade(false);
    }
    public string getMonat()
    {
      return getMonat(false);
    }
    public string getJahr()
    {
      return getJahr(false);
    }
    public string getBenutzer1()
    {
      return getBenutzer1(false);
    }
    public string getBenutzer2()
    {
      return getBenutzer2(false);
    }
    public string getBenutzer3()
    {
      return getBenutzer3(false);
    }
    public string getBenutzer4()
    {
      return getBenutzer4(false);
    }
    public string getBenutzer5()
    {
      return getBenutzer5(false);
    }
    public string getBenutzer6()
    {
      return getBenutzer6(false);
    }
    public string getBenutzer7()
    {
      return getBenutzer7(false);
    }
    public string getBenutzer8()
    {
      return getBenutzer8(false);
    }
    public string getBenutzer9()
    {
      return getBenutzer9(false);
    }
    public string getBenutzer10()
    {
      return getBenutzer10(false);
    }
    public string getBenutzer11()
    {
      return getBenutzer11(false);
    }
    public string getBenutzer12()
    {
      return getBenutzer12(false);
    }
    public string getBenutzer13()
    {
      return getBenutzer13(false);
    }
    public string getBenutzer14()
    {
      return getBenutzer14(false);
    }
    public string getBenutzer15()
    {
      return getBenutzer15(false);
    }
    /// <summary>
    /// The getCustProp family takes a property ID and reads with false. The suffix picks the result
    /// type: Bez and Datum2 give strings, Bool a bool, Dbl a double and Int an int.
    /// </summary>
    public string getCustProp(string ID)
    {
      return getCustProp(ID, false);
    }

    public string getCustPropBez(string ID)
    {
      return getCustPropBez(ID, false);
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public bool getCustPropBool(string ID)
    {
      return getCustPropBool(ID, false);
    }
    public string getCustPropDatum2(string ID)
    {
      return getCustPropDatum2(ID, false);
    }
    public double getCustPropDbl(string ID)
    {
      return getCustPropDbl(ID, false);
    }
    public int getCustPropInt(string ID)
    {
      return getCustPropInt(ID, false);
    }

    public double getGewicht()
    {
      return getGewicht(false);
    }
    public double getArtikelgewicht(int iGrPos)
    {
      return getArtikelgewicht(iGrPos, false);
    }
    public double getArtikelgewicht()
    {
      return getArtikelgewicht(false);
    }
    public string getWarentarifNr()
    {
      return getWarentarifNr(false);
    }
    /// <summary>
    /// Maps the bool from the two-argument overload to 1 for true and 0 for false, passing an empty
    /// string as the second argument.
    /// </summary>
    public int getFilialPreisArray(ArrayList aFilialPreiseNet)
    {
      return getFilialPreisArray(aFilialPreiseNet, "") ? 1 : 0;
    }

    /// <summary>
    /// Passes an empty string as the third argument and returns that overload's int unchanged.
    /// </summary>
    public int setFilialPreisArray(ArrayList aFilialPreiseNet, [MarshalAs(UnmanagedType.I1)]bool bAlsPreisaenderung)
    { //Bei Abteilungsarray die 2te Methode verwenden!
      return (setFilialPreisArray(aFilialPreiseNet, bAlsPreisaenderung, ""));
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFestSorti(ArrayList aFestSorti)
    {
      return setFestSorti(aFestSorti, true);
    }
    public int getAnzBest()
    {
      return getAnzBest(false);
    }
    public string getGrundArt()
    {
      return getGrundArt(false);
    }
    public string[] getIShopBestFil(int lShop)
    {
      return getIShopBestFil(lShop, false);
    }
    /// <summary>
    /// Forwards the integer 0 as the only argument, not a bool flag like most other shortcuts.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool getIShopAktiv()
    {
      return getIShopAktiv(0);
    }
    public DateTime getErfDatum()
    {
      return getErfDatum(true);
    }
    public int getEinheit()
    {
      return getEinheit(false);
    }
    public int[] getGroeLaengen()
    {
      return getGroeLaengen(false);
    }
    public DateTime getErstEinsatzDatum()
    {
      return getErstEinsatzDatum(true);
    }
    public DateTime getEinsatzDatum()
    {
      return getEinsatzDatum(true);
    }
    /// <summary>
    /// Fills in null for the language list. The overloads below also pass null for listIDs and
    /// false for bOhneLeere when those are omitted.
    /// </summary>
    public int getAllPropertyPropertiesForIShopExport(out List<STRUCT_HISCustExport> listPropertiesForIShopExport, List<string> listIDs, [MarshalAs(UnmanagedType.I1)]bool bOhneLeere)
    {
      return getAllPropertyPropertiesForIShopExport(out listPropertiesForIShopExport, listIDs, bOhneLeere, null);
    }
    public int getAllPropertyPropertiesForIShopExport(out List<STRUCT_HISCustExport> listPropertiesForIShopExport, List<string> listIDs)
    {  
      return getAllPropertyPropertiesForIShopExport(out listPropertiesForIShopExport, listIDs, false, null);
    }
    public int getAllPropertyPropertiesForIShopExport(out List<STRUCT_HISCustExport> listPropertiesForIShopExport)
    {  
      return getAllPropertyPropertiesForIShopExport(out listPropertiesForIShopExport, null, false, null);
    }
    /// <summary>
    /// Copies vStrSprachen into a List&lt;string&gt; (null stays null) and requests all properties
    /// with no ID filter and bOhneLeere false. Each result is appended to PropertiesForIShopExport,
    /// which is not cleared first, so the count includes earlier entries: two existing plus three
    /// exported returns 5. A null PropertiesForIShopExport throws once it is used.
    /// </summary>
    public int getAllPropertyPropertiesForIShopExport(ArrayList PropertiesForIShopExport, string[] vStrSprachen)
    {
      List<STRUCT_HISCustExport> vAllProperties = null;
      List<string> vSpracheListe = null;
      vAllProperties = null;
      if (vStrSprachen != null)
      {
        vSpracheListe = new List<string>();
        for (int i = 0; i < vStrSprachen.Length; i++)
        {
          vSpracheListe.Add(vStrSprachen[i]);
        }
      }
      getAllPropertyPropertiesForIShopExport(out vAllProperties, null, false, vSpracheListe);
      // A null result list adds nothing, and the returned count then reflects only the entries the
      // caller passed in.
      if (vAllProperties != null)
      {
        for (int i = 0; i < vAllProperties.Count; i++)
        {
          PropertiesForIShopExport.Add(vAllProperties[i]);
        }
      }

      return PropertiesForIShopExport.Count;
    }
    /// <summary>
    /// Runs the export with null for the language list.
    /// </summary>
    public int getAllPropertyPropertiesForIShopExport(ArrayList PropertiesForIShopExport)
    {
      return getAllPropertyPropertiesForIShopExport(PropertiesForIShopExport, null);
    }

    public double getIstAufschlag()
    {
      return getIstAufschlag(false);
    }
    public double getIstAbschlag()
    {
      return getIstAbschlag(false);
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLagerort(string strLagerort)
    { // nur erstes Lagerortfeld
      return setLagerort(strLagerort, true);
    }

    /// <summary>
    /// Per-size forms: iGrPos selects the size position, and iPlusMinus is passed through
    /// unchanged. Both overloads write with true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLagerort(STRUCT_Lagerort lOrt, int iGrPos, int iPlusMinus)
    {
      return setLagerort(lOrt, iGrPos, iPlusMinus, true);
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLagerort(string strFiliale, string strEtage, string strGang, string strRegal, string strFach,
                            int iGrPos, int iPlusMinus)
    {
      return setLagerort(strFiliale, strEtage, strGang, strRegal, strFach, iGrPos, iPlusMinus, true);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setWarGrp(string rfWarGrp)
    {
      return setWarGrp(rfWarGrp, true);
    } // end setWarGrp
    /// <summary>
    /// The two setLieferant overloads take the value either as uint or as string; both write with
    /// true. setBezugNr further down follows the same pattern.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLieferant(uint lLief)
    {
      return setLieferant(lLief, true);
    } // end setLieferant
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLieferant(string rfLief)
    {
      return setLieferant(rfLief, true);
    } // end setLieferant
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFuerFil(string strFuer_Fil)
    { // Spront Filiale 001-999
      return setFuerFil(strFuer_Fil, true);
    } // end setFuerFil
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setDekade(string strDekade)
    {
      return setDekade(strDekade, true);
    } // end setDekade
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setMonat(string strMonat)
    {
      return setMonat(strMonat, true);
    } // end setMonat
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setJahr(string strJahr)
    {
      return setJahr(strJahr, true);
    } // end setJahr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBezRek(sbyte cBezRek)
    {
      return setBezRek(cBezRek, true);
    } // end setBezRek
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setArtikTyp(string strArtik_Typ)
    {
      return setArtikTyp(strArtik_Typ, true);
    } // end setArtikTyp
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setAbsortAnz(uint lAbsortAnz)
    {
      return setAbsortAnz(lAbsortAnz, true);
    } // end setAbsortAnz
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setAnzBest(int lAnzBest)
    {
      return setAnzBest(lAnzBest, true);
    } // end setAnzBest
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setAutoDispo(int enAutoDispo)
    {
      return setAutoDispo(enAutoDispo, true);
    } // end setAutoDispo
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setDispo_Von1(DateTime dt)
    {
      return setDispo_Von1(dt, true);
    } // end setDispo_Von1
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setDispo_Von2(DateTime dt)
    {
      return setDispo_Von2(dt, true);
    } // end setDispo_Von2
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setDispo_Bis1(DateTime dt)
    {
      return setDispo_Bis1(dt, true);
    } // end setDispo_Bis1
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setDispo_Bis2(DateTime dt)
    {
      return setDispo_Bis2(dt, true);
    } // end setDispo_Bis2
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setEtiDruck(sbyte cEtiDruck)
    {
      return setEtiDruck(cEtiDruck, true);
    } // end setEtiDruck
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLiefzeit(int lLiefzeit)
    {
      return setLiefzeit(lLiefzeit, true);
    } // end setLiefzeit
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLiefFil(string strLiefFil)
    { // Spront Filiale 001-999
      return setLiefFil(strLiefFil, true);
    } // end setLiefFil
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setVerCode(uint lVerCode)
    {
      return setVerCode(lVerCode, true);
    } // end setVerCode
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBezeich(string rfBezeich)
    {
      return setBezeich(rfBezeich, true);
    } // end setBezeich
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setZus_Text(string rfZus_Tex)
    {
      return setZus_Text(rfZus_Tex, true);
    } // end setZus_Text
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setKennNr(string rfKennNr)
    {
      return setKennNr(rfKennNr, true);
    } // end setKennNr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setSignal1(string rfSignal)
    {
      return setSignal1(rfSignal, true);
    } // end setSignal
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setSignal2(string rfSignal)
    {
      return setSignal2(rfSignal, true);
    } // end setSignal
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setSignal3(string rfSignal)
    {
      return setSignal3(rfSignal, true);
    } // end setSignal
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setSignal(int signalNummer, string signalText)
    {
      return setSignal(signalNummer, signalText, true);
    } // end setSignal
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBezugNr(uint lLief)
    {
      return setBezugNr(lLief, true);
    } // end setBezugNr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBezugNr(string rfBezugNr)
    {
      return setBezugNr(rfBezugNr, true);
    } // end setBezugNr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setMarke(string rfMarke)
    {
      return setMarke(rfMarke, true);
    } // end setMarke
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFarbe(uint lFarbe)
    {
      return setFarbe(lFarbe, true);
    } // end setFarbe
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setArtikelText(string strIntern, string strDeklaration, string strKatalog)
    {
      return setArtikelText(strIntern, strDeklaration, strKatalog, true);
    } // end ArtikelText
    /// <summary>
    /// Dispatches index 1 to 15 to setBenutzer1 to setBenutzer15, passing bWrite. Any other index,
    /// such as 0, 16 or a negative number, returns false without calling a setter.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer(string strTxt, int index, [MarshalAs(UnmanagedType.I1)]bool bWrite)
    {
      switch (index)
      {
        case 1:
          return setBenutzer1(strTxt, bWrite);
        case 2:
          return setBenutzer2(strTxt, bWrite);
        case 3:
          return setBenutzer3(strTxt, bWrite);
        case 4:
          return setBenutzer4(strTxt, bWrite);
        case 5:
          return setBenutzer5(strTxt, bWrite);
        case 6:
          return setBenutzer6(strTxt, bWrite);
        case 7:
          return setBenutzer7(strTxt, bWrite);
        case 8:
          return setBenutzer8(strTxt, bWrite);
        case 9:
          return setBenutzer9(strTxt, bWrite);
        case 10:
          return setBenutzer10(strTxt, bWrite);
        case 11:
          return setBenutzer11(strTxt, bWrite);
        case 12:
          return setBenutzer12(strTxt, bWrite);
        case 13:
          return setBenutzer13(strTxt, bWrite);
        case 14:
          return setBenutzer14(strTxt, bWrite);
        case 15:
          return setBenutzer15(strTxt, bWrite);
        default:
          return false;
      } // end switch
    } // end setBenutzer

    /// <summary>
    /// The two-argument form writes with bWrite true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer(string strTxt, int index)
    {
      return setBenutzer(strTxt, index, true);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer1(string strTxt)
    {
      return setBenutzer1(strTxt, true);
    } // end setBenutzer1
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer2(string strTxt)
    {
      return setBenutzer2(strTxt, true);
    } // end setBenutzer2
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer3(string strTxt)
    {
      return setBenutzer3(strTxt, true);
    } // end setBenutzer3
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer4(string strTxt)
    {
      return setBenutzer4(strTxt, true);
    } // end setBenutzer4
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer5(string strTxt)
    {
      return setBenutzer5(strTxt, true);
    } // end setBenutzer5
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer6(string strTxt)
    {
      return setBenutzer6(strTxt, true);
    } // end setBenutzer6
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer7(string strTxt)
    {
      return setBenutzer7(strTxt, true);
    } // end setBenutzer7
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer8(string strTxt)
    {
      return setBenutzer8(strTxt, true);
    } // end setBenutzer8
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer9(string strTxt)
    {
      return setBenutzer9(strTxt, true);
    } // end setBenutzer9
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer10(string strTxt)
    {
      return setBenutzer10(strTxt, true);
    } // end setBenutzer10
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer11(string strTxt)
    {
      return setBenutzer11(strTxt, true);
    } // end setBenutzer11
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer12(string strTxt)
    {
      return setBenutzer12(strTxt, true);
    } // end setBenutzer12
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer13(string strTxt)
    {
      return setBenutzer13(strTxt, true);
    } // end setBenutzer13
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer14(string strTxt)
    {
      return setBenutzer14(strTxt, true);
    } // end setBenutzer14
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBenutzer15(string strTxt)
    {
      return setBenutzer15(strTxt, true);
    } // end setBenutzer15

    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFarbTxt(string rfFarbTxt)
    {
      return setFarbTxt(rfFarbTxt, true);
    } // end setFarbTxt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setSaison(int lSaison)
    {
      return setSaison(lSaison, true);
    } // end setSaison
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setGroess(int lGroess)
    {
      return setGroess(lGroess, true);
    } // end setGroess
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setForm(uint lForm)
    {
      return setForm(lForm, true);
    } // end setForm
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFormTxt(string rfFormTxt)
    {
      return setFormTxt(rfFormTxt, true);
    } // end setFormTxt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setWeite(uint lWeite)
    {
      return setWeite(lWeite, true);
    } // end setWeite
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setWeiteTxt(string rfWeiteTxt)
    {
      return setWeiteTxt(rfWeiteTxt, true);
    } // end setWeiteTxt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setMaterial(uint lMaterial)
    {
      return setMaterial(lMaterial, true);
    } // end setMaterial
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setMaterialTxt(string rfMaterialTxt)
    {
      return setMaterialTxt(rfMaterialTxt, true);
    } // end setMaterialTxt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setLiefNr(string rfLiefNr)
    {
      return setLiefNr(rfLiefNr, true);
    } // end setLiefNr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setKat_Nr(string rfKat_Nr)
    {
      return setKat_Nr(rfKat_Nr, true);
    } // end setKat_Nr
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setGrundArt(string rfGrundArt)
    {
      return setGrundArt(rfGrundArt, true);
    } // end setGrundArt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setEASWarGrp(string rfEASWarGrp)
    {
      return setEASWarGrp(rfEASWarGrp, true);
    } // end setEASWarGrp
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setAbwEti(uint lAbwEti)
    {
      return setAbwEti(lAbwEti, true);
    } // end setAbwEti
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setPreisKlass(uint lPreisKlass)
    {
      return setPreisKlass(lPreisKlass, true);
    } // end setPreisKlass
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setArt(uint lArt)
    {
      return setArt(lArt, true);
    } // end setArt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setEinheit(uint lEinheit)
    {
      return setEinheit(lEinheit, true);
    } // end setEinheit
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setErsatzArt(string eArt)
    {
      return setErsatzArt(eArt, true);
    } // end setErsatzArt
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setZielGrp(string rfZielGrp)
    {
      return setZielGrp(rfZielGrp, true);
    } // end setZielGrp
    /// <summary>
    /// Takes all four parts together and writes them in one call with true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setFedasWargrp(string rfEASFedKat, string rfEASErleb,
                               string rfEASHaupt, string rfEASUnter)
    {
      return setFedasWargrp(rfEASFedKat, rfEASErleb, rfEASHaupt, rfEASUnter, true);
    } // end setFedasWargrp
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setNOS_Artikel([MarshalAs(UnmanagedType.I1)]bool bNOS)
    {
      return setNOS_Artikel(bNOS, true);
    } // end setNOS_Artikel
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setCustProp(string rfStrID, string rfStrKey)
    {
      return setCustProp(rfStrID, rfStrKey, true);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setBild([MarshalAs(UnmanagedType.I1)]bool bWert)
    {
      return setBild(bWert, true);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setIArtNr(string rfIArtNr)
    {
      return setIArtNr(rfIArtNr, true);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setArtikel_Nr(string rfArtikelNr)
    {
      return setArtikel_Nr(rfArtikelNr, true);
    }
    public int getAbwEti()
    {
      return getAbwEti(false);
    }
    public string getAbwEtiBez()
    {
      return getAbwEtiBez(false);
    }
    /// <summary>
    /// Unlike the other setter shortcuts, this one forwards false as the trailing flag.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool setEAN_Code(string rfEAN_Code, int iGGPos)
    {
      return setEAN_Code(rfEAN_Code, iGGPos, false);
    }
    [return: MarshalAs(UnmanagedType.I1)]
    public bool istJetztSammelArtikel()
    {
      return istJetztSammelArtikel(false);
    }

    /// <summary>
    /// Virtual, so a derived class can override it; the no-argument form reads with false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public virtual bool IstPersistent()
    { 
      return IstPersistent(false);
    } // end IstPersistent

    /// <summary>
    /// Validity is defined here as persistence: istGueltig(bRefresh) returns
    /// IstPersistent(bRefresh), and istGueltig() calls it with false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public virtual bool istGueltig([MarshalAs(UnmanagedType.I1)]bool bRefresh)
    {
      return IstPersistent(bRefresh);
    }

    [return: MarshalAs(UnmanagedType.I1)]
    public virtual bool istGueltig()
    {
      return istGueltig(false);
    }

    /// <summary>
    /// Static lookups that return string arrays; both forward with false.
    /// </summary>
    public static string[] getArtikelMitFabArtNr(string strNr)
    {
      return getArtikelMitFabArtNr(strNr, false);
    }

    public static string[] getArtikelMitKatNr(string strKatNr)
    {
      return getArtikelMitKatNr(strKatNr, false);
    }

    #endregion


    /// <summary>
    /// Passes the native article pointer and iGruppe to Module1.hyf. getVKPreisAktuell below does
    /// the same through Module1.hye.
    /// </summary>
    public double getEKPreisAktuell(int iGruppe)
    {
      unsafe
      {
        checkPtr();
        return Module1.hyf(m_pArtikel, iGruppe);
      } //unsafe
    }

    public double getVKPreisAktuell(int iGruppe)
    {
      unsafe
      {
        checkPtr();
        return Module1.hye(m_pArtikel, iGruppe);
      } //unsafe
    }
    /// <summary>
    /// Builds the first argument as a managed copy of the characters from
    /// Module1.glu(Module1.hyd(false)), then passes bNichtAbgelaufen and the out list through to
    /// the three-argument overload.
    /// </summary>
    public int getPreisGueltigkeiten(out ArrayList alPreisgueltigkeiten, [MarshalAs(UnmanagedType.I1)]bool bNichtAbgelaufen)
    {
      unsafe
      {
        return getPreisGueltigkeiten(new string(Module1.glu(Module1.hyd(false))), out alPreisgueltigkeiten, bNichtAbgelaufen);
      } //unsafe
    }

    /// <summary>
    /// Reads with false, like the other no-flag getters.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    public bool getLiefertSPoCCLagerMengen()
    {
      return (getLiefertSPoCCLagerMengen(false));
    }

  }// end class
#endregion

}// end namespace
