/*
 * Wraps a native CAI_Groessen pointer, fetched by number from GroessenColl() through Module1.edx,
 * in a disposable managed object. The public overloads mostly supply default arguments and forward
 * to fuller overloads. Plain getters pass false as the final flag, while setters and the GG-number
 * getters pass true. The getGroePos family lets callers drop trailing options, which then default
 * to ignore case, trim and no norm. A null lookup yields an empty wrapper, and disposal always
 * ends in base cleanup after native teardown.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace MiroRo.Basisdaten
{
    //-----------------------------------------------------------------------
    //
    //	AI_Groessen
    //
    //-----------------------------------------------------------------------
    public partial class AI_Groessen : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init() and cleared only when the constructor is given a non-null pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Groessen* m_pGroessen;

        #region AI_Groessen methods
        unsafe private AI_Groessen(CAI_Groessen* pGroes)
        {
	        // Remains false until the constructor completes, so any exception before that makes
	        // the finally call base.Dispose(true).
	        bool	bSuccess = false;

	        try 
            {
		        init();

		        // Keeps init()'s defaults (null pointer, m_bPtrToDelete true) and marks success
		        // first, so the early return is not treated as a failure.
		        if (pGroes == null)
		        {
			        bSuccess = true;
			        return;
		        }

		        m_pGroessen = pGroes;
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
        public static AI_Groessen [] getObjList()
        {
	        return getObjList(false);
        }

        unsafe public static AI_Groessen getObject(int lGG, [MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
	        CAI_Groessen* pGroes = Module1.edx((GroessenCollection*)Module1.GroessenColl(), lGG, bRefresh);
	        // When edx returns null, the parameterless constructor builds an empty wrapper, so
	        // getObject never returns null.
	        if (pGroes != null)
		        return new AI_Groessen(pGroes);
	        else
		        return new AI_Groessen();
        }

        public static AI_Groessen getObject(int lGG)
        {
	        return getObject(lGG, false);
        }

        public int getNr()
        {
	        return getNr(false);
        }

        public string getGroesse(int lGroessePos)
        {
	        return getGroesse(lGroessePos, false);
        }

        public int getGesamtGGNr()
        {
	        // Unlike getNr and getGroesse, which pass false, both GG-number getters (getGesamtGGNr
	        // and getGroesseGG) pass true.
	        return getGesamtGGNr(true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setGesamtGGNr(int lGGSum)
        {
	        // Every setter in this class forwards with true as its final argument.
	        return setGesamtGGNr(lGGSum, true);
        }

        public int getGroesseGG(int iGrNr)
        {
	        return getGroesseGG(iGrNr, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setGroesseGG(int iGrNr, int lGrGG)
        {
	        return setGroesseGG(iGrNr, lGrGG, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setGroesse(int iGrNr, string strText)
        {
	        return setGroesse(iGrNr, strText, true);
        }

        public string getDruckText(int lGroessePos)
        {
	        return getDruckText(lGroessePos, false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setDruckText(int lGroessePos, string strText)
        {
	        return setDruckText(lGroessePos, strText, true);
        }

        public string getGroesseNorm(int lGroessePos)
        {
	        return getGroesseNorm(lGroessePos, false);
        }

        public int getGroePos(string rfStrText, [MarshalAs(UnmanagedType.U1)]bool bIgnoreCase, [MarshalAs(UnmanagedType.U1)]bool bTrim, [MarshalAs(UnmanagedType.U1)]bool bNorm)
        {
	        // bNorm is passed through as given, with true appended as the last argument.
	        return getGroePos(rfStrText, bIgnoreCase, bTrim, bNorm, true);
        }

        public int getGroePos(string rfStrText, [MarshalAs(UnmanagedType.U1)]bool bIgnoreCase, [MarshalAs(UnmanagedType.U1)]bool bTrim)
        {
	        // Omitting bNorm means false.
	        return getGroePos(rfStrText, bIgnoreCase, bTrim, false, true);
        }

        public int getGroePos(string rfStrText, [MarshalAs(UnmanagedType.U1)]bool bIgnoreCase)
        {
	        return getGroePos(rfStrText, bIgnoreCase, true, false, true);
        }

        /// <summary>
        /// Example: getGroePos("M") forwards as getGroePos("M", true, true, false, true), so case
        /// is ignored, the text is trimmed and no norm is applied.
        /// </summary>
        public int getGroePos(string rfStrText)
        {
	        return getGroePos(rfStrText, true, true, false, true);
        }

        public int getGroePosDruTxt(string rfStrText, [MarshalAs(UnmanagedType.U1)]bool bIgnoreCase)
        {
	        // getGroePosDruTxt and getGroeNormPos follow the same rule: bIgnoreCase defaults to
	        // true, and the trailing argument is always true.
	        return getGroePosDruTxt(rfStrText, bIgnoreCase, true);
        }

        public int getGroePosDruTxt(string rfStrText)
        {
	        return getGroePosDruTxt(rfStrText, true, true);
        }

        public int getGroeNormPos(string rfStrText, [MarshalAs(UnmanagedType.U1)]bool bIgnoreCase)
        {
	        return getGroeNormPos(rfStrText, bIgnoreCase, true);
        }

        public int getGroeNormPos(string rfStrText)
        {
	        return getGroeNormPos(rfStrText, true, true);
        }

        public string getText()
        {
	        return getText(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setText(string Text)
        {
	        return setText(Text, true);
        }

        unsafe public static string AttribTextGroessen
	    {
		    get
            {
			    // Uses the same id 1025 and false as AttribAktivGroessen, which calls Module1.glr.
			    // The gls result is copied into a new String.
			    return new String(Module1.gls(Module1.ArtikelAttribute(), 1025, false));
		    }
        }

        unsafe public static bool AttribAktivGroessen
	    {
		    [return: MarshalAs(UnmanagedType.U1)]
		    get
            {
			    return Module1.glr(Module1.ArtikelAttribute(), 1025, false);
		    }
        }

        protected override unsafe void init()
        {
	        m_bPtrToDelete = true;
	        m_pGroessen = null;
        }

        protected void checkPtr()
        {
	        return;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
	        // base.Dispose sits in a finally on both branches, so base cleanup runs even if
	        // ZZZLL_Destroy throws.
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
