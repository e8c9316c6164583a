using System;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using HisSqlLib;
using TaldeVik;

namespace MiroRo
{
	/// <summary>
	/// The INI access of the native half, in managed code (kernel32's profile functions do not exist
	/// here): 016's IniFile reads and writes the file with the Windows rules (sections and keys
	/// without regard to case, the default on a miss, values cut at 254 characters). The global INI
	/// is global.ini in the user folder, the workstation's global INI global.ini in the workstation
	/// folder.
	/// </summary>
	public partial class MiroRoNET
	{
		private static IniFile.Section Sektion(string rfStrSection, string rfStrIniDatei) => new IniFile(rfStrIniDatei)[rfStrSection];

		private static string GlobalIni => DBCode.GetUSER() + "global.ini";
		private static string ArbGlobalIni => DBCode.GetARBEITSPLATZ() + "global.ini";

		private static string GetPrivateProfileString(string rfStrSection, string rfStrKey, string rfStrDefault, string rfStrIniDatei)
		{
			return Sektion(rfStrSection, rfStrIniDatei).GetStr(rfStrKey, rfStrDefault ?? "");
		}

		/// <summary>
		/// As GetPrivateProfileInt: the leading digits of the value (with a sign), 0 when it starts
		/// with none, the default when the key is missing.
		/// </summary>
		private static int GetProfileIntA(string rfStrSection, string rfStrKey, int lDefault, string rfStrIniDatei)
		{
			string s = Sektion(rfStrSection, rfStrIniDatei).GetStr(rfStrKey).Trim();
			if (s == "")
				return lDefault;
			int i = (s[0] == '-' || s[0] == '+') ? 1 : 0;
			while (i < s.Length && char.IsDigit(s[i]))
				i++;
			long l;
			return long.TryParse(s.Substring(0, i), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out l) ? (int)l : 0;
		}

		/// <summary>
		/// The value as a number (decimal point or comma); the default when the key is missing or
		/// holds no number.
		/// </summary>
		private static double GetProfileDouble(string rfStrSection, string rfStrKey, double dDefault, string rfStrIniDatei)
		{
			string s = Sektion(rfStrSection, rfStrIniDatei).GetStr(rfStrKey).Trim().Replace(',', '.');
			double d;
			return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : dDefault;
		}

		/// <summary>
		/// As GetPrivateProfileStruct: the value holds the iSize bytes of the struct as hex digits
		/// and one more byte, the sum of the bytes modulo 256; they are copied into the (boxed,
		/// blittable) struct. False, the struct untouched, when the key is missing, has another
		/// length or the check sum does not match.
		/// </summary>
		private static bool GetPrivateProfileStruct(string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize, string rfStrIniDatei)
		{
			string s = Sektion(rfStrSection, rfStrIniDatei).GetStr(rfStrKey).Trim();
			if (ptr == null || iSize <= 0 || s.Length != 2 * iSize + 2)
				return false;
			byte[] b = new byte[iSize + 1];
			for (int i = 0; i <= iSize; i++)
			{
				if (!byte.TryParse(s.Substring(2 * i, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out b[i]))
					return false;
			}
			int iSumme = 0;
			for (int i = 0; i < iSize; i++)
				iSumme += b[i];
			if ((byte)iSumme != b[iSize])
				return false;
			GCHandle h = GCHandle.Alloc(ptr, GCHandleType.Pinned);
			try
			{
				Marshal.Copy(b, 0, h.AddrOfPinnedObject(), Math.Min(iSize, Marshal.SizeOf(ptr)));
			}
			finally
			{
				h.Free();
			}
			return true;
		}

		/// <summary>
		/// As WritePrivateProfileStruct: the first iSize bytes of the struct as hex digits, then
		/// their sum modulo 256.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIni(System.ValueType ptr, int iSize, string rfStrSection, string rfStrKey, string rfStrIniDatei)
		{
			if (ptr == null || iSize <= 0)
				return false;
			byte[] b = new byte[iSize];
			GCHandle h = GCHandle.Alloc(ptr, GCHandleType.Pinned);
			try
			{
				Marshal.Copy(h.AddrOfPinnedObject(), b, 0, Math.Min(iSize, Marshal.SizeOf(ptr)));
			}
			finally
			{
				h.Free();
			}
			StringBuilder sb = new StringBuilder();
			int iSumme = 0;
			foreach (byte x in b)
			{
				sb.Append(x.ToString("X2", CultureInfo.InvariantCulture));
				iSumme += x;
			}
			sb.Append(((byte)iSumme).ToString("X2", CultureInfo.InvariantCulture));
			return SetIni(sb.ToString(), rfStrSection, rfStrKey, rfStrIniDatei);
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIni(string rfStr, string rfStrSection, string rfStrKey, string rfStrIniDatei)
		{
			Sektion(rfStrSection, rfStrIniDatei)[rfStrKey] = rfStr ?? "";
			return true;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIni(int lWert, string rfStrSection, string rfStrKey, string rfStrIniDatei)
		{
			return SetIni(lWert.ToString(CultureInfo.InvariantCulture), rfStrSection, rfStrKey, rfStrIniDatei);
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIni(double dWert, string rfStrSection, string rfStrKey, string rfStrIniDatei)
		{
			return SetIni(dWert.ToString(CultureInfo.InvariantCulture), rfStrSection, rfStrKey, rfStrIniDatei);
		}

		public static string GetIniGlobal(string rfStrSection, string rfStrKey, string rfStrDefault) => GetIni(rfStrSection, rfStrKey, rfStrDefault, GlobalIni);
		public static int GetIniGlobal(string rfStrSection, string rfStrKey, int lDefault) => GetIni(rfStrSection, rfStrKey, lDefault, GlobalIni);
		public static double GetIniGlobal(string rfStrSection, string rfStrKey, double dDefault) => GetIni(rfStrSection, rfStrKey, dDefault, GlobalIni);
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIniGlobal(string rfStr, string rfStrSection, string rfStrKey) => SetIni(rfStr, rfStrSection, rfStrKey, GlobalIni);
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIniGlobal(int lWert, string rfStrSection, string rfStrKey) => SetIni(lWert, rfStrSection, rfStrKey, GlobalIni);

		public static string GetIniArbGlobal(string rfStrSection, string rfStrKey, string rfStrDefault) => GetIni(rfStrSection, rfStrKey, rfStrDefault, ArbGlobalIni);
		public static int GetIniArbGlobal(string rfStrSection, string rfStrKey, int lDefault) => GetIni(rfStrSection, rfStrKey, lDefault, ArbGlobalIni);
		public static double GetIniArbGlobal(string rfStrSection, string rfStrKey, double dDefault) => GetIni(rfStrSection, rfStrKey, dDefault, ArbGlobalIni);
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIniArbGlobal(string rfStr, string rfStrSection, string rfStrKey) => SetIni(rfStr, rfStrSection, rfStrKey, ArbGlobalIni);
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public static bool SetIniArbGlobal(int lWert, string rfStrSection, string rfStrKey) => SetIni(lWert, rfStrSection, rfStrKey, ArbGlobalIni);
	}
}
