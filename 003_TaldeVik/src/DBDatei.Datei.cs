using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
namespace TaldeVik
{
	/// <summary>
	/// Opening by table name in the DBF folder with the NTX tags DICTIO lists, moving (the HIS
	/// calls pass over deleted records), locking, appending with reuse of deleted records, and
	/// creating tables and indexes.
	/// </summary>
	public partial class DBDatei
	{
		public static int __r4success = 0;
		private string m_strOrdner = "";
		private string m_strName = "";

		public unsafe DBDatei()
		{
			this.init();
			this.m_pDateiObject = (CDateiObject*)Marshal.AllocHGlobal(sizeof(CDateiObject));
			this.m_pDateiObject->dat = 0;
		}
		public DBDatei(string strDatei) : this()
		{
			this.OpenDatei(strDatei);
		}
		public DBDatei(string strDatei, int iMode) : this()
		{
			this.OpenDatei(strDatei, iMode);
		}
		public DBDatei(string strDatei, int iMode, [MarshalAs(UnmanagedType.U1)] bool bIndex) : this()
		{
			this.OpenDatei(strDatei, iMode, bIndex);
		}
		/// <summary>
		/// Opens in the DBF folder, read-only when bNurLesen.
		/// </summary>
		public DBDatei(string strDatei, int iMode, [MarshalAs(UnmanagedType.U1)] bool bIndex, [MarshalAs(UnmanagedType.U1)] bool bNurLesen) : this()
		{
			this.OpenDatei(strDatei, iMode, bIndex, true, bNurLesen);
		}

		/// <summary>
		/// Closes the table and releases the native object; runs once.
		/// </summary>
		private unsafe void pe()
		{
			if (!this.m_bDisposed)
			{
				if (this.m_pDateiObject != (CDateiObject*)0)
				{
					this.close();
					Marshal.FreeHGlobal((IntPtr)this.m_pDateiObject);
					this.m_pDateiObject = (CDateiObject*)0;
				}
				this.m_bDisposed = true;
			}
		}

		/// <summary>
		/// bPfadVorgabe puts the DBF folder (netz.mem) in front of strDatei unless it is rooted,
		/// otherwise strDatei carries its own path. With bIndex every tag DICTIO lists for the table is opened, and a
		/// missing .ntx is built first. No tag is selected. 0 on success, -1 when the table cannot
		/// be opened.
		/// </summary>
		public int OpenDatei(string strDatei, int iMode, [MarshalAs(UnmanagedType.U1)] bool bIndex, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe, [MarshalAs(UnmanagedType.U1)] bool bNurLesen)
		{
			if (this.Open((bPfadVorgabe && !Path.IsPathRooted(strDatei) ? DBCode.GetDBF() : "") + strDatei, iMode, bNurLesen ? 1 : 0) != 0)
				return -1;
			if (bIndex)
			{
				foreach (IndexInfo ii in Dictio(m_strName))
				{
					string strNtx = DBCode.FindeDatei(m_strOrdner + ii.Name + ".ntx");
					if (!File.Exists(strNtx) || CodeBase.i4open(dat, strNtx) == 0)
						IndexAnlegen(m_strOrdner + ii.Name + ".ntx", ii);
				}
			}
			return 0;
		}
		/// <summary>
		/// Opens strDatei as given, without tags; iNurLesen 1 opens read-only.
		/// </summary>
		public unsafe int Open(string strDatei, int iMode, int iNurLesen)
		{
			this.close();
			m_Felder.Clear();
			if (strDatei.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase))
				strDatei = strDatei.Substring(0, strDatei.Length - 4);
			m_strOrdner = strDatei.Substring(0, strDatei.Length - Path.GetFileName(strDatei).Length);
			m_strName = Path.GetFileName(strDatei).ToUpperInvariant();
			int cb = Module1.cb;
			CodeBase.code4accessMode(cb, (short)(iMode == DBDatei.EXCLUSIVE ? 1 : 0));
			CodeBase.code4readOnly(cb, (short)iNurLesen);
			this.m_pDateiObject->dat = CodeBase.d4open(cb, strDatei);
			CodeBase.code4errorCode(cb, 0);
			return this.m_pDateiObject->dat != 0 ? 0 : -1;
		}

