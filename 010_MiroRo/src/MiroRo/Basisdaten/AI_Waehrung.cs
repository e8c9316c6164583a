/*
 * Wraps a native CAI_Waehrung record that is looked up by the string strKurz. The instance getters
 * forward to overloads with false. The static holeHausBetrag overloads forward to fuller overloads
 * with 2 as an extra last argument. A wrapper built from a pointer borrows it, and disposal runs
 * OnFinalize before the MDL_WrapperBase cleanup.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Waehrung : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only when the pointer constructor adopts a non-null
        /// pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Waehrung* m_pWaehrung;
        /// <summary>
        /// Keeps a non-null pWaehrung without ownership. A null argument leaves the null pointer
        /// from init. If a step throws, the finally block disposes the base before rethrowing.
        /// </summary>
        unsafe private AI_Waehrung(CAI_Waehrung* pWaehrung)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pWaehrung != null)
                {
                    this.m_pWaehrung = pWaehrung;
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
        unsafe public static AI_Waehrung[] getObjList()
        {
            AI_Waehrung[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// The lookup key is the string strKurz, and the call forwards with false as bRefresh.
        /// </summary>
        public static AI_Waehrung getObject(string strKurz)
        {
            AI_Waehrung rVal = getObject(strKurz, false);
            return rVal;
        }
        public string getText()
        {
            string rVal = getText(false);
            return rVal;
        }
        public string getBezeich()
        {
            string rVal = getBezeich(false);
            return rVal;
        }
        public double getFaktor()
        {
            double rVal = getFaktor(false);
            return rVal;
        }
        public string getKurz()
        {
            string rVal = getKurz(false);
            return rVal;
        }
        public DateTime getDatum()
        {
            DateTime rVal = getDatum(false);
            return rVal;
        }
        /// <summary>
        /// Both overloads fix the last argument at 2. This one passes dtDatum through, and the next
        /// overload omits the date.
        /// </summary>
        public static double holeHausBetrag(DateTime dtDatum, double dVKFremd, string strFremdWaehrung, string strHausWaehrung)
        {
            double rVal = holeHausBetrag(dtDatum, dVKFremd, strFremdWaehrung, strHausWaehrung, 2);
            return rVal;
        }
        public static double holeHausBetrag(double dVKFremd, string strFremdWaehrung, string strHausWaehrung)
        {
            double rVal = holeHausBetrag(dVKFremd, strFremdWaehrung, strHausWaehrung, 2);
            return rVal;
        }
        unsafe protected override void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pWaehrung = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// The base cleanup sits in a finally block on both paths, so it runs even if OnFinalize
        /// throws.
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
