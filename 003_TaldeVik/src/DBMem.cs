using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
namespace TaldeVik
{
	/// <summary>
	/// Clipper .MEM files in the MEMO folder (DBCode.GetMEMO()). Only the first 10 characters of a
	/// variable name count, in upper case; a missing file or variable reads as false, "",
	/// int.MaxValue (GetMemInt).
	/// </summary>
	public class DBMem
	{
		public static bool GetMemBool(string strDatei, string strVar)
		{
			MemDatei.Variable v = MemDatei.Lies(DBCode.GetMEMO() + strDatei).Find(strVar);
			return v != null && v.Typ == 'L' && v.Daten[0] != 0;
		}
		public static string GetMemStr(string strDatei, string strVar)
		{
			MemDatei.Variable v = MemDatei.Lies(DBCode.GetMEMO() + strDatei).Find(strVar);
			return v != null && v.Typ == 'C' ? v.Text : "";
		}
		public static int GetMemInt(string strDatei, string strVar)
		{
			double d = int.MaxValue;
			GetMemDouble(strDatei, strVar, ref d);
			return (int)d;
		}
		/// <summary>
		/// Leaves d unchanged and returns false when the variable is missing or not numeric.
		/// </summary>
		public static bool GetMemDouble(string strDatei, string strVar, ref double d)
		{
			MemDatei.Variable v = MemDatei.Lies(DBCode.GetMEMO() + strDatei).Find(strVar);
			if (v == null || v.Typ != 'N')
				return false;
			d = BitConverter.ToDouble(v.Daten, 0);
			return true;
		}
		public static void SetMemInt(string strDatei, string strVar, int iWert)
		{
			MemDatei m = MemDatei.Lies(DBCode.GetMEMO() + strDatei);
			m.Setze(strVar, 'N', BitConverter.GetBytes((double)iWert), 10, 0);
			m.Schreibe();
		}
		/// <summary>
		/// Sets or adds the variable; what false does nothing shows.
		/// </summary>
		public static void SetMemStr(string strDatei, string strVar, string strWert, bool bAnlegen)
		{
			if (!bAnlegen)
				throw new NotImplementedException();
			MemDatei m = MemDatei.Lies(DBCode.GetMEMO() + strDatei);
			byte[] b = DBCode.Oem.GetBytes(strWert + "\0");
			m.Setze(strVar, 'C', b, b.Length & 0xFF, b.Length >> 8);
			m.Schreibe();
		}
	}

	/// <summary>
	/// One .MEM file: 32-byte headers (name 11 bytes, type with bit 7 set, 4 unused, length,
	/// decimals, 14 unused) each followed by the value; 0x1A ends the file. C: length + 256 *
	/// decimals bytes with a closing 0; N and D: 8-byte double; L: 1 byte.
	/// </summary>
	internal class MemDatei
	{
		internal class Variable
		{
			public string Name;
			public char Typ;
			public byte Len, Dec;
			public byte[] Daten;
			public string Text => DBCode.Oem.GetString(Daten).TrimEnd('\0');
		}
		private readonly string m_strPfad;
		private readonly List<Variable> m_Vars = new List<Variable>();
		private MemDatei(string strPfad) { m_strPfad = strPfad; }

		internal static MemDatei Lies(string strPfad)
		{
			MemDatei m = new MemDatei(strPfad);
			string strDatei = DBCode.FindeDatei(strPfad);
			if (!File.Exists(strDatei))
				return m;
			byte[] b = File.ReadAllBytes(strDatei);
			int i = 0;
			while (i + 32 <= b.Length && b[i] != 0x1A)
			{
				Variable v = new Variable();
				v.Name = Encoding.ASCII.GetString(b, i, 11).TrimEnd('\0');
				v.Typ = (char)(b[i + 11] & 0x7F);
				v.Len = b[i + 16];
				v.Dec = b[i + 17];
				int n = v.Typ == 'C' ? v.Len + 256 * v.Dec : v.Typ == 'L' ? 1 : 8;
				v.Daten = new byte[n];
				Array.Copy(b, i + 32, v.Daten, 0, Math.Min(n, b.Length - i - 32));
				m.m_Vars.Add(v);
				i += 32 + n;
			}
			return m;
		}
		internal static string Schluessel(string strVar)
		{
			strVar = strVar.Trim().ToUpperInvariant();
			return strVar.Length > 10 ? strVar.Substring(0, 10) : strVar;
		}
		internal Variable Find(string strVar)
		{
			string s = Schluessel(strVar);
			return m_Vars.Find(v => v.Name == s);
		}
		internal void Setze(string strVar, char cTyp, byte[] daten, int iLen, int iDec)
		{
			Variable v = Find(strVar);
			if (v == null)
			{
				v = new Variable { Name = Schluessel(strVar) };
				m_Vars.Add(v);
			}
			v.Typ = cTyp;
			v.Daten = daten;
			v.Len = (byte)iLen;
			v.Dec = (byte)iDec;
		}
		internal void Schreibe()
		{
			using (MemoryStream ms = new MemoryStream())
			{
				foreach (Variable v in m_Vars)
				{
					byte[] h = new byte[32];
					Encoding.ASCII.GetBytes(v.Name, 0, v.Name.Length, h, 0);
					h[11] = (byte)(v.Typ | 0x80);
					h[16] = v.Len;
					h[17] = v.Dec;
					ms.Write(h, 0, 32);
					ms.Write(v.Daten, 0, v.Daten.Length);
				}
				ms.WriteByte(0x1A);
				File.WriteAllBytes(DBCode.FindeDatei(m_strPfad), ms.ToArray());
			}
		}
	}
}
