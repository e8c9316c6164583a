/*
 * Wraps a native CAI_Warengruppe record that is looked up by a string number. The nested SortModus
 * selects the list order for getObjList. The parameterless getters and getText forward to
 * overloads with false or -1, and the attribute text and active flag come from
 * Module1.ArtikelAttribute. A wrapper built from a pointer borrows it, and disposal runs
 * OnFinalize before the base cleanup.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Warengruppe : MDL_WrapperBase
    {
        /// <summary>
        /// sort_null is 0 and sort_nr is 1.
        /// </summary>
        public enum SortModus
        {
            sort_null = 0,
            sort_nr
        }
        /// <summary>
        /// Set to true by init and cleared once a non-null pointer is stored.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Warengruppe* m_pWarengruppe;
        /// <summary>
        /// Borrows pWG without ownership. If init or the assignment throws, the finally block
        /// disposes the base before the exception leaves.
        /// </summary>
        unsafe private AI_Warengruppe(CAI_Warengruppe* pWG)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pWG != null)
                {
                    this.m_pWarengruppe = pWG;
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
        unsafe public static AI_Warengruppe[] getObjList(AI_Warengruppe.SortModus modus)
        {
            AI_Warengruppe[] rVal = getObjList(modus, false);
            return rVal;
        }
        /// <summary>
        /// Defaults to sort_nr, not sort_null, so calling without a mode is the same as passing
        /// SortModus.sort_nr.
        /// </summary>
        unsafe public static AI_Warengruppe[] getObjList()
        {
            AI_Warengruppe[] rVal = getObjList(AI_Warengruppe.SortModus.sort_nr, false);
            return rVal;
        }
        public static AI_Warengruppe getObject(string strNr)
        {
            AI_Warengruppe rVal = getObject(strNr, false);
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
        public static string getText(string strNr)
        {
            string rVal = getText(strNr, false);
            return rVal;
        }
        unsafe public static string AttribText
        {
            get
            {
                // Creates a new managed string from the characters gls returns for the WG
                // attribute, on every read.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameWG, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameWG, false);
                return rVal;
            }
        }
        public string getNummer()
        {
            string rVal = getNummer(false);
            return rVal;
        }
        /// <summary>
        /// getEASWgrp, getEtArt and getArtiArt each forward with false.
        /// </summary>
        public List<int> getEASWgrp()
        {
            List<int> rVal = getEASWgrp(false);
            return rVal;
        }
        public int getEtArt()
        {
            int rVal = getEtArt(false);
            return rVal;
        }
        public int getArtiArt()
        {
            int rVal = getArtiArt(false);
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
            this.m_pWarengruppe = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// The base Dispose is placed in a finally block on both paths, so MDL_WrapperBase cleanup
        /// follows OnFinalize even when it throws.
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
