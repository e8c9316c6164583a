/*
 * Base for collection wrappers: it tracks a disposed flag and offers static calls that tear down
 * global native state. The constructor runs init and, if init throws, disposes the base before the
 * exception propagates; both Dispose paths go through FinalizeExec.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Microsoft.VisualC;

namespace MiroRo.Collections
{	public class AI_CollectionsBase : MDL_WrapperBase
	{

    #region KonstruktorenUndDestruktor 
        protected bool m_bDisposed;

        /// <summary>
        /// fInitializing turns true only after init returns, so an exception from init leaves it
        /// false and the finally block runs base.Dispose(true).
        /// </summary>
        protected AI_CollectionsBase()
        {
            bool fInitializing = false;
            try
            {
                init();
                fInitializing = true;

            }
            finally
            {
                if(!fInitializing)
                    base.Dispose(true);
            }

        }

        [HandleProcessCorruptedStateExceptions]
        unsafe protected override void Dispose(bool b)
        {
            if (b)
            {
                try
                {
                    DisposeExec();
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
                    FinalizeExec();
                }
                finally
                {
                    base.
                                      Dispose(false);
                }
            }
        }
        unsafe private void DisposeExec()
        {
            { 
                FinalizeExec();
            }
        }

	#endregion
      	public static void TerminateGlobalCollections()
      	{
					NativeMethods.AI_TerminateGlobalCollections();
      	}
      	
      	public static void TerminateAllGlobals()
      	{
					NativeMethods.AI_TerminateAllGlobals();
      	}
        /// <summary>
        /// Only the first call changes anything; later calls see m_bDisposed already set and do
        /// nothing.
        /// </summary>
        unsafe private void FinalizeExec()
        {
        	if( !(m_bDisposed) )
        	{
    				m_bDisposed = true;
        	}

        }
    	protected override void init()
    	{
				m_bDisposed = false;
    	}
	}
}
