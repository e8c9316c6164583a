using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo
{
	partial class MiroRoNET
	{
		public unsafe static bool Initialize(object p0) => throw new NotImplementedException("MiroRoNET.Initialize");  // MiroRoNET.cs:27 CS1501
		public unsafe static bool GetPrivateProfileStruct(string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize, string rfStrIniDatei) => throw new NotImplementedException("MiroRoNET.GetPrivateProfileStruct");  // MiroRoNET.cs:49 CS0103
		public unsafe static double GetProfileDouble(string rfStrSection, string rfStrKey, double dDefault, string rfStrIniDatei) => throw new NotImplementedException("MiroRoNET.GetProfileDouble");  // MiroRoNET.cs:54 CS0103
		public unsafe static int GetProfileIntA(string rfStrSection, string rfStrKey, int lDefault, string rfStrIniDatei) => throw new NotImplementedException("MiroRoNET.GetProfileIntA");  // MiroRoNET.cs:59 CS0103
		public unsafe static string GetPrivateProfileString(string rfStrSection, string rfStrKey, string rfStrDefault, string rfStrIniDatei) => throw new NotImplementedException("MiroRoNET.GetPrivateProfileString");  // MiroRoNET.cs:64 CS0103
		public unsafe static bool SetIni(System.ValueType ptr, int iSize, string rfStrSection, string rfStrKey, string str4) => throw new NotImplementedException("MiroRoNET.SetIni");  // MiroRoNET.cs:102 CS0103
		public unsafe static bool SetIni(string rfStr, string rfStrSection, string rfStrKey, string str3) => throw new NotImplementedException("MiroRoNET.SetIni");  // MiroRoNET.cs:108 CS0103,CS0117
		public unsafe static int GetIniGlobal(string str0, string str1, int i2) => throw new NotImplementedException("MiroRoNET.GetIniGlobal");  // AI_VersandBestellung.cs:1438 CS0117
		public unsafe static string GetIniGlobal(string str0, string str1, string Empty) => throw new NotImplementedException("MiroRoNET.GetIniGlobal");  // AI_Einstellungen.cs:2163 CS0117
		public unsafe static void SetIniGlobal(string strTimestampUpdateIni, string strINIbereich, string strIniKey_InstallInfo_Timestamp_Meldung) => throw new NotImplementedException("MiroRoNET.SetIniGlobal");  // AI_Umsatzmeldung.cs:53 CS0117
		public unsafe static void SetIni(int iAzAttribute, string strSektion, string str2, string m_strIniDatei) => throw new NotImplementedException("MiroRoNET.SetIni");  // AI_ArtikelAttributeImport_Settings.cs:133 CS1503
	}
}
