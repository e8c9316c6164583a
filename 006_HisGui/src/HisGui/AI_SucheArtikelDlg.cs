/*
 * Managed wrapper holding a native dialog pointer and an optional parent window. Both constructors
 * reset the fields through init before setting the parent and calling initPtr. Dispose sends both
 * the disposing and the finalizer paths through _ManagedDispose before base disposal.
 */
using System.Windows.Forms;


using MiroRo.Filter;

namespace HisGui
{
    public partial class AI_SucheArtikelDlg : GUI_WrapperBase
    {
        unsafe private CAI_SucheArtikelDlg* m_pSucheArtikelDlg;
        private System.Windows.Forms.IWin32Window m_rfParent;


        public AI_SucheArtikelDlg(System.Windows.Forms.IWin32Window rfParent)
            : base()
        {
            init();

            // Assigned after init because init clears m_rfParent to null.
            m_rfParent = rfParent;

            initPtr();
        }

        public AI_SucheArtikelDlg()
            : base()
        {
            init();

            initPtr();
        }

        private void ManagedDispose()
        {
            _ManagedDispose();
        }

        unsafe protected override void init()
        {
            base.init();

            // Null after this reset; every constructor calls init before initPtr.
            m_pSucheArtikelDlg = null;
            m_rfParent = null;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        unsafe protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    ManagedDispose();
                }
                finally
                {
                    // The finally block runs base disposal even if the managed cleanup throws.
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    _ManagedDispose();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
