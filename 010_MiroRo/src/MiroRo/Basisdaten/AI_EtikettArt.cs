/*
 * Wraps native records as MDL_WrapperBase objects: AI_EtikettArt, AI_Farbe and AI_Fedas.
 * AI_EtikettArt and AI_Farbe share one pattern. A private constructor adopts a native pointer, and
 * a static getObject looks an entry up by number and never returns null. Short overloads fill in
 * default arguments before forwarding. AI_Fedas keeps only its pointer field and static helpers.
 * All three release their native side through ReleaseNative on both disposal paths, then call the
 * base Dispose.
 */
namespace MiroRo.Basisdaten
{
    public partial class AI_EtikettArt : MDL_WrapperBase
    {
        /// <summary>
        /// True after init; cleared when the constructor adopts a non-null pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        private unsafe CAI_EtikettArt* m_pEtikettArt;

        /// <summary>
        /// init runs before the pointer is stored, so a null argument leaves the default state. If
        /// init throws, b stays false and the finally block disposes the base part before the
        /// exception leaves.
        /// </summary>
        private unsafe AI_EtikettArt(CAI_EtikettArt* pEtikettArt)
        {
            var b = false;
            try
            {
                this.init();
                if (pEtikettArt != null)
                {
                    this.m_pEtikettArt = pEtikettArt;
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

    public partial class AI_EtikettArt
    {
        public static AI_EtikettArt[] getObjList()
        {
            var b = getObjList(false);
            return b;
        }

        /// <summary>
        /// Queries EtikettArtColl for lNo with bRefresh. A null result falls back to the
        /// parameterless constructor, so the caller gets an empty wrapper rather than null.
        /// </summary>
        public static unsafe AI_EtikettArt getObject(int lNo, bool bRefresh)
        {
            AI_EtikettArt b = null;
            var d = Module1.dvd((jw*)Module1.EtikettArtColl(), lNo, bRefresh);
            if (d != null)
            {
                b = new AI_EtikettArt(d);
            }
            else
            {
                b = new AI_EtikettArt();
            }

            return b;
        }

        /// <summary>
        /// Shortcut for getObject(lNo, false), so the collection is queried without the refresh
        /// flag set.
        /// </summary>
        public static AI_EtikettArt getObject(int lNo)
        {
            var b = getObject(lNo, false);
            return b;
        }

        /// <summary>
        /// This instance overload defaults to false; the static getText(int) below does the same
        /// for a lookup by number.
        /// </summary>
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

        public string getName()
        {
            var b = this.getName(false);
            return b;
        }

        public sbyte getTyp()
        {
            sbyte b = this.getTyp(false);
            return b;
        }
    }

    public partial class AI_EtikettArt
    {
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pEtikettArt = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_EtikettArt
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

    public partial class AI_Farbe : MDL_WrapperBase
    {
        protected bool m_bPtrToDelete;
        private unsafe CAI_Farbe* m_pFarbe;

        /// <summary>
        /// Uses the same adopt-on-non-null constructor as AI_EtikettArt; a construction failure
        /// disposes the base part.
        /// </summary>
        private unsafe AI_Farbe(CAI_Farbe* pFarbe)
        {
            var b = false;
            try
            {
                this.init();
                if (pFarbe != null)
                {
                    this.m_pFarbe = pFarbe;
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

    public partial class AI_Farbe
    {

        /// <summary>
        /// Unlike every other getObjList overload in these classes, this one passes true instead of
        /// false.
        /// </summary>
        public static AI_Farbe[] getObjList()
        {
            var b = getObjList(true);
            return b;
        }

        /// <summary>
        /// Looks lNo up in FarbenColl. A number with no entry yields an empty wrapper from the
        /// parameterless constructor rather than null.
        /// </summary>
        public static unsafe AI_Farbe getObject(int lNo, bool bRefresh)
        {
            AI_Farbe b = null;
            var d = Module1.dxw((jj*)Module1.FarbenColl(), lNo, bRefresh);
            if (d != null)
            {
                b = new AI_Farbe(d);
            }
            else
            {
                b = new AI_Farbe();
            }

            return b;
        }

        public static AI_Farbe getObject(int lNo)
        {
            var b = getObject(lNo, false);
            return b;
        }

        /// <summary>
        /// Supplies -1 as the second argument, so getText() resolves to getText(false, -1).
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
        /// Uses ArtikelAttribute key 1003, where AI_ArtikelArt uses 1019. The native text is copied
        /// into a new string on every read.
        /// </summary>
        public static unsafe string AttribText => new string(Module1.gls(Module1.ArtikelAttribute(), 1003,
            false));


        public static unsafe bool AttribAktiv
        {
            get
            {
                // Reads the flag for key 1003 fresh on each access.
                var b = Module1.glr(Module1.ArtikelAttribute(), 1003, false);
                return b;
            }
        }

        public System.Collections.Generic.List<int> getEASFarbe()
        {
            var b = this.getEASFarbe(false);
            return b;
        }

        /// <summary>
        /// Gives the same result as isValid; both report istGueltig.
        /// </summary>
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

    public partial class AI_Farbe
    {
        /// <summary>
        /// Resets the object to the default no-pointer state before any pointer is adopted.
        /// </summary>
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pFarbe = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_Farbe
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

    public partial class AI_Fedas : MDL_WrapperBase
    {
        /// <summary>
        /// init sets this to null. AI_Fedas keeps no m_bPtrToDelete flag beside it.
        /// </summary>
        private unsafe CAI_Fedas* m_pWarengruppe;

        private void Destruct()
        {
            this.ReleaseNative();
        }
    }

    public partial class AI_Fedas
    {

        /// <summary>
        /// Passes false, matching the AI_EtikettArt list call rather than the true used by
        /// AI_Farbe.
        /// </summary>
        public static AI_Fedas[] getObjList()
        {
            var b = getObjList(false);
            return b;
        }

        /// <summary>
        /// Defaults the second argument to false; getText(int) and the instance getters below
        /// follow the same pattern.
        /// </summary>
        public static AI_Fedas getObject(int lNr)
        {
            var b = getObject(lNr, false);
            return b;
        }

        public static string getText(int lNr)
        {
            var b = getText(lNr, false);
            return b;
        }

        public int getFedasNr()
        {
            var b = getFedasNr(false);
            return b;
        }

        public string getFedasText()
        {
            var b = getFedasText(false);
            return b;
        }

        public string[] getEASWgrp()
        {
            var b = getEASWgrp(false);
            return b;
        }

        /// <summary>
        /// Calls Module1.irs on each read; nothing is cached.
        /// </summary>
        public static int LenFedasNr
        {
            get
            {
                var b = Module1.irs();
                return b;
            }
        }
    }

    public partial class AI_Fedas
    {
        protected override unsafe void init()
        {
            this.m_pWarengruppe = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_Fedas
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
