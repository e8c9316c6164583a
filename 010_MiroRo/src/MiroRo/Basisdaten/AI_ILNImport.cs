/*
 * Wraps a native CAI_ILNImport pointer in a disposable managed object; lookups here take a string
 * instead of a number. Each public overload appends a final flag and forwards: getObjList and
 * getObject pass false, setILN passes true. The constructor keeps init()'s defaults for a null
 * pointer, and Dispose runs native teardown before base cleanup on both paths.
 */
using System.Runtime;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace MiroRo.Basisdaten
{
    //-----------------------------------------------------------------------
    //
    //	AI_ILNImport
    //
    //-----------------------------------------------------------------------
    public partial class AI_ILNImport : MDL_WrapperBase
    {
        protected bool m_bPtrToDelete;
        unsafe private CAI_ILNImport* m_pILNImport;

        #region AI_ILNImport methods

        //- ------------ -
        //- Construction -
        //- ------------ -
        unsafe private AI_ILNImport(CAI_ILNImport* pILNImport)
        {
	        // Only a fully completed constructor sets this to true. Otherwise the finally disposes
	        // the base part of the half-built object.
	        bool	bSuccess = false;

	        try 
            {
		        init();

		        // A null pointer leaves m_pILNImport null and m_bPtrToDelete true, as set by
		        // init().
		        if (pILNImport == null)
		        {
			        bSuccess = true;
			        return;
		        }

		        m_pILNImport = pILNImport;
		        m_bPtrToDelete = false;

		        bSuccess = true;
	        }
	        finally 
            {
		        if (!bSuccess)
			        base.Dispose(true);
	        }
        }

        //- ----------- -
        //- Destruction -
        //- ----------- -
        private void ZZZLL_Destruct ()
        {
	        ZZZLL_Destroy ();
        }

        //-------------------------------------------------------------------
        //
        // Methods
        //
        //-------------------------------------------------------------------
        public static AI_ILNImport[] getObjList()
        {
	        return getObjList(false);
        }

        public static AI_ILNImport getObject(string strILN)
        {
	        return getObject(strILN, false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setILN([MarshalAs(UnmanagedType.U1)] bool bDupKey, string strILN)
        {
	        // bDupKey and strILN are forwarded unchanged, with true appended as the last argument.
	        return setILN(bDupKey, strILN, true);
        }

        protected override unsafe void init()
        {
	        m_bPtrToDelete = true;
	        m_pILNImport = null;
        }

        protected void checkPtr()
        {
	        return;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
	        // Both branches end in base.Dispose inside a finally, so base cleanup runs even if
	        // native teardown throws.
	        if (b) 
            {
		        try 
                {
			        ZZZLL_Destruct();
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
			        ZZZLL_Destroy();
		        }
		        finally 
                {
			        base.Dispose(false);
		        }
	        }

        }
        #endregion
    }
}
