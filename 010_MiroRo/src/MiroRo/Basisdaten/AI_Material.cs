/*
 * Wraps a native CAI_Material record for managed callers. The static getObject asks Module1.eki
 * for entry lNo in the collection from Module1.MaterialColl and wraps the pointer it returns. Most
 * instance members are convenience overloads that forward to fuller overloads, passing bRefresh
 * false. A wrapper built from a pointer borrows it and sets m_bPtrToDelete to false, while a
 * wrapper built without one keeps a null pointer. Both explicit Dispose and finalization run
 * OnFinalize first and then the MDL_WrapperBase cleanup.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;

namespace MiroRo.Basisdaten
{
    public partial class AI_Material : MDL_WrapperBase
    {
        /// <summary>
        /// True only while no native pointer has been adopted. init sets it, and the pointer
        /// constructor clears it once it stores a non-null pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Material* m_pMaterial;
        /// <summary>
        /// Takes the native pointer without ownership. If pMaterial is null, the object keeps the
        /// state init gave it. If init or the assignment throws, bOK stays false, so the finally
        /// block disposes the base and then the exception propagates.
        /// </summary>
        unsafe private AI_Material(CAI_Material* pMaterial)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pMaterial != null)
                {
                    this.m_pMaterial = pMaterial;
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
        unsafe public static AI_Material[] getObjList()
        {
            AI_Material[] rVal = getObjList(false);
            return rVal;
        }
        /// <summary>
        /// Never returns null. When eki yields no pointer for lNo, the method returns a wrapper
        /// with a null native pointer, so callers should test isValid or IstPersistent rather than
        /// compare with null.
        /// </summary>
        unsafe public static AI_Material getObject(int lNo, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Material rVal;
            CAI_Material* pMaterial = Module1.eki(Module1.MaterialColl(), lNo, bRefresh);
            if (pMaterial != null)
            {
                rVal = new AI_Material(pMaterial);
            }
            else
            {
                rVal = new AI_Material();
            }
            return rVal;
        }
        public static AI_Material getObject(int lNo)
        {
            AI_Material rVal = getObject(lNo, false);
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
                // Copies the characters at the pointer gls returns for the material attribute of
                // ArtikelAttribute into a new managed string on every read. A null pointer gives
                // an empty string.
                string rVal = new string(Module1.gls(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameMat, false));
                return rVal;
            }
        }
        unsafe public static bool AttribAktiv
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                // Converts the result of glr for the same attribute index to bool. Nothing is
                // cached, so each read asks again.
                bool rVal = (bool)Module1.glr(Module1.ArtikelAttribute(), (int)ARTIKEL_ATTRIBUTE.aaAttributNameMat, false);
                return rVal;
            }
        }
        public List<int> getEASMaterial()
        {
            List<int> rVal = getEASMaterial(false);
            return rVal;
        }
        /// <summary>
        /// IstPersistent and isValid both return istGueltig, so they always agree.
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
            this.m_pMaterial = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// b true is the explicit Dispose path and b false the finalizer path. In both, the base
        /// cleanup sits in a finally block, so it runs even if OnFinalize throws.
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
