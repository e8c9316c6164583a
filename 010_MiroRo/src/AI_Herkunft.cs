/*
 * Wraps a native CAI_Herkunft object for one numbered entry and exposes its country and ISO data
 * to managed code. Instances come from the static getObject and getObjList methods, or from the
 * private constructor that adopts an existing native pointer. The convenience methods all forward
 * to overloads taking an extra false argument. Disposal releases the native side through
 * ReleaseNative before the base wrapper cleans up.
 */
using System; using System.Diagnostics; using System.Text; using System.Data; using System.Runtime.CompilerServices; using System.Runtime.InteropServices; using System.Runtime.ExceptionServices; using System.Security; using System.Security.Permissions; namespace MiroRo.Basisdaten   {

// Summary:
//     Fabrikdaten zu einem nummerierten Artikel holen
// Remarks:
//     Klasse zum Holen der Fabrikdaten eines Artikels.

unsafe public partial class AI_Herkunft : MiroRo.MDL_WrapperBase
{
    // Zeiger auf C++-Objekt
  protected Boolean m_bPtrToDelete;
  private CAI_Herkunft * m_pHerkunft;
    /// <summary>
    /// Calls init first so the fields hold their defaults. A null pointer still succeeds and leaves
    /// an empty wrapper.
    /// </summary>
    private AI_Herkunft (CAI_Herkunft * pHerkunft) 
    {
        Boolean bSuccess = false;
        try 
        {
            init();

        if (pHerkunft == null) 
        {
            bSuccess = true;
            return;
        }
        m_pHerkunft=pHerkunft;
        // Marks the adopted pointer as not owned by this wrapper, overriding the true that init
        // sets.
        m_bPtrToDelete=false;
            bSuccess = true;
          }
        finally 
        {
            // If init or the assignment throws, bSuccess stays false, so the partly built wrapper
            // is disposed before the exception leaves the constructor.
            if (bSuccess == false)
                this.Dispose(true);
        }
     }


	private void Destruct()
	{ 
  	 ReleaseNative();
	}


    // Destruktor
  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose ( [MarshalAsAttribute( UnmanagedType.U1)] Boolean b  )
  {
            // Both branches call ReleaseNative. The finally block makes sure base.Dispose runs
            // with the same flag even if the release throws.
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

  protected override void init()
  {
        m_bPtrToDelete = true;
        m_pHerkunft=null;
  }

  protected void checkPtr() 
  {
  }



  public static AI_Herkunft[] getObjList()
  {
      AI_Herkunft[] _retval_ = getObjList(false);
      return _retval_;
  }

  public static AI_Herkunft getObject(string  strNr)
  {
      AI_Herkunft _retval_ = getObject(strNr,false);
      return _retval_;
  }

  public string getLand()
  {
      string _retval_ = getLand(false);
      return _retval_;
  }

  public static string getLand(string  strNr)
  {
      string _retval_ = getLand(strNr, false);
      return _retval_;
  }

  public static  string AttribText 
  {
    get 
     {
      return new String(NativeModule.GetAttributText(NativeModule.ArtikelAttribute(),1044,false));
      }
  }

  public static  Boolean AttribAktiv
  {
    get 
     {
      return NativeModule.GetAttributAktiv(NativeModule.ArtikelAttribute(),1044,false);
      }
  }

  public string getISO()
  {
      string _retval_ = getISO(false);
      return _retval_;
  }

  /// <summary>
  /// Gives the same answer as isValid, because both return istGueltig().
  /// </summary>
  public Boolean IstPersistent()
  {
      Boolean _retval_ = istGueltig();
      return _retval_;
  }

  public Boolean isValid()
  {
      Boolean _retval_ = istGueltig();
      return _retval_;
  }


// Ende class AI_Herkunft
    }
// Ende namespace MiroRo.Basisdaten
}
