/*
 * Managed wrapper around one native CAI_Umtausch object held in m_pUmtausch. Each unsafe getter,
 * setter and action calls checkPtr, passes that pointer and its arguments to a Module1 routine,
 * and returns that routine's bool, or a new string built from it. The shorter overloads forward to
 * fuller ones with fixed defaults: true for the setters' bWrite, and false for the extra
 * durchfuehren flags. init clears the pointer and the disposed flag. Dispose reaches kbt on both
 * paths and always hands on to the base class.
 */
using System;
using System.Collections.Generic;


namespace MiroRo.Umtausch
{
	public partial class AI_Umtausch : MDL_WrapperBase
	{

		//////////////         Deklarationen         /////////////

		// Hülle für RCK_VERKAUF
		public struct RCK_VERKAUF
		{
			/// <summary>
			/// Value holder for one returned sale with its sale and return times, branches, prices,
			/// staff and customer numbers. Copies of the struct share the one m_vRabatte list,
			/// because the list is a reference, and that list is null in a default instance.
			/// </summary>
			public string m_strIArtNr;
			public int m_iGrosseInGG;
			public DateTime m_dtVkDatumZeit;
			public DateTime m_dtRckDatumZeit;
			public string m_strVkFiliale;
			public string m_strRckFiliale;
			public double m_dPreis;
			public double m_dAktivPreis;
			public double m_dSollPreis;
			public string m_strPersNr;
			public string m_strKundNr;
			public List<VERKAUF_RABATT> m_vRabatte;
		};

		// Hülle für VERKAUF_RABATT
		public struct VERKAUF_RABATT
		{
			/// <summary>
			/// One discount entry with amount, reason and kind; nothing in this struct limits the
			/// range or unit of m_dRabatt.
			/// </summary>
			public double m_dRabatt;
			public string m_strGrund;
			public string m_strArt;
		};

		/* Umgebung */
		private bool m_bDisposed;

		//  unmanaged Pointer
		private unsafe CAI_Umtausch* m_pUmtausch = null;


		/////////////     öffentliche Eigenschaften     ////////////

		/* Read */
		public unsafe string getVerkaufID()
		{
			checkPtr();

			// Calls Module1.jjd with the native pointer and false, then builds a new managed
			// string from what Module1.glu returns for it, so the caller does not hold native
			// memory.
			string str = new string( Module1.glu( Module1.jjd( m_pUmtausch, false ) ) );
			return str;

		} /* getVerkaufID */


		public unsafe string getReklamationNr()
		{
			checkPtr();

			// Same read pattern as getVerkaufID, but through Module1.jjc.
			string str = new string( Module1.glu( Module1.jjc( m_pUmtausch, false ) ) );
			return str;

		} /* getReklamationNr */


		public int getVkStorno()
		{
			// Forwards to the overload taking a bool, passing false.
			int ret = getVkStorno( false );
			return ret;

		} /* getVkStorno */


		/* Write */
		public bool setKasse( string strKasse )
		{
			// The short form always writes: it forwards with bWrite set to true.
			bool bRet = setKasse( strKasse, true );
			return bRet;

		} /* setKasse */


		public unsafe bool setBelegNr( uint ulBelegNr, bool bWrite )
		{
			checkPtr();

			// bWrite is passed through unchanged, and the native result is returned as is.
			bool bRet = Module1.jiy( m_pUmtausch, ulBelegNr, bWrite );
			return bRet;

		} /* setBelegNr */


		public bool setBelegNr( uint ulBelegNr )
		{
			// Same forwarding rule as every other short setter: bWrite is true.
			bool bRet = setBelegNr( ulBelegNr, true );
			return bRet;

		} /* setBelegNr */


		public unsafe bool setPos( int iBelegPos, bool bWrite )
		{
			checkPtr();

			bool bRet = Module1.jix( m_pUmtausch, iBelegPos, bWrite );
			return bRet;

		} /* setPos */


		public bool setPos( int iBelegPos )
		{
			bool bRet = setPos( iBelegPos, true );
			return bRet;

		} /* setPos */


		public unsafe bool setKreditkarte( int lKK, bool bWrite )
		{
			checkPtr();

			bool bRet = Module1.jiw( m_pUmtausch, lKK, bWrite );
			return bRet;

		} /* setKreditkarte */


		public bool setKreditkarte( int lKK )
		{
			bool bRet = setKreditkarte( lKK, true );
			return bRet;

		} /* setKreditkarte */


		/// <summary>
		/// Forwards with bWrite true to the two-argument setRedGPos.
		/// </summary>
		public bool setRedGPos( string strRedG )
		{
			bool bRet = setRedGPos( strRedG, true );
			return bRet;

		} /* setRedGPos */


		public bool setRedGVorg( string strRedG )
		{
			bool bRet = setRedGVorg( strRedG, true );
			return bRet;

		} /* setRedGVorg */


		/// <summary>
		/// Forwards with bWrite true, like the other single-argument setters.
		/// </summary>
		public bool setMeltatroUrsprungsfiliale( string strMeltatroUrsprungsfiliale )
		{
			bool bRet = setMeltatroUrsprungsfiliale( strMeltatroUrsprungsfiliale, true );
			return bRet;

		} /* setMeltatroUrsprungsfiliale */


