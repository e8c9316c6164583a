/*
 * Wraps a native CAI_Preisklasse record. getObject gets a pointer from Module1.eno for entry lNo
 * in the collection from Module1.PreisklassenColl, and the other members mostly forward to fuller
 * overloads with false. The static AttribText and AttribAktiv read the price-class attribute of
 * Module1.ArtikelAttribute. A wrapper built from a pointer borrows it, and disposal runs
 * OnFinalize before the base cleanup.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Preisklasse : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only when a non-null pointer is adopted.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Preisklasse* m_pPreisklasse;
        /// <summary>
        /// Stores a non-null pPreisklasse without ownership. If a step throws, the finally block
        /// disposes the base before the exception propagates.
        /// </summary>
        unsafe private AI_Preisklasse(CAI_Preisklasse* pPreisklasse)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pPreisklasse != null)
                {
                    this.m_pPreisklasse = pPreisklasse;
                    this.m_bPtrToDelete = false;
                }
                bOK = true;
            }
            finally
            {
                if (bOK == false)
                {
                    base.Dispose(true);
                }
            }
        }
        private void OnDispose()
        {
            this.OnFinalize();
        }
        unsafe public static AI_Preisklasse[] getObjList()
        {
            AI_Preisklasse[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// A null pointer from eno still yields a wrapper, one with no native record, so validity
        /// must be checked with isValid and not by a null test.
        /// </summary>
        unsafe public static AI_Preisklasse getObject(int lNo, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Preisklasse rVal;
            CAI_Preisklasse* pPreisklasse = Module1.eno(Module1.PreisklassenColl(), lNo, bRefresh);
            if (pPreisklasse != null)
            {
                rVal = new AI_Preisklasse(pPreisklasse);
            }
            else
            {
                rVal = new AI_Preisklasse();
            }
            return rVal;
        }
        public static AI_Preisklasse getObject(int lNo)
        {
            AI_Preisklasse rVal = getObject(lNo, false);
            return rVal;
        }
        public string getText()
        {
            string rVal = this.getText(false);
            return rVal;
        }
        public static string getText(int lNo)
        {
            string rVal = getText(lNo, false);
            return rVal;
        }
        unsafe public static string AttribText
        {
            get
            {
                // Builds a fresh managed string from the native characters on every read; a null
                // pointer gives an empty string.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNamePrKl, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNamePrKl, false);
                return rVal;
            }
        }
        /// <summary>
        /// Both validity checks delegate to istGueltig and always return the same answer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public bool IstPersistent()
        {
            bool rVal = this.istGueltig();
            return rVal;
        }
        [return: MarshalAs(UnmanagedType.I1)]
        public bool isValid()
        {
            bool rVal = this.istGueltig();
            return rVal;
        }
        unsafe protected override void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pPreisklasse = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// The base cleanup is placed in a finally block on both the Dispose and finalizer paths,
        /// so it runs even when OnFinalize throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions()]
        unsafe protected override void Dispose([MarshalAs(UnmanagedType.I1)] bool b)
        {
            if (b)
            {
                try
                {
                    this.OnDispose();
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
                    this.OnFinalize();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
