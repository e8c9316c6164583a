/*
 * Wraps a native settings object, reached through the pointer m_pEinstellungen, in a disposable
 * managed class with one accessor per setting. Most accessors call initPtr and then the matching
 * native function, handing any refresh flag over unchanged, while parameterless overloads pass
 * false and string results go through NativeCode.ByteArrayToCString into a new managed string. A
 * few values, such as the maximum size and several field lengths, are kept in static fields shared
 * by all instances, so whichever instance reads them first fills them for the rest of the process.
 * Static properties create a short-lived instance and free its native part after a single read or
 * write. getUNCPfadVerzeichnis rewrites drive-letter paths into UNC paths, using a static
 * drive-to-prefix cache filled from the global ini settings.
 */
using System.Runtime.ExceptionServices;

namespace MiroRo.Misc {
	public partial class AI_Einstellungen : System.IDisposable {
		/// <summary>
		/// Set to false by init.
		/// </summary>
		private bool m_bDisposed;
		/// <summary>
		/// Raw pointer to the native settings object that is passed as the first argument of every
		/// native call in this class. init sets it to null, and FreeNative is the member that
		/// Dispose uses to release it.
		/// </summary>
		private unsafe CAI_Einstellungen* m_pEinstellungen;
        /// <summary>
        /// Per-instance cache for getSumZeiFIL. It stays null until the first read, and after that
        /// the stored string is returned without asking the native side again.
        /// </summary>
        private string m_rfstrSumZeiFIL;
		private static string s_strWaehrung;
		/// <summary>
		/// Process-wide cache from an upper-case drive letter to its UNC prefix, created lazily by
		/// getUNCPfadVerzeichnis. An entry may hold an empty string, which records that no mapping
		/// is configured for that drive.
		/// </summary>
		private static System.Collections.Generic.SortedList<string, string> s_slLaufwerkMapping = null;
		private static int s_iAnzahlPreise = 0;
		/// <summary>
		/// Shared cache for getMaxGroesse. A value of zero or below means not loaded yet, so a
		/// native result of 0 is fetched again on every call.
		/// </summary>
		private static int s_iMaxGroesse = 0;
		/// <summary>
		/// Shared lazy caches for getPersonalLen, getArtikelLen and getFilialLen. Each is filled on
		/// first use and, since those getters have no refresh flag, it keeps that value for the
		/// rest of the process unless the native result is zero or negative.
		/// </summary>
		private static int s_iPersonalLen = 0;
		private static int s_iArtikelLen = 0;
		private static int s_iFilialLen = 0;
    /// <summary>
    /// Shared caches for the getISWargrpLen, getISFarbeLen and getISMaterialLen getters. Like the
    /// lengths above, a value of zero or below triggers another native read.
    /// </summary>
    private static int s_iISWargrpLen = 0;
    private static int s_iISFarbeLen = 0;
    private static int s_iISMaterialLen = 0;
    private static int s_iISLen = 0;
		/// <summary>
		/// Shared cache for getISMaxArtikel, filled the same way as the length caches.
		/// </summary>
		private static int s_iISMaxArtikel = 0;


		/// <summary>
		/// init must run first so that the disposed flag, the pointer and the string cache start
		/// from known values before initPtr works with the pointer.
		/// </summary>
		public AI_Einstellungen() {
      init();
      initPtr();
		}


    /// <summary>
    /// Resets the instance state to its initial values and is only called by the constructor. It
    /// does not free anything, so calling it on a live instance would drop the pointer without
    /// releasing it.
    /// </summary>
    private void init() {
      m_bDisposed = false;
      unsafe {
        // Casting 0 to the pointer type yields a null pointer, because C# unsafe code has no null
        // literal for typed pointers.
        m_pEinstellungen = (CAI_Einstellungen *)0;
      }
      m_rfstrSumZeiFIL = null;
    }


		/// <summary>
		/// Managed cleanup consists only of releasing the native object, which is the same work
		/// done on the unmanaged path.
		/// </summary>
		private void DisposeManaged() {
			FreeNative();
		}


		/// <summary>
		/// Standard dispose pattern entry point. The flag separates a call from Dispose() (true)
		/// from any other caller (false), but in both cases the only work is FreeNative.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose(bool b) {
			// The two branches do the same thing here. They are kept apart so that managed-only
			// cleanup could be added under the true branch without running it from a finalizer.
			if (b) {
				DisposeManaged();
			} else {
				FreeNative();
			}
		}

		/// <summary>
		/// Public disposal releases the native object through Dispose(true) and then tells the
		/// garbage collector to skip finalization.
		/// </summary>
		public void Dispose() {
			Dispose(true);

			// Tells the garbage collector not to run a finalizer for this object, because the
			// native part has already been released at this point.
			System.GC.SuppressFinalize(this);
		}


		/// <summary>
		/// Returns the maximum size from the shared cache. It goes to native code only when the
		/// cache is still empty (zero or below) or the caller asks for a refresh, and the native
		/// call also receives the refresh flag.
		/// </summary>
		public unsafe int getMaxGroesse(bool bRefresh) {
			// Example: on the first call s_iMaxGroesse is 0, so the native value (say 40) is
			// stored. Later calls with bRefresh false return 40 directly, and a call with bRefresh
			// true reads and stores it again.
			if (s_iMaxGroesse <= 0 || bRefresh) {
				initPtr();

				s_iMaxGroesse = AI_Einstellungen_getMaxGroesse(m_pEinstellungen, bRefresh);
			}
			return s_iMaxGroesse;
		}


		/// <summary>
		/// Cached form: it reads native code only while the shared value is still zero or below.
		/// </summary>
		public int getMaxGroesse() {
			return getMaxGroesse(false);
		}

		/// <summary>
		/// Typical flag accessor. initPtr runs first, then the native getter receives the pointer
		/// and the refresh flag. No result is cached on the managed side, so each call reaches
		/// native code.
		/// </summary>
		public unsafe bool getFedas(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getFedas(m_pEinstellungen, bRefresh);
		}

		/// <summary>
		/// Parameterless overloads throughout this class forward with bRefresh false and leave it
		/// to the native side whether a stored value is reused.
		/// </summary>
		public bool getFedas() {
			return getFedas(false);
		}

		/// <summary>
		/// Same initPtr-then-native pattern as getFedas, returning the native boolean unchanged.
		/// </summary>
		public unsafe bool getEASWrpGleichHISWgrp(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getEASWrpGleichHISWgrp(m_pEinstellungen, bRefresh);
		}

		public bool getEASWrpGleichHISWgrp() {
			return getEASWrpGleichHISWgrp(false);
		}

		/// <summary>
		/// Passes the refresh flag through and returns the native boolean without further checks.
		/// </summary>
		public unsafe bool getMinusBestand(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getMinusBestand(m_pEinstellungen, bRefresh);
		}

		public bool getMinusBestand() {
			return getMinusBestand(false);
		}

		/// <summary>
		/// The native result is cast to char, so the setting comes back as a single character code
		/// rather than a number. Values above 0xFFFF would be truncated by the cast.
		/// </summary>
		public unsafe char getEtiDruck(bool bRefresh) {
			initPtr();

			return (char)AI_Einstellungen_getEtiDruck(m_pEinstellungen, bRefresh);
		}

		/// <summary>
		/// Forwards with bRefresh false and returns the same character code.
		/// </summary>
		public char getEtiDruck() {
			return getEtiDruck(false);
		}

