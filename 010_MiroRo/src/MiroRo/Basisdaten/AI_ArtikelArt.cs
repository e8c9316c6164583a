/*
 * Wraps native records in managed objects derived from MDL_WrapperBase: AI_ArtikelArt and
 * AI_EckVK. Each private constructor adopts a native pointer. The short overloads fill in default
 * arguments, mostly false, and forward to fuller overloads. Disposal calls ReleaseNative on both
 * the explicit path and the finalizer path, then hands over to the base class Dispose.
 * AI_ArtikelArt also offers a static lookup by number and two static properties read straight from
 * ArtikelAttribute.
 */
namespace MiroRo.Basisdaten
{
    public partial class AI_ArtikelArt : MDL_WrapperBase
    {
        /// <summary>
        /// Starts true after init and is set to false when the constructor adopts a non-null native
        /// pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        private unsafe CAI_ArtikelArt* m_pArtikelArt;

        /// <summary>
        /// Calls init first so the fields hold their defaults, then adopts the pointer only if it
        /// is non-null; a null argument leaves m_pArtikelArt null. If anything throws before b is
        /// set, the finally block runs base.Dispose(true) on the half-built instance before the
        /// exception propagates.
        /// </summary>
        private unsafe AI_ArtikelArt(CAI_ArtikelArt* pArtikelArt)
        {
            var b = false;
            try
            {
                this.init();
                if (pArtikelArt != null)
                {
                    this.m_pArtikelArt = pArtikelArt;
                    this.m_bPtrToDelete = false;
                }

                b = true;
            }
            finally
            {
                if (!b)
                {
                    base.Dispose(true);
                }
            }
        }

        private void Destruct()
        {
            this.ReleaseNative();
        }

        public static AI_ArtikelArt[] getObjList()
        {
            var b = getObjList(false);
            return b;
        }

        /// <summary>
        /// Looks lNo up in the ArtikelArtColl collection, passing bRefresh along. A found entry is
        /// wrapped directly; otherwise the parameterless constructor builds the wrapper, so this
        /// never returns null and callers should test isValid instead.
        /// </summary>
        public static unsafe AI_ArtikelArt getObject(int lNo, bool bRefresh)
        {
            AI_ArtikelArt b = null;
            var d = Module1.drw((ju*)Module1.ArtikelArtColl(), lNo, bRefresh);
            if (d != null)
            {
                b = new AI_ArtikelArt(d);
            }
            else
            {
                b = new AI_ArtikelArt();
            }

            return b;
        }

        public static AI_ArtikelArt getObject(int lNo)
        {
            var b = getObject(lNo, false);
            return b;
        }

        /// <summary>
        /// Passes -1 as the second argument; for example getText() becomes getText(false), which
        /// becomes getText(false, -1).
        /// </summary>
        public string getText(bool bRefresh)
        {
            var b = this.getText(bRefresh, -1);
            return b;
        }

        public string getText()
        {
            var b = this.getText(false);
            return b;
        }

        public static string getText(int lNo)
        {
            var b = getText(lNo, false);
            return b;
        }

        /// <summary>
        /// Fetches the ArtikelAttribute text for key 1019 on every read and copies the
        /// null-terminated native text into a new managed string.
        /// </summary>
        public static unsafe string AttribText => new string(Module1.gls(Module1.ArtikelAttribute(), 1019,
            false));


        public static unsafe bool AttribAktiv
        {
            get
            {
                // Reads the flag for the same key 1019 as AttribText, again with no caching.
                var b = Module1.glr(Module1.ArtikelAttribute(), 1019, false);
                return b;
            }
        }

        public int getMWST()
        {
            var b = this.getMWST(false);
            return b;
        }

        public int getEtArt()
        {
            var b = this.getEtArt(false);
            return b;
        }

        public double getAufschlag()
        {
            var b = this.getAufschlag(false);
            return b;
        }

        public char getBuchen()
        {
            var b = getBuchen(false);
            return b;
        }

        public bool IstPersistent()
        {
            var b = this.istGueltig();
            return b;
        }

        public bool isValid()
        {
            var b = this.istGueltig();
            return b;
        }
    }

    public partial class AI_ArtikelArt
    {
        /// <summary>
        /// Resets the object to its no-pointer state; the pointer constructor relies on this
        /// running before it stores its argument.
        /// </summary>
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pArtikelArt = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_ArtikelArt
    {

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool b)
        {
            var cond = b;
            if (cond)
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

    public partial class AI_EckVK : MDL_WrapperBase
    {
        protected bool m_bPtrToDelete;
        private unsafe CAI_EckVK* m_pEckVK;

        /// <summary>
        /// Uses the same init-then-adopt pattern as the AI_ArtikelArt constructor and runs base
        /// disposal if construction fails.
        /// </summary>
        private unsafe AI_EckVK(CAI_EckVK* pEckVK)
        {
            var b = false;
            try
            {
                this.init();
                if (pEckVK != null)
                {
                    this.m_pEckVK = pEckVK;
                    this.m_bPtrToDelete = false;
                }

                b = true;
            }
            finally
            {
                if (!b)
                {
                    base.Dispose(true);
                }
            }
        }

        private void Destruct()
        {
            this.ReleaseNative();
        }
    }

    public partial class AI_EckVK
    {

        public static AI_EckVK[] getObjList()
        {
            var b = getObjList(false);
            return b;
        }

        /// <summary>
        /// Fills in false as the fifth argument. The full default chain is GetEck(d) to GetEck(d,
        /// 1), then GetEck(d, 1, null), then GetEck(d, 1, null, 0), ending in GetEck(d, 1, null, 0,
        /// false).
        /// </summary>
        public double GetEck(double dWert, int iArt, string strWaehrung, int iTyp)
        {
            var b = this.GetEck(dWert, iArt, strWaehrung, iTyp, false);
            return b;
        }

        public double GetEck(double dWert, int iArt, string strWaehrung)
        {
            var b = this.GetEck(dWert, iArt, strWaehrung, 0);
            return b;
        }

        public double GetEck(double dWert, int iArt)
        {
            var b = this.GetEck(dWert, iArt, null);
            return b;
        }

        public double GetEck(double dWert)
        {
            var b = this.GetEck(dWert, 1);
            return b;
        }

        /// <summary>
        /// Passes null as the third argument; GetGreaterEck(d) first supplies 1 for iArt.
        /// </summary>
        public double GetGreaterEck(double dWert, int iArt)
        {
            var b = GetGreaterEck(dWert, iArt, null);
            return b;
        }

        public double GetGreaterEck(double dWert)
        {
            var b = GetGreaterEck(dWert, 1);
            return b;
        }

        /// <summary>
        /// Mirrors GetGreaterEck: GetLessEck(d) becomes GetLessEck(d, 1) and then GetLessEck(d, 1,
        /// null).
        /// </summary>
        public double GetLessEck(double dWert, int iArt)
        {
            var b = GetLessEck(dWert, iArt, null);
            return b;
        }

        public double GetLessEck(double dWert)
        {
            var b = GetLessEck(dWert, 1);
            return b;
        }

        public string getArt()
        {
            var b = this.getArt(false);
            return b;
        }

        public string getWaehrung()
        {
            var b = this.getWaehrung(false);
            return b;
        }

        public double getVK()
        {
            var b = this.getVK(false);
            return b;
        }

        public int getSatzNr()
        {
            var b = this.getSatzNr(false);
            return b;
        }
    }

    public partial class AI_EckVK
    {
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pEckVK = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_EckVK
    {

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool b)
        {
            var cond = b;
            if (cond)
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
