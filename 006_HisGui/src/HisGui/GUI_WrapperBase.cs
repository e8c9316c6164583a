/*
 * Base class for the wrapper types. The constructor calls the overridable init and initPtr hooks,
 * and disposal goes through a Disposed flag. The static copyData and makeNETException members
 * forward to AI_HisInterop so derived wrappers can reach those helpers through the base.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using std;

namespace HisGui
{
    // The base class of all the ...Wrapper classes.
    // 全ての... Wrapperクラスの基底クラス.
    public class GUI_WrapperBase : IDisposable
    {
        protected bool Disposed;

        public GUI_WrapperBase()
        {
            // init runs before initPtr, so Disposed is already false when initPtr executes;
            // virtual overrides run before any derived constructor body.
            init();
            initPtr();
        }

        ~GUI_WrapperBase()
        {
            // The finalizer passes false, and Dispose() suppresses finalization after an explicit
            // call.
            Dispose(false);
        }

        private void releaseManaged()
        {
            releaseUnmanaged();
        }

        private void releaseUnmanaged()
        {
            if (!Disposed)
            {
                // A repeated call finds Disposed already true and does nothing.
                Disposed = true;
            }
        }

        public static unsafe void copyData(StringBuffer* vstr, out string[] rfVStr, [MarshalAs(UnmanagedType.U1)] bool bToManaged)
        {
            AI_HisInterop.copyData(vstr, out rfVStr, bToManaged);
        }

        public static unsafe void copyData(StringBuffer* vstr, [Out] string[]* rfVStr, [MarshalAs(UnmanagedType.U1)] bool bToManaged)
        {
            AI_HisInterop.copyData(vstr, rfVStr, bToManaged);
        }

        // Is called by the constructor.
        // コンストラクタから呼び出されます.
        protected virtual void init()
        {
            this.Disposed = false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool initPtr()
        {
            // The constructor ignores this return value, and the base always returns true.
            bool exists = true;
            return exists;
        }

        protected static unsafe ApplicationException makeNETException(CAI_Exception* ex)
        {
            ApplicationException exception = AI_HisInterop.makeNETException(ex);
            return exception;
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool e)
        {
            if (e)
            {
                this.releaseManaged();
            }
            else
            {
                this.releaseUnmanaged();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
