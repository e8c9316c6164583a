// Stands in for the native CodeBase xBase engine (c4dll): the dBase III table file (.dbf) and its memo file (.dbt).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

public static partial class CodeBase
{
	/// <summary>One field of a dBase table: name, type letter (C N F D L M), width, decimals, offset in the record.</summary>
	public sealed class DbfField
	{
		public string Name;
		public char Type;
		public int Length;
		public int Decimals;
		public int Offset;
	}

	/// <summary>A dBase III table file with its .dbt memo file. Records are numbered from 1; a record buffer
	/// is RecordLength bytes, byte 0 the deleted flag ('*' deleted, ' ' not). Text is Latin-1.</summary>
	public sealed class DbfTable : IDisposable
	{
		public string FileName { get; private set; }
		public string MemoFileName { get; private set; }
		public List<DbfField> Fields { get; } = new List<DbfField>();
		public int RecordCount { get; private set; }
		public int HeaderLength { get; private set; }
		public int RecordLength { get; private set; }
		public bool ReadOnly { get; private set; }
		FileStream fs, memo;
		const int MemoBlock = 512;

		/// <summary>Opens an existing table; the name is found whatever its letter case, ".dbf" is added when it has no extension.</summary>
		public static DbfTable Open(string fileName, bool readOnly = false)
		{
			string path = FindFile(WithExtension(fileName, ".dbf"));
			if (path == null) throw new FileNotFoundException("table not found", fileName);
			var t = new DbfTable { FileName = path, ReadOnly = readOnly };
			t.fs = new FileStream(path, FileMode.Open, readOnly ? FileAccess.Read : FileAccess.ReadWrite, FileShare.ReadWrite);
			byte[] h = new byte[32];
			if (t.fs.Read(h, 0, 32) < 32 || (h[0] & 0x07) != 3) { t.fs.Dispose(); throw new InvalidDataException("not a dBase III table: " + path); }
			t.RecordCount = BitConverter.ToInt32(h, 4);
			t.HeaderLength = BitConverter.ToUInt16(h, 8);
			t.RecordLength = BitConverter.ToUInt16(h, 10);
			byte[] fd = new byte[32];
			int offset = 1;
			while (t.fs.Read(fd, 0, 1) == 1 && fd[0] != 0x0D && t.fs.Read(fd, 1, 31) == 31)
			{
				var f = new DbfField { Name = ToText(fd, 0, 11).Split('\0')[0].Trim().ToUpperInvariant(), Type = char.ToUpperInvariant((char)fd[11]), Length = fd[16], Decimals = fd[17], Offset = offset };
				if (f.Type == 'C') { f.Length += f.Decimals * 256; f.Decimals = 0; }
				offset += f.Length;
				t.Fields.Add(f);
			}
			long expected = t.HeaderLength + (long)t.RecordCount * t.RecordLength;
			if (offset != t.RecordLength || t.fs.Length < expected) { t.fs.Dispose(); throw new InvalidDataException("damaged table: " + path); }
			if (t.Fields.Exists(f => f.Type == 'M'))
			{
				t.MemoFileName = FindFile(Path.ChangeExtension(path, ".dbt"));
				if (t.MemoFileName != null) t.memo = new FileStream(t.MemoFileName, FileMode.Open, t.fs.CanWrite ? FileAccess.ReadWrite : FileAccess.Read, FileShare.ReadWrite);
			}
			return t;
		}

		/// <summary>Reads the record count from the header on disk again, as another process may have appended
		/// records since the table was opened; true when it changed.</summary>
		public bool ReadRecordCount()
		{
			fs.Flush();
			byte[] n = new byte[4];
			fs.Position = 4;
			if (fs.Read(n, 0, 4) < 4 || BitConverter.ToInt32(n, 0) == RecordCount) return false;
			RecordCount = BitConverter.ToInt32(n, 0);
			return true;
		}

		/// <summary>Lets a table opened read-only be written from now on.</summary>
		public void OpenForWriting()
		{
			var w = new FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
			fs.Dispose();
			fs = w;
			if (MemoFileName != null) { memo.Dispose(); memo = new FileStream(MemoFileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite); }
			ReadOnly = false;
		}

