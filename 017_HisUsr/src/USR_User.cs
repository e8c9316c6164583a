using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;




namespace HisUsr
{
  /// <summary>
  /// Die C#-Wrapperklasse
  /// </summary>
  public partial class USR_User : IDisposable
  {
    private void Destroy()
    {
      ni();
    }

    /// <summary>
    /// The parameterless getters forward to their overloads with false.
    /// </summary>
    public int GetId()
    {
      return GetId(false);
    }

    public string GetName()
    {
      return GetName(false);
    }

    public string GetPersNr()
    {
      return GetPersNr(false);
    }

    public string[] getFilialen()
    {
      return getFilialen(false);
    }

    public string getMandant()
    {
      return getMandant(false);
    }

    public string[] getZusatzMandanten()
    {
      return getZusatzMandanten(false);
    }

    /// <summary>
    /// Unlike the other parameterless getters, which pass false, this one passes true to its
    /// overload.
    /// </summary>
    public string getTmpFile()
    {
      return getTmpFile(true);
    }

    public static int XChangeMasterID
    {
      get { return Module1.ms(); }
    }

    /// <summary>
    /// Each lock is a separate bit (1, 2, 4), so locks combine with | and are tested with &amp;;
    /// shipping plus invoice creation gives 3.
    /// </summary>
    public static int __SPERRE_VERSAND { get { return (1 << 0); } }
    public static int __SPERRE_VERSAND_RECHNUNG_ERZEUGEN { get { return (1 << 1); } }
    public static int __SPERRE_VERSAND_ZAHLUNG_ERFASSEN { get { return (1 << 2); } }

    private bool m_bDisposed;

    /// <summary>
    /// Zeiger falls die DLL eine Klas instanziiert (z.B. CUSR_User)
    /// </summary>
    private unsafe CUSR_User* m_pUser;

    /// <summary>
    /// wird in allen Konstruktoren gerufen und initialisiert die interen Felder
    /// </summary>
    private unsafe void initialize()
    {
      // Every constructor starts from this state: not disposed and no native object pointer.
      m_bDisposed = false;
      m_pUser = null;
    }

    private void checkPtr()
    {
    }

    /// <summary>
    /// wird von Dispose und dem Destruktor gerufen
    /// </summary>
    /// <param name="e">true = Dispose, false=Destruktor</param>
    [HandleProcessCorruptedStateExceptions]
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool e)
    {
      // implementiert nach dem "Dispose Pattern" siehe
      // http://msdn.microsoft.com/de-de/library/system.idisposable.aspx#Anchor_0
      if (e == true)
      {
        //----------------------------> Dispose aufgerufen
        ni();
      }
      else
      {
        //----------------------------> Destruktor aufgerufen
        ni();
      }
    }

    /// <summary>
    /// Muss implementiert werden, ruft Dispose(bool) 
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
      // Called after Dispose(true) so the finalizer is skipped once cleanup has been done
      // explicitly.
      GC.SuppressFinalize(this);
    }
  }
}