		/// <summary>
		/// Selects a tag by name, opening its .ntx from the table's folder when it is not open
		/// yet; -1 when there is no such tag. An empty name selects record order.
		/// </summary>
		public int select(string strTag)
		{
			if (strTag.Trim() == "")
				return select();
			string strName = Path.GetFileNameWithoutExtension(strTag.Trim());
			int t = CodeBase.d4tag(dat, strName);
			if (t == 0 && File.Exists(DBCode.FindeDatei(m_strOrdner + strName + ".ntx")))
			{
				CodeBase.i4open(dat, DBCode.FindeDatei(m_strOrdner + strName + ".ntx"));
				t = CodeBase.d4tag(dat, strName);
			}
			return t == 0 ? -1 : CodeBase.d4tagSelect(dat, t);
		}
		/// <summary>
		/// Record order, without a tag.
		/// </summary>
		public int select()
		{
			return CodeBase.d4tagSelect(dat, 0);
		}
		public int OpenIndex(string strDatei)
		{
			return CodeBase.i4open(dat, DBCode.FindeDatei(strDatei)) != 0 ? 0 : -1;
		}
		/// <summary>
		/// Builds an .ntx (in the table's folder when strDatei has no path) and opens it as a tag
		/// named after the file.
		/// </summary>
		public int CreateIndex(string strDatei, string strAusdruck, [MarshalAs(UnmanagedType.U1)] bool bUnique)
		{
			if (Path.GetDirectoryName(strDatei) == "")
				strDatei = m_strOrdner + strDatei;
			if (Path.GetExtension(strDatei) == "")
				strDatei += ".ntx";
			return IndexAnlegen(strDatei, new IndexInfo { Expression = strAusdruck, Unique = bUnique });
		}
		public int CreateIndex(string strDatei, string strAusdruck)
		{
			return CreateIndex(strDatei, strAusdruck, false);
		}
		private int IndexAnlegen(string strNtx, IndexInfo ii)
		{
			CodeBase.TAG4INFO[] tags = { new CodeBase.TAG4INFO { name = strNtx, expression = ii.Expression, filter_Renamed = ii.Filter ?? "", unique = (short)(ii.Unique ? 1 : 0), descending = (short)(ii.Descending ? 1 : 0) }, new CodeBase.TAG4INFO() };
			return CodeBase.i4create(dat, "", tags) != 0 ? 0 : -1;
		}
		/// <summary>
		/// Builds the DICTIO tags the table lacks and rebuilds all open ones.
		/// </summary>
		public int Reindex()
		{
			foreach (IndexInfo ii in Dictio(m_strName))
				if (CodeBase.d4tag(dat, ii.Name) == 0)
					IndexAnlegen(m_strOrdner + ii.Name + ".ntx", ii);
			return CodeBase.d4reindex(dat);
		}

		public int go(int iSatz) => CodeBase.d4go(dat, iSatz);
		public int seek(string strSuche) => CodeBase.d4seek(dat, strSuche);

