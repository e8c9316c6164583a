/*
 * Wraps a native CAI_Mandant pointer so managed callers can work with it. Static members list
 * Mandant objects, look one up by number, and resolve the main Mandant and the current user's
 * Mandant; instance members read and write the fields behind the held pointer. Nearly every public
 * method forwards to an overload with an extra false argument, so the short forms are the default
 * calls. Both Dispose paths end in DisposeNative before the base class cleans up.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using C = MiroRo;

#pragma warning disable 1591

namespace MiroRo.Basisdaten
{
	public partial class AI_Mandant
	{
		public enum SortModus
		{
			sort_null = 0, // es wird nicht sortiert !!
			sort_nr = 1 // nach Nummer
		};
	}
} // namespace MiroRo.Basisdaten

namespace MiroRo.Basisdaten
{
	public partial class AI_Mandant : MDL_WrapperBase
	{
		/// <summary>
		/// init sets this to true; the constructor sets it to false once a non-null native pointer
		/// is handed in.
		/// </summary>
		protected bool       m_bPtrToDelete; // Schalter ob Target-Objekt beim Destruktor löschen
		private unsafe CAI_Mandant* m_pMandant;
		/// <summary>
		/// Wraps an existing native object: a null pointer leaves the defaults from init, and any
		/// other pointer is stored and marked as not to be deleted by this wrapper.
		/// </summary>
		private unsafe AI_Mandant( CAI_Mandant* pMandant )
		{
			try
			{
				// init must run first, because the null case returns early and relies on the
				// defaults it sets.
				init();
				if( pMandant == null )
				{
					return;
				}
				m_pMandant     = pMandant;
				m_bPtrToDelete = false;
			}
			catch
			{
				// If setup fails, the base class is disposed before the exception is rethrown.
				base.Dispose(true);
				throw;
			}
		}
		/// <summary>
		/// Managed disposal frees nothing of its own and only releases the native side.
		/// </summary>
		private void DisposeManaged()
		{
			DisposeNative();
		}

		public static AI_Mandant[] getObjList( AI_Mandant.SortModus modus )
		{
			return getObjList( modus, false );
		}
		public static AI_Mandant[] getObjList()
		{
			// With no mode given, the list is sorted by number.
			return getObjList( AI_Mandant.SortModus.sort_nr );
		}

		public static AI_Mandant getObject( string strNr )
		{
			return getObject( strNr, false );
		}

		public unsafe static string HauptMandant
		{
			get
			{
				// Reads the main Mandant with the refresh flag off and converts the returned ANSI
				// character pointer to a managed string.
				return Marshal.PtrToStringAnsi( (IntPtr)MDL_Basisdaten.AI_Mandant.getHauptMandant(false) );
			}
		}
		public unsafe static String getHauptMandant( [System.Runtime.InteropServices.MarshalAs( System.Runtime.InteropServices.UnmanagedType.U1 )] bool bRefresh )
		{
			return Marshal.PtrToStringAnsi( (IntPtr)MDL_Basisdaten.AI_Mandant.getHauptMandant(bRefresh) );
		}
		public static String getHauptMandant()
		{
			return getHauptMandant( false );
		}

		public static AI_Mandant HauptMandantObj
		{
			get
			{
				// Looks up the full object by the number string that getHauptMandant returns.
				return getObject( getHauptMandant() );
			}
		}

		public unsafe static AI_Mandant BenutzerMandantObj
		{
			get
			{
				// Gets the current user object, reads its user string, and looks up the Mandant
				// with that string as the number.
				return getObject( Marshal.PtrToStringAnsi( (IntPtr)MDL_Basisdaten.CUSR_User.getUser( MDL_Basisdaten.CUSR_User.getUserObj(), false ) ) );
			}
		}

		public static int AnzMandanten
		{
			get
			{
				return MDL_Basisdaten.AI_Mandant.getAnzMandanten(false);
			}
		}

		public String getNummer()
		{
			return getNummer(false);
		}

		public String getName()
		{
			return getName(false);
		}

		public String getWaehrung()
		{
			return getWaehrung(false);
		}

		public String getSprache()
		{
			return getSprache(false);
		}

		public String getAIKundNr()
		{
			return getAIKundNr(false);
		}

		public String getAIKundKenn()
		{
			return getAIKundKenn(false);
		}

		public List<double> getMwSt()
		{
			return getMwSt(false);
		}

		public unsafe bool KalkSkonto
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get
			{
				checkPtr();
				// Reads straight from m_pMandant with false as the last argument; KalkTrans and
				// KalkZoll below work the same way.
				return MDL_Basisdaten.AI_Mandant.getKalkSkonto(m_pMandant,false);
			}
		}

		public unsafe bool KalkTrans
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get
			{
				checkPtr();
				return MDL_Basisdaten.AI_Mandant.getKalkTrans(m_pMandant,false);
			}
		}

		public unsafe bool KalkZoll
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get
			{
				checkPtr();
				return MDL_Basisdaten.AI_Mandant.getKalkZoll(m_pMandant,false);
			}
		}

		/// <summary>
		/// U1 marshals the bool as a single byte in both directions.
		/// </summary>
		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setNummer( [MarshalAs( UnmanagedType.U1 )] bool bDupKey,String strNummer )
		{
			return setNummer(bDupKey,strNummer,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setName( String strName )
		{
			return setName(strName,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setAIKundNr( String strAIKundNr )
		{
			return setAIKundNr(strAIKundNr,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setAIKundKenn( String strAIKundKenn )
		{
			return setAIKundKenn(strAIKundKenn,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool IstPersistent()
		{
			// IstPersistent and isValid both return istGueltig, so they always agree.
			return this.istGueltig();
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool isValid()
		{
			return this.istGueltig();
		}

		protected override unsafe void init()
		{
			m_bPtrToDelete = true;
			m_pMandant     = null;
		}

		protected void checkPtr()
		{
		}

		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose( [MarshalAs( UnmanagedType.U1 )] bool b )
		{
			// true is the explicit Dispose path and false the finalizer path; in the explicit path
			// the finally makes sure base.Dispose runs even if releasing the native object throws.
			if( b )
			{
				try
				{
					DisposeManaged();
				}
				finally
				{
					base.Dispose( true );
				}
			}
			else
			{
				//destroy unmanaged resources
				try
				{
					DisposeNative();
				}
				finally
				{
					base.Dispose( false );
				}
			}
		}
	}
} // namespace MiroRo.Basisdaten
