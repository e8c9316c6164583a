using System;
using System.IO;
using MiroRo;

namespace LanlaZo
{
  /// <summary>
  /// The FTP server the folder-or-FTP dialog (PPCFolderOrFTP) chose for the master data (bExport
  /// false: the handheld loads them from there) or for the device's data (bExport true: the
  /// handheld puts them there), with the access it keeps in the application INI: server, user,
  /// password, remote folder, passive, protocol and security, port (missing: the standard port),
  /// fingerprint. Files go and come through AI_FTP with these, as the dialog's login test connects.
  /// </summary>
  public class PPCFTP
  {
    private readonly string m_strServer, m_strUser, m_strPwd, m_strVerzeichnis, m_strFingerprint;
    private readonly bool m_bPassiv;
    private readonly int m_iPort;
    private readonly AI_FTP.Protocol m_eProtokoll;
    private readonly AI_FTP.FtpSecure m_eSecure;

    /// <summary>
    /// Whether the dialog chose FTP; without a choice FTP in the ERP mode, as the dialog shows it.
    /// </summary>
    public static bool istGewaehlt(bool bExport)
    {
      return MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, bExport ? PPCInventurMain.s_rfStrKey_PPC_DVZ_ExportFTP
        : PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdatenFTP, PPCInventurMain.s_bHIS_ERP ? 1 : 0) > 0;
    }

    public PPCFTP(bool bExport)
    {
      m_strServer = Lies(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Server : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Server);
      m_strUser = Lies(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_User : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_User);
      m_strPwd = Lies(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Pwd : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Pwd);
      m_strVerzeichnis = Lies(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_RDVZ : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_RDVZ);
      m_strFingerprint = Lies(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_FgPrint : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_FgPrint);
      m_bPassiv = Zahl(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Passiv : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Passiv, 0) > 0;
      m_eProtokoll = (AI_FTP.Protocol)Zahl(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Protokoll : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Protokoll, 0);
      m_eSecure = (AI_FTP.FtpSecure)Zahl(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Secure : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Secure, 0);
      m_iPort = Zahl(bExport ? PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Port : PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Port, -1);
      if (m_iPort < 0)
        m_iPort = AI_FTP.getStandardPort(m_eProtokoll, m_eSecure);
    }

    private static string Lies(string strKey) => MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKey, string.Empty).Trim();

    private static int Zahl(string strKey, int iStandard) => MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKey, iStandard);

    public string Server => m_strServer;

    /// <summary>
    /// Puts the files into the remote folder under their names.
    /// </summary>
    public bool sende(string[] vstrDateien)
    {
      string[] vstrZiele = Array.ConvertAll(vstrDateien, Path.GetFileName);
      string[] vstrFehler;
      return AI_FTP.SendFilesOnFTPServer(ref vstrDateien, ref vstrZiele, out vstrFehler, m_strServer, m_strUser, m_strPwd, m_strVerzeichnis,
        m_iPort, m_bPassiv, false, m_eProtokoll, m_eSecure, 0, m_strFingerprint);
    }

    /// <summary>
    /// Fetches the remote files of the mask into the folder; false when the server is not reached.
    /// </summary>
    public bool hole(string strMaske, string strOrdner)
    {
      return AI_FTP.GetFilesFromFTPServer(strMaske, strOrdner, m_strServer, m_strUser, m_strPwd, m_strVerzeichnis, false,
        m_iPort, m_bPassiv, m_eProtokoll, m_eSecure, 0, m_strFingerprint) == 1;
    }

    public bool loesche(string strDatei)
    {
      return AI_FTP.LoescheDatei(strDatei, m_strServer, m_strUser, m_strPwd, m_strVerzeichnis, m_iPort, m_bPassiv, m_eProtokoll, m_eSecure, 0, m_strFingerprint);
    }
  }
}