		/// <summary>
		/// This group of position getters takes no refresh flag. Each call runs initPtr and returns
		/// the native integer directly, with no caching here.
		/// </summary>
		public unsafe int getPosInArtNrWarengruppen() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrWarengruppen(m_pEinstellungen);
		}

		/// <summary>
		/// Same pattern as getPosInArtNrWarengruppen, for the Farbe position.
		/// </summary>
		public unsafe int getPosInArtNrFarbe() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrFarbe(m_pEinstellungen);
		}

		public unsafe int getPosInArtNrMaterial() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrMaterial(m_pEinstellungen);
		}

		public unsafe int getPosInArtNrWeite() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrWeite(m_pEinstellungen);
		}

		/// <summary>
		/// No refresh parameter exists, so whatever the native side currently holds is returned.
		/// </summary>
		public unsafe int getPosInArtNrSaison() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrSaison(m_pEinstellungen);
		}

		public unsafe int getPosInArtNrForm() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrForm(m_pEinstellungen);
		}

		public unsafe int getPosInArtNrLief() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrLief(m_pEinstellungen);
		}

		/// <summary>
		/// Last of the PosInArtNr group, and like the others it returns the native integer
		/// uncached.
		/// </summary>
		public unsafe int getPosInArtNrLfdNr() {
			initPtr();

			return AI_Einstellungen_getPosInArtNrLfdNr(m_pEinstellungen);
		}

		/// <summary>
		/// Returns whatever SumZeiFIL returns for this instance; the ARTDAT name is only an alias.
		/// </summary>
		public string SumZeiARTDAT() {
			return SumZeiFIL();
		}

		/// <summary>
		/// initPtr runs on every call, even when the cached string is returned. The native string
		/// is converted only once per instance, and a refresh needs a new instance because this
		/// cache is never cleared.
		/// </summary>
		public unsafe string getSumZeiFIL() {
			initPtr();

			// Null is the marker for "not yet read". If the converted result were null the native
			// read would happen again, but an empty string stays cached.
			if (m_rfstrSumZeiFIL == null) {
				m_rfstrSumZeiFIL = new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSumZeiFIL(m_pEinstellungen)));
			}
			return m_rfstrSumZeiFIL;
		}

		/// <summary>
		/// Alias that shares the per-instance cache of getSumZeiFIL.
		/// </summary>
		public string getSumZeiARTDAT() {
			return getSumZeiFIL();
		}

		/// <summary>
		/// Uncached length getter with no refresh flag.
		/// </summary>
		public unsafe int getLenArtikel_Nr() {
			initPtr();

			return AI_Einstellungen_getLenArtikel_Nr(m_pEinstellungen);
		}

		/// <summary>
		/// Returns the native flag for the given refresh mode; there is no managed cache.
		/// </summary>
		public unsafe bool getAutoUml(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getAutoUml(m_pEinstellungen, bRefresh);
		}

		public bool getAutoUml() {
			return getAutoUml(false);
		}

		/// <summary>
		/// Static convenience form that passes false for the refresh flag to the static overload
		/// that takes one.
		/// </summary>
		public static bool AutoUml() {
			return AutoUml(false);
		}

		/// <summary>
		/// Returns the native integer setting; callers get the raw number and no range checks are
		/// made here.
		/// </summary>
		public unsafe int getKassUml(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getKassUml(m_pEinstellungen, bRefresh);
		}

		public int getKassUml() {
			return getKassUml(false);
		}

		/// <summary>
		/// Static shortcut that forwards with refresh false.
		/// </summary>
		public static int KassUml() {
			return KassUml(false);
		}

		/// <summary>
		/// Same initPtr-then-native pattern, passing the refresh flag through.
		/// </summary>
		public unsafe bool getBestaetUml(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getBestaetUml(m_pEinstellungen, bRefresh);
		}

		public bool getBestaetUml() {
			return getBestaetUml(false);
		}

		/// <summary>
		/// Static shortcut that forwards with refresh false.
		/// </summary>
		public static bool BestaetUml() {
			return BestaetUml(false);
		}

		/// <summary>
		/// The native function returns a number here, not a boolean, so any non-zero value counts
		/// as true. For example, 2 gives true and 0 gives false.
		/// </summary>
		public unsafe bool getBestaetAnf(bool bRefresh) {
			initPtr();

			return (AI_Einstellungen_getBestaetAnf(m_pEinstellungen, bRefresh) != 0);
		}

		public bool getBestaetAnf() {
			return getBestaetAnf(false);
		}

		/// <summary>
		/// Returns the native flag after initPtr, without caching.
		/// </summary>
		public unsafe bool getWindowsUml(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getWindowsUml(m_pEinstellungen, bRefresh);
		}

		public bool getWindowsUml() {
			return getWindowsUml(false);
		}

		/// <summary>
		/// Static shortcut that forwards with refresh false.
		/// </summary>
		public static bool WindowsUml() {
			return WindowsUml(false);
		}

		/// <summary>
		/// Returns the native flag; the refresh flag is passed through unchanged.
		/// </summary>
		public unsafe bool getAnfBar(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getAnfBar(m_pEinstellungen, bRefresh);
		}

		public bool getAnfBar() {
			return getAnfBar(false);
		}

        /// <summary>
        /// Integer setting returned as the native side delivers it.
        /// </summary>
        public unsafe int getPPC_InvImport(bool bRefresh) {
			initPtr();

            return AI_Einstellungen_getPPC_InvImport(m_pEinstellungen, bRefresh);
		}

        public int getPPC_InvImport() {
            return getPPC_InvImport(false);
		}

        /// <summary>
        /// Integer setting read with the same pattern as getPPC_InvImport.
        /// </summary>
        public unsafe int getPPC_WvImport(bool bRefresh) {
			initPtr();

            return AI_Einstellungen_getPPC_WvImport(m_pEinstellungen, bRefresh);
		}

        public int getPPC_WvImport() {
            return getPPC_WvImport(false);
		}

		/// <summary>
		/// Flag getter that forwards the refresh request to native code.
		/// </summary>
		public unsafe bool getLagerortErweitert(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLagerortErweitert(m_pEinstellungen, bRefresh);
		}

		public bool getLagerortErweitert() {
			return getLagerortErweitert(false);
		}

		/// <summary>
		/// Flag getter with the same refresh forwarding as getLagerortErweitert.
		/// </summary>
		public unsafe bool getLagerortErweitertVirtuell(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLagerortErweitertVirtuell(m_pEinstellungen, bRefresh);
		}

		public bool getLagerortErweitertVirtuell() {
			return getLagerortErweitertVirtuell(false);
		}


		/// <summary>
		/// This is the first of the length settings for the storage-location fields (Fil, Etage,
		/// Gang, Regal, Fach). Each returns the native integer for its part and none of them is
		/// cached here.
		/// </summary>
		public unsafe int getLenLagerortFil(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenLagerortFil(m_pEinstellungen, bRefresh);
		}

		public int getLenLagerortFil() {
			return getLenLagerortFil(false);
		}


		/// <summary>
		/// Length for the Etage part, read on every call.
		/// </summary>
		public unsafe int getLenLagerortEtage(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenLagerortEtage(m_pEinstellungen, bRefresh);
		}

		public int getLenLagerortEtage() {
			return getLenLagerortEtage(false);
		}

		/// <summary>
		/// Length for the Gang part, read on every call.
		/// </summary>
		public unsafe int getLenLagerortGang(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenLagerortGang(m_pEinstellungen, bRefresh);
		}

		public int getLenLagerortGang() {
			return getLenLagerortGang(false);
		}

		/// <summary>
		/// Length for the Regal part, read on every call.
		/// </summary>
		public unsafe int getLenLagerortRegal(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenLagerortRegal(m_pEinstellungen, bRefresh);
		}

		public int getLenLagerortRegal() {
			return getLenLagerortRegal(false);
		}

		/// <summary>
		/// Length for the Fach part, read on every call.
		/// </summary>
		public unsafe int getLenLagerortFach(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenLagerortFach(m_pEinstellungen, bRefresh);
		}

		public int getLenLagerortFach() {
			return getLenLagerortFach(false);
		}

		/// <summary>
		/// Like getEtiDruck, the native value is cast to char so the mode comes back as a character
		/// code.
		/// </summary>
		public unsafe char getLagerortModus(bool bRefresh) {
			initPtr();

			return (char)AI_Einstellungen_getLagerortModus(m_pEinstellungen, bRefresh);
		}

		public char getLagerortModus() {
			return getLagerortModus(false);
		}

		/// <summary>
		/// Reads the flag that setWindowsInventur writes.
		/// </summary>
		public unsafe bool getWindowsInventur(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getWindowsInventur(m_pEinstellungen, bRefresh);
		}

		public bool getWindowsInventur() {
			return getWindowsInventur(false);
		}

		/// <summary>
		/// Writes the flag through native code and returns the native success result. This class
		/// does not check that value or update any cache.
		/// </summary>
		public unsafe bool setWindowsInventur(bool bWinInv) {
			initPtr();

			return AI_Einstellungen_setWindowsInventur(m_pEinstellungen, bWinInv);
		}

		/// <summary>
		/// Day and month are handed to native code in one call, with no range checks on the managed
		/// side, so validation, if any, is left to the native function. The returned boolean is the
		/// native result.
		/// </summary>
		public unsafe bool setBilanzStichtag(int iTag, int iMonat) {
			initPtr();

			return AI_Einstellungen_setBilanzStichtag(m_pEinstellungen, iTag, iMonat);
		}

		/// <summary>
		/// Forwards with refresh false to the overload that takes the flag.
		/// </summary>
		public int getBilanzStichtagDay() {
			return getBilanzStichtagDay(false);
		}

		/// <summary>
		/// Forwards with refresh false, as for the day.
		/// </summary>
		public int getBilanzStichtagMonth() {
			return getBilanzStichtagMonth(false);
		}

		/// <summary>
		/// Static access to the balance date parts that needs no instance from the caller. Each get
		/// or set builds a new instance, which runs initPtr in its constructor, uses it once and
		/// then frees its native part.
		/// </summary>
		public static int BilanzStichtagDay {
			get {
				var p = new AI_Einstellungen();

                int iTag;
                // Reads through the parameterless getter, so the value is requested with refresh
                // false.
                iTag = p.getBilanzStichtagDay();
                // FreeNative is called directly rather than Dispose, so the instance is not passed
                // to GC.SuppressFinalize.
                p.FreeNative();
				return iTag;
			}
			set {
                // Writes only the day through setBilanzStichtagDay and leaves the month to
                // whatever that method keeps.
                var p = new AI_Einstellungen();

				p.setBilanzStichtagDay(value);

				p.FreeNative();
			}
		}

		/// <summary>
		/// Same lifecycle as BilanzStichtagDay: one temporary instance per get or set, freed right
		/// after use.
		/// </summary>
		public static int BilanzStichtagMonth {
			get {
				var p = new AI_Einstellungen();
				
                int iMonat;
                iMonat = p.getBilanzStichtagMonth();
                p.FreeNative();
				return iMonat;
			}
			set {
                var p = new AI_Einstellungen();

				// Only the month is written, through setBilanzStichtagMonth.
				p.setBilanzStichtagMonth(value);
				
                p.FreeNative();
			}
		}

		/// <summary>
		/// Reads the warning limit that setMaxBilanzStichtagWarnung writes.
		/// </summary>
		public unsafe int getMaxBilanzStichtagWarnung(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getMaxBilanzStichtagWarnung(m_pEinstellungen, bRefresh);
		}

		public int getMaxBilanzStichtagWarnung() {
			return getMaxBilanzStichtagWarnung(false);
		}

		/// <summary>
		/// The day count goes to native code unchecked, so zero or negative values reach the native
		/// setter as they are.
		/// </summary>
		public unsafe bool setMaxBilanzStichtagWarnung(int iAnzTage) {
			initPtr();

			return AI_Einstellungen_setMaxBilanzStichtagWarnung(m_pEinstellungen, iAnzTage);
		}

		/// <summary>
		/// Reads the schema number that setInvBewSchema writes.
		/// </summary>
		public unsafe int getInvBewSchema(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getInvBewSchema(m_pEinstellungen, bRefresh);
		}

		public int getInvBewSchema() {
			return getInvBewSchema(false);
		}

		/// <summary>
		/// Writes the schema number and returns the native success result.
		/// </summary>
		public unsafe bool setInvBewSchema(int iSchema) {
			initPtr();

			return AI_Einstellungen_setInvBewSchema(m_pEinstellungen, iSchema);
		}

		/// <summary>
		/// Reads the flag written by setInvMisch.
		/// </summary>
		public unsafe bool getInvMisch(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getInvMisch(m_pEinstellungen, bRefresh);
		}

		public bool getInvMisch() {
			return getInvMisch(false);
		}

		/// <summary>
		/// Writes the flag; the parameter name differs from the getter but both address the
		/// InvMisch setting.
		/// </summary>
		public unsafe bool setInvMisch(bool bEkMisch) {
			initPtr();

			return AI_Einstellungen_setInvMisch(m_pEinstellungen, bEkMisch);
		}

		/// <summary>
		/// Floating-point setting read from native code with the refresh flag.
		/// </summary>
		public unsafe double getInvRohG(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getInvRohG(m_pEinstellungen, bRefresh);
		}

		public double getInvRohG() {
			return getInvRohG(false);
		}

		/// <summary>
		/// Writes the double unchanged and returns the native success result.
		/// </summary>
		public unsafe bool setInvRohG(double dInvRohG) {
			initPtr();

			return AI_Einstellungen_setInvRohG(m_pEinstellungen, dInvRohG);
		}

		/// <summary>
		/// Reads the day count that setReklTage writes.
		/// </summary>
		public unsafe int getReklTage(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getReklTage(m_pEinstellungen, bRefresh);
		}

		public int getReklTage() {
			return getReklTage(false);
		}

		/// <summary>
		/// Passes the day count as given; no bounds are applied here.
		/// </summary>
		public unsafe bool setReklTage(int iReklTage) {
			initPtr();

			return AI_Einstellungen_setReklTage(m_pEinstellungen, iReklTage);
		}

        /// <summary>
        /// Forwards with refresh false to the overload taking the flag, which returns the array.
        /// </summary>
        public string[] getStockMngWVArten() {
            return getStockMngWVArten(false);
        }

        /// <summary>
        /// The StockMng accessors from here to getStockMngBestKorrTxt call native code without
        /// initPtr. They depend on the pointer having been prepared by the constructor or an
        /// earlier accessor, so freeing the native part and then calling them hands the freed
        /// pointer to native code.
        /// </summary>
        public unsafe int getStockMngDiffMakeWV(bool bRefresh) {
			return AI_Einstellungen_getStockMngDiffMakeWV(m_pEinstellungen, bRefresh);
		}

		public int getStockMngDiffMakeWV() {
			return getStockMngDiffMakeWV(false);
		}

		/// <summary>
		/// Writes the mode number without initPtr, relying on the pointer that is already set.
		/// </summary>
		public unsafe bool setStockMngDiffMakeWV(int iModus) {
			return AI_Einstellungen_setStockMngDiffMakeWV(m_pEinstellungen, iModus);
		}

		/// <summary>
		/// Reads the flag without initPtr, as for the other StockMng accessors.
		/// </summary>
		public unsafe bool getStockMngDiffUmlWV(bool bRefresh) {
			return AI_Einstellungen_getStockMngDiffUmlWV(m_pEinstellungen, bRefresh);
		}

		public bool getStockMngDiffUmlWV() {
			return getStockMngDiffUmlWV(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setStockMngDiffUmlWV(bool bUmlagern) {
			return AI_Einstellungen_setStockMngDiffUmlWV(m_pEinstellungen, bUmlagern);
		}

		/// <summary>
		/// Reads the print flag without initPtr.
		/// </summary>
		public unsafe bool getStockMngDiffPrintWV(bool bRefresh) {
			return AI_Einstellungen_getStockMngDiffPrintWV(m_pEinstellungen, bRefresh);
		}

		public bool getStockMngDiffPrintWV() {
			return getStockMngDiffPrintWV(false);
		}

		/// <summary>
		/// Writes the print flag and returns the native success result.
		/// </summary>
		public unsafe bool setStockMngDiffPrintWV(bool bPrint) {
			return AI_Einstellungen_setStockMngDiffPrintWV(m_pEinstellungen, bPrint);
		}

		/// <summary>
		/// The native text goes through NativeCode.ByteArrayToCString and then into a new string,
		/// and this happens again on every call.
		/// </summary>
		public unsafe string getStockMngBestKorrTxt(bool bRefresh) {
			return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getStockMngBestKorrTxt(m_pEinstellungen, bRefresh)));
		}

		public string getStockMngBestKorrTxt() {
			return getStockMngBestKorrTxt(false);
		}

        /// <summary>
        /// Static forward that adds false as the last argument; the ISO code and country text come
        /// back through the out parameters of the overload.
        /// </summary>
        public static bool ErmittleLandISO(string strLand, out string strISO, out string strLandText) {
			return ErmittleLandISO(strLand, out strISO, out strLandText, false);
		}

		/// <summary>
		/// Same forwarding for the two-letter country code variant.
		/// </summary>
		public static bool ErmittleLandISO_Alpha2(string strLkz, out string strISO, out string strLandText) {
			return ErmittleLandISO_Alpha2(strLkz, out strISO, out strLandText, false);
		}

		/// <summary>
		/// Same forwarding for the three-letter country code variant.
		/// </summary>
		public static bool ErmittleLandISO_Alpha3(string strLkz, out string strISO, out string strLandText) {
			return ErmittleLandISO_Alpha3(strLkz, out strISO, out strLandText, false);
		}

        /// <summary>
        /// Reverse lookup from an ISO code, forwarded with false as the extra argument.
        /// </summary>
        public static string ErmittleLandAusISO(string strISO) {
            return ErmittleLandAusISO(strISO, false);
        }

		/// <summary>
		/// Flag getter with the usual initPtr-then-native pattern.
		/// </summary>
		public unsafe bool getGSAG(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getGSAG(m_pEinstellungen, bRefresh);
		}

		public bool getGSAG() {
			return getGSAG(false);
		}

		/// <summary>
		/// Reads the flag that setZebraCH writes.
		/// </summary>
		public unsafe bool getZebraCH(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getZebraCH(m_pEinstellungen, bRefresh);
		}

		public bool getZebraCH() {
			return getZebraCH(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setZebraCH(bool bZebraCH) {
			initPtr();

			return AI_Einstellungen_setZebraCH(m_pEinstellungen, bZebraCH);
		}

		/// <summary>
		/// Reads the flag that setSalamander writes.
		/// </summary>
		public unsafe bool getSalamander(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getSalamander(m_pEinstellungen, bRefresh);
		}

		public bool getSalamander() {
			return getSalamander(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setSalamander(bool bSalamander) {
			initPtr();

			return AI_Einstellungen_setSalamander(m_pEinstellungen, bSalamander);
		}

		/// <summary>
		/// Reads the flag that setOptica writes.
		/// </summary>
		public unsafe bool getOptica(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getOptica(m_pEinstellungen, bRefresh);
		}

		public bool getOptica() {
			return getOptica(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setOptica(bool bOpticaSystem) {
			initPtr();

			return AI_Einstellungen_setOptica(m_pEinstellungen, bOpticaSystem);
		}

		/// <summary>
		/// Returns the year as a plain integer from native code.
		/// </summary>
		public unsafe int getAbschlussJahr(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getAbschlussJahr(m_pEinstellungen, bRefresh);
		}

		public int getAbschlussJahr() {
			return getAbschlussJahr(false);
		}

		/// <summary>
		/// Returns the month as a plain integer from native code, uncached.
		/// </summary>
		public unsafe int getAbschlussMonat(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getAbschlussMonat(m_pEinstellungen, bRefresh);
		}
		public int getAbschlussMonat() {
			return getAbschlussMonat(false);
		}

		/// <summary>
		/// Returns the value of the LenKundenNr member, so it follows whatever rules that member
		/// has.
		/// </summary>
		public int getLenKundenNr() {
			return LenKundenNr;
		}

		/// <summary>
		/// Lazily cached with no way to refresh. The native call is always made with refresh false,
		/// and the result is stored in the shared field for all instances.
		/// </summary>
		public unsafe int getPersonalLen() {
			// Zero or below counts as unloaded. A setup that really yields 0 therefore causes a
			// native call every time.
			if (s_iPersonalLen <= 0) {
				initPtr();

				s_iPersonalLen = AI_Einstellungen_getPersonalLen(m_pEinstellungen, false);
			}

			return s_iPersonalLen;
		}

		/// <summary>
		/// Same lazy shared cache as getPersonalLen, but the native function takes no refresh
		/// argument at all.
		/// </summary>
		public unsafe int getArtikelLen() {
			if (s_iArtikelLen <= 0) {
				initPtr();

				s_iArtikelLen = AI_Einstellungen_getArtikelLen(m_pEinstellungen);
			}

			return s_iArtikelLen;
		}

		/// <summary>
		/// Same lazy shared cache, read with refresh false.
		/// </summary>
		public unsafe int getFilialLen() {
			if (s_iFilialLen <= 0) {
				initPtr();

				s_iFilialLen = AI_Einstellungen_getFilialLen(m_pEinstellungen, false);
			}

			return s_iFilialLen;
		}

		/// <summary>
		/// Returns the configured order branch number, uncached.
		/// </summary>
		public unsafe int getFestBestellFiliale(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getFestBestellFiliale(m_pEinstellungen, bRefresh);
		}

		public int getFestBestellFiliale() {
			return getFestBestellFiliale(false);
		}

		/// <summary>
		/// Returns the dispatch branch number, uncached.
		/// </summary>
		public unsafe int getVersandFiliale(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVersandFiliale(m_pEinstellungen, bRefresh);
		}

		public int getVersandFiliale() {
			return getVersandFiliale(false);
		}

		/// <summary>
		/// Returns the dispatch store number, uncached.
		/// </summary>
		public unsafe int getVersandLager(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVersandLager(m_pEinstellungen, bRefresh);
		}

		public int getVersandLager() {
			return getVersandLager(false);
		}

		/// <summary>
		/// The string is rebuilt from the native bytes on each call, and the refresh flag is
		/// forwarded.
		/// </summary>
		public unsafe string getSystemland(bool bRefresh) {
			initPtr();

			return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSystemland(m_pEinstellungen, bRefresh)));
		}

		public string getSystemland() {
			return getSystemland(false);
		}

		/// <summary>
		/// Unlike the cached lengths, the currency is read from native code on every call and is
		/// not stored.
		/// </summary>
		public unsafe string getWaehrung() {
			string strWaehrung = null;
		  
			initPtr();
			strWaehrung = new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getWaehrung(m_pEinstellungen)));
			// The value is upper-cased with the current culture, so for example "eur" is returned
			// as "EUR".
			strWaehrung = strWaehrung.ToUpper();

			return strWaehrung;
		}

		/// <summary>
		/// Flag getter with the usual pattern.
		/// </summary>
		public unsafe bool getEVUS(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getEVUS(m_pEinstellungen, bRefresh);
		}

		public bool getEVUS() {
			return getEVUS(false);
		}

		/// <summary>
		/// Flag getter with the usual pattern.
		/// </summary>
		public unsafe bool getSammelArtikel(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getSammelArtikel(m_pEinstellungen, bRefresh);
		}

		public bool getSammelArtikel() {
			return getSammelArtikel(false);
		}

		/// <summary>
		/// Branch number returned as an integer, uncached.
		/// </summary>
		public unsafe int getSammelFiliale(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getSammelFiliale(m_pEinstellungen, bRefresh);
		}

		public int getSammelFiliale() {
			return getSammelFiliale(false);
		}

		/// <summary>
		/// Flag getter with the usual pattern.
		/// </summary>
		public unsafe bool getRedProtFuehren(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getRedProtFuehren(m_pEinstellungen, bRefresh);
		}

		public bool getRedProtFuehren() {
			return getRedProtFuehren(false);
		}

		/// <summary>
		/// Has no refresh parameter; the native call always receives false.
		/// </summary>
		public unsafe int getStation() {
			initPtr();

			return AI_Einstellungen_getStation(m_pEinstellungen, false);
		}

		/// <summary>
		/// Returns the article mask, optionally converted for a mask control whose digit
		/// placeholder is 9. Without the flag the native mask comes back unchanged.
		/// </summary>
		public string getArtikelMaske(bool bInfragistics) {
			string strResult = null;

			strResult = getArtikelMaske();
			if (bInfragistics) {
				// Example: "###.###" becomes "999-999" after both replacements. Only '#' and '.'
				// are changed, and all other characters stay as they are.
				strResult = strResult.Replace("#", "9");
				strResult = strResult.Replace(".", "-");
			}

			return strResult;
		}

		/// <summary>
		/// Reads the mask from native code on each call, with no refresh flag and no caching.
		/// </summary>
		public unsafe string getArtikelMaske() {
			initPtr();

			return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getArtikelMaske(m_pEinstellungen)));
		}

		/// <summary>
		/// Read-only property form of getArtikelMaske, returning the unconverted mask.
		/// </summary>
		public string ArtikelMaske {
		  get {
		    return getArtikelMaske();
		  }
		}

		/// <summary>
		/// Lazy shared cache, filled with refresh false the first time it is needed.
		/// </summary>
		public unsafe int getISWargrpLen() {
			if (s_iISWargrpLen <= 0) {
				initPtr();

				s_iISWargrpLen = AI_Einstellungen_getISWargrpLen(m_pEinstellungen, false);
			}

			return s_iISWargrpLen;
		}

		/// <summary>
		/// Lazy shared cache with the same zero-means-unloaded rule.
		/// </summary>
		public unsafe int getISFarbeLen() {
			if (s_iISFarbeLen <= 0) {
				initPtr();

				s_iISFarbeLen = AI_Einstellungen_getISFarbeLen(m_pEinstellungen, false);
			}

			return s_iISFarbeLen;
		}

		/// <summary>
		/// Lazy shared cache with the same zero-means-unloaded rule.
		/// </summary>
		public unsafe int getISMaterialLen() {
			if (s_iISMaterialLen <= 0) {
				initPtr();

				s_iISMaterialLen = AI_Einstellungen_getISMaterialLen(m_pEinstellungen, false);
			}

			return s_iISMaterialLen;
		}

		/// <summary>
		/// Lazy shared cache, read once per process unless the native value is zero or below.
		/// </summary>
		public unsafe int getISMaxArtikel() {
			if (s_iISMaxArtikel <= 0) {
				initPtr();

				s_iISMaxArtikel = AI_Einstellungen_getISMaxArtikel(m_pEinstellungen, false);
			}
			return s_iISMaxArtikel;
		}

		/// <summary>
		/// Flag getter with the usual pattern.
		/// </summary>
		public unsafe bool getDispoDatum(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getDispoDatum(m_pEinstellungen, bRefresh);
		}

		public bool getDispoDatum() {
			return getDispoDatum(false);
		}

		/// <summary>
		/// Selects the VAT rate getter by number. Only 1 and 2 are recognised, and any other
		/// number, including 0 or 3, returns 0.0 without touching native code.
		/// </summary>
		public double getUmsatzSteuer(int iSteuerSatz, bool bRefresh) {
			double dblUmsatzSteuer = 0;

			// Example: iSteuerSatz 2 calls getUmsatzSteuer2 with the same refresh flag and returns
			// its value.
			switch (iSteuerSatz) {
				case 1:
					dblUmsatzSteuer = getUmsatzSteuer1(bRefresh);
					break;
				case 2:
					dblUmsatzSteuer = getUmsatzSteuer2(bRefresh);
					break;
			}
			// Still 0 when the number matched no case.
			return dblUmsatzSteuer;
		}

		/// <summary>
		/// Forwards with refresh false to the selecting overload.
		/// </summary>
		public double getUmsatzSteuer(int iSteuerSatz) {
			return getUmsatzSteuer(iSteuerSatz, false);
		}

		/// <summary>
		/// Reads the first rate directly from native code.
		/// </summary>
		public unsafe double getUmsatzSteuer1(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getUmsatzSteuer1(m_pEinstellungen, bRefresh);
		}

		public double getUmsatzSteuer1() {
			return getUmsatzSteuer1(false);
		}

		/// <summary>
		/// Reads the second rate directly from native code.
		/// </summary>
		public unsafe double getUmsatzSteuer2(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getUmsatzSteuer2(m_pEinstellungen, bRefresh);
		}

		public double getUmsatzSteuer2() {
			return getUmsatzSteuer2(false);
		}

		/// <summary>
		/// The parameter is named for reading from file, but it fills the same argument slot that
		/// other getters use for the refresh flag.
		/// </summary>
		public unsafe int getLenLiefNr(bool bAusDatei) {
			initPtr();

			return AI_Einstellungen_getLenLiefNr(m_pEinstellungen, bAusDatei);
		}

		public int getLenLiefNr() {
			return getLenLiefNr(false);
		}

		/// <summary>
		/// Length getter with a refresh flag and no caching.
		/// </summary>
		public unsafe int getLenWarenGrpNr(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenWarenGrpNr(m_pEinstellungen, bRefresh);
		}

		public int getLenWarenGrpNr() {
			return getLenWarenGrpNr(false);
		}

		/// <summary>
		/// Length getter with a refresh flag and no caching.
		/// </summary>
		public unsafe int getLenEASWarenGrpNr(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getLenEASWarenGrpNr(m_pEinstellungen, bRefresh);
		}

		public int getLenEASWarenGrpNr() {
			return getLenEASWarenGrpNr(false);
		}

		/// <summary>
		/// The Len and Anz getters from here to getMaxAnzFilialen take no refresh flag. Each runs
		/// initPtr and returns the native integer as it is.
		/// </summary>
		public unsafe int getLenFarbNr() {
			initPtr();

			return AI_Einstellungen_getLenFarbNr(m_pEinstellungen);
		}

		/// <summary>
		/// Count getter with no refresh flag, uncached.
		/// </summary>
		public unsafe int getAnzFarben() {
			initPtr();

			return AI_Einstellungen_getAnzFarben(m_pEinstellungen);
		}

		public unsafe int getLenSaisonNr() {
			initPtr();

			return AI_Einstellungen_getLenSaisonNr(m_pEinstellungen);
		}

		public unsafe int getAnzSaisons() {
			initPtr();

			return AI_Einstellungen_getAnzSaisons(m_pEinstellungen);
		}

		public unsafe int getLenArtikelArtenNr() {
			initPtr();

			return AI_Einstellungen_getLenArtikelArtenNr(m_pEinstellungen);
		}

		public unsafe int getAnzArtikelArten() {
			initPtr();

			return AI_Einstellungen_getAnzArtikelArten(m_pEinstellungen);
		}

		public unsafe int getLenFormNr() {
			initPtr();

			return AI_Einstellungen_getLenFormNr(m_pEinstellungen);
		}

		public unsafe int getAnzFormen() {
			initPtr();

			return AI_Einstellungen_getAnzFormen(m_pEinstellungen);
		}

		/// <summary>
		/// Count getter with no refresh flag, uncached.
		/// </summary>
		public unsafe int getAnzGroessengang() {
			initPtr();
			return AI_Einstellungen_getAnzGroessengang(m_pEinstellungen);
		}

		public unsafe int getLenMaterialNr() {
			initPtr();

			return AI_Einstellungen_getLenMaterialNr(m_pEinstellungen);
		}

		public unsafe int getAnzMaterial() {
			initPtr();

			return AI_Einstellungen_getAnzMaterial(m_pEinstellungen);
		}

		public unsafe int getLenPreisklNr() {
			initPtr();

			return AI_Einstellungen_getLenPreisklNr(m_pEinstellungen);
		}

		public unsafe int getAnzPreisklassen() {
			initPtr();

			return AI_Einstellungen_getAnzPreisklassen(m_pEinstellungen);
		}

		/// <summary>
		/// Count getter with no refresh flag, uncached.
		/// </summary>
		public unsafe int getAnzVertSchl() {
			initPtr();

			return AI_Einstellungen_getAnzVertSchl(m_pEinstellungen);
		}

		public unsafe int getLenWeiteNr() {
			initPtr();

			return AI_Einstellungen_getLenWeiteNr(m_pEinstellungen);
		}

		public unsafe int getAnzWeiten() {
			initPtr();

			return AI_Einstellungen_getAnzWeiten(m_pEinstellungen);
		}

		public unsafe int getLenZielgrpNr() {
			initPtr();

			return AI_Einstellungen_getLenZielgrpNr(m_pEinstellungen);
		}

		public unsafe int getLenKassenNr() {
			initPtr();

			return AI_Einstellungen_getLenKassenNr(m_pEinstellungen);
		}

		/// <summary>
		/// Upper limit on branches as reported by native code, uncached.
		/// </summary>
		public unsafe int getMaxAnzFilialen() {
			initPtr();

			return AI_Einstellungen_getMaxAnzFilialen(m_pEinstellungen);
		}

    /// <summary>
    /// The VirtuellBestand flags each follow the usual pattern: initPtr, then the native getter
    /// with the refresh flag, with no caching.
    /// </summary>
    public unsafe bool getVirtuellBestandVersand(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandVersand(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandVersand() {
			return getVirtuellBestandVersand(false);
		}

    /// <summary>
    /// Same pattern as getVirtuellBestandVersand for the Anforderung variant.
    /// </summary>
    public unsafe bool getVirtuellBestandVersandAnforderung(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandVersandAnforderung(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandVersandAnforderung() {
			return getVirtuellBestandVersandAnforderung(false);
		}

    /// <summary>
    /// Same pattern for the Kundenauswahl variant.
    /// </summary>
    public unsafe bool getVirtuellBestandKundenauswahl(bool bRefresh) {
			initPtr();
			return AI_Einstellungen_getVirtuellBestandKundenauswahl(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandKundenauswahl() {
			return getVirtuellBestandKundenauswahl(false);
		}

    /// <summary>
    /// Same pattern for the OnlineVerkauf variant.
    /// </summary>
    public unsafe bool getVirtuellBestandOnlineVerkauf(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandOnlineVerkauf(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandOnlineVerkauf() {
			return getVirtuellBestandOnlineVerkauf(false);
		}

    public unsafe bool getVirtuellBestandOnlineWE(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandOnlineWE(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandOnlineWE() {
			return getVirtuellBestandOnlineWE(false);
		}

    public unsafe bool getVirtuellBestandOnlineWV(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandOnlineWV(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandOnlineWV() {
			return getVirtuellBestandOnlineWV(false);
		}

    public unsafe bool getVirtuellBestandAnforderungen(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getVirtuellBestandAnforderungen(m_pEinstellungen, bRefresh);
		}

		public bool getVirtuellBestandAnforderungen() {
			return getVirtuellBestandAnforderungen(false);
		}

		/// <summary>
		/// Flag getter with the usual pattern.
		/// </summary>
		public unsafe bool getClearingCenterExport(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getClearingCenterExport(m_pEinstellungen, bRefresh);
		}

		public bool getClearingCenterExport() {
			return getClearingCenterExport(false);
		}

    /// <summary>
    /// Reads the flag that setHTMLShopText writes.
    /// </summary>
    public unsafe bool getHTMLShopText(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getHTMLShopText(m_pEinstellungen, bRefresh);
		}

		public bool getHTMLShopText() {
			return getHTMLShopText(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setHTMLShopText(bool bWert) {
			initPtr();

			return AI_Einstellungen_setHTMLShopText(m_pEinstellungen, bWert);
		}

    /// <summary>
    /// Reads the flag that setBLACKOUT writes.
    /// </summary>
    public unsafe bool getBLACKOUT(bool bRefresh) {
			initPtr();

			return AI_Einstellungen_getBLACKOUT(m_pEinstellungen, bRefresh);
		}

		public bool getBLACKOUT() {
			return getBLACKOUT(false);
		}

		/// <summary>
		/// Writes the flag and returns the native success result.
		/// </summary>
		public unsafe bool setBLACKOUT(bool bWert) {
			initPtr();

			return AI_Einstellungen_setBLACKOUT(m_pEinstellungen, bWert);
		}

    /// <summary>
    /// The extra flag is passed as the third native argument. The overloads below always pass false
    /// for it.
    /// </summary>
    public unsafe int getMaxILNLieferanten(bool bRefresh, bool bLizenz) {
        initPtr();

        return AI_Einstellungen_getMaxILNLieferanten(m_pEinstellungen, bRefresh,
                                                     bLizenz);
    }

    /// <summary>
    /// Same as the three-argument form with the license flag fixed to false.
    /// </summary>
    public unsafe int getMaxILNLieferanten(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getMaxILNLieferanten(m_pEinstellungen, bRefresh,
                                                     false);
    }

	/// <summary>
	/// Both flags false.
	/// </summary>
	public int getMaxILNLieferanten() {
        return getMaxILNLieferanten(false);
	}

    /// <summary>
    /// Converts the native boolean into 1 for true and 0 for false. Callers therefore get an int
    /// status, not the stored limit.
    /// </summary>
    public unsafe int setMaxILNLieferanten(int iWert) {
      initPtr();

      return (AI_Einstellungen_setMaxILNLieferanten(m_pEinstellungen, iWert)
              == true ? 1 : 0);
    }

    /// <summary>
    /// Reads the flag that setUniversalImport writes.
    /// </summary>
    public unsafe bool getUniversalImport(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getUniversalImport(m_pEinstellungen, bRefresh);
    }

    public bool getUniversalImport() {
        return getUniversalImport(false);
    }

    /// <summary>
    /// Writes the flag and returns the native success result.
    /// </summary>
    public unsafe bool setUniversalImport(bool bWert) {
        initPtr();

        return AI_Einstellungen_setUniversalImport(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// The UniversalImport variants (ECC, DCC, DCC via SPoCC, SPoCC) each have a getter and a
    /// setter that follow the same initPtr-then-native pattern.
    /// </summary>
    public unsafe bool getUniversalImportECC(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getUniversalImportECC(m_pEinstellungen,
                                                      bRefresh);
    }

    public bool getUniversalImportECC() {
        return getUniversalImportECC(false);
    }

    public unsafe bool setUniversalImportECC(bool bWert) {
        initPtr();

        return AI_Einstellungen_setUniversalImportECC(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Reads the DCC variant flag.
    /// </summary>
    public unsafe bool getUniversalImportDCC(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getUniversalImportDCC(m_pEinstellungen, bRefresh);
    }

    public bool getUniversalImportDCC() {
        return getUniversalImportDCC(false);
    }

    public unsafe bool setUniversalImportDCC(bool bWert) {
        initPtr();

        return AI_Einstellungen_setUniversalImportDCC(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Reads the DCC via SPoCC variant flag.
    /// </summary>
    public unsafe bool getUniversalImportDCCviaSPoCC(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getUniversalImportDCCviaSPoCC(m_pEinstellungen,
                                                              bRefresh);
    }

    public bool getUniversalImportDCCviaSPoCC() {
        return getUniversalImportDCCviaSPoCC(false);
    }

    public unsafe bool setUniversalImportDCCviaSPoCC(bool bWert) {
        initPtr();

        return AI_Einstellungen_setUniversalImportDCCviaSPoCC(m_pEinstellungen,
                                                              bWert);
    }

    /// <summary>
    /// Reads the SPoCC variant flag.
    /// </summary>
    public unsafe bool getUniversalImportSPoCC(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getUniversalImportSPoCC(m_pEinstellungen,
                                                        bRefresh);
    }

    public bool getUniversalImportSPoCC() {
        return getUniversalImportSPoCC(false);
    }

    public unsafe bool setUniversalImportSPoCC(bool bWert) {
        initPtr();

        return AI_Einstellungen_setUniversalImportSPoCC(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Reads the flag that setSPoCCGGBestimmen writes.
    /// </summary>
    public unsafe bool getSPoCCGGBestimmen(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCGGBestimmen(m_pEinstellungen, bRefresh);
    }

    public bool getSPoCCGGBestimmen() {
        return getSPoCCGGBestimmen(false);
    }

    public unsafe bool setSPoCCGGBestimmen(bool bWert) {
        initPtr();

        return AI_Einstellungen_setSPoCCGGBestimmen(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Reads the flag that setSPoCCArtikelEingabe writes.
    /// </summary>
    public unsafe bool getSPoCCArtikelEingabe(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCArtikelEingabe(m_pEinstellungen, bRefresh);
    }

    public bool getSPoCCArtikelEingabe() {
        return getSPoCCArtikelEingabe(false);
    }

    public unsafe bool setSPoCCArtikelEingabe(bool bWert) {
        initPtr();

        return AI_Einstellungen_setSPoCCArtikelEingabe(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Returns the quality setting as the native integer.
    /// </summary>
    public unsafe int getSPoCCVorschauQualitaet(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCVorschauQualitaet(m_pEinstellungen,
                                                          bRefresh);
    }

    public int getSPoCCVorschauQualitaet() {
        return getSPoCCVorschauQualitaet(false);
    }

    /// <summary>
    /// Like setMaxILNLieferanten, this returns 1 or 0 for the native success result rather than the
    /// quality value.
    /// </summary>
    public unsafe int setSPoCCVorschauQualitaet(int iWert) {
      initPtr();

      return (AI_Einstellungen_setSPoCCVorschauQualitaet(m_pEinstellungen,
                                                         iWert) == true ? 1 : 0);
    }

    /// <summary>
    /// Reads the flag that setSPoCCWWSBildVerwenden writes.
    /// </summary>
    public unsafe bool getSPoCCWWSBildVerwenden(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCWWSBildVerwenden(m_pEinstellungen,
                                                         bRefresh);
    }

    public bool getSPoCCWWSBildVerwenden() {
        return getSPoCCWWSBildVerwenden(false);
    }

    public unsafe bool setSPoCCWWSBildVerwenden(bool bWert) {
        initPtr();

        return AI_Einstellungen_setSPoCCWWSBildVerwenden(m_pEinstellungen, bWert);
    }

    /// <summary>
    /// Reads the flag that setSPoCCBilderUeberschreiben writes.
    /// </summary>
    public unsafe bool getSPoCCBilderUeberschreiben(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBilderUeberschreiben(m_pEinstellungen,
                                                             bRefresh);
    }

    public bool getSPoCCBilderUeberschreiben() {
        return getSPoCCBilderUeberschreiben(false);
    }

    public unsafe bool setSPoCCBilderUeberschreiben(bool bWert) {
        initPtr();

        return AI_Einstellungen_setSPoCCBilderUeberschreiben(m_pEinstellungen,
                                                               bWert);
    }

    /// <summary>
    /// Reads the flag that setAnzeigeHerstellerbestand writes.
    /// </summary>
    public unsafe bool getAnzeigeHerstellerbestand(bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getAnzeigeHerstellerbestand(m_pEinstellungen,
                                                            bRefresh);
    }

    public bool getAnzeigeHerstellerbestand() {
        return getAnzeigeHerstellerbestand(false);
    }

    public unsafe bool setAnzeigeHerstellerbestand(bool bWert) {
        initPtr();

        return AI_Einstellungen_setAnzeigeHerstellerbestand(m_pEinstellungen,
                                                            bWert);
    }

    /// <summary>
    /// Static forward with refresh false, returning the string array of the overload.
    /// </summary>
    public static string[] getSPoCCBildAufgabeDieseBilder(int iAufgabeNr) {
		return getSPoCCBildAufgabeDieseBilder(iAufgabeNr, false);
	}

    /// <summary>
    /// Static forward with refresh false, returning the string array of the overload.
    /// </summary>
    public static string[] getSPoCCBildAufgabeZuordnungen(int iAufgabeNr) {
        return getSPoCCBildAufgabeZuordnungen(iAufgabeNr, false);
    }

    /// <summary>
    /// Per-task accessors from here on take the task number as their key. Each pair has its own
    /// body, with the one-argument form passing false instead of delegating to the two-argument
    /// form.
    /// </summary>
    public unsafe string getSPoCCBildAufgabeName(int iAufgabeNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeName(m_pEinstellungen,
                                                                                                 iAufgabeNr,
                                                                                                 bRefresh)));
    }

    /// <summary>
    /// Same native call as above with refresh fixed to false.
    /// </summary>
    public unsafe string getSPoCCBildAufgabeName(int iAufgabeNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeName(m_pEinstellungen,
                                                                                                 iAufgabeNr,
                                                                                                 false)));
    }

    /// <summary>
    /// The task flags from here to getSPoCCBildAufgabeAufgabeNameIstZipName all pass the task
    /// number and refresh flag to native code and return its boolean unchanged. No check on the
    /// task number is made here.
    /// </summary>
    public unsafe bool getSPoCCBildAufgabeZuordnen(int iAufgabeNr,
                                                   bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZuordnen(m_pEinstellungen,
                                                            iAufgabeNr,
                                                            bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeZuordnen(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZuordnen(m_pEinstellungen,
                                                            iAufgabeNr, false);
    }

    /// <summary>
    /// Active flag for the given task number.
    /// </summary>
    public unsafe bool getSPoCCBildAufgabeAktiv(int iAufgabeNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAktiv(m_pEinstellungen,
                                                         iAufgabeNr,
                                                         bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeAktiv(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAktiv(m_pEinstellungen,
                                                         iAufgabeNr, false);
    }

    /// <summary>
    /// EinzelBilder flag for the given task number.
    /// </summary>
    public unsafe bool getSPoCCBildAufgabeEinzelBilder(int iAufgabeNr,
                                                       bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder(m_pEinstellungen,
                                                                iAufgabeNr,
                                                                bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeEinzelBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder(m_pEinstellungen,
                                                                iAufgabeNr,
                                                                false);
    }

    public unsafe bool getSPoCCBildAufgabeAlleBilder(int iAufgabeNr,
                                                     bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAlleBilder(m_pEinstellungen,
                                                              iAufgabeNr,
                                                              bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeAlleBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAlleBilder(m_pEinstellungen,
                                                              iAufgabeNr,
                                                              false);
    }

    public unsafe bool getSPoCCBildAufgabeGewaehlteBilder(int iAufgabeNr,
                                                          bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeGewaehlteBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   false);
    }

    public unsafe bool getSPoCCBildAufgabeRest1zu1(int iAufgabeNr,
                                                   bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeRest1zu1(m_pEinstellungen,
                                                            iAufgabeNr,
                                                            bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeRest1zu1(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeRest1zu1(m_pEinstellungen,
                                                            iAufgabeNr, false);
    }

    public unsafe bool getSPoCCBildAufgabeNameBasisArtikelNr(int iAufgabeNr,
                                                             bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr(m_pEinstellungen,
                                                                      iAufgabeNr,
                                                                      bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeNameBasisArtikelNr(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr(m_pEinstellungen,
                                                                      iAufgabeNr,
                                                                      false);
    }

    public unsafe bool getSPoCCBildAufgabeNameBasisIArtNr(int iAufgabeNr,
                                                          bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeNameBasisIArtNr(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   false);
    }

    /// <summary>
    /// Returns the single-image target of the task as a new managed string.
    /// </summary>
    public unsafe string getSPoCCBildAufgabeZielEinzelBilder(int iAufgabeNr,
                                                             bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder(m_pEinstellungen,
                                                                                                              iAufgabeNr,
                                                                                                              bRefresh)));
    }

    public unsafe string getSPoCCBildAufgabeZielEinzelBilder(int iAufgabeNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder(m_pEinstellungen,
                                                                                                              iAufgabeNr,
                                                                                                              false)));
    }

    public unsafe bool getSPoCCBildAufgabeZipEinzelBilder(int iAufgabeNr,
                                                          bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeZipEinzelBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder(m_pEinstellungen,
                                                                   iAufgabeNr,
                                                                   false);
    }

    public unsafe bool getSPoCCBildAufgabe360GradBilder(int iAufgabeNr,
                                                        bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabe360GradBilder(m_pEinstellungen,
                                                                 iAufgabeNr,
                                                                 bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabe360GradBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabe360GradBilder(m_pEinstellungen,
                                                                 iAufgabeNr,
                                                                 false);
    }

    public unsafe bool getSPoCCBildAufgabeNuriShopBilder(int iAufgabeNr,
                                                         bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder(m_pEinstellungen,
                                                                  iAufgabeNr,
                                                                  bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeNuriShopBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder(m_pEinstellungen,
                                                                  iAufgabeNr,
                                                                  false);
    }

    public unsafe bool getSPoCCBildAufgabeNurAktiveArtikelBilder(int iAufgabeNr,
                                                                 bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder(m_pEinstellungen,
                                                                          iAufgabeNr,
                                                                          bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeNurAktiveArtikelBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder(m_pEinstellungen,
                                                                          iAufgabeNr,
                                                                          false);
    }
    
    /// <summary>
    /// Returns the 360-degree target of the task as a new managed string.
    /// </summary>
    public	unsafe string getSPoCCBildAufgabeZiel360GradBilder(int iAufgabeNr,
                                                               bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder(m_pEinstellungen,
                                                                                                             iAufgabeNr,
                                                                                                             bRefresh)));
    }

    public unsafe string getSPoCCBildAufgabeZiel360GradBilder(int iAufgabeNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder(m_pEinstellungen,
                                                                                                              iAufgabeNr,
                                                                                                              false)));
    }

    public unsafe bool getSPoCCBildAufgabeZip360GradBilder(int iAufgabeNr,
                                                           bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder(m_pEinstellungen,
                                                                       iAufgabeNr,
                                                                       bRefresh);
    }
    
    public unsafe bool getSPoCCBildAufgabeZip360GradBilder(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder(m_pEinstellungen,
                                                                      iAufgabeNr,
                                                                      false);
    }

    public unsafe bool getSPoCCBildAufgabeBildNameIstZipName(int iAufgabeNr,
                                                             bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName(m_pEinstellungen,
                                                                      iAufgabeNr,
                                                                      bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeBildNameIstZipName(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName(m_pEinstellungen,
                                                                      iAufgabeNr,
                                                                      false);
    }

    public unsafe bool getSPoCCBildAufgabeAufgabeNameIstZipName(int iAufgabeNr,
                                                                bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName(m_pEinstellungen,
                                                                         iAufgabeNr,
                                                                         bRefresh);
    }

    public unsafe bool getSPoCCBildAufgabeAufgabeNameIstZipName(int iAufgabeNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName(m_pEinstellungen,
                                                                         iAufgabeNr,
                                                                         false);
    }

    /// <summary>
    /// Returns the text that native code provides for the whole task entry.
    /// </summary>
    public unsafe string getSPoCCBildAufgabe(int iAufgabeNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabe(m_pEinstellungen,
                                                                                             iAufgabeNr,
                                                                                             bRefresh)));
    }

    public unsafe string getSPoCCBildAufgabe(int iAufgabeNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildAufgabe(m_pEinstellungen,
                                                                                             iAufgabeNr,
                                                                                             false)));
    }

    /// <summary>
    /// Count of active tasks as reported by native code. It takes no refresh flag.
    /// </summary>
    public unsafe int getSPoCCBildAufgabeAnzahlAktiv() {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv(m_pEinstellungen);
    }

    /// <summary>
    /// Takes a position rather than a task number and passes it straight through, so positions
    /// outside the native list are handled only by the native function.
    /// </summary>
    public unsafe int getSPoCCBildAufgabeNr(int iAufgabePositionInVector) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildAufgabeNr(m_pEinstellungen,
                                                      iAufgabePositionInVector);
    }

    /// <summary>
    /// Per-target accessors from here use the target number as their key, with the same
    /// two-overload layout as the task accessors and no caching.
    /// </summary>
    public unsafe string getSPoCCBildZielName(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielName(m_pEinstellungen,
                                                                                              iZielNr,
                                                                                              bRefresh)));
    }

    public unsafe string getSPoCCBildZielName(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielName(m_pEinstellungen,
                                                                                              iZielNr,
                                                                                              false)));
    }

    public unsafe string getSPoCCBildZielTypTxt(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielTypTxt(m_pEinstellungen,
                                                                                                iZielNr,
                                                                                                bRefresh)));
    }

    public unsafe string getSPoCCBildZielTypTxt(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielTypTxt(m_pEinstellungen,
                                                                                                iZielNr,
                                                                                                false)));
    }

    /// <summary>
    /// Boolean from native code for the given target.
    /// </summary>
    public unsafe bool getSPoCCBildZielFTP(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielFTP(m_pEinstellungen,
                                                    iZielNr, bRefresh);
    }

    public unsafe bool getSPoCCBildZielFTP(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielFTP(m_pEinstellungen,
                                                    iZielNr, false);
    }

    public unsafe bool getSPoCCBildZielOrdner(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielOrdner(m_pEinstellungen,
                                                       iZielNr, bRefresh);
    }

    public unsafe bool getSPoCCBildZielOrdner(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielOrdner(m_pEinstellungen,
                                                       iZielNr, false);
    }

    public unsafe string getSPoCCBildZielURL(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielURL(m_pEinstellungen,
                                                                                             iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZielURL(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielURL(m_pEinstellungen,
                                                                                             iZielNr, false)));
    }
    
    public unsafe string getSPoCCBildZielUser(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielUser(m_pEinstellungen,
                                                                                             iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZielUser(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielUser(m_pEinstellungen,
                                                                                             iZielNr, false)));
    }
    
    /// <summary>
    /// The text is converted like every other string here, and nothing in this class masks or
    /// clears it.
    /// </summary>
    public unsafe string getSPoCCBildZielPasswort(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielPasswort(m_pEinstellungen,
                                                                                             iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZielPasswort(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielPasswort(m_pEinstellungen,
                                                                                             iZielNr, false)));
    }
    public unsafe string getSPoCCBildZielZielFTP(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielZielFTP(m_pEinstellungen,
                                                                                             iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZielZielFTP(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielZielFTP(m_pEinstellungen,
                                                                                             iZielNr, false)));
    }

    public unsafe string getSPoCCBildZielFingerprint(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielFingerprint(m_pEinstellungen,
                                                                                                       iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZielFingerprint(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielFingerprint(m_pEinstellungen,
                                                                                                       iZielNr, false)));
    }

    /// <summary>
    /// Transfer type as the native integer for the given target.
    /// </summary>
    public unsafe int getSPoCCBildZielUebertragungsArt(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielUebertragungsArt(m_pEinstellungen,
                                                                 iZielNr, bRefresh);
    }

    public unsafe int getSPoCCBildZielUebertragungsArt(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielUebertragungsArt(m_pEinstellungen,
                                                                 iZielNr, false);
    }

    /// <summary>
    /// Port number as the native integer; no range check is made here.
    /// </summary>
    public unsafe int getSPoCCBildZielPort(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielPort(m_pEinstellungen,
                                                     iZielNr, bRefresh);
    }

    public unsafe int getSPoCCBildZielPort(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielPort(m_pEinstellungen,
                                                     iZielNr, false);
    }

    /// <summary>
    /// Boolean from native code for the given target.
    /// </summary>
    public unsafe bool getSPoCCBildZielPassiv(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielPassiv(m_pEinstellungen,
                                                       iZielNr, bRefresh);
    }

    public unsafe bool getSPoCCBildZielPassiv(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielPassiv(m_pEinstellungen,
                                                       iZielNr, false);
    }

    public unsafe string getSPoCCBildZielZielOrdner(int iZielNr,
                                                    bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielZielOrdner(m_pEinstellungen,
                                                                                                     iZielNr,
                                                                                                     bRefresh)));
    }

    public unsafe string getSPoCCBildZielZielOrdner(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielZielOrdner(m_pEinstellungen,
                                                                                                     iZielNr,
                                                                                                     false)));
    }

    public unsafe bool getSPoCCBildZielZipOrdner(int iZielNr, bool bRefresh) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielZipOrdner(m_pEinstellungen,
                                                          iZielNr, bRefresh);
    }

    public unsafe bool getSPoCCBildZielZipOrdner(int iZielNr) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielZipOrdner(m_pEinstellungen,
                                                          iZielNr, false);
    }

    public unsafe string getSPoCCBildZiel(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZiel(m_pEinstellungen,
                                                                                          iZielNr, bRefresh)));
    }

    public unsafe string getSPoCCBildZiel(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZiel(m_pEinstellungen,
                                                                                          iZielNr, false)));
    }

    public unsafe string getSPoCCBildZielNameErgaenzen(int iZielNr, bool bRefresh) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielNameErgaenzen(m_pEinstellungen,
                                                                                                     iZielNr,
                                                                                                     bRefresh)));
    }

    public unsafe string getSPoCCBildZielNameErgaenzen(int iZielNr) {
        initPtr();

        return new string(NativeCode.ByteArrayToCString(AI_Einstellungen_getSPoCCBildZielNameErgaenzen(m_pEinstellungen,
                                                                                                     iZielNr,
                                                                                                     false)));
    }

    /// <summary>
    /// Position-based lookup for targets, mirroring getSPoCCBildAufgabeNr, with no bounds check on
    /// this side.
    /// </summary>
    public unsafe int getSPoCCBildZielNr(int iZielPositionInVector) {
        initPtr();

        return AI_Einstellungen_getSPoCCBildZielNr(m_pEinstellungen,
                                                   iZielPositionInVector);
    }

	/// <summary>
	/// Converts a path of the form "X:\..." into one based on the UNC prefix configured for drive
	/// X. Any other form, including UNC paths and bare roots like "C:\", is only trimmed. A null
	/// argument throws at Trim.
	/// </summary>
	public static string getUNCPfadVerzeichnis(string strVerzeichnis, bool bRefresh) {
		string strResult = null;
		string strUNCPfad = null;

		// Leading and trailing blanks are removed first, so "  d:\Daten " is tested as "d:\Daten".
		strVerzeichnis = strVerzeichnis.Trim();
		// Requires more than three characters, with a colon at index 1 and a backslash at index 2.
		// "C:\" (length 3) and "C:Daten" therefore fall through to the else branch.
		if (strVerzeichnis.Length > 3 && string.Compare(strVerzeichnis.Substring(1, 1), ":") == 0 &&
		  string.Compare(strVerzeichnis.Substring(2, 1), "\\") == 0) {
			// The drive letter is upper-cased so that "d:" and "D:" share one cache entry.
			strResult = strVerzeichnis.Substring(0, 1).ToUpper();
			// The shared cache is created on first use.
			if (s_slLaufwerkMapping == null) {
				s_slLaufwerkMapping = new System.Collections.Generic.SortedList<string, string>();
			}
			// A refresh drops only this drive's entry, which forces the ini value to be read again
			// below.
			if (bRefresh == true && s_slLaufwerkMapping.ContainsKey(strResult) == true) {
				s_slLaufwerkMapping.Remove(strResult);
			}
			// An empty setting is still added below, so an unmapped drive does not hit the ini
			// again until a refresh.
			if (s_slLaufwerkMapping.ContainsKey(strResult) == false) {
				// The key is built from the drive letter, so for drive D the key is "UNCPfadD",
				// with an empty default when nothing is set.
				strUNCPfad = MiroRoNET.GetIniGlobal("LaufwerkMapping", string.Format("UNCPfad{0}", strResult), string.Empty).Trim();
				// A non-empty prefix without a trailing backslash gets one, so the later
				// concatenation always has a separator.
				if (strUNCPfad != string.Empty && string.Compare(strUNCPfad.Substring(strUNCPfad.Length - 1, 1).ToUpper(), "\\") != 0) {
					strUNCPfad = strUNCPfad + "\\";
				}
				// Stores the prefix, or an empty string when none is configured.
				s_slLaufwerkMapping.Add(strResult, strUNCPfad);
			}

			if (s_slLaufwerkMapping[strResult] != string.Empty) {
				// Substring(3) drops the drive and backslash. For example, with the prefix
				// "\\srv\share\", "d:\Daten\Export" becomes "\\srv\share\Daten\Export".
				strVerzeichnis = s_slLaufwerkMapping[strResult] + strVerzeichnis.Substring(3);
			}
			// A trailing backslash is added to converted paths, and also to unmapped drive paths,
			// so "d:\Daten" without a mapping becomes "d:\Daten\".
			if (strVerzeichnis != string.Empty && string.Compare(strVerzeichnis.Substring(strVerzeichnis.Length - 1, 1).ToUpper(), "\\") != 0) {
				strVerzeichnis = strVerzeichnis + "\\";
			}
			strResult = strVerzeichnis;
		} else {
			// Non-drive paths are returned trimmed but with no trailing backslash added.
			strResult = strVerzeichnis;
		}

		return strResult;
	}

	/// <summary>
	/// Uses the cached mapping when there is one and only reads the ini for drives not seen yet.
	/// </summary>
	public static string getUNCPfadVerzeichnis(string strVerzeichnis) {
	
        return getUNCPfadVerzeichnis(strVerzeichnis, false);
	}
	}
}
