/*
 * Declares the value structs and numeric protocol-type codes that callers exchange with a
 * disposition wrapper, plus short overloads that fill default arguments and forward to fuller
 * signatures of the same methods. The wrapper keeps a raw pointer to a native CDIS_Disposition
 * object, which init starts at null. Disposal goes through ReleaseDispo on both the explicit and
 * the finalizer path, and base.Dispose always runs afterwards, inside a finally, with the same
 * flag.
 */
using System;
using System.Runtime.InteropServices;
using HisUsr;


namespace MiroRo.Disposition
{
	public partial class DIS_Disposition : MDL_WrapperBase
	{
		/// <summary>
		/// Pairs a name with an integer array; a default instance has both fields null, so readers
		/// must check vSorti before indexing.
		/// </summary>
		public struct NetSCydetecBestellsortiment
		{
			public string strName;
			public int[] vSorti;
		}

		/// <summary>
		/// Pairs a string with a count and an integer index; the index is a plain int, so nothing
		/// here checks that it points at a valid entry.
		/// </summary>
		public struct NetSCydetecBestellVerteilung
		{
			public string strFil;
			public int iAnzahl;
			public int iIndexVCydetecBestellsortiment;
		}

		public struct NetSCydetecBestellInfo
		{
			public string strMandant;
			public string strIncoTerms;
			public string strKommission;
			public string strAVGarantie;
			public string strPosten;
			public string strOptionen;
			public string strBonus;
		}

		/// <summary>
		/// Nine numbered percentage fields, each matched by the char field with the same number,
		/// plus dReklaRabatt matched by cReklaRabattVon; keep the pairs in step when adding or
		/// removing one.
		/// </summary>
		public struct NetSCydetecDispoPreise
		{
			public string strMandant;
			public int iGruppe;
			public string strEKWaehrung;
			public double dEKBetragInEKWaehrung;
			public double dVKInMandantenWaehrung;
			public double dRabattProz1;
			public double dRabattProz2;
			public double dRabattProz3;
			public double dRabattProz4;
			public double dRabattProz5;
			public double dRabattProz6;
			public double dRabattProz7;
			public double dRabattProz8;
			public double dRabattProz9;
			public double dReklaRabatt;
			public double dSkonto;
			public int iSkontoTage;
			public int iValutaTage;
			public string strTransportWaehrung;
			public double dTransportBetrag;
			public string strSAPKey;
			public char cRabattVon1;
			public char cRabattVon2;
			public char cRabattVon3;
			public char cRabattVon4;
			public char cRabattVon5;
			public char cRabattVon6;
			public char cRabattVon7;
			public char cRabattVon8;
			public char cRabattVon9;
			public char cReklaRabattVon;
		}

		/// <summary>
		/// Both arrays and all strings are null in a default instance, and the DateTime fields
		/// default to DateTime.MinValue.
		/// </summary>
		public struct SDIS_Disposition
		{
			public int iMode;
			public bool bVormerk;
			public bool bDispoPreis;
			public string strBestFil;
			public string strVorFil;
			public string strDekade;
			public string strMonat;
			public string strJahr;
			public int lFuerSaison;
			public int iSumme;
			public int[] vBest;
			public int[] vVerfuegBest;
			public System.DateTime dtErfassungsdatum;
			public System.DateTime dtAuftragsdatum;
			public string strAuftragsnummer;
			public bool bGemahnt;
			public System.DateTime dtDruckdatum;
			public string strAuftragsnummerLief;
			public string strFestSortiRefNr;
			public string strLieferant;
			public string strMahnung;
			public string strAuftragsnummerIntern;
		}

        /// <summary>
        /// Codes are spaced by tens so related kinds share a tens digit: TEILLIEFERUNG (22) sits
        /// under AENDERUNG (20), and RESTSTORNIERUNG (41) under STORNIERUNG (40); casting
        /// ProtTyp.TEILLIEFERUNG to int yields 22.
        /// </summary>
        public enum ProtTyp
        {
            NEUANLAGE = 10,
            AENDERUNG = 20,
            TEILLIEFERUNG = 22,
            TERMINAENDERUNG = 30,
            STORNIERUNG = 40,
            RESTSTORNIERUNG = 41,
        }

		/// <summary>
		/// Called only from Dispose(true); it adds nothing beyond ReleaseDispo, so both disposal
		/// paths reach the same release call.
		/// </summary>
		private void DestroyDispo()
		{
			ReleaseDispo();
		}
		
		/// <summary>
		/// U1 marshals the bool as a single byte at an interop boundary; this overload forwards the
		/// caller's bFirst and an empty string as the sixth argument.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getFirstLastDispoTermin(out string strFil, out string strDekade, out string strMonat, out string strJahr4, [MarshalAs(UnmanagedType.U1)] bool bFirst)
		{
			bool b = this.getFirstLastDispoTermin(out strFil, out strDekade, out strMonat, out strJahr4, bFirst, "");
			return b;
		}

