/*
 * Interop helpers for the GUI layer with a basic dispose pattern. The static copyData here
 * forwards to a three-argument overload, fixing the direction flag to false.
 */
using System;
using System.Runtime.InteropServices;
using std;
using MiroRo.Filter;

namespace HisGui
{
    // This class supplies common utility methods.
    // これはGUIドッキングのための共通関数を集めたクラスです。
    partial class AI_HisInterop : IDisposable
    {
        public static unsafe void copyData(InfoBuffer* vInfos, AI_Filter.INFO_STRUCT[] rfVInfos)
        {
            copyData(vInfos, out rfVInfos, false);
        }

        private void releaseUnmanagedResources()
        {
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool e)
        {
            // Only an explicit Dispose() passes true; releaseUnmanagedResources is empty, so
            // either path currently releases nothing.
            if (e)
            {
                releaseUnmanagedResources();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
