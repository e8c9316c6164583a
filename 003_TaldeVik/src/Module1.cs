/*
 * Wraps the CodeBase engine for the table layer. The static cb property starts one engine on first
 * use and keeps its handle, and mg() releases it so that the next cb starts a new one. Every table
 * method takes the engine's table handle, the dat of a CDateiObject. Besides plain forwarders, mt
 * copies the current record between two open tables field by field, and mr counts records either
 * from the file header or by walking the selected tag.
 */
using System;
using System.Runtime.InteropServices;
namespace TaldeVik
{
	/// <summary>
	/// The native object behind a DBDatei: the engine's table handle, 0 while no table is open.
	/// </summary>
	public struct CDateiObject
	{
		/// <summary>
		/// Zero means no table is open; each method here passes this handle straight to the engine.
		/// </summary>
		public int dat;
		public int Data => dat;
	}
	internal struct CCodeObject
	{
	}
	internal enum Lock4type
	{
		lock4write
	}

	/// <summary>
	/// Forwards to the CodeBase engine. One engine instance (cb) serves the process; mg() ends it
	/// and the next use starts a new one.
	/// </summary>
	internal static unsafe class Module1
	{
		/// <summary>
		/// 0 while no engine is running; only cb and mg set it.
		/// </summary>
		private static int s_cb;
		/// <summary>
		/// Unmanaged copy of the alias that d4alias last returned, kept so the next call can free
		/// it.
		/// </summary>
		private static IntPtr s_pAlias;
		internal static int cb
		{
			get
			{
				// Lazy start: autoOpen 0 keeps the engine from opening production indexes with a
				// table, errOpen 0 makes a failed open return an error code without a message, and
				// errFieldName 0 lets d4field return 0 quietly for an unknown name, which mt
				// relies on to skip fields.
				if (s_cb == 0)
				{
					s_cb = CodeBase.code4init();
					CodeBase.code4autoOpen(s_cb, 0);
					CodeBase.code4errOpen(s_cb, 0);
					CodeBase.code4errFieldName(s_cb, 0);
				}
				return s_cb;
			}
		}
		internal static void mg()
		{
			if (s_cb != 0)
			{
				// Ends the engine and resets the handle, so a later read of cb runs the
				// initialisation again.
				CodeBase.code4initUndo(s_cb);
				s_cb = 0;
			}
		}
		/// <summary>
		/// Copies the fields of the current record of pQuelle into the current record of pZiel,
		/// matched by name; fields pZiel lacks are left out.
		/// </summary>
		internal static int mt(CDateiObject* pZiel, CDateiObject* pQuelle)
		{
			// Fields are numbered from 1 to d4numFields, and the count is read again on every
			// pass.
			for (short j = 1; j <= CodeBase.d4numFields(pQuelle->dat); j++)
			{
				int f = CodeBase.d4fieldJ(pQuelle->dat, j);
				int g = CodeBase.d4field(pZiel->dat, CodeBase.f4name(f));
				if (g == 0)
					continue;
				// Memo fields are passed as text through f4memoStr and f4memoAssign; any other
				// type goes through f4assignField between the two field objects.
				if (CodeBase.f4type(f) == 'M')
					CodeBase.f4memoAssign(g, CodeBase.f4memoStr(f));
				else
					CodeBase.f4assignField(g, f);
			}
			// Always 0, whatever the engine calls returned.
			return 0;
		}
		/// <summary>
		/// With bAusNTX the keys of the selected tag are counted (a filtered tag counts less);
		/// the current record is kept.
		/// </summary>
		internal static int mr(CDateiObject* p, bool bAusNTX)
		{
			// Without bAusNTX the header count is returned, which counts every record in the file,
			// including those marked deleted, and ignores any filter.
			if (!bAusNTX)
				return CodeBase.d4recCount(p->dat);
			int iRec = CodeBase.d4recNo(p->dat);
			int n = 0;
			// Walks the selected tag from top to end and stops on eof or any non-zero return. For
			// example, a tag whose filter keeps 3 of 10 records yields 3, where d4recCount yields
			// 10.
			for (int rc = CodeBase.d4top(p->dat); rc == 0 && CodeBase.d4eof(p->dat) == 0; rc = CodeBase.d4skip(p->dat, 1))
				n++;
			// Record number 0 means there was no current record, so the position is then left
			// where the walk ended.
			if (iRec > 0)
				CodeBase.d4go(p->dat, iRec);
			return n;
		}
		internal static char* d4alias(int db)
		{
			// The pointer handed out by the previous call becomes invalid here, so a caller must
			// use or copy the alias before calling again.
			if (s_pAlias != IntPtr.Zero)
				Marshal.FreeHGlobal(s_pAlias);
			s_pAlias = Marshal.StringToHGlobalUni(CodeBase.d4alias(db));
			return (char*)s_pAlias;
		}
		/// <summary>
		/// The rest forward to the engine with the same handle, converting widths where the
		/// signatures differ: uint to int for d4close, int to short for d4log, d4optimize and
		/// d4optimizeWrite, and int to uint for d4recWidthLow.
		/// </summary>
		internal static int d4reindex(int db) => CodeBase.d4reindex(db);
		internal static int d4eof(int db) => CodeBase.d4eof(db);
		internal static int d4bof(int db) => CodeBase.d4bof(db);
		internal static int d4append(int db) => CodeBase.d4append(db);
		internal static int d4appendBlank(int db) => CodeBase.d4appendBlank(db);
		internal static short d4appendStart(int db, short memo) => CodeBase.d4appendStart(db, memo);
		internal static void d4blank(int db) => CodeBase.d4blank(db);
		internal static int d4bottom(int db) => CodeBase.d4bottom(db);
		internal static short d4changed(int db, short flag) => CodeBase.d4changed(db, flag);
		internal static int d4check(int db) => CodeBase.d4check(db);
		internal static int d4close(uint db) => CodeBase.d4close((int)db);
		internal static void d4delete(int db) => CodeBase.d4delete(db);
		internal static int d4deleted(int db) => CodeBase.d4deleted(db);
		internal static int d4flush(int db) => CodeBase.d4flush(db);
		internal static int d4freeBlocks(int db) => CodeBase.d4freeBlocks(db);
		internal static int d4goBof(int db) => CodeBase.d4goBof(db);
		internal static int d4goEof(int db) => CodeBase.d4goEof(db);
		internal static int d4lockInternal(int db, int rec, int wait, Lock4type t) => CodeBase.d4lock(db, rec);
		internal static int d4lockAdd(int db, int rec) => CodeBase.d4lockAdd(db, rec);
		internal static int d4lockAddAppend(int db) => CodeBase.d4lockAddAppend(db);
		internal static int d4lockAddFile(int db) => CodeBase.d4lockAddFile(db);
		internal static int d4lockAddAll(int db) => CodeBase.d4lockAddAll(db);
		internal static int d4lockAllInternal(int db, int wait) => CodeBase.d4lockAll(db);
		internal static int d4lockAppendInternal(int db, int wait) => CodeBase.d4lockAppend(db);
		internal static int d4lockFileInternal(int db, int wait, Lock4type t) => CodeBase.d4lockFile(db);
		internal static int d4log(int db, int l) => CodeBase.d4log(db, (short)l);
		internal static int d4memoCompress(int db) => CodeBase.d4memoCompress(db);
		internal static int d4numFields(int db) => CodeBase.d4numFields(db);
		internal static int d4optimize(int db, int f) => CodeBase.d4optimize(db, (short)f);
		internal static int d4optimizeWrite(int db, int f) => CodeBase.d4optimizeWrite(db, (short)f);
		internal static int d4pack(int db) => CodeBase.d4pack(db);
		internal static int d4positionSet(int db, double pos) => CodeBase.d4positionSet(db, pos);
		internal static double d4position(int db) => CodeBase.d4position(db);
		internal static void d4recall(int db) => CodeBase.d4recall(db);
		internal static int d4recNoLow(int db) => CodeBase.d4recNo(db);
		internal static uint d4recWidthLow(int db) => (uint)CodeBase.d4recWidth(db);
		internal static int d4refresh(int db) => CodeBase.d4refresh(db);
		internal static int d4refreshRecord(int db) => CodeBase.d4refreshRecord(db);
		internal static int d4remove(int db) => CodeBase.d4remove(db);
		internal static int d4seekDouble(int db, double d) => CodeBase.d4seekDouble(db, d);
		internal static int d4seekNextDouble(int db, double d) => CodeBase.d4seekNextDouble(db, d);
		internal static int d4skip(int db, int n) => CodeBase.d4skip(db, n);
		internal static int d4tagSync(int db, int tag) => CodeBase.d4tagSync(db, tag);
		internal static int d4tagSelected(int db) => CodeBase.d4tagSelected(db);
		internal static int d4top(int db) => CodeBase.d4top(db);
		internal static int d4unlock(int db) => CodeBase.d4unlock(db);
		internal static int d4writeLow(int db, int rec, int unlock, int doLock) => CodeBase.d4write(db, rec);
		internal static int d4zap(int db, int first, int last) => CodeBase.d4zap(db, first, last);
	}
}