		/// <summary>
		/// Moves on past deleted records in the direction iRichtung; keeps rc when not moving.
		/// </summary>
		private int Ueberspringe(int rc, int iRichtung)
		{
			while (rc == 0 && CodeBase.d4eof(dat) == 0 && CodeBase.d4bof(dat) == 0 && CodeBase.d4deleted(dat) != 0)
				rc = CodeBase.d4skip(dat, iRichtung);
			return rc;
		}
		public int HISTop()
		{
			return Ueberspringe(CodeBase.d4top(dat), 1);
		}
		public int HISSkip(int lAnzahl, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			int rc = CodeBase.d4skip(dat, lAnzahl);
			return bGeloeschteUeberspringen ? Ueberspringe(rc, lAnzahl < 0 ? -1 : 1) : rc;
		}
		/// <summary>
		/// Seek result (0 found, 2 after, 3 eof); with bGeloeschteUeberspringen a deleted match
		/// gives way to the next record with that key, and a deleted record after it to the next
		/// one that is not deleted.
		/// </summary>
		public int HISSeek(string strSuche, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			return Gefunden(CodeBase.d4seek(dat, strSuche), () => CodeBase.d4seekNext(dat, strSuche), bGeloeschteUeberspringen);
		}
		public int HISSeek(double d, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			return Gefunden(CodeBase.d4seekDouble(dat, d), () => CodeBase.d4seekNextDouble(dat, d), bGeloeschteUeberspringen);
		}
		public int HISSeekNext(string strSuche, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			return Gefunden(CodeBase.d4seekNext(dat, strSuche), () => CodeBase.d4seekNext(dat, strSuche), bGeloeschteUeberspringen);
		}
		public int HISSeekNext(double d, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			return Gefunden(CodeBase.d4seekNextDouble(dat, d), () => CodeBase.d4seekNextDouble(dat, d), bGeloeschteUeberspringen);
		}
		private int Gefunden(int rc, Func<int> weiter, bool bGeloeschteUeberspringen)
		{
			if (!bGeloeschteUeberspringen)
				return rc;
			while (rc == 0 && CodeBase.d4deleted(dat) != 0)
				rc = weiter();
			if (rc == DBCode.__r4after && Ueberspringe(0, 1) != 0)
				rc = DBCode.__r4eof;
			return rc;
		}
		/// <summary>
		/// As HISSeek, but a miss leaves the table at end of file, never on a neighbouring record.
		/// </summary>
		public int HISHartSeek(string strSuche, [MarshalAs(UnmanagedType.U1)] bool bGeloeschteUeberspringen)
		{
			int rc = HISSeek(strSuche, bGeloeschteUeberspringen);
			if (rc != 0)
				CodeBase.d4goEof(dat);
			return rc;
		}
		/// <summary>
		/// Finds the next record, from the current one (from the top with bVonOben), that is not
		/// deleted and for which the dBase expression holds, e.g. "KENNUNG=17". 0 when found,
		/// otherwise r4eof at end of file.
		/// </summary>
		public int HISLocate(string strAusdruck, [MarshalAs(UnmanagedType.U1)] bool bVonOben)
		{
			int e = CodeBase.expr4parse(dat, strAusdruck);
			if (e == 0)
				return -1;
			int rc = bVonOben ? CodeBase.d4top(dat) : 0;
			while (rc == 0 && CodeBase.d4eof(dat) == 0 && (CodeBase.d4deleted(dat) != 0 || CodeBase.expr4true(e) <= 0))
				rc = CodeBase.d4skip(dat, 1);
			CodeBase.expr4free(e);
			return CodeBase.d4eof(dat) != 0 ? DBCode.__r4eof : rc;
		}

		/// <summary>
		/// Locks the current record.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool HISLock()
		{
			return CodeBase.d4lock(dat, CodeBase.d4recNo(dat)) == 0;
		}
		/// <summary>
		/// Reuses the first record of the current order when it is deleted (LoeschSatz left it
		/// blank), otherwise appends a blank record; either way the record gets the AZ stamp.
		/// </summary>
		public int NeuAppend()
		{
			int rc;
			CodeBase.d4top(dat);
			if (CodeBase.d4eof(dat) == 0 && CodeBase.d4deleted(dat) != 0)
			{
				CodeBase.d4recall(dat);
				rc = 0;
			}
			else
			{
				rc = CodeBase.d4appendBlank(dat);
			}
			SchreibeAZ();
			return rc;
		}
		/// <summary>
		/// Blanks every field, marks the record deleted and stamps it.
		/// </summary>
		public int LoeschSatz()
		{
			for (short j = 1; j <= CodeBase.d4numFields(dat); j++)
				CodeBase.f4blank(CodeBase.d4fieldJ(dat, j));
			CodeBase.d4delete(dat);
			return SchreibeAZ();
		}
		/// <summary>
		/// Appends a record (NeuAppend) and copies the current record of dbQuelle into it, field by field position.
		/// </summary>
		public int copyRecord(DBDatei dbQuelle)
		{
			int rc = NeuAppend();
			if (rc != 0)
				return rc;
			for (short j = 1; j <= Math.Min(CodeBase.d4numFields(dat), CodeBase.d4numFields(dbQuelle.dat)); j++)
			{
				int f = CodeBase.d4fieldJ(dbQuelle.dat, j);
				if (CodeBase.f4type(f) == 'M')
					CodeBase.f4memoAssign(CodeBase.d4fieldJ(dat, j), CodeBase.f4memoStr(f));
				else
					CodeBase.f4assignField(CodeBase.d4fieldJ(dat, j), f);
			}
			return 0;
		}