		public unsafe bool setPraemie( double dPraemie )
		{
			checkPtr();

			// Unlike setPraemieVonKasse, this setter has no bWrite parameter, so the caller cannot
			// choose whether it writes.
			bool bRet = Module1.jis( m_pUmtausch, dPraemie );
			return bRet;

		} /* setPraemie */


		public unsafe bool setMPraemie( double dPraemie )
		{
			checkPtr();

			// Same shape as setPraemie, but goes through Module1.jir.
			bool bRet = Module1.jir( m_pUmtausch, dPraemie );
			return bRet;

		} /* setMPraemie */


		public unsafe bool setPraemieVonKasse( double dPraemie, bool bWrite )
		{
			checkPtr();

			bool bRet = Module1.jiq( m_pUmtausch, dPraemie, bWrite );
			return bRet;

		} /* setPraemieVonKasse */


		public bool setPraemieVonKasse( double dPraemie )
		{
			bool bRet = setPraemieVonKasse( dPraemie, true );
			return bRet;

		} /* setPraemieVonKasse */


		public bool setVerkaufID( string strVerkID )
		{
			bool bRet = setVerkaufID( strVerkID, true );
			return bRet;

		} /* setVerkaufID */


		public bool setReklamationNr( string strReklamNr )
		{
			bool bRet = setReklamationNr( strReklamNr, true );
			return bRet;

		} /* setReklamationNr */


		public unsafe bool setVkStorno( int iVkStrorno, bool bWrite )
		{
			checkPtr();

			bool bRet = Module1.jin( m_pUmtausch, iVkStrorno, bWrite );
			return bRet;

		} /* setVkStorno */


		/* Aktionen */
		public bool durchfuehren( string strUrsprungsfiliale, bool bMitBuchen )
		{
			// Keeps the caller's bMitBuchen and adds false as the third argument.
			bool bRet = durchfuehren( strUrsprungsfiliale, bMitBuchen, false );
			return bRet;

		} /* durchfuehren */


		public bool durchfuehren( string strUrsprungsfiliale )
		{
			// Both bMitBuchen and the third flag default to false here.
			bool bRet = durchfuehren( strUrsprungsfiliale, false, false );
			return bRet;

		} /* durchfuehren */


		public bool durchfuehren( string rfStrDatum, string rfStrFiliale, int lSatzNrVerkauf )
		{
			bool bRet = durchfuehren( rfStrDatum, rfStrFiliale, lSatzNrVerkauf, false );
			return bRet;

		} /* durchfuehren */


		public bool durchfuehren( string rfStrDatum, string rfStrFiliale, MiroRo.Verkauf.AI_Verkauf rVerkauf )
		{
			bool bRet = durchfuehren( rfStrDatum, rfStrFiliale, rVerkauf, false );
			return bRet;

		} /* durchfuehren */


		public unsafe bool durchfuehren( bool bMitBuchen )
		{
			checkPtr();

			// Module1.fet receives the booking flag directly, with no branch argument.
			bool bRet = Module1.fet( m_pUmtausch, bMitBuchen );
			return bRet;

		} /* durchfuehren */


		public unsafe bool durchfuehren()
		{
			checkPtr();

			// Gives the same call as durchfuehren(false).
			bool bRet = Module1.fet( m_pUmtausch, false );
			return bRet;

		} /* durchfuehren */


		public unsafe bool stornieren()
		{
			checkPtr();

			bool bRet = Module1.fes( m_pUmtausch );
			return bRet;

		} /* stornieren */


		public unsafe bool IstDurchgefuehrt()
		{
			checkPtr();

			bool bRet = Module1.fer( m_pUmtausch );
			return bRet;

		} /* IstDurchgefuehrt */


		public unsafe bool IstPersistent()
		{
			checkPtr();

			bool bRet = Module1.feq( m_pUmtausch );
			return bRet;

		} /* IstPersistent */


		public unsafe bool istGueltig()
		{
			checkPtr();

			bool bRet = Module1.feq( m_pUmtausch );
			return bRet;

		} /* istGueltig */


		public unsafe bool IstGebucht()
		{
			checkPtr();

			bool bRet = Module1.fep( m_pUmtausch );
			return bRet;

		} /* IstGebucht */


		//////////////         Destructor         ////////////

		private void Destroy()
		{
			// Explicit-dispose release step, reached only from Dispose(true).
			this.kbt();
		} // Dtor

		
		///////////////        private        //////////////

		/* Konstruktor */
		protected override unsafe void init()
		{
			// Starts with no native object attached and not yet disposed.
			m_bDisposed = false;

			m_pUmtausch = null;

		} // Ctor


		private void checkPtr()
		{
		}


		/* Destruktor */
		// handle unmanaged memory
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose( bool b )
		{
			// b is true on an explicit Dispose: release goes through Destroy, and the finally
			// block makes base.Dispose(true) run even if that release throws.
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
					// Finalizer path calls kbt directly instead of going through Destroy;
					// base.Dispose(false) still runs in finally.
					kbt();
				}
				finally
				{
					base.Dispose(false);
				}
			}

		} // Dtor

	} // class
} // ns
