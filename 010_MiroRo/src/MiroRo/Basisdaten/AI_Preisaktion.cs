/*
 * Wraps a native CAI_Preisaktion pointer and gives read access to a price campaign's description,
 * old and new price, start and end date, and campaign key. Objects are found by key or listed in a
 * chosen sort order. Construction and disposal follow the same pointer-ownership pattern as the
 * other wrappers.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using C = MiroRo;

#pragma warning disable 1591

namespace MiroRo.Basisdaten
{
	public partial class AI_Preisaktion
	{
		public enum SortModus
		{
			sort_null = 0, // es wird nicht sortiert !!
			sort_aktion = 1 // nach Aktion
		};
	}
} // namespace MiroRo.Basisdaten

namespace MiroRo.Basisdaten
{
	public partial class AI_Preisaktion : MDL_WrapperBase
	{
		protected bool       m_bPtrToDelete; // Schalter ob Target-Objekt beim Destruktor löschen
		private unsafe CAI_Preisaktion* m_pPreisaktion;
		/// <summary>
		/// A null pointer keeps the defaults from init; otherwise the pointer is stored and marked
		/// as not to be deleted.
		/// </summary>
		private unsafe AI_Preisaktion( CAI_Preisaktion* pPreisaktion )
		{
			try
			{
				init();
				if( pPreisaktion == null )
				{
					return;
				}
				m_pPreisaktion = pPreisaktion;
				m_bPtrToDelete = false;
			}
			catch
			{
				base.Dispose(true);
				throw;
			}
		}
		private void DisposeManaged()
		{
			DisposeNative();
		}

		public static AI_Preisaktion[] getObjList( AI_Preisaktion.SortModus modus )
		{
			return getObjList( modus, false );
		}

		/// <summary>
		/// Looks a campaign up by its short key.
		/// </summary>
		public static AI_Preisaktion getObject( string strKurz )
		{
			return getObject( strKurz, false );
		}

		public String getBezeich()
		{
			return getBezeich(false);
		}

		public int getAlt_Preis()
		{
			return getAlt_Preis(false);
		}

		public int getPreis()
		{
			return getPreis(false);
		}

		public DateTime getStartdat()
		{
			return getStartdat(false);
		}

		public DateTime getEnddat()
		{
			return getEnddat(false);
		}

		public String getAktion()
		{
			return getAktion(false);
		}

		/// <summary>
		/// These defaults mark the wrapper as owning its target until the constructor receives a
		/// real pointer.
		/// </summary>
		protected override unsafe void init()
		{
			m_bPtrToDelete = true;
			m_pPreisaktion = null;
		}

		protected void checkPtr()
		{
		}

		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose( [MarshalAs( UnmanagedType.U1 )] bool b )
		{
			// In the explicit path, the finally runs base.Dispose even if the native release
			// throws.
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
