using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
namespace TaldeVik
{
	public partial class DBCode
	{
		/// <summary>
		/// The tables and .MEM files hold OEM text (code page 850); the engine hands the bytes over
		/// one to one as Latin-1 characters.
		/// </summary>
		internal static readonly Encoding Oem = Encoding.GetEncoding(850);
		internal static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
		internal static string Oem2Ansi(string s) => Oem.GetString(Latin1.GetBytes(s));
		internal static string Ansi2Oem(string s) => Latin1.GetString(Oem.GetBytes(s));

		/// <summary>
		/// The folders come from netz.mem in the working directory: N_DBF, N_USER, N_SCHUH,
		/// N_ARBPLATZ, N_BILDER, N_MEMO (character variables), each returned with a closing
		/// separator.
		/// </summary>
		private static string NetzPfad(string strVar)
		{
			if (!File.Exists(FindeDatei("netz.mem")))
				throw new FileNotFoundException("netz.mem nicht gefunden", "netz.mem");
			MemDatei.Variable v = MemDatei.Lies("netz.mem").Find(strVar);
			if (v == null)
				throw new InvalidOperationException("Variable " + strVar + " fehlt in netz.mem");
			string s = v.Text.Trim();
			return s.EndsWith("\\") || s.EndsWith("/") ? s : s + Path.DirectorySeparatorChar;
		}
		public static string GetDBF() => NetzPfad("N_DBF");
		public static string GetUSER() => NetzPfad("N_USER");
		public static string GetSCHUH() => NetzPfad("N_SCHUH");
		public static string GetARBEITSPLATZ() => NetzPfad("N_ARBPLATZ");
		public static string GetBILDER() => NetzPfad("N_BILDER");
		public static string GetMEMO() => NetzPfad("N_MEMO");

		/// <summary>
		/// The file as it exists on disk, its name matched without regard to letter case (the
		/// callers mix X.DBF and x.dbf); the path unchanged when there is none.
		/// </summary>
		internal static string FindeDatei(string strPfad)
		{
			return CodeBase.DbfTable.FindFile(strPfad) ?? strPfad;
		}

		/// <summary>
		/// Appends one line, date and time in front, to the protocol file when bSchreiben (callers
		/// pass false with an empty file name when logging is off); the default file is
		/// HISProt.txt in the USER folder.
		/// </summary>
		public static void Write_Prot(string strText, string strDatei, bool bSchreiben)
		{
			if (!bSchreiben)
				return;
			string strOrdner = Path.GetDirectoryName(strDatei);
			if (strOrdner != "" && !Directory.Exists(strOrdner))
				Directory.CreateDirectory(strOrdner);
			File.AppendAllText(strDatei, DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + " " + strText + Environment.NewLine, new UTF8Encoding(false));
		}
		public static void Write_Prot(string strText, string strDatei)
		{
			Write_Prot(strText, strDatei, true);
		}
		public static void Write_Prot(string strText)
		{
			Write_Prot(strText, GetUSER() + "HISProt.txt", true);
		}

		/// <summary>
		/// Texts come from the table HISTEXT in the DBF folder (PROGNR N 6, DLGNR N 4, TXTNR N 6,
		/// TEXT C 254), read once per folder. Single-number texts are stored under program 0 and
		/// dialog 0. The placeholders {0} to {3} take str1 to str4; a null leaves its placeholder.
		/// A text that is not there comes back empty.
		/// </summary>
		public static string DBGetText(int iProgNr, int iDlgNr, int iTxtNr, object str1, object str2, object str3, string str4)
		{
			string strText;
			if (!Texte().TryGetValue(iProgNr + "/" + iDlgNr + "/" + iTxtNr, out strText))
				return "";
			object[] args = { str1, str2, str3, str4 };
			for (int i = 0; i < args.Length; i++)
				if (args[i] != null)
					strText = strText.Replace("{" + i + "}", args[i].ToString());
			return strText;
		}
		public static string DBGetText(int iProgNr, int iDlgNr, int iTxtNr)
		{
			return DBCode.DBGetText(iProgNr, iDlgNr, iTxtNr, null, null, null, null);
		}
		public static string DBGetText(int iId, string strExtra)
		{
			return DBCode.DBGetText(0, 0, iId, strExtra, null, null, null);
		}
		public static void DBGetText(string strText, int iId, string strExtra)
		{
			throw new NotImplementedException();
		}
		private static string s_strTextOrdner;
		private static Dictionary<string, string> s_Texte;
		private static Dictionary<string, string> Texte()
		{
			string strOrdner = GetDBF();
			if (s_Texte == null || s_strTextOrdner != strOrdner)
			{
				Dictionary<string, string> texte = new Dictionary<string, string>();
				using (DBDatei t = new DBDatei("HISTEXT", DBDatei.SHARED, false))
				{
					if (t.isValid())
					{
						for (int rc = t.HISTop(); !t.eof(); rc = t.HISSkip())
							texte[t.GetInt("PROGNR") + "/" + t.GetInt("DLGNR") + "/" + t.GetInt("TXTNR")] = t.GetTrim("TEXT");
						t.close();
					}
				}
				s_Texte = texte;
				s_strTextOrdner = strOrdner;
			}
			return s_Texte;
		}

		/// <summary>
		/// Width of a field of a table in the DBF folder, 0 when the table or field is missing.
		/// </summary>
		public static int DBGetFeldLen(string strDatei, string strFeld)
		{
			using (DBDatei d = new DBDatei(strDatei, DBDatei.SHARED, false))
			{
				int iLen = d.isValid() && d.GetFeldPos(strFeld) > 0 ? d.GetFeldLen(strFeld) : 0;
				d.close();
				return iLen;
			}
		}

		/// <summary>
		/// Drops - / + # * . ~ , and blanks and pads the rest with blanks to the old length, as the
		/// FABTRIM of the index expressions: "AB-12/3" gives "AB123  ".
		/// </summary>
		public static string fabtrim(string s)
		{
			StringBuilder sb = new StringBuilder();
			foreach (char c in s)
				if ("-/+#*.~, ".IndexOf(c) < 0)
					sb.Append(c);
			return sb.ToString().PadRight(s.Length);
		}

		public static bool LiveStockPruefe(string strIArtNr, string strFiliale)
		{
			throw new NotImplementedException();
		}
		public static void LiveStockStarteEintrag(string strIArtNr, string strFiliale, int iGGPos, bool bPruefen)
		{
			throw new NotImplementedException();
		}
		public static void LiveStockStarteEintrag(string strIArtNr, string strFiliale, int iGGPos)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// Program numbers of the text table. TLADA is 26, the program of the library's own texts:
		/// its texts 1/23-24 and 2/9 (stock-take prints) sit beside the 1/25-26 and 2/1-8 the
		/// other callers ask of program 26.
		/// </summary>
		public static class DBTypes
		{
			public static int __TLADA => 26;
		}
	}
}