		/// <summary>
		/// Creates the table strName (in the DBF folder with bPfadVorgabe) with the given fields
		/// and leaves it open here, without tags.
		/// </summary>
		public unsafe int HISCreate(string strName, FIELD4INFONet[] pField4InfoNet, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe)
		{
			CodeBase.FIELD4INFO[] felder = new CodeBase.FIELD4INFO[pField4InfoNet.Length];
			for (int i = 0; i < felder.Length; i++)
				felder[i] = new CodeBase.FIELD4INFO { fName = pField4InfoNet[i].name, ftype = pField4InfoNet[i].type.ToString(), flength = (short)pField4InfoNet[i].len, fdecimals = (short)pField4InfoNet[i].dec, fnulls = (short)pField4InfoNet[i].nulls };
			this.close();
			string strDatei = (bPfadVorgabe ? DBCode.GetDBF() : "") + strName;
			if (strDatei.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase))
				strDatei = strDatei.Substring(0, strDatei.Length - 4);
			CodeBase.code4accessMode(Module1.cb, 0);
			CodeBase.code4readOnly(Module1.cb, 0);
			this.m_pDateiObject->dat = CodeBase.d4createData(Module1.cb, strDatei, felder);
			if (this.m_pDateiObject->dat == 0)
				return -1;
			m_Felder.Clear();
			m_strOrdner = strDatei.Substring(0, strDatei.Length - Path.GetFileName(strDatei).Length);
			m_strName = Path.GetFileName(strDatei).ToUpperInvariant();
			return 0;
		}
		/// <summary>
		/// Takes the field list of DBSource.
		/// </summary>
		public int HISCreate(string strName, DBDatei DBSource, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe)
		{
			FIELD4INFONet[] felder = new FIELD4INFONet[DBSource.numFields()];
			for (int j = 1; j <= felder.Length; j++)
			{
				int f = DBSource.Feld(j);
				felder[j - 1] = new FIELD4INFONet(CodeBase.f4name(f).Trim(), (char)CodeBase.f4type(f), CodeBase.f4len(f), CodeBase.f4decimals(f), 0);
			}
			return HISCreate(strName, felder, bPfadVorgabe);
		}
		/// <summary>
		/// Takes the field list of the table strDBSource (a path, without tags).
		/// </summary>
		public int HISCreate(string strName, string strDBSource, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe)
		{
			using (DBDatei quelle = new DBDatei())
			{
				if (quelle.Open(strDBSource, SHARED, 1) != 0)
					return -1;
				int rc = HISCreate(strName, quelle, bPfadVorgabe);
				quelle.close();
				return rc;
			}
		}
		public int HISAddCreate(string strName, FIELD4INFONet[] pField4InfoNet, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// One index of DICTIO (fields DATEI, NAME, EXPRESSION, FILTER, UNIQUE, DESCENDING), read
		/// once per DBF folder; names without ".NTX", keyed by upper-case table name.
		/// </summary>
		private class IndexInfo
		{
			public string Name, Expression, Filter;
			public bool Unique, Descending;
		}
		private static string s_strDictioOrdner;
		private static Dictionary<string, List<IndexInfo>> s_Dictio;
		private static List<IndexInfo> Dictio(string strTabelle)
		{
			string strOrdner = DBCode.GetDBF();
			if (s_Dictio == null || s_strDictioOrdner != strOrdner)
			{
				Dictionary<string, List<IndexInfo>> dictio = new Dictionary<string, List<IndexInfo>>();
				using (DBDatei d = new DBDatei())
				{
					if (d.OpenDatei("DICTIO", SHARED, false) == 0)
					{
						for (int rc = d.HISTop(); !d.eof(); rc = d.HISSkip())
						{
							string strDatei = d.GetTrim("DATEI").ToUpperInvariant();
							if (strDatei == "")
								continue;
							if (!dictio.ContainsKey(strDatei))
								dictio[strDatei] = new List<IndexInfo>();
							dictio[strDatei].Add(new IndexInfo { Name = d.GetTrim("NAME").ToUpperInvariant().Replace(".NTX", ""), Expression = d.GetTrim("EXPRESSION"), Filter = d.GetTrim("FILTER"), Unique = d.GetBool("UNIQUE"), Descending = d.GetBool("DESCENDING") });
						}
						d.close();
					}
				}
				s_Dictio = dictio;
				s_strDictioOrdner = strOrdner;
			}
			List<IndexInfo> tags;
			return s_Dictio.TryGetValue(strTabelle, out tags) ? tags : new List<IndexInfo>();
		}
	}
}
