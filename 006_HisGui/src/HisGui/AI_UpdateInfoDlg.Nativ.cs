using System;

namespace HisGui
{
    public partial class AI_UpdateInfoDlg
    {
        /// <summary>
        /// The update information dialog of the native half: no file in the repository shows what
        /// information it shows, where that is kept or what the flag decides.
        /// </summary>
        static public void ShowUpdateInfo(bool bImmer)
        {
            throw new NotImplementedException("AI_UpdateInfoDlg.ShowUpdateInfo");
        }
    }
}
