/*
 * Wraps a native table handle kept in the dat field of a CDateiObject, and most methods pass that
 * handle to one d4 call and return its status unchanged. Convenience overloads fill in defaults
 * and forward to fuller Open, OpenDatei and HIS methods. close and remove reset dat to 0 once the
 * handle is gone, and isValid and copyRecordByField test for that. Dispose, the finalizer and
 * DestroyDateiObject end the object through pe.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
namespace TaldeVik
{
	public partial class DBDatei : IDisposable
	{
		/// <summary>
		/// The static constructor sets SHARED to 0, EXCLUSIVE to 1 and SUCCESS to 0. The open
		/// overloads below pass the literal 0, not these fields, so OpenDatei(name) always opens in
		/// mode 0, whatever SHARED later holds.
		/// </summary>
		public static int SHARED;
		public static int EXCLUSIVE;
		public static int SUCCESS;
		private bool m_bDisposed;
		/// <summary>
		/// dat inside this object is the open native handle. The wrappers below dereference this
		/// pointer with no null check, so they need an object for which isValid returns true.
		/// </summary>
		private unsafe CDateiObject* m_pDateiObject;
		static DBDatei()
		{
			DBDatei.SUCCESS = 0;
			DBDatei.EXCLUSIVE = 1;
			DBDatei.SHARED = 0;
		}
		private void DestroyDateiObject()
		{
			this.pe();
		}
		/// <summary>
		/// Opens for writing (bNurLesen false), as the shorter overloads do.
		/// </summary>
		public int OpenDatei(string strDatei, int iMode, [MarshalAs(UnmanagedType.U1)] bool bIndex, [MarshalAs(UnmanagedType.U1)] bool bPfadVorgabe)
		{
			return this.OpenDatei(strDatei, iMode, bIndex, bPfadVorgabe, false);
		}
		public int OpenDatei(string strDatei, int iMode, [MarshalAs(UnmanagedType.U1)] bool bIndex)
		{
			return this.OpenDatei(strDatei, iMode, bIndex, true, false);
		}
		public int OpenDatei(string strDatei, int iMode)
		{
			return this.OpenDatei(strDatei, iMode, true, true, false);
		}
		/// <summary>
		/// Example: OpenDatei("x") becomes OpenDatei("x", 0, true, true, false). The three-argument
		/// overload keeps the caller's bIndex but still forces bPfadVorgabe true.
		/// </summary>
		public int OpenDatei(string strDatei)
		{
			return this.OpenDatei(strDatei, 0, true, true, false);
		}
		public int Open(string strDatei)
		{
			return this.Open(strDatei, 0, 0);
		}
		public int Open(string strDatei, int iMode)
		{
			return this.Open(strDatei, iMode, 0);
		}
		/// <summary>
		/// Each HIS short overload passes true as its last argument to the fuller overload.
		/// HISSkip() becomes HISSkip(1, true).
		/// </summary>
		public int HISSeek(double d)
		{
			return this.HISSeek(d, true);
		}
		public int HISSeek(string strSrc)
		{
			return this.HISSeek(strSrc, true);
		}
		public int HISSeekNext(double d)
		{
			return this.HISSeekNext(d, true);
		}
		public int HISSeekNext(string strSrc)
		{
			return this.HISSeekNext(strSrc, true);
		}
		public int HISHartSeek(string strSrc)
		{
			return this.HISHartSeek(strSrc, true);
		}
		public int HISSkip(int lAnzahl)
		{
			return this.HISSkip(lAnzahl, true);
		}
		public int HISSkip()
		{
			return this.HISSkip(1, true);
		}
		public void HISReindex()
		{
			this.Reindex();
		}
		/// <summary>
		/// Unlike HISReindex, which goes through Reindex, this calls d4reindex directly on the
		/// handle, the same call reindex() makes.
		/// </summary>
		public unsafe int HISReindexCB()
		{
			return Module1.d4reindex(this.m_pDateiObject->dat);
		}
		public int HISLocate(string strAusdruck)
		{
			return this.HISLocate(strAusdruck, false);
		}
		public int HISCreate(string strName, DBDatei DBSource)
		{
			return this.HISCreate(strName, DBSource, true);
		}
		public int HISCreate(string strName, string strDBSource)
		{
			return this.HISCreate(strName, strDBSource, true);
		}
		public int HISCreate(string strName, FIELD4INFONet[] pField4InfoNet)
		{
			return this.HISCreate(strName, pField4InfoNet, true);
		}
		public int HISAddCreate(string strName, FIELD4INFONet[] pField4InfoNet)
		{
			return this.HISAddCreate(strName, pField4InfoNet, true);
		}
		public unsafe int copyRecordByField(DBDatei dbQuelle)
		{
			// Returns -1 unless dbQuelle is non-null and both it and this object still have a
			// non-zero dat, for example after either one was closed. Otherwise it returns the
			// result of mt for the pair of objects.
			if (dbQuelle != null)
			{
				CDateiObject* pDateiObject = dbQuelle.m_pDateiObject;
				if (pDateiObject->dat != 0)
				{
					CDateiObject* pDateiObject2 = this.m_pDateiObject;
					if (pDateiObject2->dat != 0)
					{
						return Module1.mt(pDateiObject2, pDateiObject);
					}
				}
			}
			return -1;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool eof()
		{
			return Module1.d4eof(this.m_pDateiObject->dat) != 0;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool bof()
		{
			return Module1.d4bof(this.m_pDateiObject->dat) != 0;
		}
		public unsafe int append()
		{
			return Module1.d4append(this.m_pDateiObject->dat);
		}
		public unsafe int appendBlank()
		{
			return Module1.d4appendBlank(this.m_pDateiObject->dat);
		}
		public unsafe short appendStart()
		{
			return Module1.d4appendStart(this.m_pDateiObject->dat, 0);
		}
		public unsafe short appendStart(short memo)
		{
			return Module1.d4appendStart(this.m_pDateiObject->dat, memo);
		}
		public unsafe void blank()
		{
			Module1.d4blank(this.m_pDateiObject->dat);
		}
		public unsafe int bottom()
		{
			return Module1.d4bottom(this.m_pDateiObject->dat);
		}
		public unsafe short changed()
		{
			// The parameterless changed and log pass -1 in place of a caller value. In the same
			// way, write() passes -1 as the record number where write(int) passes rec.
			return Module1.d4changed(this.m_pDateiObject->dat, -1);
		}
		public unsafe short changed(short flag)
		{
			return Module1.d4changed(this.m_pDateiObject->dat, flag);
		}
		public unsafe int check()
		{
			return Module1.d4check(this.m_pDateiObject->dat);
		}
		public unsafe int close()
		{
			// Taking dat's address lets close reset the field in place. Once it is zeroed after
			// d4close, a second close returns 0 without calling the native side, and isValid
			// reports false.
			int* pDat = &this.m_pDateiObject->dat;
			int result;
			if (*pDat != 0)
			{
				result = Module1.d4close((uint)(*pDat));
				*pDat = 0;
			}
			else
			{
				result = 0;
			}
			return result;
		}
		public unsafe void deleteRec()
		{
			Module1.d4delete(this.m_pDateiObject->dat);
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool deleted()
		{
			return Module1.d4deleted(this.m_pDateiObject->dat) != 0;
		}
		public unsafe int flush()
		{
			return Module1.d4flush(this.m_pDateiObject->dat);
		}
		public unsafe int freeBlocks()
		{
			return Module1.d4freeBlocks(this.m_pDateiObject->dat);
		}
		public unsafe int goBof()
		{
			return Module1.d4goBof(this.m_pDateiObject->dat);
		}
		public unsafe int goEof()
		{
			return Module1.d4goEof(this.m_pDateiObject->dat);
		}
		/// <summary>
		/// False also once the object is released (a finalizer of the owning class may ask after
		/// this one's has run).
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool isValid()
		{
			return this.m_pDateiObject != (CDateiObject*)0 && this.m_pDateiObject->dat != 0;
		}
		public unsafe int @lock(int recNum)
		{
			// lock, lockAll, lockAppend and lockFile all pass the constant 1, and lock and
			// lockFile request Lock4type.lock4write. The lockAdd methods pass neither.
			return Module1.d4lockInternal(this.m_pDateiObject->dat, recNum, 1, Lock4type.lock4write);
		}
		public unsafe int lockAdd(int recnum)
		{
			return Module1.d4lockAdd(this.m_pDateiObject->dat, recnum);
		}
		public unsafe int lockAddAppend()
		{
			return Module1.d4lockAddAppend(this.m_pDateiObject->dat);
		}
		public unsafe int lockAddFile()
		{
			return Module1.d4lockAddFile(this.m_pDateiObject->dat);
		}
		public unsafe int lockAddAll()
		{
			return Module1.d4lockAddAll(this.m_pDateiObject->dat);
		}
		public unsafe int lockAll()
		{
			return Module1.d4lockAllInternal(this.m_pDateiObject->dat, 1);
		}
		public unsafe int lockAppend()
		{
			return Module1.d4lockAppendInternal(this.m_pDateiObject->dat, 1);
		}
		public unsafe int lockFile()
		{
			return Module1.d4lockFileInternal(this.m_pDateiObject->dat, 1, Lock4type.lock4write);
		}
		public unsafe int log()
		{
			return Module1.d4log(this.m_pDateiObject->dat, -1);
		}
		public unsafe int log(int l)
		{
			return Module1.d4log(this.m_pDateiObject->dat, l);
		}
		public unsafe int memoCompress()
		{
			return Module1.d4memoCompress(this.m_pDateiObject->dat);
		}
		public unsafe int numFields()
		{
			return Module1.d4numFields(this.m_pDateiObject->dat);
		}
		public unsafe int optimize(int optFlag)
		{
			return Module1.d4optimize(this.m_pDateiObject->dat, optFlag);
		}
		public unsafe int optimizeWrite(int optFlag)
		{
			return Module1.d4optimizeWrite(this.m_pDateiObject->dat, optFlag);
		}
		public unsafe int pack()
		{
			return Module1.d4pack(this.m_pDateiObject->dat);
		}
		public unsafe int position(double pos)
		{
			return Module1.d4positionSet(this.m_pDateiObject->dat, pos);
		}
		public unsafe double position()
		{
			return Module1.d4position(this.m_pDateiObject->dat);
		}
		public unsafe void recall()
		{
			Module1.d4recall(this.m_pDateiObject->dat);
		}
		public unsafe int recCount([MarshalAs(UnmanagedType.U1)] bool bAusNTX)
		{
			return Module1.mr(this.m_pDateiObject, bAusNTX);
		}
		public unsafe int recCount()
		{
			return Module1.mr(this.m_pDateiObject, false);
		}
		public unsafe int recNo()
		{
			return Module1.d4recNoLow(this.m_pDateiObject->dat);
		}
		public unsafe uint recWidth()
		{
			return Module1.d4recWidthLow(this.m_pDateiObject->dat);
		}
		public unsafe int refresh()
		{
			return Module1.d4refresh(this.m_pDateiObject->dat);
		}
		public unsafe int refreshRecord()
		{
			return Module1.d4refreshRecord(this.m_pDateiObject->dat);
		}
		public unsafe int reindex()
		{
			return Module1.d4reindex(this.m_pDateiObject->dat);
		}
		public unsafe int @remove()
		{
			int* pDat = &this.m_pDateiObject->dat;
			// dat is cleared only when d4remove returns 0. After a failed remove the handle stays
			// set, and close will still pass it to d4close.
			int iResult = Module1.d4remove(*pDat);
			if (iResult == 0)
			{
				*pDat = 0;
			}
			return iResult;
		}
		public unsafe int seek(double d)
		{
			return Module1.d4seekDouble(this.m_pDateiObject->dat, d);
		}
		public unsafe int seekNext(double d)
		{
			return Module1.d4seekNextDouble(this.m_pDateiObject->dat, d);
		}
		public unsafe int skip()
		{
			return Module1.d4skip(this.m_pDateiObject->dat, 1);
		}
		public unsafe int skip(int n)
		{
			return Module1.d4skip(this.m_pDateiObject->dat, n);
		}
		public unsafe int tagSync()
		{
			int* pDat = &this.m_pDateiObject->dat;
			// The selected tag is read first with d4tagSelected, so syncing uses whichever tag is
			// selected at the moment of the call.
			return Module1.d4tagSync(*pDat, Module1.d4tagSelected(*pDat));
		}
		public unsafe int top()
		{
			return Module1.d4top(this.m_pDateiObject->dat);
		}
		public unsafe int unlock()
		{
			return Module1.d4unlock(this.m_pDateiObject->dat);
		}
		public unsafe int write()
		{
			return Module1.d4writeLow(this.m_pDateiObject->dat, -1, 0, 1);
		}
		public unsafe int write(int rec)
		{
			return Module1.d4writeLow(this.m_pDateiObject->dat, rec, 0, 1);
		}
		public unsafe int zap(int f)
		{
			// zap() and zap(f) pass the fixed bound 1000000000 as last, and zap() also uses 1 as
			// f, so zap() equals zap(1, 1000000000).
			return Module1.d4zap(this.m_pDateiObject->dat, f, 1000000000);
		}
		public unsafe int zap()
		{
			return Module1.d4zap(this.m_pDateiObject->dat, 1, 1000000000);
		}
		public unsafe int zap(int f, int last)
		{
			return Module1.d4zap(this.m_pDateiObject->dat, f, last);
		}
		public unsafe string alias()
		{
			// new string reads the returned pointer up to its zero terminator and builds a new
			// managed string, so the result no longer depends on the native buffer.
			return new string(Module1.d4alias(this.m_pDateiObject->dat));
		}
		private unsafe void init()
		{
			this.m_bDisposed = false;
			this.m_pDateiObject = (CDateiObject*)0;
		}
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.pe();
				return;
			}
			this.pe();
		}
		public void Dispose()
		{
			// Suppressing finalization after teardown keeps the finalizer from calling
			// Dispose(false), and so pe, again for this object.
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
		~DBDatei()
		{
			this.Dispose(false);
		}
	}
}
