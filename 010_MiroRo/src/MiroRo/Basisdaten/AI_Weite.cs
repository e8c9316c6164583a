/*
 * Wraps a native CAI_Weite record. getObject gets a pointer from Module1.ewe for entry lNo in the
 * collection from Module1.WeitenColl, and the instance getters forward to fuller overloads with
 * false or -1. The static attribute text and active flag read the Weite entry of
 * Module1.ArtikelAttribute. A wrapper built from a pointer borrows it, and disposal runs
 * OnFinalize before the base cleanup.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Weite : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only when the pointer constructor adopts a non-null
        /// pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Weite* m_pWeite;
        /// <summary>
        /// Borrows pWeite when it is non-null. If a step throws, bOK stays false, so the finally
        /// block disposes the base and the exception propagates.
        /// </summary>
        unsafe private AI_Weite(CAI_Weite* pWeite)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pWeite != null)
                {
                    this.m_pWeite = pWeite;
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
        unsafe public static AI_Weite[] getObjList()
        {
            AI_Weite[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// Returns an empty wrapper rather than null when ewe finds nothing, so isValid is the test
        /// for a found record.
        /// </summary>
        unsafe public static AI_Weite getObject(int lNo, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Weite rVal;
            CAI_Weite* pWeite = Module1.ewe(Module1.WeitenColl(), lNo, bRefresh);
            if (pWeite != null)
            {
                rVal = new AI_Weite(pWeite);
            }
            else
            {
                rVal = new AI_Weite();
            }
            return rVal;
        }
        public static AI_Weite getObject(int lNo)
        {
            AI_Weite rVal = getObject(lNo, false);
            return rVal;
        }
        /// <summary>
        /// Passes -1 as the second argument of the two-argument overload.
        /// </summary>
        public string getText([MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            string rVal = this.getText(bRefresh, -1);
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
                // Copies the native characters into a new string on each access; a null pointer
                // gives an empty string.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameWeite, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameWeite, false);
                return rVal;
            }
        }
        /// <summary>
        /// Forwards with false as the bRefresh-style argument.
        /// </summary>
        public List<int> getSTDWeite()
        {
            List<int> rVal = getSTDWeite(false);
            return rVal;
        }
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
            this.m_pWeite = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// In both branches the base cleanup sits in a finally block, so it still runs if OnDispose
        /// or OnFinalize throws.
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
