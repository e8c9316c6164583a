/*
 * Managed wrapper for a native filter dialog. Each constructor resets state through init, then
 * stores the parent window and the flag for whether an empty result is allowed, where given, and
 * calls initPtr. The ShowDialog overloads store the given parent before delegating. getFilterInfos
 * calls its two-output overload and discards the empty flag. Dispose runs _ManagedDispose and then
 * base disposal on both paths.
 */
using System.Windows.Forms;


using MiroRo.Filter;


namespace HisGui
{
    public partial class HIS_FilterDlg : GUI_WrapperBase
    {
        unsafe private CHIS_FilterDlg* m_pFilterDlg;
        private System.Windows.Forms.IWin32Window m_rfParent;

        /// <summary>
        /// False after init; only the two-argument constructor sets it to true.
        /// </summary>
        private bool m_bLeerErlaubt;

        public HIS_FilterDlg(System.Windows.Forms.IWin32Window rfParent, bool bLeerErlaubt)
            : base()
        {
            init();

            m_rfParent = rfParent;
            // Assigned after init because init resets the flag to false.
            m_bLeerErlaubt = bLeerErlaubt;

            initPtr();
        }

        public HIS_FilterDlg(System.Windows.Forms.IWin32Window rfParent)
            : base()
        {
            init();

            m_rfParent = rfParent;

            initPtr();
        }

        public HIS_FilterDlg()
            : base()
        {
            init();

            initPtr();
        }

        private void ManagedDispose()
        {
            _ManagedDispose();
        }

        public System.Windows.Forms.DialogResult ShowDialog(out AI_Filter.FILTER[] rfArtikel, System.Windows.Forms.IWin32Window rfParent)
        {
            // The parent is stored before the dialog is shown and stays set for later calls.
            m_rfParent = rfParent;
            System.Windows.Forms.DialogResult Out = this.ShowDialog(out rfArtikel);
            return Out;
        }


        public System.Windows.Forms.DialogResult ShowDialog(System.Windows.Forms.IWin32Window rfParent)
        {
            m_rfParent = rfParent;
            System.Windows.Forms.DialogResult Out = this.ShowDialog();
            return Out;
        }

        public void getFilterInfos(out MiroRo.Filter.AI_Filter.INFO_STRUCT[] vInfos)
        {
            bool bLeer;
            // bLeer is received only to satisfy the overload and is then dropped.
            getFilterInfos(out vInfos, out bLeer);
        }

        unsafe protected override void init()
        {
            base.init();

            m_bLeerErlaubt = false;
            m_pFilterDlg = null;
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