		/// <summary>
		/// Same as the overload above with bFirst fixed to true.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getFirstLastDispoTermin(out string strFil, out string strDekade, out string strMonat, out string strJahr4)
		{
			bool b = this.getFirstLastDispoTermin(out strFil, out strDekade, out strMonat, out strJahr4, true, "");
			return b;
		}
		
		/// <summary>
		/// Forwards everything and appends 0 as the eighth argument.
		/// </summary>
		public unsafe int DispoLoeschen(string strAufNrIntern, string strFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bNeu)
		{
			int b = this.DispoLoeschen(strAufNrIntern, strFil, strDekade, strMonat, strJahr4, vSorti, bNeu, 0);
			return b;
		}

		/// <summary>
		/// Defaults bNeu to true and so ends in the eight-argument form with 0 appended.
		/// </summary>
		public int DispoLoeschen(string strAufNrIntern, string strFil, string strDekade, string strMonat, string strJahr4, int[] vSorti)
		{
			int b = this.DispoLoeschen(strAufNrIntern, strFil, strDekade, strMonat, strJahr4, vSorti, true);
			return b;
		}
		
		/// <summary>
		/// Passes an empty order date to the eleven-argument overload.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern, [MarshalAs(UnmanagedType.U1)] bool bIgnoreDruckdat, string strOrderTyp, string strAuftragsNummer)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, bIgnoreDruckdat, strOrderTyp, strAuftragsNummer, "");
			return b;
		}
		
		/// <summary>
		/// Forwards with an empty order number, which the ten-argument overload then extends with
		/// an empty order date.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern, [MarshalAs(UnmanagedType.U1)] bool bIgnoreDruckdat, string strOrderTyp)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, bIgnoreDruckdat, strOrderTyp, "");
			return b;
		}

		/// <summary>
		/// Empty order type and order number are passed straight to the ten-argument form.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern, [MarshalAs(UnmanagedType.U1)] bool bIgnoreDruckdat)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, bIgnoreDruckdat, "", "");
			return b;
		}
		
		/// <summary>
		/// bIgnoreDruckdat defaults to false here, unlike the nine-argument overload, where the
		/// caller supplies it.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, false, "", "");
			return b;
		}

		/// <summary>
		/// The simplest call: both flags false and both strings empty, e.g. erzeugeDispo(a, b, d,
		/// m, j, v) becomes erzeugeDispo(a, b, d, m, j, v, false, false, "", "").
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, false, false, "", "");
			return b;
		}
		
		/// <summary>
		/// Keeps the caller's bDispoErweitern but forces bIgnoreDruckdat to false.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern, string strOrderTyp, string strAuftragsNummer)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, false, strOrderTyp, strAuftragsNummer);
			return b;
		}
		
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, [MarshalAs(UnmanagedType.U1)] bool bDispoErweitern, string strOrderTyp)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, bDispoErweitern, false, strOrderTyp, "");
			return b;
		}

		/// <summary>
		/// Both flags false; only the order type is taken from the caller.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, string strOrderTyp)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, false, false, strOrderTyp, "");
			return b;
		}
		
		/// <summary>
		/// The only shortcut that forwards a caller-supplied order date to the eleven-argument
		/// form; both flags are forced to false.
		/// </summary>
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, string strOrderTyp, string strAuftragsNummer, string strAuftragsDatum)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, false, false, strOrderTyp, strAuftragsNummer, strAuftragsDatum);
			return b;
		}
		
		public int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, string strOrderTyp, string strAuftragsNummer)
		{
			int b = this.erzeugeDispo(strBestFil, strVormFil, strDekade, strMonat, strJahr4, vSorti, false, false, strOrderTyp, strAuftragsNummer);
			return b;
		}

		/// <summary>
		/// Passes an empty string to the one-argument overload.
		/// </summary>
		public SDIS_Disposition[] getDispoArray()
		{
			SDIS_Disposition[] v = this.getDispoArray("");
			return v;
		}

		/// <summary>
		/// Returns the result of istGueltig unchanged.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool isValid()
		{
			bool b = this.istGueltig();
			return b;
		}
		
		#region Native Backend

        /// <summary>
        /// Raw native pointer owned by this wrapper; it starts at null after init.
        /// </summary>
        unsafe private global::CDIS_Disposition* m_pDispo;

        protected unsafe void init()
        {
            // The base part is initialised first, then the pointer is reset.
            base.init();
            m_pDispo = null;
        }

        private void checkPtr()
        {
        }

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // The explicit and finalizer paths differ only in whether DestroyDispo or ReleaseDispo
            // is called and in the flag passed to the base.
            if (disposing)
            {
                try
                {
                    DestroyDispo();
                }
                finally
                {
                    // finally guarantees the base class is disposed even if DestroyDispo throws.
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    ReleaseDispo();
                }
                finally
                {
                    // On the finalizer path the native side is released directly, and the base
                    // still runs if the release throws.
                    base.Dispose(false);
                }
            }
        }

        #endregion
	}
}
