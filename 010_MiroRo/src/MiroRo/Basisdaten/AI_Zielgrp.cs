/*
 * Wraps a native CAI_Zielgrp record that is looked up by the string strNr. getObjList, getObject
 * and getText forward to overloads with false. The target-group attribute text and active flag
 * come from Module1.ArtikelAttribute. A wrapper built from a pointer borrows it, and disposal runs
 * OnFinalize before the MDL_WrapperBase cleanup.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Zielgrp : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only once a non-null pointer is adopted.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Zielgrp* m_pZielgrp;
        /// <summary>
        /// Keeps a non-null pZielgrp without ownership. On an exception, the finally block disposes
        /// the base before rethrowing.
        /// </summary>
        unsafe private AI_Zielgrp(CAI_Zielgrp* pZielgrp)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pZielgrp != null)
                {
                    this.m_pZielgrp = pZielgrp;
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
        unsafe public static AI_Zielgrp[] getObjList()
        {
            AI_Zielgrp[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// Keyed by the string strNr, and forwards with false as the second argument.
        /// </summary>
        public static AI_Zielgrp getObject(string strNr)
        {
            AI_Zielgrp rVal = getObject(strNr, false);
            return rVal;
        }
        unsafe public static string AttribText
        {
            get
            {
                // Builds a fresh managed string from the characters gls returns for the ZielG
                // attribute on every read.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameZielG, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameZielG, false);
                return rVal;
            }
        }
        public string getText()
        {
            string rVal = getText(false);
            return rVal;
        }
        /// <summary>
        /// IstPersistent and isValid both return istGueltig, so their results never differ.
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
            this.m_pZielgrp = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// The base cleanup is placed in a finally block on both paths, so it runs even if
        /// OnFinalize throws.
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
