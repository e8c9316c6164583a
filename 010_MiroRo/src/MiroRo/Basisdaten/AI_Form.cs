/*
 * Wraps a native CAI_Form pointer in a disposable managed object. Callers get instances from the
 * static getObject, which looks a number up in FormenColl() through Module1.ebf. A found pointer
 * goes to the private constructor; otherwise an empty wrapper comes back. The remaining overloads
 * fill in default flags and forward to fuller overloads.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace MiroRo.Basisdaten
{
    //-----------------------------------------------------------------------
    //
    //    AI_Form
    //
    //-----------------------------------------------------------------------
    public partial class AI_Form : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init() and cleared only when the constructor receives a non-null pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Form* m_pForm;

        #region AI_Form methods

        //- ------------ -
        //- Construction -
        //- ------------ -
        unsafe private AI_Form(CAI_Form* pForm)
        {
	        // Stays false until construction finishes, so an exception on the way makes the
	        // finally call base.Dispose(true).
	        bool	bSuccess = false;

	        try 
            {
		        init();

		        // A null pointer keeps the defaults from init(): no native object and
		        // m_bPtrToDelete true. bSuccess is set first so the finally does not dispose.
		        if (pForm == null)
		        {
			        bSuccess = true;
			        return;
		        }

		        m_pForm = pForm;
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
        private void ZZZLL_Destruct()
        {
	        ZZZLL_Destroy();
        }

        //-------------------------------------------------------------------
        //
        // Methods
        //
        //-------------------------------------------------------------------
        public static AI_Form[] getObjList()
        {
	        return getObjList(false);
        }

        unsafe public static AI_Form getObject(int lNo, [MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
	        CAI_Form* pForm = Module1.ebf((FormCollection*)Module1.FormenColl(), lNo, bRefresh);
	        // A null lookup result becomes an empty wrapper from the parameterless constructor, so
	        // callers always receive an object, never null.
	        if (pForm != null)
		        return new AI_Form(pForm);
	        else
		        return new AI_Form();
        }

        public static AI_Form getObject(int lNo)
        {
	        return getObject(lNo, false);
        }

        public string getText([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
	        // The argument-less getText() ends here: it passes bRefresh false, and this overload
	        // adds -1 as the second argument.
	        return getText(bRefresh, -1);
        }

        public string getText()
        {
	        return getText(false);
        }

        //-------------------------------------------------------------------
        //
        // Static class methods
        //
        //-------------------------------------------------------------------
        public static string getText(int lNo)
        {
	        return getText(lNo, false);
        }

        unsafe public static String AttribText
        {
	        get 
            {
		        // Passes the same id 1012 and false that AttribAktiv hands to Module1.glr; the
		        // char pointer from gls is copied into a new String.
		        return new String(Module1.gls(Module1.ArtikelAttribute(), 1012, false));
	        }
        }

        unsafe public static bool AttribAktiv
	    {
		    [return: MarshalAs(UnmanagedType.U1)]
		    get
            {
			    return Module1.glr(Module1.ArtikelAttribute(), 1012, false);
		    }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool IstPersistent()
        {
	        // IstPersistent and isValid both return istGueltig(), so they always agree.
	        return istGueltig();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool isValid()
        {
	        return istGueltig();
        }

        protected override unsafe void init()
        {
	        m_bPtrToDelete = true;
	        m_pForm = null;
        }

        protected void checkPtr()
        {
	        return;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
	        // Both paths put base.Dispose in a finally, so base cleanup runs even if native
	        // teardown throws. The true path goes through ZZZLL_Destruct, which only calls
	        // ZZZLL_Destroy.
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
