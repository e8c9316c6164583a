/*
 * Wraps a native print helper in a managed class and offers static entry points for printing
 * lists, setting print data and printing PDFs. Each druckeListe overload fills the arguments it
 * lacks with defaults and forwards straight to the widest overload of its family. The caller's
 * view of a printout is packed into a four-slot string array by setWINDRUCKData. The constructor
 * must run init before initPtr. Dispose(true) reaches native cleanup through destroy, while
 * Dispose(false) calls finalizeNative directly, and both always finish in base.Dispose with the
 * same flag.
 */
namespace MiroRo.Drucken
{
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using System.Runtime.Serialization.Formatters;
    using System.Security;
    using System.Windows.Forms;

    public partial class AI_DruckBasis : MDL_WrapperBase
    {
        /// <summary>
        /// Set to false by init; no code shown here sets it to true, so any check of it lies
        /// outside these members.
        /// </summary>
        protected bool m_bDisposed;
        /// <summary>
        /// Raw pointer to the native helper object. init sets it to null before initPtr runs, so
        /// the pointer has a defined value from the first step of construction.
        /// </summary>
        private unsafe CDruckBasisHelper* m_pDruckBasis;

        /// <summary>
        /// Constructor runs init before initPtr so both fields start in a known state; if either
        /// step throws, bConstructed stays false and the finally block disposes the base, so a half-built
        /// instance does not keep anything it already acquired.
        /// </summary>
        public AI_DruckBasis()
        {
            bool bConstructed = false;
            try
            {
                this.init();
                this.initPtr();
                bConstructed = true;
            }
            finally
            {
                if (!bConstructed)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Cleanup path for explicit disposal. Dispose(true) comes here, and this method hands
        /// native teardown to finalizeNative, the same call the finalizer path makes directly.
        /// </summary>
        private void destroy()
        {
            this.finalizeNative();
        }

        public static string getTmpDir()
        {
            // Delegates to the one-argument overload with true and returns its result unchanged;
            // what the flag selects is decided there.
            string tmpDir = getTmpDir(true);
            return tmpDir;
        }

        /// <summary>
        /// Widest overload of this family: it passes every caller argument through and adds null as
        /// the final argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName, [MarshalAs(UnmanagedType.U1)] bool bOnlyOne)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, rfStrPDFDokuName, bOnlyOne, null);
        }

        /// <summary>
        /// Without bOnlyOne, this overload passes false for it and null as the final argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, rfStrPDFDokuName, false, null);
        }

        /// <summary>
        /// Each shorter overload below calls the widest one directly instead of the next shorter
        /// overload. Changing a default in one of them therefore does not change the others.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, string.Empty, false, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, string.Empty, string.Empty, false, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, string.Empty, string.Empty, string.Empty, false, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, string.Empty, string.Empty, string.Empty, string.Empty, false, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, rfStrTitel, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, false, null);
        }

