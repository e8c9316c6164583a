/*
 * Parameterless overload that calls ShowUpdateInfo with false.
 */
namespace HisGui
{
    public partial class AI_UpdateInfoDlg
    {
        static public void ShowUpdateInfo()
        {
            ShowUpdateInfo(false);
        }
    }
}
