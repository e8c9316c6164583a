// Stands in for the native CodeBase xBase engine (c4dll): the d4/f4/i4/code4 functions over int handles, NTX tags kept in memory.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;

/// <summary>The CodeBase functions as the Visual Basic parts see them (a module imported at project level) and
/// as TaldeVik forwards to them. Handles are ints: 0 means failure; errors go to code4errorCode. Each function
/// holds the engine lock, as TaldeVik's DBDatei finalizer closes tables from the finalizer thread.</summary>
public static partial class CodeBase
{
	public struct FIELD4INFO { public string fName; public string ftype; public short flength; public short fdecimals; public short fnulls; }
	public struct TAG4INFO { public string name; public string expression; public string filter_Renamed; public short unique; public short descending; }

	public const int r4after = 2, r4eof = 3, r4bof = 4, r4entry = 5, r4noTag = 80, r4check = -5;
	public const int e4create = -20, e4open = -60, e4data = -200, e4fieldName = -210, e4index = -310, e4tagName = -330, e4info = -910, e4parm = -930;

	// ---- objects behind the handles ----

	sealed class Code4
	{
		public int Handle, Error;
		public short ErrOff, ErrOpen = 1, ErrFieldName = 1, AutoOpen = 1, AccessMode, ReadOnly;
		public readonly List<Data4> Open = new List<Data4>();
	}

	/// <summary>One table file, shared by every handle that opens it, with the tags open on it (kept up to date on writes;
	/// built again when a later open finds records another process appended).</summary>
	sealed class Shared
	{
		public string Key;
		public DbfTable T;
		public int Refs;
		public bool Dirty;
		public readonly List<Tag> Tags = new List<Tag>();
	}

	struct Entry
	{
		public string K;
		public double N;
		public int Rec;
	}

	/// <summary>An NTX index: header on disk, sorted keys in memory.</summary>
	sealed class Tag
	{
		public int Handle, Refs, KeyLen, KeyDec;
		public Shared S;
		public string Name, FileName;
		public Expr Key, Filter;
		public bool Unique, Descending, Numeric;
		public List<Entry> E = new List<Entry>();
	}

	sealed class Index4
	{
		public int Handle;
		public readonly List<Tag> Tags = new List<Tag>();
	}

	sealed class Data4
	{
		public int Handle;
		public Code4 Cb;
		public Shared S;
		public DbfTable T => S.T;
		public string Alias;
		public byte[] Buf, Orig;
		public int Rec = -1;
		public bool Eof, Bof, Changed, Appending;
		public readonly Dictionary<DbfField, string> Memo = new Dictionary<DbfField, string>();
		public readonly List<Index4> Indexes = new List<Index4>();
		public Tag Selected;
		public int[] Fields;
		public ExprContext Ctx(byte[] b, int rec) => new ExprContext { Table = T, Buf = b, Rec = rec };
	}

	sealed class Field4
	{
		public Data4 D;
		public DbfField F;
	}

	sealed class Expr4
	{
		public Data4 D;
		public Expr E;
	}

	static readonly List<object> handles = new List<object> { null };
	static readonly Stack<int> freeHandles = new Stack<int>();
	static readonly Dictionary<string, Shared> tables = new Dictionary<string, Shared>();

	static int Alloc(object o)
	{
		lock (handles)
		{
			if (freeHandles.Count == 0) { handles.Add(o); return handles.Count - 1; }
			int h = freeHandles.Pop();
			handles[h] = o;
			return h;
		}
	}

	static void Free(int h)
	{
		lock (handles) { if (h > 0 && h < handles.Count && handles[h] != null) { handles[h] = null; freeHandles.Push(h); } }
	}

	static T Get<T>(int h) where T : class
	{
		T o = h > 0 && h < handles.Count ? handles[h] as T : null;
		if (o == null) throw new ArgumentException("invalid CodeBase " + typeof(T).Name + " handle " + h);
		return o;
	}

	static Data4 D(int h) => Get<Data4>(h);
	static Field4 F(int h) => Get<Field4>(h);

	static short Err(Code4 cb, int code)
	{
		cb.Error = code;
		return (short)code;
	}

	static short Setting(ref short field, short v)
	{
		short old = field;
		if (v != r4check) field = v;
		return old;
	}