		/// <summary>Creates (or overwrites) a table with the given fields, plus an empty .dbt when a memo field is among them.</summary>
		public static DbfTable Create(string fileName, IList<DbfField> fields)
		{
			string path = ResolveNew(WithExtension(fileName, ".dbf"));
			bool hasMemo = false;
			int len = 1;
			foreach (var f in fields)
			{
				f.Name = f.Name.Trim().ToUpperInvariant();
				f.Type = char.ToUpperInvariant(f.Type);
				if (f.Type == 'D') f.Length = 8; else if (f.Type == 'L') f.Length = 1; else if (f.Type == 'M') { f.Length = 10; hasMemo = true; }
				if (f.Type != 'N' && f.Type != 'F') f.Decimals = 0;
				f.Offset = len;
				len += f.Length;
			}
			using (var s = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
			{
				int headerLen = 32 * fields.Count + 33;
				byte[] h = new byte[headerLen + 1];
				h[0] = (byte)(hasMemo ? 0x83 : 0x03);
				BitConverter.GetBytes((ushort)headerLen).CopyTo(h, 8);
				BitConverter.GetBytes((ushort)len).CopyTo(h, 10);
				for (int i = 0; i < fields.Count; i++)
				{
					var f = fields[i];
					int p = 32 + 32 * i;
					for (int k = 0; k < f.Name.Length && k < 10; k++) h[p + k] = (byte)f.Name[k];
					h[p + 11] = (byte)f.Type;
					h[p + 16] = (byte)(f.Length & 0xFF);
					h[p + 17] = (byte)(f.Type == 'C' ? f.Length >> 8 : f.Decimals);
				}
				h[headerLen - 1] = 0x0D;
				h[headerLen] = 0x1A;
				s.Write(h, 0, h.Length);
			}
			if (hasMemo)
			{
				byte[] mh = new byte[MemoBlock];
				mh[0] = 1; mh[16] = 3;
				File.WriteAllBytes(ResolveNew(Path.ChangeExtension(path, ".dbt")), mh);
			}
			var t = Open(path);
			t.WriteHeader();
			return t;
		}

		public DbfField Field(string name)
		{
			name = name.Trim();
			return Fields.Find(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
		}

		public byte[] BlankRecord()
		{
			byte[] b = new byte[RecordLength];
			for (int i = 0; i < b.Length; i++) b[i] = 0x20;
			return b;
		}

		/// <summary>Reads record rec (1..RecordCount) into a new buffer.</summary>
		public byte[] ReadRecord(int rec)
		{
			byte[] b = new byte[RecordLength];
			fs.Position = HeaderLength + (long)(rec - 1) * RecordLength;
			int n = 0, r;
			while (n < b.Length && (r = fs.Read(b, n, b.Length - n)) > 0) n += r;
			return b;
		}

		/// <summary>Writes record rec; rec = RecordCount + 1 appends and updates the header.</summary>
		public void WriteRecord(int rec, byte[] buf)
		{
			fs.Position = HeaderLength + (long)(rec - 1) * RecordLength;
			fs.Write(buf, 0, RecordLength);
			if (rec > RecordCount)
			{
				RecordCount = rec;
				fs.WriteByte(0x1A);
				WriteHeader();
			}
		}

		/// <summary>Cuts the table to its first count records (after pack or zap moved the kept ones forward).</summary>
		public void Truncate(int count)
		{
			RecordCount = count;
			long end = HeaderLength + (long)count * RecordLength;
			fs.SetLength(end + 1);
			fs.Position = end;
			fs.WriteByte(0x1A);
			WriteHeader();
		}

		void WriteHeader()
		{
			if (!fs.CanWrite) return;
			DateTime d = DateTime.Today;
			byte[] h = { (byte)(d.Year - 1900), (byte)d.Month, (byte)d.Day, 0, 0, 0, 0 };
			BitConverter.GetBytes(RecordCount).CopyTo(h, 3);
			fs.Position = 1;
			fs.Write(h, 0, h.Length);
		}

		/// <summary>The field's raw text in the buffer, full width.</summary>
		public string GetString(byte[] rec, DbfField f) => ToText(rec, f.Offset, f.Length);

		/// <summary>Puts s left-aligned (padded with blanks, cut at the width) into the field.</summary>
		public void SetString(byte[] rec, DbfField f, string s)
		{
			for (int i = 0; i < f.Length; i++) rec[f.Offset + i] = i < s.Length ? ToByte(s[i]) : (byte)0x20;
		}

		/// <summary>Typed value of a field: C string (trailing blanks cut), N/F decimal, D DateTime or null, L bool, M memo text.</summary>
		public object GetValue(byte[] rec, DbfField f)
		{
			string s = GetString(rec, f);
			switch (f.Type)
			{
				case 'N': case 'F': decimal m; return decimal.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out m) ? m : 0m;
				case 'D': DateTime d; return DateTime.TryParseExact(s, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out d) ? d : (object)null;
				case 'L': return "TtYy".IndexOf(s[0]) >= 0;
				case 'M': return ReadMemo(MemoBlockOf(rec, f));
				default: return s.TrimEnd();
			}
		}

		public int MemoBlockOf(byte[] rec, DbfField f)
		{
			int n;
			return int.TryParse(GetString(rec, f).Trim(), out n) ? n : 0;
		}

		/// <summary>Memo text of a block (0 = none): up to the 0x1A end mark.</summary>
		public string ReadMemo(int block)
		{
			if (block <= 0 || memo == null || (long)block * MemoBlock >= memo.Length) return "";
			memo.Position = (long)block * MemoBlock;
			var sb = new StringBuilder();
			byte[] b = new byte[MemoBlock];
			int n;
			while ((n = memo.Read(b, 0, b.Length)) > 0)
			{
				int end = Array.IndexOf(b, (byte)0x1A, 0, n);
				sb.Append(ToText(b, 0, end < 0 ? n : end));
				if (end >= 0) break;
			}
			return sb.ToString();
		}

		/// <summary>Stores memo text, in place of block old when it fits there, and gives its block (0 for empty text).</summary>
		public int WriteMemo(string text, int old = 0)
		{
			if (string.IsNullOrEmpty(text)) return 0;
			if (memo == null) throw new IOException("memo file missing for " + FileName);
			byte[] b = new byte[text.Length + 2];
			for (int i = 0; i < text.Length; i++) b[i] = ToByte(text[i]);
			b[text.Length] = b[text.Length + 1] = 0x1A;
			int blocks = (b.Length + MemoBlock - 1) / MemoBlock, block = old;
			if (old <= 0 || (ReadMemo(old).Length + 2 + MemoBlock - 1) / MemoBlock < blocks)
			{
				byte[] h = new byte[4];
				memo.Position = 0;
				memo.Read(h, 0, 4);
				block = Math.Max(1, BitConverter.ToInt32(h, 0));
				memo.Position = 0;
				memo.Write(BitConverter.GetBytes(block + blocks), 0, 4);
			}
			memo.Position = (long)block * MemoBlock;
			memo.Write(b, 0, b.Length);
			if (memo.Length < (long)(block + blocks) * MemoBlock) memo.SetLength((long)(block + blocks) * MemoBlock);
			return block;
		}

		/// <summary>Rewrites the memo file with only the entries the records point to.</summary>
		public void CompressMemo()
		{
			if (memo == null) return;
			var memos = Fields.FindAll(f => f.Type == 'M');
			var texts = new List<KeyValuePair<int, string[]>>();
			for (int r = 1; r <= RecordCount; r++)
			{
				byte[] rec = ReadRecord(r);
				texts.Add(new KeyValuePair<int, string[]>(r, memos.ConvertAll(f => ReadMemo(MemoBlockOf(rec, f))).ToArray()));
			}
			memo.SetLength(MemoBlock);
			memo.Position = 0;
			memo.Write(BitConverter.GetBytes(1), 0, 4);
			foreach (var kv in texts)
			{
				byte[] rec = ReadRecord(kv.Key);
				for (int i = 0; i < memos.Count; i++)
				{
					int block = WriteMemo(kv.Value[i]);
					SetString(rec, memos[i], block == 0 ? "" : block.ToString().PadLeft(10));
				}
				WriteRecord(kv.Key, rec);
			}
		}

		public void Flush()
		{
			fs.Flush();
			memo?.Flush();
		}

		public void Dispose()
		{
			fs?.Dispose();
			memo?.Dispose();
			fs = memo = null;
		}

		public static string ToText(byte[] b, int start, int len)
		{
			char[] c = new char[len];
			for (int i = 0; i < len; i++) c[i] = (char)b[start + i];
			return new string(c);
		}

		static byte ToByte(char c) => c < 256 ? (byte)c : (byte)'?';

		static string WithExtension(string name, string ext) => Path.HasExtension(name) ? name : name + ext;

		static string Normalize(string path) => Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;

		/// <summary>The existing file whose name equals path whatever the letter case (as on Windows), or null.</summary>
		public static string FindFile(string path)
		{
			path = Normalize(path.Trim());
			if (File.Exists(path)) return path;
			string dir = FindDirectory(Path.GetDirectoryName(path));
			if (dir == null) return null;
			string name = Path.GetFileName(path);
			foreach (string f in Directory.GetFiles(dir))
				if (string.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase)) return f;
			return null;
		}

		static string FindDirectory(string dir)
		{
			if (string.IsNullOrEmpty(dir)) return ".";
			if (Directory.Exists(dir)) return dir;
			string parent = FindDirectory(Path.GetDirectoryName(dir));
			if (parent == null) return null;
			foreach (string d in Directory.GetDirectories(parent))
				if (string.Equals(Path.GetFileName(d), Path.GetFileName(dir), StringComparison.OrdinalIgnoreCase)) return d;
			return null;
		}

		/// <summary>Path for a file to create: an existing file of that name in another letter case is reused.</summary>
		public static string ResolveNew(string path)
		{
			path = Normalize(path.Trim());
			string found = FindFile(path);
			if (found != null) return found;
			string dir = FindDirectory(Path.GetDirectoryName(path));
			return dir == null ? path : Path.Combine(dir, Path.GetFileName(path));
		}
	}
}
