using MiroRo;

namespace LanlaZo
{
  /// <summary>
  /// The settings of the handheld exchange. All keys are in section [LanlaZo] (the section
  /// PPCUmlagerMain keeps its import folder in); each key is the member's name without
  /// "s_rfStrKey_PPC_". The folders and the folder-or-FTP switches are in the workstation's global
  /// INI, the FTP access in the application INI. Which mode the program works in is read once by
  /// leseEinstellungen from the workstation's global INI: HIS_ERP, Export_HIS_ERP and
  /// ArtikelMitMaskeAnzeigen (1 on, missing off).
  /// </summary>
  public class PPCInventurMain
  {
    public static string s_rfStrSectionPPC = "LanlaZo";

    // the device: the folder standing for the handheld (master data to it, captured data from it)
    public static string s_rfStrKey_PPC_DVZ_PPC = "DVZ_PPC";

    // master data imported (ERP mode): folder, and 1 when they come from FTP instead
    public static string s_rfStrKey_PPC_DVZ_ImpStammdaten = "DVZ_ImpStammdaten";
    public static string s_rfStrKey_PPC_DVZ_ImpStammdatenFTP = "DVZ_ImpStammdatenFTP";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Server = "FTP_ImpStammdaten_Server";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_User = "FTP_ImpStammdaten_User";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Pwd = "FTP_ImpStammdaten_Pwd";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_RDVZ = "FTP_ImpStammdaten_RDVZ";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Passiv = "FTP_ImpStammdaten_Passiv";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Protokoll = "FTP_ImpStammdaten_Protokoll";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Secure = "FTP_ImpStammdaten_Secure";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_Port = "FTP_ImpStammdaten_Port";
    public static string s_rfStrKey_PPC_FTP_ImpStammdaten_FgPrint = "FTP_ImpStammdaten_FgPrint";

    // counts exported: folder, and 1 when they go to FTP instead
    public static string s_rfStrKey_PPC_DVZ_Export = "DVZ_Export";
    public static string s_rfStrKey_PPC_DVZ_ExportFTP = "DVZ_ExportFTP";
    public static string s_rfStrKey_PPC_FTP_Export_Server = "FTP_Export_Server";
    public static string s_rfStrKey_PPC_FTP_Export_User = "FTP_Export_User";
    public static string s_rfStrKey_PPC_FTP_Export_Pwd = "FTP_Export_Pwd";
    public static string s_rfStrKey_PPC_FTP_Export_RDVZ = "FTP_Export_RDVZ";
    public static string s_rfStrKey_PPC_FTP_Export_Passiv = "FTP_Export_Passiv";
    public static string s_rfStrKey_PPC_FTP_Export_Protokoll = "FTP_Export_Protokoll";
    public static string s_rfStrKey_PPC_FTP_Export_Secure = "FTP_Export_Secure";
    public static string s_rfStrKey_PPC_FTP_Export_Port = "FTP_Export_Port";
    public static string s_rfStrKey_PPC_FTP_Export_FgPrint = "FTP_Export_FgPrint";

    // the program works for the ERP (article numbers as the ERP gives them, numeric shelves)
    public static bool s_bHIS_ERP = false;
    // the counts are exported for the ERP
    public static bool s_bExport_HIS_ERP = false;
    // in the ERP mode the article number is still entered with the article mask
    public static bool ArtikelMitMaskeAnzeigen = false;

    public static void leseEinstellungen()
    {
      s_bHIS_ERP = MiroRoNET.GetIniArbGlobal(s_rfStrSectionPPC, "HIS_ERP", 0) > 0;
      s_bExport_HIS_ERP = MiroRoNET.GetIniArbGlobal(s_rfStrSectionPPC, "Export_HIS_ERP", 0) > 0;
      ArtikelMitMaskeAnzeigen = MiroRoNET.GetIniArbGlobal(s_rfStrSectionPPC, "ArtikelMitMaskeAnzeigen", 0) > 0;
    }
  }
}
