/*
 * Wraps a native CAI_Saison record and exposes three static season indices read straight from
 * Module1 fields. getObject gets a pointer from Module1.esk for entry lNo in the collection from
 * Module1.SaisonsColl, and the instance getters forward to bRefresh overloads with false. The
 * season attribute text and active flag come from Module1.ArtikelAttribute. A wrapper built from a
 * pointer borrows it, and disposal runs OnFinalize before the MDL_WrapperBase cleanup.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Saison : MDL_WrapperBase
    {
        /// <summary>
        /// True after init and cleared once the pointer constructor stores a non-null pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Saison* m_pSaison;
        /// <summary>
        /// AKTSAISON, VORSAISON and VORVORSAISON read Module1.bce, bcd and bcc on each access
        /// instead of keeping copies, so they always show the current field values.
        /// </summary>
        unsafe public static int AKTSAISON
        {
            get
            {
                int rVal = Module1.bce;
                return rVal;
            }
        }
        unsafe public static int VORSAISON
        {
            get
            {
                int rVal = Module1.bcd;
                return rVal;
            }
        }
        unsafe public static int VORVORSAISON
        {
            get
            {
                int rVal = Module1.bcc;
                return rVal;
            }
        }
        /// <summary>
        /// Borrows pSaison when it is non-null and otherwise leaves the null pointer that init set.
        /// On an exception, the finally block disposes the base before rethrowing.
        /// </summary>
        unsafe private AI_Saison(CAI_Saison* pSaison)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pSaison != null)
                {
                    this.m_pSaison = pSaison;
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
        unsafe public static AI_Saison[] getObjList()
        {
            AI_Saison[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// The result is never null. When esk returns no pointer, the caller gets an empty wrapper
        /// and should test isValid.
        /// </summary>
        unsafe public static AI_Saison getObject(int lNo, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Saison rVal;
            CAI_Saison* pSaison = Module1.esk(Module1.SaisonsColl(), lNo, bRefresh);
            if (pSaison != null)
            {
                rVal = new AI_Saison(pSaison);
            }
            else
            {
                rVal = new AI_Saison();
            }
            return rVal;
        }
        public static AI_Saison getObject(int lNo)
        {
            AI_Saison rVal = getObject(lNo, false);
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
                // Copies the characters gls returns for the season attribute into a new managed
                // string on each access.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSaison, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameSaison, false);
                return rVal;
            }
        }
        /// <summary>
        /// getNr, getVonDatum, getBisDatum and getSTDSaison each forward with false as their
        /// argument.
        /// </summary>
        public int getNr()
        {
            int rVal = getNr(false);
            return rVal;
        }
        public DateTime getVonDatum()
        {
            DateTime rVal = getVonDatum(false);
            return rVal;
        }
        public DateTime getBisDatum()
        {
            DateTime rVal = getBisDatum(false);
            return rVal;
        }
        public List<int> getSTDSaison()
        {
            List<int> rVal = getSTDSaison(false);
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
            this.m_pSaison = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// Whichever path runs, the base Dispose is placed in a finally block and so follows
        /// OnDispose or OnFinalize even when they throw.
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
