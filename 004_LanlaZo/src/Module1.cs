using System.Windows.Forms;
using TaldeVik;

namespace LanlaZo
{
  /// <summary>
  /// 004's helpers: the folder dialog that keeps the chosen folder in the workstation's global INI,
  /// and the record calls of the transfer deletion over 003's DBDatei.
  /// </summary>
  public static class Module1
  {
    /// <summary>
    /// Offers the folder stored under strKey of section [LanlaZo] and stores the one chosen there;
    /// false when the dialog is cancelled.
    /// </summary>
    public static bool MyFolderBrowserDialog(IWin32Window rfOwner, string strText, bool bNeuerOrdner, string strKey)
    {
      using (FolderBrowserDialog dlg = new FolderBrowserDialog())
      {
        dlg.Description = strText;
        dlg.ShowNewFolderButton = bNeuerOrdner;
        string strOrdner = MiroRo.MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, strKey, "");
        if (strOrdner.Length > 0)
          dlg.SelectedPath = strOrdner;
        if (dlg.ShowDialog(rfOwner) != DialogResult.OK)
          return false;
        MiroRo.MiroRoNET.SetIniArbGlobal(dlg.SelectedPath, PPCInventurMain.s_rfStrSectionPPC, strKey);
        return true;
      }
    }

    /// <summary>
    /// Goes to record iRecNo (0 when there).
    /// </summary>
    public static int sq(DBDatei rfDatei, int iRecNo)
    {
      return rfDatei.go(iRecNo);
    }

    /// <summary>
    /// Locks the current record (1 when locked, 0 when not).
    /// </summary>
    public static int ss(DBDatei rfDatei)
    {
      return rfDatei.HISLock() ? 1 : 0;
    }

    /// <summary>
    /// Deletes the current record (0 when deleted).
    /// </summary>
    public static int st(DBDatei rfDatei)
    {
      return rfDatei.LoeschSatz();
    }

    public static int d4unlock(DBDatei rfDatei)
    {
      return rfDatei.unlock();
    }
  }
}
