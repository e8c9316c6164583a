/*
 * Wraps a native CAI_Konto pointer, fetched by number from KontenColl() through Module1.ehd, in a
 * disposable managed object. Public overloads fill in a false refresh flag and forward. This
 * covers the plain text and the getA* accessors. A null lookup yields an empty wrapper rather than
 * null. Dispose runs native teardown and then base cleanup on both the explicit and finalizer
 * paths.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;

namespace MiroRo.Basisdaten
{
    //-----------------------------------------------------------------------
    //
    //    AI_Konto
    //
    //-----------------------------------------------------------------------
    public partial class AI_Konto : MDL_WrapperBase
    {
        protected bool m_bPtrToDelete;
        unsafe private CAI_Konto *m_pKonto;

        #region AI_Konto methods

        //- ------------ -
        //- Construction -
        //- ------------ -
        unsafe private AI_Konto(CAI_Konto *pKonto)
        {
	        // Stays false until construction completes, so an exception makes the finally call
	        // base.Dispose(true).
	        bool	bSuccess = false;

	        try 
            {
		        init ();

		        // A null pointer keeps init()'s defaults: no native object and m_bPtrToDelete
		        // true.
		        if (pKonto == null)
		        {
			        bSuccess = true;
			        return;
		        }

		        m_pKonto = pKonto;
		        m_bPtrToDelete = false;

		        bSuccess = true;
	        }
	        finally 
            {
		        if (!bSuccess)
			        base.Dispose (true);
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
        public static AI_Konto [] getObjList ()
        {
	        return getObjList (false);
        }

        unsafe public static AI_Konto getObject (int lNo, [MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
	        CAI_Konto* pKonto = Module1.ehd ((KontenCollection*)Module1.KontenColl (), lNo, bRefresh);;
	        // A null result from ehd is turned into an empty wrapper via the parameterless
	        // constructor.
	        if (pKonto != null)
		        return new AI_Konto (pKonto);
	        else
		        return new AI_Konto ();
        }

        public static AI_Konto getObject (int lNo)
        {
	        return getObject (lNo, false);
        }

        public string getText ()
        {
	        return getText (false);
        }

        public static string getText (int lNo)
        {
	        return getText (lNo, false);
        }

        unsafe public static String AttribText
        {
	        get {
		        // Passes the same id 3001 and false that AttribAktiv gives to Module1.glr; the gls
		        // result is copied into a new String.
		        return new String (Module1.gls (Module1.ArtikelAttribute (), 3001, false));
	        }
	    }

        unsafe public static bool AttribAktiv
	    {
		    [return: MarshalAs(UnmanagedType.U1)]
		    get {
			    return (Module1.glr (Module1.ArtikelAttribute (), 3001, false));
		    }
	    }

        /// <summary>
        /// Each getA* accessor forwards with false as its only argument.
        /// </summary>
        public int getABLZ ()
        {
	        return getABLZ (false);
        }

        public string getAKto ()
        {
	        return getAKto (false);
        }

        public string getAName0 ()
        {
	        return getAName0 (false);
        }

        public string getAName1 ()
        {
	        return getAName1 (false);
        }

        public string getABank ()
        {
	        return getABank (false);
        }

        public string getAOrt ()
        {
	        return getAOrt (false);
        }

        protected override unsafe void init()
        {
	        m_bPtrToDelete = true;
	        m_pKonto = null;
        }

        protected void checkPtr()
        {
	        return;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
	        // base.Dispose is in a finally on both branches, so base cleanup happens even if
	        // ZZZLL_Destroy throws.
	        if (b) 
            {
		        try 
                {
			        ZZZLL_Destruct ();
		        } 
                finally 
                {
			        base.Dispose (true);
		        }
	        } 
            else 
            {
		        try 
                {
			        ZZZLL_Destroy ();
		        } 
                finally 
                {
			        base.Dispose (false);
		        }
	        }
        }
        #endregion
    }
}
