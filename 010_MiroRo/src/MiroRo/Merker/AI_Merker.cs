/*
 * Wraps a native CAI_Merker record in an MDL_WrapperBase object and defines the INFO_TYP index
 * kinds. The private constructor runs init and adopts a non-null native pointer, clearing
 * m_bPtrToDelete. Disposal calls ReleaseNative on both the explicit path and the finalizer path
 * before the base Dispose.
 */
namespace MiroRo.Merker
{
    public partial class AI_Merker : MDL_WrapperBase
    {
        protected bool m_bPtrToDelete;
        private unsafe CAI_Merker* m_pMerker;

        /// <summary>
        /// A failure before b becomes true triggers base.Dispose(true) in the finally block, so a
        /// half-built instance still goes through base cleanup.
        /// </summary>
        private unsafe AI_Merker(CAI_Merker* pMerker)
        {
            var b = false;
            try
            {
                this.init();
                if (pMerker != null)
                {
                    this.m_pMerker = pMerker;
                    this.m_bPtrToDelete = false;
                }

                b = true;
            }
            finally
            {
                if (!b)
                {
                    base.Dispose(true);
                }
            }
        }

        private void Destruct()
        {
            this.ReleaseNative();
        }

        /// <summary>
        /// Values run from 0 to 6. NULL_IDX is 0, which is also the value an unassigned INFO_TYP
        /// field holds by default.
        /// </summary>
        public enum INFO_TYP : int
        {
            NULL_IDX = 0,
            IARTNR_IDX = 1,
            ARTNR_IDX = 2,
            ARTLIEF_IDX = 3,
            ARTFAB_IDX = 4,
            ARTMODELL_IDX = 5,
            ARTKAT_IDX = 6
        }
    }

    public partial class AI_Merker
    {
        protected override unsafe void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pMerker = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_Merker
    {

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool b)
        {
            var cond = b;
            if (cond)
            {
                try
                {
                    this.Destruct();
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
                    this.ReleaseNative();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
