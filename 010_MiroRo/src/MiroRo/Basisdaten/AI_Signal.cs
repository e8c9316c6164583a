/*
 * Wraps a native CAI_Signal record that is looked up by a string number. getObject and getText
 * forward to overloads with false. get_AttribText picks one of four signal attribute names from
 * Module1.ArtikelAttribute according to an integer. OnDispose has an empty body, so explicit
 * Dispose goes straight to the base cleanup, and only the finalizer path calls OnFinalize first.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Signal : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only when a non-null pointer is adopted.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Signal* m_pSignal;
        /// <summary>
        /// Borrows pSignal without ownership when it is non-null. If a step throws, the finally
        /// block disposes the base before the exception propagates.
        /// </summary>
        unsafe private AI_Signal(CAI_Signal* pSignal)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pSignal != null)
                {
                    this.m_pSignal = pSignal;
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
        }
        unsafe public static AI_Signal[] getObjList()
        {
            AI_Signal[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// Lookups here are keyed by the string strNr rather than by an integer.
        /// </summary>
        public static AI_Signal getObject(string strNr)
        {
            AI_Signal rVal = getObject(strNr, false);
            return rVal;
        }
        public string getText()
        {
            string rVal = this.getText(false);
            return rVal;
        }
        public static string getText(string strNr)
        {
            string rVal = getText(strNr, false);
            return rVal;
        }
        /// <summary>
        /// Only 2, 3 and 4 have their own cases. Any other value, including 0, 1 or a negative
        /// number, falls to the default and returns the same text as AttribText. For example,
        /// iSignal 5 reads aaAttributNameSigPkTxt.
        /// </summary>
        unsafe public static string get_AttribText(int iSignal)
        {
            string rVal;
            switch (iSignal)
            {
                case 2:
                    rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSigKonf, false));
                    break;
                case 3:
                    rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSigFrische, false));
                    break;
                case 4:
                    rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSigService, false));
                    break;
                default:
                    rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSigPkTxt, false));
                    break;
            }
            return rVal;
        }
        /// <summary>
        /// Reads the same attribute index as the default branch of get_AttribText.
        /// </summary>
        unsafe public static string AttribText
        {
            get
            {
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSigPkTxt, false));
                return rVal;
            }
        }
        public string getNummer()
        {
            string rVal = getNummer(false);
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
            this.m_pSignal = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// With b true, only the empty OnDispose runs before the base cleanup. With b false,
        /// OnFinalize runs first, and the base cleanup follows in a finally block.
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
