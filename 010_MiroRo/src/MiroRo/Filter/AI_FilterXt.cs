namespace MiroRo.Filter
{
    public partial class AI_FilterXt : MDL_WrapperBase
    {
        private unsafe CAI_FilterXT* m_pFilter;

        private void Destruct()
        {
        }

        /// <summary>
        /// Loads with the second argument fixed to true; call the two-argument overload directly to
        /// pass false.
        /// </summary>
        public bool load(int lID)
        {
            var b = load(lID, true);
            return b;
        }

        /// <summary>
        /// Reads the OR flag with the second argument fixed to false.
        /// </summary>
        public bool getLogischOR()
        {
            var b = getLogischOR(false);
            return b;
        }

        /// <summary>
        /// Stores the OR flag with the second argument fixed to true.
        /// </summary>
        public bool setLogischOR(bool bLogischOR)
        {
            var b = setLogischOR(bLogischOR, true);
            return b;
        }

        /// <summary>
        /// Every erzeugeFilter overload forwards to the six-argument form and fills in the omitted
        /// values: bOR false, bMitSet false, bShowWaitWindow true, parent window null.
        /// </summary>
        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, AI_Filter.INFO_STRUCT[] infos)
        {
            var b = erzeugeFilter(out rfFilter, false, infos, false, true, null);
            return b;
        }

        /// <summary>
        /// Pointer variant of the same defaults, for callers that already hold the target array by
        /// address instead of through an out parameter.
        /// </summary>
        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, AI_Filter.INFO_STRUCT[] infos)
        {
            var b = erzeugeFilter(rfFilter, false, infos, false, true, null);
            return b;
        }

        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet)
        {
            var b = erzeugeFilter(out rfFilter, false, infos, bMitSet, true, null);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet)
        {
            var b = erzeugeFilter(rfFilter, false, infos, bMitSet, true, null);
            return b;
        }

        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow)
        {
            var b = erzeugeFilter(out rfFilter, false, infos, bMitSet, bShowWaitWindow, null);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow)
        {
            var b = erzeugeFilter(rfFilter, false, infos, bMitSet, bShowWaitWindow, null);
            return b;
        }

        /// <summary>
        /// Supplying a parent window is only possible through this overload and its pointer twin;
        /// all shorter forms pass null.
        /// </summary>
        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet,
            bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd)
        {
            var b = erzeugeFilter(out rfFilter, false, infos, bMitSet, bShowWaitWindow, rfParentWnd);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, AI_Filter.INFO_STRUCT[] infos, bool bMitSet,
            bool bShowWaitWindow, System.Windows.Forms.IWin32Window rfParentWnd)
        {
            var b = erzeugeFilter(rfFilter, false, infos, bMitSet, bShowWaitWindow, rfParentWnd);
            return b;
        }

        /// <summary>
        /// From here on the overloads take bOR explicitly, so the caller chooses OR against AND
        /// combination instead of the default false.
        /// </summary>
        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos)
        {
            var b = erzeugeFilter(out rfFilter, bOR, infos, false, true, null);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos)
        {
            var b = erzeugeFilter(rfFilter, bOR, infos, false, true, null);
            return b;
        }

        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bMitSet)
        {
            var b = erzeugeFilter(out rfFilter, bOR, infos, bMitSet, true, null);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bMitSet)
        {
            var b = erzeugeFilter(rfFilter, bOR, infos, bMitSet, true, null);
            return b;
        }

        public bool erzeugeFilter(out AI_Filter.FILTER[] rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bMitSet,
            bool bShowWaitWindow)
        {
            var b = erzeugeFilter(out rfFilter, bOR, infos, bMitSet, bShowWaitWindow, null);
            return b;
        }

        public unsafe bool erzeugeFilter(AI_Filter.FILTER[]* rfFilter, bool bOR, AI_Filter.INFO_STRUCT[] infos,
            bool bMitSet, bool bShowWaitWindow)
        {
            var b = erzeugeFilter(rfFilter, bOR, infos, bMitSet, bShowWaitWindow, null);
            return b;
        }

        /// <summary>
        /// Filters one article number, passing null as the third argument.
        /// </summary>
        public bool filterArtikel(string rfStrNr, bool bIgnoreFil)
        {
            var b = filterArtikel(rfStrNr, bIgnoreFil, null);
            return b;
        }

        /// <summary>
        /// Same as above with bIgnoreFil false.
        /// </summary>
        public bool filterArtikel(string rfStrNr)
        {
            var b = filterArtikel(rfStrNr, false, null);
            return b;
        }

        /// <summary>
        /// Builds a throwaway instance for lID with false as the second constructor argument, then
        /// deletes its record; the instance is not disposed here, so native cleanup is left to
        /// finalization.
        /// </summary>
        public static bool deleteFilter(int lID)
        {
            AI_FilterXt b = null;
            b = new AI_FilterXt(lID, false);
            var d = b.deleteRec();
            return d;
        }
    }

    public partial class AI_FilterXt
    {
        /// <summary>
        /// Clears the native pointer so a partly constructed instance never holds a stale address.
        /// </summary>
        protected override unsafe void init()
        {
            this.m_pFilter = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_FilterXt
    {
        /// <summary>
        /// Disposing true runs Destruct, which is empty here, and then the base; disposing false
        /// releases native memory directly. The base call sits in finally so it runs even if the
        /// first step throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool b)
        {
            if (b)
            {
                try
                {
                    this.Destruct();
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
                    this.ReleaseNative();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
