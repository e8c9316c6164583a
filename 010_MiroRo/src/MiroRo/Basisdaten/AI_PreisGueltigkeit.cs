/*
 * Wraps a native CAI_PreisGueltigkeit pointer, giving managed get and set access to its Mandant,
 * article number, group, ISO date range and purchase and sales prices. Each short method forwards
 * to an overload with an extra flag. Construction and disposal work the same way as in the other
 * wrappers: a stored pointer is marked as not owned, and both Dispose paths release the native
 * side.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using C = MiroRo;

#pragma warning disable 1591
namespace MiroRo.Basisdaten
{
	public partial class AI_PreisGueltigkeit : MDL_WrapperBase
	{
		protected bool       m_bPtrToDelete; // Schalter ob Target-Objekt beim Destruktor löschen
		private unsafe CAI_PreisGueltigkeit* m_pPreisGueltigkeit;
		/// <summary>
		/// A null pointer keeps the defaults from init; a non-null pointer is stored and marked as
		/// not to be deleted.
		/// </summary>
		private unsafe AI_PreisGueltigkeit( CAI_PreisGueltigkeit* pPreisGueltigkeit )
		{
			try
			{
				init();
				if( pPreisGueltigkeit == null )
				{
					return;
				}
				m_pPreisGueltigkeit = pPreisGueltigkeit;
				m_bPtrToDelete      = false;
			}
			catch
			{
				// The base class is disposed before the exception is rethrown.
				base.Dispose(true);
				throw;
			}
		}
		private void DisposeManaged()
		{
			DisposeNative();
		}

		public String getMandant()
		{
			return getMandant(false);
		}

		public String getIartNr()
		{
			return getIartNr(false);
		}

		public String getGruppe()
		{
			return getGruppe(false);
		}

		public String getDatumAbISO()
		{
			return getDatumAbISO(false);
		}

		public String getDatumBisISO()
		{
			return getDatumBisISO(false);
		}

		public double getEKPreis()
		{
			return getEKPreis(false);
		}

		public double getVKPreis()
		{
			return getVKPreis( false );
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setMandant( String strMandant )
		{
			// The string setters here all pass false as the second argument.
			return setMandant(strMandant, false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setIartNr( String strIartNr )
		{
			return setIartNr(strIartNr,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setGruppe( String strGruppe )
		{
			return setGruppe(strGruppe,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setDatumAbISO( String strDatumAb )
		{
			return setDatumAbISO(strDatumAb,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setDatumBisISO( String strDatumBis )
		{
			return setDatumBisISO(strDatumBis,false);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setEKPreis( double dEKPreis )
		{
			// Unlike the string setters, both price setters pass true as the second argument.
			return setEKPreis(dEKPreis,true);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool setVKPreis( double dVKPreis )
		{
			return setVKPreis(dVKPreis,true);
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public bool IstPersistent()
		{
			// IstPersistent and isValid both return istGueltig.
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
			m_pPreisGueltigkeit = null;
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
}
