/*
 * Passes calls through to helper routines in the global Module1 and converts their results to
 * double or int. The class also keeps a disposal flag, which either Dispose path sets.
 */
using System;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Resources;

namespace MiroRo.Misc
{
	public partial class AI_GlobalFnkt : IDisposable
    {
		#region private variables
		/// <summary>
		/// Once set it is never cleared, so disposing again leaves it true.
		/// </summary>
		private bool m_bDisposed;
        #endregion

        #region construction, destruction
        public AI_GlobalFnkt()
		{
			init();
        }
        private void jym()
        {
			jyn();
		}
		private void jyn() {
			// Makes a repeated call a no-op.
			if (!m_bDisposed)
			{
				m_bDisposed = true;
			}
		}
		#endregion

		#region public functions
		public static double AIRoundFrac(double d, int iAnzFrac) 
		{			
			double dd=System.Convert.ToDouble(global::Module1.AIRoundFrac(d,iAnzFrac));
			return dd;			
		}
		public static double AIRoundFrac(double d) 
		{			
			// The default digit count is 2, so AIRoundFrac(x) gives the same result as
			// AIRoundFrac(x, 2).
			return AIRoundFrac(d,2);
		}
		public static int SchreibeProtokollDBF(string rfStrIArtNr, string rfStrArtikelNr, string rfStrFil, string rfStrArt) 
		{
			// Passes empty strings for the four trailing arguments.
			return SchreibeProtokollDBF(rfStrIArtNr,rfStrArtikelNr,rfStrFil,rfStrArt,"","","","");
		}
		public int MakeHisAltDekade(int iTag)
		{
			return  System.Convert.ToInt32(global::Module1.MakeHisAltDekade(iTag));
		}
		#endregion 
		 
		#region private functions
		private void init()
		{
			m_bDisposed=false;
		}
		/// <summary>
		/// for placing in Dispose method the dispose code of 
		/// imcorporating classes
		/// should normally set fields to null
		/// (May be called more than once.)
		/// </summary>
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose(bool b)
		{
			// Both branches end in jyn, so the flag is set either way.
			if (b ) 
			{
				jym();// do control dispose
			}
			else 
			{
				jyn();// do control finalize
			}
		}

		public void Dispose()
		{
			Dispose(true);
			// Disposal has already run, so finalization is not needed.
			System.GC.SuppressFinalize(this);
		}
        #endregion
    }
}
