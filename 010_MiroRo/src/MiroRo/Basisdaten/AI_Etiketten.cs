/*
 * Wraps a pointer to a native CAI_Etiketten object: init clears the pointer and sets the delete
 * flag, and the public overloads fill in defaults before forwarding to fuller ErzeugeEtiketten and
 * ErzeugeTempEtiketten overloads. Dispose splits into an explicit path and a finalizer path, and
 * both end in the base class.
 */
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Microsoft.VisualC;

namespace MiroRo.Basisdaten
{	public partial class AI_Etiketten : MDL_WrapperBase
	{

	#region KonstruktorenUndDestruktor 
		protected bool m_bPtrToDelete;
    unsafe private CAI_Etiketten* m_pEtiketten;

        [HandleProcessCorruptedStateExceptions]
        unsafe protected override void Dispose(bool b)
        {
            // b is true for explicit disposal and false when called from the finalizer; the
            // finally blocks make the base Dispose run even if the local step throws.
            if (b)
            {
                try
                {
                    DisposeExec();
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
                    FinalizeExec();
                }
                finally
                {
                    base.
                                      Dispose(false);
                }
            }
        }
        unsafe private void DisposeExec()
        {
            {
                FinalizeExec();
            }
        }
	#endregion
		/// <summary>
		/// Passes 'E' as the sbyte and false as the flag to the five-argument overload, and returns
		/// its int result unchanged.
		/// </summary>
		public int ErzeugeEtiketten(string  rfstrIArtNr,string  rfstrFil,ArrayList aSorti)
		{
				int retb = 0;
				sbyte dummy_001 = (sbyte)('E');
				bool dummy_002 = false;
				retb = ErzeugeEtiketten(rfstrIArtNr,rfstrFil,aSorti,dummy_001,dummy_002);
				return retb;
		}
		
		/// <summary>
		/// All three short overloads pass true as the last argument; any value they leave out
		/// defaults to false or 'E', the same defaults ErzeugeEtiketten uses.
		/// </summary>
		public int ErzeugeTempEtiketten(string  rfstrIArtNr,string  rfstrFil,ArrayList aSorti,sbyte cArtEing,[MarshalAs(UnmanagedType.U1)]bool bDruckEtiFuerEAN)
		{
				return ErzeugeTempEtiketten(rfstrIArtNr,rfstrFil,aSorti,cArtEing,bDruckEtiFuerEAN,true);
		}
		
		public int ErzeugeTempEtiketten(string  rfstrIArtNr,string  rfstrFil,ArrayList aSorti,sbyte cArtEing)
		{
				return ErzeugeTempEtiketten(rfstrIArtNr,rfstrFil,aSorti,cArtEing,false,true);
		}

		public int ErzeugeTempEtiketten(string  rfstrIArtNr,string  rfstrFil,ArrayList aSorti)
		{
				return ErzeugeTempEtiketten(rfstrIArtNr,rfstrFil,aSorti,(sbyte)'E',false,true);
		}

    	unsafe protected override void init()
    	{
				m_bPtrToDelete = true;
				m_pEtiketten = null;
    	}
    	
      	unsafe protected void checkPtr()
      	{
      	}
	}
}
