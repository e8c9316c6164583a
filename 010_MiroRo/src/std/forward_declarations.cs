/*
 * Declares three field-less pointer helper structs in namespace std, whose static CopyAssign,
 * CopyConstruct and MoveAssign members each forward two raw pointers to a Module1 routine. Also
 * declares a partial EIN_Wareneingang wrapper over a native CEIN_Wareneingang pointer, with two
 * nested data classes that preset their defaults. isValid simply returns istGueltig. init clears
 * the pointer, and Dispose reaches kbx on both paths before always calling the base Dispose.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Runtime.CompilerServices;

using MiroRo;



namespace std
{
	#pragma warning disable 0626

	/// <summary>
	/// Sequential layout with no fields, so the struct serves only as a typed target for the raw
	/// pointers below.
	/// </summary>
	[StructLayout( LayoutKind.Sequential )]
	unsafe struct CopyAssignHelper
	{
		/// <summary>
		/// SpecialName marks the method as special to tools; the body forwards both pointers to
		/// Module1.fbx in the order received.
		/// </summary>
		[SpecialName()]
		public static unsafe void CopyAssign( CopyAssignHelper* rhs, CopyAssignHelper* x )
		{ Module1.fbx( rhs, x ); }

	};

	[StructLayout( LayoutKind.Sequential )]
	unsafe struct CopyConstructHelper
	{
		/// <summary>
		/// Same forwarding pattern as CopyAssign, through Module1.fce.
		/// </summary>
		[SpecialName()]
		public static unsafe void CopyConstruct( CopyConstructHelper* rhs, CopyConstructHelper* x )
		{ Module1.fce( rhs, x ); }

	};

	[StructLayout( LayoutKind.Sequential )]
	unsafe struct MoveAssignHelper
	{
		/// <summary>
		/// Same forwarding pattern, through Module1.ffs.
		/// </summary>
		[SpecialName()]
		public static unsafe void MoveAssign( MoveAssignHelper* rhs, MoveAssignHelper* x )
		{ Module1.ffs( rhs, x ); }

	};

};

namespace MiroRo.Wareneingang
{
	/**
	 * EIN_Wareneingang
	 * eine Klasse, die die diversen Ein-Dienste der Filiallogistik unterstuetzt
	 * Verantwortlich ist hier fuer die Wareneingangsdaten
	 **/
	public partial class EIN_Wareneingang : MDL_WrapperBase
	{
		//////////////         Deklarationen         /////////////


		// strucEin_EingangsDaten
		public class strucEin_EingangsDaten
		{
			/// <summary>
			/// The constructor does not set the DateTime fields, so they start at
			/// DateTime.MinValue.
			/// </summary>
			public DateTime m_dtEingangsdatum;
			public DateTime m_dtRechnungsdatum;
			public DateTime m_dtAuftragsdatum;
			public DateTime m_dtLieferscheindatum;
			public string m_rfStrAuftragsnummer;
			public string m_rfStrAuftragsnummerLief;
			public string m_rfStrAuftragsnummerIntern;
			public string m_rfStrRechnungsnummer;
			public string m_rfStrLieferscheinnummer;
			public string m_rfStrDekade;
			public string m_rfStrMonat;
			public string m_rfStrJahr4;
			public string m_rfStrLieferant;
			public int m_lOrdertyp;
			public bool m_bEtiDruck;
			public bool m_bEtiSofortdruck;
			public bool m_bMitDispo;
			public bool m_bDispoPreis;
			public bool m_bDispoPreisToArtikel;
			public int m_lSatzNr;
			public string m_rfStrZeit;
			public string m_rfStrVerschiebeNr;
			public int m_lFuerSais;

			/// <summary>
			/// Defaults: order type 1, record number 1, every flag false, m_lFuerSais 0 and all
			/// strings null.
			/// </summary>
			public strucEin_EingangsDaten()
			{
				m_rfStrAuftragsnummer = null;
				m_rfStrAuftragsnummerLief = null;
				m_rfStrAuftragsnummerIntern = null;
				m_rfStrRechnungsnummer = null;
				m_rfStrLieferscheinnummer = null;
				m_rfStrDekade = null;
				m_rfStrMonat = null;
				m_rfStrJahr4 = null;
				m_rfStrLieferant = null;
				m_lOrdertyp = 1;
				m_bEtiDruck = false;
				m_bEtiSofortdruck = false;
				m_bMitDispo = false;
				m_bDispoPreis = false;
				m_bDispoPreisToArtikel = false;
				m_lSatzNr = 1;
				m_rfStrZeit = null;
				m_rfStrVerschiebeNr = null;
				m_lFuerSais = 0;
			}
		};

		// strucEin_FilSort
		// Verteilung in ein Filialprogramm
		public class strucEin_FilSort
		{
			public int m_iMode;
			public String m_rStrFil;
			/// <summary>
			/// Non-generic ArrayList whose element type the class does not fix; it starts null, so
			/// it has to be assigned a list before anything is added.
			/// </summary>
			public System.Collections.ArrayList m_alVector;
			public int m_iSumme;
			public string m_rStrVerschiebeNr;
			/// <summary>
			/// Mode starts at 1, the sum at 0, and the branch and move number at null.
			/// </summary>
			public strucEin_FilSort()
			{
				m_iMode = 1;
				m_rStrFil = null;
				m_alVector = null;
				m_iSumme = 0;
				m_rStrVerschiebeNr = null;
			}

		};


		/* Umgebung */
		private bool m_bDisposed;
		//  unmanaged Pointer
		private unsafe CEIN_Wareneingang* m_pWareneingang = null;

		//////////////         Destructor         ////////////

		private void Destroy()
		{
			this.kbx();
		} // Dtor

		//////////// Öffentliche Funktionen /////////

		public bool isValid()
		{
			// Alias that returns istGueltig's result unchanged.
			bool ret = istGueltig();
			return ret;
		}

		///////////////        private        //////////////

		/* Konstruktor */
		protected override unsafe void init()
		{
			m_bDisposed = false;

			// Starts with no native object attached and not disposed.
			m_pWareneingang = null;

		} // Ctor


		private void checkPtr()
		{
		}


		/* Destruktor */
		// handle unmanaged memory
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose( bool b )
		{
			// As in the other wrappers, explicit dispose goes through Destroy and then
			// base.Dispose(true), and finally keeps the base call even on failure.
			if( b )
			{
				try
				{
					Destroy();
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
					// Finalizer path calls kbx directly, then base.Dispose(false) runs in finally.
					kbx();
				}
				finally
				{
					base.Dispose(false);
				}
			}

		} // Dtor


	} // class

} // ns