        /// <summary>
        /// Keeps the caller's bVorschau but sends empty strings for the title, all four subtitles
        /// and the PDF name.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, bVorschau, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, false, null);
        }

        /// <summary>
        /// With only five strings, preview defaults to true. For example, druckeListe(a, b, c, d,
        /// e) becomes (a, b, c, d, e, true, six empty strings, false, null).
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrReport, string rfStrDrucker, string rfStrAusrichtung, string rfStrTempVerz)
        {
            return druckeListe(rfStrListenVerz, rfStrReport, rfStrDrucker, rfStrAusrichtung, rfStrTempVerz, true, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, false, null);
        }

        /// <summary>
        /// Second family without report, printer and orientation. It forwards to the ten-argument
        /// form and adds null as its final argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4, string rfStrPDFDokuName)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, rfStrPDFDokuName, null);
        }

        /// <summary>
        /// Missing trailing text arguments in this family become string.Empty, never null, so the
        /// target always receives non-null strings.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3, string rfStrUnterTitel4)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, rfStrUnterTitel4, string.Empty, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2, string rfStrUnterTitel3)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, rfStrUnterTitel3, string.Empty, string.Empty, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1, string rfStrUnterTitel2)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, rfStrUnterTitel2, string.Empty, string.Empty, string.Empty, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel, string rfStrUnterTitel1)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, rfStrUnterTitel1, string.Empty, string.Empty, string.Empty, string.Empty, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau, string rfStrTitel)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, rfStrTitel, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz, [MarshalAs(UnmanagedType.U1)] bool bVorschau)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, bVorschau, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, null);
        }

        /// <summary>
        /// Shortest form: preview defaults to true, and all titles and the PDF name are empty.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeListe(string rfStrListenVerz, string rfStrTempVerz)
        {
            return druckeListe(rfStrListenVerz, rfStrTempVerz, true, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, null);
        }

        /// <summary>
        /// Array form with bOnlyOne defaulting to false. The caller must lay the array out as the
        /// packing overload below does.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool setWINDRUCKData(string[] vstrDaten)
        {
            return setWINDRUCKData(vstrDaten, false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool setWINDRUCKData(string strListenUnterverzeichnis, string strLayout, string strDrucker, [MarshalAs(UnmanagedType.U1)] bool bLandscape, [MarshalAs(UnmanagedType.U1)] bool bOnlyOne)
        {
            // Fixed layout: slot 0 is the list subdirectory, 1 the layout, 2 the printer and 3 the
            // orientation letter. The four slots are filled in that order.
            string[] vstrDaten = null;
            vstrDaten = new string[4];
            // A null argument is stored as an empty string, so no slot of the array is ever null.
            if (strListenUnterverzeichnis != null)
            {
                vstrDaten[0] = strListenUnterverzeichnis;
            }
            else
            {
                vstrDaten[0] = "";
            }
            if (strLayout != null)
            {
                vstrDaten[1] = strLayout;
            }
            else
            {
                vstrDaten[1] = string.Empty;
            }
            if (strDrucker != null)
            {
                vstrDaten[2] = strDrucker;
            }
            else
            {
                vstrDaten[2] = string.Empty;
            }
            // Orientation is encoded as one letter: true gives "Q" and false gives "H". For
            // example, (null, "L", "P", true) packs to {"", "L", "P", "Q"}.
            vstrDaten[3] = bLandscape ? "Q" : "H";
            return setWINDRUCKData(vstrDaten, bOnlyOne);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool setWINDRUCKData(string strListenUnterverzeichnis, string strLayout, string strDrucker, [MarshalAs(UnmanagedType.U1)] bool bLandscape)
        {
            // Forwards with bOnlyOne set to false.
            return setWINDRUCKData(strListenUnterverzeichnis, strLayout, strDrucker, bLandscape, false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckePDF(string strPDF, string strDrucker)
        {
            // Passes false as the third argument of the three-argument druckePDF.
            return druckePDF(strPDF, strDrucker, false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckePDF(string strPDF)
        {
            // An empty printer string is forwarded. From there it goes on to the three-argument
            // form with false.
            return druckePDF(strPDF, string.Empty);
        }

        /// <summary>
        /// Called by the constructor before initPtr. It resets both fields so that initPtr and the
        /// Dispose paths start from a known state.
        /// </summary>
        protected override unsafe void init()
        {
            this.m_bDisposed = false;
            this.m_pDruckBasis = null;
        }

        /// <summary>
        /// The attribute lets this method take part in handling corrupted-state exceptions raised
        /// while native cleanup runs, instead of the runtime skipping it.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // b is false on the finalizer path. Here finalizeNative is called directly rather than
            // through destroy, and the finally block makes base.Dispose(false) run even if native
            // teardown throws.
            if (!b)
            {
                try
                {
                    this.finalizeNative();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
            else
            {
                // b is true on explicit disposal. destroy runs first, and base.Dispose(true)
                // follows in the finally block whether or not destroy throws.
                try
                {
                    this.destroy();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
        }
    }
}