	// ---- code4 ----

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int code4init()
	{
		var cb = new Code4();
		return cb.Handle = Alloc(cb);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4initUndo(int cb)
	{
		var c = Get<Code4>(cb);
		foreach (var d in c.Open.ToArray()) d4close(d.Handle);
		Free(cb);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4autoOpen(int cb, short v) => Setting(ref Get<Code4>(cb).AutoOpen, v);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4errOpen(int cb, short v) => Setting(ref Get<Code4>(cb).ErrOpen, v);
	/// <summary>
	/// Only stored, because this stub never shows an error message. CodeBase displays a message on
	/// an error unless errOff is set nonzero.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4errOff(int cb, short v) => Setting(ref Get<Code4>(cb).ErrOff, v);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4errFieldName(int cb, short v) => Setting(ref Get<Code4>(cb).ErrFieldName, v);
	/// <summary>
	/// Only stored, because d4open here never opens a table exclusively or denies access to others.
	/// In CodeBase this setting chooses the share mode of the opens that follow.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4accessMode(int cb, short v) => Setting(ref Get<Code4>(cb).AccessMode, v);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4readOnly(int cb, short v) => Setting(ref Get<Code4>(cb).ReadOnly, v);

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short code4errorCode(int cb, short v)
	{
		var c = Get<Code4>(cb);
		int old = c.Error;
		if (v != r4check) c.Error = v;
		return (short)old;
	}

	// ---- opening, creating, closing ----

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4open(int cb, string name)
	{
		var c = Get<Code4>(cb);
		string file = DbfTable.FindFile(Path.HasExtension(name.Trim()) ? name : name.Trim() + ".dbf");
		if (file == null) return Err(c, e4open) * 0;
		string key = Path.GetFullPath(file).ToUpperInvariant();
		bool readOnly = c.ReadOnly != 0 || (File.GetAttributes(file) & FileAttributes.ReadOnly) != 0;
		Shared s;
		tables.TryGetValue(key, out s);
		try
		{
			if (s == null) tables[key] = s = new Shared { Key = key, T = DbfTable.Open(file, readOnly) };
			else
			{
				if (s.T.ReadOnly && !readOnly) s.T.OpenForWriting();
				if (s.T.ReadRecordCount()) foreach (var t in s.Tags) Build(t);
			}
		}
		catch (InvalidDataException) { return Err(c, e4data) * 0; }
		catch (IOException) { return Err(c, e4open) * 0; }
		catch (UnauthorizedAccessException) { return Err(c, e4open) * 0; }
		s.Refs++;
		var d = new Data4 { Cb = c, S = s, Alias = Path.GetFileNameWithoutExtension(name.Trim()) };
		d.Buf = s.T.BlankRecord();
		d.Orig = s.T.BlankRecord();
		d.Fields = new int[s.T.Fields.Count];
		for (int i = 0; i < d.Fields.Length; i++) d.Fields[i] = Alloc(new Field4 { D = d, F = s.T.Fields[i] });
		c.Open.Add(d);
		c.Error = 0;
		return d.Handle = Alloc(d);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4createData(int cb, string name, FIELD4INFO[] f)
	{
		var c = Get<Code4>(cb);
		var fields = new List<DbfField>();
		foreach (var fi in f)
		{
			if (string.IsNullOrEmpty(fi.fName)) break;
			fields.Add(new DbfField { Name = fi.fName, Type = string.IsNullOrEmpty(fi.ftype) ? 'C' : fi.ftype[0], Length = fi.flength, Decimals = fi.fdecimals });
		}
		string file = DbfTable.FindFile(Path.HasExtension(name.Trim()) ? name : name.Trim() + ".dbf");
		if (file != null && tables.ContainsKey(Path.GetFullPath(file).ToUpperInvariant())) return Err(c, e4create) * 0;
		try
		{
			using (var t = DbfTable.Create(Path.HasExtension(name.Trim()) ? name : name.Trim() + ".dbf", fields)) file = t.FileName;
		}
		catch (Exception e) when (e is IOException || e is UnauthorizedAccessException) { return Err(c, e4create) * 0; }
		return d4open(cb, file);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4close(int db)
	{
		Data4 d = db > 0 && db < handles.Count ? handles[db] as Data4 : null;
		if (d == null) return e4parm;
		Leave(d);
		TouchIndexes(d.S);
		foreach (var ix in d.Indexes.ToArray()) CloseIndex(d, ix);
		foreach (int h in d.Fields) Free(h);
		if (--d.S.Refs == 0)
		{
			d.T.Dispose();
			tables.Remove(d.S.Key);
		}
		d.Cb.Open.Remove(d);
		Free(db);
		return 0;
	}

	/// <summary>Closes the table and deletes its files (.dbf, .dbt and the index files it had open).</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4remove(int db)
	{
		var d = D(db);
		var files = new List<string> { d.T.FileName, d.T.MemoFileName };
		foreach (var ix in d.Indexes) foreach (var t in ix.Tags) files.Add(t.FileName);
		d4close(db);
		foreach (string f in files) if (f != null && File.Exists(f)) File.Delete(f);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static string d4alias(int db) => D(db).Alias;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4numFields(int db) => (short)D(db).Fields.Length;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4recWidth(int db) => D(db).T.RecordLength;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4recCount(int db) => D(db).T.RecordCount;

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4recNo(int db)
	{
		var d = D(db);
		return d.Appending ? 0 : d.Eof ? d.T.RecordCount + 1 : d.Rec;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4field(int db, string name)
	{
		var d = D(db);
		int i = d.T.Fields.IndexOf(d.T.Field(name ?? ""));
		if (i >= 0) return d.Fields[i];
		if (d.Cb.ErrFieldName != 0) Err(d.Cb, e4fieldName);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4fieldJ(int db, short j)
	{
		var d = D(db);
		if (j >= 1 && j <= d.Fields.Length) return d.Fields[j - 1];
		return Err(d.Cb, e4parm) * 0;
	}

	// ---- record buffer ----

	static void Load(Data4 d, int rec)
	{
		d.Buf = d.T.ReadRecord(rec);
		d.Orig = (byte[])d.Buf.Clone();
		d.Rec = rec;
		d.Eof = d.Bof = d.Changed = false;
		d.Memo.Clear();
	}

	static short GoEof(Data4 d, bool bof = false)
	{
		d.Buf = d.T.BlankRecord();
		d.Orig = d.T.BlankRecord();
		d.Rec = d.T.RecordCount + 1;
		d.Eof = true;
		d.Bof = bof;
		d.Changed = false;
		d.Memo.Clear();
		return r4eof;
	}

	/// <summary>Before the record pointer moves: a changed record is written, an append not finished with d4append is dropped.</summary>
	static void Leave(Data4 d)
	{
		if (d.Appending)
		{
			d.Appending = false;
			if (d.Rec >= 1 && d.Rec <= d.T.RecordCount) Load(d, d.Rec); else GoEof(d);
		}
		else if (d.Changed && d.Rec >= 1 && d.Rec <= d.T.RecordCount) WriteAt(d, d.Rec);
		d.Changed = false;
	}

	/// <summary>Writes the buffer (and its memo texts) as record rec, appending when rec is one past the end; keeps every open tag of the table up to date.</summary>
	static void WriteAt(Data4 d, int rec)
	{
		var t = d.T;
		bool append = rec > t.RecordCount;
		byte[] old = append ? null : t.ReadRecord(rec);
		if (!append) foreach (var tag in d.S.Tags) RemoveKey(tag, d.Ctx(old, rec));
		foreach (var m in d.Memo)
		{
			int block = t.WriteMemo(m.Value, old == null ? 0 : t.MemoBlockOf(old, m.Key));
			t.SetString(d.Buf, m.Key, block == 0 ? "" : block.ToString().PadLeft(10));
		}
		t.WriteRecord(rec, d.Buf);
		foreach (var tag in d.S.Tags) InsertKey(tag, d.Ctx(d.Buf, rec));
		d.Orig = (byte[])d.Buf.Clone();
		d.Rec = rec;
		d.Eof = d.Bof = d.Changed = false;
		d.Memo.Clear();
		d.S.Dirty = true;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4blank(int db)
	{
		var d = D(db);
		for (int i = 1; i < d.Buf.Length; i++) d.Buf[i] = 0x20;
		foreach (var f in d.T.Fields) if (f.Type == 'M') d.Memo[f] = "";
		d.Changed = true;
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4delete(int db) => Mark(db, (byte)'*');
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4recall(int db) => Mark(db, (byte)' ');

	static short Mark(int db, byte flag)
	{
		var d = D(db);
		if (d.Buf[0] != flag) { d.Buf[0] = flag; d.Changed = true; }
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4deleted(int db) => (short)(D(db).Buf[0] == '*' ? 1 : 0);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4eof(int db) => (short)(D(db).Eof ? 1 : 0);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4bof(int db) => (short)(D(db).Bof ? 1 : 0);

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4changed(int db, short flag)
	{
		var d = D(db);
		short old = (short)(d.Changed ? 1 : 0);
		if (flag >= 0) d.Changed = flag != 0;
		return old;
	}

	/// <summary>Starts a new record from the current buffer; memo texts are carried over when useMemo is nonzero.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4appendStart(int db, short useMemo)
	{
		var d = D(db);
		Leave(d);
		foreach (var f in d.T.Fields)
			if (f.Type == 'M') d.Memo[f] = useMemo != 0 && !d.Eof && d.Rec >= 1 ? d.T.ReadMemo(d.T.MemoBlockOf(d.Buf, f)) : "";
		d.Buf[0] = (byte)' ';
		d.Appending = true;
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4append(int db)
	{
		var d = D(db);
		if (!d.Appending) return Err(d.Cb, e4info);
		d.Appending = false;
		WriteAt(d, d.T.RecordCount + 1);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4appendBlank(int db)
	{
		d4appendStart(db, 0);
		d4blank(db);
		return d4append(db);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4write(int db, int rec)
	{
		var d = D(db);
		if (rec <= 0) rec = d.Rec;
		if (rec < 1 || rec > d.T.RecordCount) return r4entry;
		WriteAt(d, rec);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4flush(int db)
	{
		var d = D(db);
		if (!d.Appending && d.Changed && d.Rec >= 1 && d.Rec <= d.T.RecordCount) WriteAt(d, d.Rec);
		d.T.Flush();
		TouchIndexes(d.S);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4refresh(int db)
	{
		d4flush(db);
		return d4refreshRecord(db);
	}

	/// <summary>Reads the current record from disk again; unwritten changes are dropped.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4refreshRecord(int db)
	{
		var d = D(db);
		if (!d.Appending && !d.Eof && d.Rec >= 1 && d.Rec <= d.T.RecordCount) Load(d, d.Rec);
		return 0;
	}

	// ---- moving ----

	static int OrderCount(Data4 d) => d.Selected != null ? d.Selected.E.Count : d.T.RecordCount;
	static int RecAt(Data4 d, int i) => d.Selected != null ? d.Selected.E[i].Rec : i + 1;

	/// <summary>Place of the current record in the current order; found false gives the place it would take.</summary>
	static int PosOf(Data4 d, out bool found)
	{
		var tag = d.Selected;
		if (tag == null) { found = true; return d.Rec - 1; }
		Entry? e = KeyOf(tag, d.Ctx(d.Orig, d.Rec));
		int i = e == null ? tag.E.FindIndex(x => x.Rec == d.Rec) : LowerBound(tag, e.Value);
		found = i >= 0 && i < tag.E.Count && tag.E[i].Rec == d.Rec;
		if (!found && e != null) { int j = tag.E.FindIndex(x => x.Rec == d.Rec); if (j >= 0) { found = true; i = j; } }
		return Math.Max(0, i);
	}

	static short GoTo(Data4 d, int i)
	{
		int n = OrderCount(d);
		if (n == 0) return GoEof(d, true);
		if (i >= n) return GoEof(d);
		if (i < 0) { Load(d, RecAt(d, 0)); d.Bof = true; return r4bof; }
		Load(d, RecAt(d, i));
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4top(int db)
	{
		var d = D(db);
		Leave(d);
		return GoTo(d, 0);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4bottom(int db)
	{
		var d = D(db);
		Leave(d);
		return GoTo(d, OrderCount(d) - 1);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4skip(int db, int n)
	{
		var d = D(db);
		Leave(d);
		if (d.Eof)
		{
			if (n >= 0) return r4eof;
			return GoTo(d, OrderCount(d) + n);
		}
		if (d.Rec < 1 || d.Rec > d.T.RecordCount) return GoTo(d, n > 0 ? n - 1 : -1);
		bool found;
		int i = PosOf(d, out found);
		return GoTo(d, found || n <= 0 ? i + n : i + n - 1);
	}

	/// <summary>Reads record rec; a record that does not exist leaves none current (a blank buffer, past the end) and returns r4entry.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4go(int db, int rec)
	{
		var d = D(db);
		Leave(d);
		if (rec < 1 || rec > d.T.RecordCount) { GoEof(d); return r4entry; }
		Load(d, rec);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4goBof(int db)
	{
		var d = D(db);
		Leave(d);
		GoEof(d, true);
		d.Eof = false;
		d.Rec = 0;
		return r4bof;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4goEof(int db)
	{
		var d = D(db);
		Leave(d);
		return GoEof(d);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static double d4position(int db)
	{
		var d = D(db);
		int n = OrderCount(d);
		if (d.Eof) return 1.0;
		if (d.Rec < 1 || n <= 1) return 0.0;
		bool found;
		return Math.Min(1.0, (double)PosOf(d, out found) / (n - 1));
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4positionSet(int db, double pos)
	{
		var d = D(db);
		Leave(d);
		return GoTo(d, (int)Math.Round(Math.Max(0, Math.Min(1, pos)) * (OrderCount(d) - 1)));
	}

	// ---- seeking ----

	static Tag SeekTag(Data4 d)
	{
		if (d.Selected != null) return d.Selected;
		foreach (var ix in d.Indexes) if (ix.Tags.Count > 0) return ix.Tags[0];
		return null;
	}

	/// <summary>First place whose key is at or after the sought value: 0 found, r4after, r4eof.</summary>
	static short SeekIn(Data4 d, Tag tag, Func<Entry, int> cmp, int from = 0)
	{
		int lo = from, hi = tag.E.Count;
		while (lo < hi)
		{
			int mid = (lo + hi) / 2;
			if (Dir(tag, cmp(tag.E[mid])) < 0) lo = mid + 1; else hi = mid;
		}
		if (lo >= tag.E.Count) return GoEof(d);
		Load(d, tag.E[lo].Rec);
		return cmp(tag.E[lo]) == 0 ? (short)0 : (short)r4after;
	}

	static int Dir(Tag tag, int c) => tag.Descending ? -c : c;

	static Func<Entry, int> TextCmp(Tag tag, string s)
	{
		if (s.Length > tag.KeyLen) s = s.Substring(0, tag.KeyLen);
		return e => string.CompareOrdinal(e.K.Length > s.Length ? e.K.Substring(0, s.Length) : e.K, s);
	}

	static Func<Entry, int> SeekCmp(Tag tag, string s) => tag.Numeric ? NumCmp(Expr.Num(s)) : TextCmp(tag, s ?? "");
	static Func<Entry, int> SeekCmp(Tag tag, double v) => tag.Numeric ? NumCmp(v) : TextCmp(tag, Expr.Str(v, tag.KeyLen, tag.KeyDec));
	static Func<Entry, int> NumCmp(double v) => e => e.N.CompareTo(v);

	static short Seek(int db, Func<Tag, Func<Entry, int>> cmp, bool next)
	{
		var d = D(db);
		Leave(d);
		Tag tag = SeekTag(d);
		if (tag == null) return r4noTag;
		var c = cmp(tag);
		if (next && !d.Eof && d.Rec >= 1)
		{
			bool found;
			int i = PosOf(d, out found);
			if (found && c(tag.E[i]) == 0) return SeekIn(d, tag, c, i + 1);
		}
		return SeekIn(d, tag, c);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4seek(int db, string s) => Seek(db, t => SeekCmp(t, s), false);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4seekDouble(int db, double v) => Seek(db, t => SeekCmp(t, v), false);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4seekNext(int db, string s) => Seek(db, t => SeekCmp(t, s), true);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4seekNextDouble(int db, double v) => Seek(db, t => SeekCmp(t, v), true);

	// ---- tags and index files ----

	static int KeyCmp(Tag t, Entry a, Entry b)
	{
		int c = t.Numeric ? a.N.CompareTo(b.N) : string.CompareOrdinal(a.K, b.K);
		return Dir(t, c);
	}

	static int Cmp(Tag t, Entry a, Entry b)
	{
		int c = KeyCmp(t, a, b);
		return c != 0 ? c : a.Rec.CompareTo(b.Rec);
	}

	static int LowerBound(Tag t, Entry e)
	{
		int lo = 0, hi = t.E.Count;
		while (lo < hi)
		{
			int mid = (lo + hi) / 2;
			if (Cmp(t, t.E[mid], e) < 0) lo = mid + 1; else hi = mid;
		}
		return lo;
	}

	/// <summary>The key of a record, or null when the tag's filter leaves it out.</summary>
	static Entry? KeyOf(Tag t, ExprContext c)
	{
		if (t.Filter != null && !t.Filter.IsTrue(c)) return null;
		object v = t.Key.Eval(c);
		if (t.Numeric) return new Entry { N = Convert.ToDouble(v), Rec = c.Rec };
		string s = v is bool b ? (b ? "T" : "F") : v.ToString();
		return new Entry { K = s.Length >= t.KeyLen ? s.Substring(0, t.KeyLen) : s.PadRight(t.KeyLen), Rec = c.Rec };
	}

	static void InsertKey(Tag t, ExprContext c)
	{
		Entry? e = KeyOf(t, c);
		if (e == null) return;
		int i = LowerBound(t, e.Value);
		if (t.Unique && ((i < t.E.Count && KeyCmp(t, t.E[i], e.Value) == 0) || (i > 0 && KeyCmp(t, t.E[i - 1], e.Value) == 0))) return;
		t.E.Insert(i, e.Value);
	}

	static void RemoveKey(Tag t, ExprContext c)
	{
		Entry? e = KeyOf(t, c);
		int i = e == null ? -1 : LowerBound(t, e.Value);
		if (i < 0 || i >= t.E.Count || t.E[i].Rec != c.Rec) i = t.E.FindIndex(x => x.Rec == c.Rec);
		if (i >= 0) t.E.RemoveAt(i);
	}

	static void Build(Tag t)
	{
		var table = t.S.T;
		var list = new List<Entry>(table.RecordCount);
		for (int r = 1; r <= table.RecordCount; r++)
		{
			Entry? e = KeyOf(t, new ExprContext { Table = table, Buf = table.ReadRecord(r), Rec = r });
			if (e != null) list.Add(e.Value);
		}
		list.Sort((a, b) => Cmp(t, a, b));
		if (t.Unique)
		{
			var u = new List<Entry>();
			foreach (var e in list) if (u.Count == 0 || KeyCmp(t, u[u.Count - 1], e) != 0) u.Add(e);
			list = u;
		}
		t.E = list;
	}

	/// <summary>Compiles key and filter on the table and works out the key type and width from a blank record.</summary>
	static Tag NewTag(Shared s, string file, string expr, string filter, bool unique, bool descending)
	{
		var t = new Tag { S = s, FileName = file, Name = Path.GetFileNameWithoutExtension(file).ToUpperInvariant(), Unique = unique, Descending = descending };
		t.Key = new Expr(expr.Trim(), s.T);
		if (!string.IsNullOrWhiteSpace(filter)) t.Filter = new Expr(filter.Trim(), s.T);
		object v = t.Key.Eval(new ExprContext { Table = s.T, Buf = s.T.BlankRecord(), Rec = 0 });
		t.Numeric = v is double;
		DbfField f = s.T.Field(expr);
		if (t.Numeric) { t.KeyLen = f != null ? f.Length : 10; t.KeyDec = f != null ? f.Decimals : 0; }
		else t.KeyLen = v is bool ? 1 : v.ToString().Length;
		Build(t);
		return t;
	}

	/// <summary>The NTX header: signature, key size, key expression at byte 22, unique at 278, descending at 280,
	/// filter at 282, tag name at 538. The keys themselves live in memory and are rebuilt on open.</summary>
	static void WriteNtx(Tag t)
	{
		byte[] h = new byte[1024];
		h[0] = 6; h[2] = 1;
		BitConverter.GetBytes((ushort)(t.KeyLen + 8)).CopyTo(h, 12);
		BitConverter.GetBytes((ushort)t.KeyLen).CopyTo(h, 14);
		BitConverter.GetBytes((ushort)t.KeyDec).CopyTo(h, 16);
		int max = Math.Max(2, (1020 / (t.KeyLen + 10)) & ~1);
		BitConverter.GetBytes((ushort)max).CopyTo(h, 18);
		BitConverter.GetBytes((ushort)(max / 2)).CopyTo(h, 20);
		Put(h, 22, t.Key.Text, 255);
		h[278] = (byte)(t.Unique ? 1 : 0);
		h[280] = (byte)(t.Descending ? 1 : 0);
		Put(h, 282, t.Filter?.Text ?? "", 255);
		Put(h, 538, t.Name, 10);
		File.WriteAllBytes(t.FileName, h);
	}

	static void Put(byte[] h, int at, string s, int max)
	{
		for (int i = 0; i < s.Length && i < max; i++) h[at + i] = (byte)(s[i] < 256 ? s[i] : '?');
	}

	static string Cut(byte[] h, int at, int max)
	{
		string s = DbfTable.ToText(h, at, max);
		int z = s.IndexOf('\0');
		return (z < 0 ? s : s.Substring(0, z)).Trim();
	}

	static void TouchIndexes(Shared s)
	{
		if (!s.Dirty) return;
		s.Dirty = false;
		foreach (var t in s.Tags) if (File.Exists(t.FileName)) File.SetLastWriteTime(t.FileName, DateTime.Now);
	}

	static string IndexFile(Data4 d, string name)
	{
		name = name.Trim();
		if (!Path.HasExtension(name)) name += ".ntx";
		if (string.IsNullOrEmpty(Path.GetDirectoryName(name.Replace('\\', '/')))) name = Path.Combine(Path.GetDirectoryName(d.T.FileName), name);
		return name;
	}

	static int AddIndex(Data4 d, List<Tag> tags)
	{
		var ix = new Index4();
		foreach (var t in tags)
		{
			t.Refs++;
			if (t.Handle == 0) { t.Handle = Alloc(t); d.S.Tags.Add(t); }
			ix.Tags.Add(t);
		}
		d.Indexes.Add(ix);
		d.Cb.Error = 0;
		return ix.Handle = Alloc(ix);
	}

	static void CloseIndex(Data4 d, Index4 ix)
	{
		foreach (var t in ix.Tags)
		{
			if (d.Selected == t) d.Selected = null;
			if (--t.Refs > 0) continue;
			d.S.Tags.Remove(t);
			Free(t.Handle);
		}
		d.Indexes.Remove(ix);
		Free(ix.Handle);
	}

	static Tag OpenTag(Shared s, string file) => s.Tags.Find(t => string.Equals(Path.GetFullPath(t.FileName), Path.GetFullPath(file), StringComparison.OrdinalIgnoreCase));

	/// <summary>Opens an NTX file on the table: its header gives expression, filter, unique and descending; the keys are built from the table.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int i4open(int db, string name)
	{
		var d = D(db);
		Leave(d);
		string file = DbfTable.FindFile(IndexFile(d, name));
		if (file == null) return Err(d.Cb, e4open) * 0;
		Tag t = OpenTag(d.S, file);
		if (t == null)
		{
			byte[] h = new byte[1024];
			using (var fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				if (fs.Read(h, 0, h.Length) < 538 || (h[0] != 6 && h[0] != 7)) return Err(d.Cb, e4index) * 0;
			string expr = Cut(h, 22, 256);
			if (expr.Length == 0) return Err(d.Cb, e4index) * 0;
			try { t = NewTag(d.S, file, expr, Cut(h, 282, 256), h[278] != 0, h[280] != 0); }
			catch (ExprException e) { return Err(d.Cb, e.Code == e4fieldName ? e4fieldName : e4index) * 0; }
			catch (InvalidCastException) { return Err(d.Cb, e4index) * 0; }
		}
		return AddIndex(d, new List<Tag> { t });
	}

	/// <summary>Creates one NTX file per tag (the tag name is the file name; without a folder it goes beside the table) and opens them.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int i4create(int db, string name, TAG4INFO[] tags)
	{
		var d = D(db);
		Leave(d);
		var list = new List<Tag>();
		foreach (var ti in tags)
		{
			if (string.IsNullOrEmpty(ti.name)) break;
			string file = DbfTable.ResolveNew(IndexFile(d, ti.name));
			Tag t;
			try { t = NewTag(d.S, file, ti.expression ?? "", ti.filter_Renamed, ti.unique != 0, ti.descending != 0); }
			catch (ExprException e) { return Err(d.Cb, e.Code) * 0; }
			catch (InvalidCastException) { return Err(d.Cb, -400) * 0; }
			Tag old = OpenTag(d.S, file);
			if (old != null) { old.Key = t.Key; old.Filter = t.Filter; old.Unique = t.Unique; old.Descending = t.Descending; old.Numeric = t.Numeric; old.KeyLen = t.KeyLen; old.KeyDec = t.KeyDec; old.E = t.E; t = old; }
			try { WriteNtx(t); }
			catch (Exception e) when (e is IOException || e is UnauthorizedAccessException) { return Err(d.Cb, e4create) * 0; }
			list.Add(t);
		}
		return AddIndex(d, list);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4tag(int db, string name)
	{
		var d = D(db);
		string n = Path.GetFileNameWithoutExtension((name ?? "").Trim().Replace('\\', '/')).ToUpperInvariant();
		foreach (var ix in d.Indexes) foreach (var t in ix.Tags) if (t.Name == n) return t.Handle;
		return Err(d.Cb, e4tagName) * 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4tagSelect(int db, int tag)
	{
		D(db).Selected = tag == 0 ? null : Get<Tag>(tag);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int d4tagSelected(int db) => D(db).Selected?.Handle ?? 0;

	/// <summary>
	/// The tag argument is ignored, and only a changed record is written. CodeBase's d4tagSync also
	/// repositions the record in that tag's order after a change.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4tagSync(int db, int tag)
	{
		var d = D(db);
		if (!d.Appending && d.Changed && d.Rec >= 1 && d.Rec <= d.T.RecordCount) WriteAt(d, d.Rec);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4reindex(int db)
	{
		var d = D(db);
		Leave(d);
		foreach (var ix in d.Indexes) foreach (var t in ix.Tags) Build(t);
		TouchIndexes(d.S);
		return 0;
	}

	// ---- pack, zap ----

	/// <summary>Removes the records marked deleted and rebuilds the tags.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4pack(int db)
	{
		var d = D(db);
		Leave(d);
		int w = 0;
		for (int r = 1; r <= d.T.RecordCount; r++)
		{
			byte[] b = d.T.ReadRecord(r);
			if (b[0] == '*') continue;
			if (++w != r) d.T.WriteRecord(w, b);
		}
		return Shrink(d, w);
	}

	/// <summary>Removes records first..last and rebuilds the tags.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4zap(int db, int first, int last)
	{
		var d = D(db);
		Leave(d);
		int n = d.T.RecordCount;
		first = Math.Max(1, first);
		last = Math.Min(n, last);
		if (first > last) return 0;
		int w = first - 1;
		for (int r = last + 1; r <= n; r++) d.T.WriteRecord(++w, d.T.ReadRecord(r));
		return Shrink(d, w);
	}

	static short Shrink(Data4 d, int count)
	{
		d.T.Truncate(count);
		foreach (var t in d.S.Tags) Build(t);
		d.S.Dirty = true;
		TouchIndexes(d.S);
		GoEof(d);
		d.Eof = false;
		d.Rec = -1;
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4memoCompress(int db)
	{
		var d = D(db);
		Leave(d);
		d.T.CompressMemo();
		return 0;
	}

	// ---- settings without effect in a single managed process: buffering, logging, locks ----

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4optimize(int db, short v) { D(db); return 0; }
	/// <summary>
	/// This call and d4optimize above only check the handle. In CodeBase they switch memory
	/// buffering of reads and writes for the table.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4optimizeWrite(int db, short v) { D(db); return 0; }
	/// <summary>
	/// The flag is ignored and no log is kept, whereas CodeBase uses it to choose whether the
	/// table's changes go to the transaction log.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4log(int db, short flag) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4freeBlocks(int db) { D(db); return 0; }
	/// <summary>
	/// No lock is taken and 0 is returned for any valid handle, unlike CodeBase, which locks the
	/// record and reports when another user holds it. The other lock calls below behave the same
	/// way in this stub.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lock(int db, int rec) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAll(int db) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAppend(int db) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockFile(int db) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAdd(int db, int rec) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAddAll(int db) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAddAppend(int db) { D(db); return 0; }
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4lockAddFile(int db) { D(db); return 0; }

	/// <summary>Writes a changed record, then releases the (never held) locks.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4unlock(int db)
	{
		var d = D(db);
		if (!d.Appending && d.Changed && d.Rec >= 1 && d.Rec <= d.T.RecordCount) WriteAt(d, d.Rec);
		return 0;
	}

	/// <summary>Checks that every open tag holds as many keys as its records that pass the filter.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short d4check(int db)
	{
		var d = D(db);
		Leave(d);
		foreach (var ix in d.Indexes)
			foreach (var t in ix.Tags)
			{
				int n = t.E.Count;
				// Build replaces the tag's keys, so only the key counts are compared, and keys out
				// of order are not reported. The tag is left rebuilt, whereas CodeBase's d4check
				// verifies the index without changing it.
				Build(t);
				if (t.E.Count != n) return Err(d.Cb, e4index);
			}
		return 0;
	}

	// ---- fields ----

	static void Changed(Field4 f) => f.D.Changed = true;

	static string MemoText(Field4 f)
	{
		string s;
		return f.D.Memo.TryGetValue(f.F, out s) ? s : f.D.T.ReadMemo(f.D.T.MemoBlockOf(f.D.Buf, f.F));
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static string f4str(int fh)
	{
		var f = F(fh);
		return f.F.Type == 'M' ? MemoText(f) : f.D.T.GetString(f.D.Buf, f.F);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static string f4memoStr(int fh) => f4str(fh);

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int f4long(int fh)
	{
		double v = f4double(fh);
		return v >= int.MaxValue ? int.MaxValue : v <= int.MinValue ? int.MinValue : (int)Math.Truncate(v);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static double f4double(int fh)
	{
		var f = F(fh);
		string s = f.D.T.GetString(f.D.Buf, f.F);
		switch (f.F.Type)
		{
			case 'D': DateTime d = Expr.ToDate(s); return d == DateTime.MinValue ? 0 : Julian(d);
			case 'L': return "TtYy".IndexOf(s[0]) >= 0 ? 1 : 0;
			default: return Expr.Num(s);
		}
	}

	static int Julian(DateTime d) => (d - new DateTime(1, 1, 1)).Days + 1721426;
	static string FromJulian(double j) => j <= 0 ? "" : new DateTime(1, 1, 1).AddDays(j - 1721426).ToString("yyyyMMdd");

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static string f4name(int fh) => F(fh).F.Name;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short f4type(int fh) => (short)F(fh).F.Type;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int f4len(int fh) => F(fh).F.Length;
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short f4decimals(int fh) => (short)F(fh).F.Decimals;

	/// <summary>Puts text into the field: numbers right-aligned (asterisks when too wide), other types left-aligned.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void f4assign(int fh, string s)
	{
		var f = F(fh);
		s = s ?? "";
		if (f.F.Type == 'M') { f.D.Memo[f.F] = s; Changed(f); return; }
		if (f.F.Type == 'N' || f.F.Type == 'F')
		{
			s = s.Trim();
			s = s.Length > f.F.Length ? new string('*', f.F.Length) : s.PadLeft(f.F.Length);
		}
		f.D.T.SetString(f.D.Buf, f.F, s);
		Changed(f);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short f4memoAssign(int fh, string s)
	{
		f4assign(fh, s);
		return 0;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void f4assignLong(int fh, int v) => f4assignDouble(fh, v);

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void f4assignDouble(int fh, double v)
	{
		var f = F(fh);
		switch (f.F.Type)
		{
			case 'D': f4assign(fh, FromJulian(v)); break;
			case 'L': f4assign(fh, v != 0 ? "T" : "F"); break;
			case 'N': case 'F': f4assign(fh, Expr.Str(v, f.F.Length, f.F.Decimals)); break;
			default: f4assign(fh, Expr.Str(v, f.F.Length, 0).Trim()); break;
		}
	}

	/// <summary>Copies a field of another (or the same) table: numbers by value, memo texts as text, the rest as text.</summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void f4assignField(int to, int from)
	{
		var t = F(to);
		var s = F(from);
		if ((t.F.Type == 'N' || t.F.Type == 'F') && (s.F.Type == 'N' || s.F.Type == 'F' || s.F.Type == 'C')) f4assignDouble(to, f4double(from));
		else f4assign(to, f4str(from));
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void f4blank(int fh)
	{
		var f = F(fh);
		if (f.F.Type == 'M') f.D.Memo[f.F] = ""; else f.D.T.SetString(f.D.Buf, f.F, "");
		Changed(f);
	}

	// ---- dates: "yyyymmdd" ----

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int date4year(string s) => DatePart(s, 0, 4);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int date4month(string s) => DatePart(s, 4, 2);
	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int date4day(string s) => DatePart(s, 6, 2);

	static int DatePart(string s, int at, int len)
	{
		int v;
		return s != null && s.Length >= at + len && int.TryParse(s.Substring(at, len), out v) ? v : 0;
	}

	// ---- expressions on the current record ----

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static int expr4parse(int db, string expr)
	{
		var d = D(db);
		try { return Alloc(new Expr4 { D = d, E = new Expr(expr ?? "", d.T) }); }
		catch (ExprException e) { return Err(d.Cb, e.Code) * 0; }
	}

	static object Eval(int e)
	{
		var x = Get<Expr4>(e);
		return x.E.Eval(x.D.Ctx(x.D.Buf, x.D.Eof ? x.D.T.RecordCount + 1 : x.D.Rec));
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static short expr4true(int e) => (short)(Eval(e) is bool b && b ? 1 : 0);

	[MethodImpl(MethodImplOptions.Synchronized)]
	public static void expr4free(int e)
	{
		Get<Expr4>(e);
		Free(e);
	}
}
