/*
 * Wraps a pointer to a native code object together with a disposed flag, holds result-code
 * constants, and offers static text lookups whose short overloads fill in defaults and forward to
 * fuller ones. Dispose(true), the finalizer path through FinalizeCodeObject, and DestroyCodeObject
 * all run the same guarded teardown: it calls mg, nulls the pointer and sets the flag.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
namespace TaldeVik
{
	public partial class DBCode : IDisposable
	{
		/// <summary>
		/// These are the result codes that native return values are compared against. They are
		/// plain mutable statics, so any reassignment changes the value every caller sees.
		/// </summary>
		public static int __r4success = 0;
		public static int __r4off = -2;
		public static int __r4found = 1;
		public static int __r4after = 2;
		public static int __r4eof = 3;
		public static int __r4bof = 4;
		public static int __r4locked = 50;
		public static int __r4deleted = 220;
		private bool m_bDisposed;
		private unsafe CCodeObject* m_pCodeObject;
		public static void DBGetText(string strText, int iId)
		{
			// The id-based overloads pass null as the extra text, while the program/dialog/text
			// overloads pass string.Empty, so the two families reach their targets with different
			// defaults.
			string strExtra = null;
			DBCode.DBGetText(strText, iId, strExtra);
		}
		public static string DBGetText(int iProgNr, int iDlgNr, int iTxtNr, object str1, object str2, object str3)
		{
			return DBCode.DBGetText(iProgNr, iDlgNr, iTxtNr, str1, str2, str3, string.Empty);
		}
		public static string DBGetText(int iProgNr, int iDlgNr, int iTxtNr, object str1, object str2)
		{
			return DBCode.DBGetText(iProgNr, iDlgNr, iTxtNr, str1, str2, null, string.Empty);
		}
		public static string DBGetText(int iProgNr, int iDlgNr, int iTxtNr, object str1)
		{
			// Example: DBGetText(1, 2, 3, "a") forwards as (1, 2, 3, "a", null, null,
			// string.Empty).
			return DBCode.DBGetText(iProgNr, iDlgNr, iTxtNr, str1, null, null, string.Empty);
		}
		public static string DBGetText(int iId)
		{
			string strExtra = null;
			return DBCode.DBGetText(iId, strExtra);
		}
		private unsafe void FinalizeCodeObject()
		{
			if (!this.m_bDisposed)
			{
				// The flag makes repeated calls harmless: a second call sees m_bDisposed true and
				// returns without calling mg again.
				if (this.m_pCodeObject != (CCodeObject*)0)
				{
					Module1.mg();
					this.m_pCodeObject = (CCodeObject*)0;
				}
				this.m_bDisposed = true;
			}
		}
		private unsafe void DestroyCodeObject()
		{
			if (!this.m_bDisposed)
			{
				if (this.m_pCodeObject != (CCodeObject*)0)
				{
					Module1.mg();
					this.m_pCodeObject = (CCodeObject*)0;
				}
				this.m_bDisposed = true;
			}
		}
		public static void Release()
		{
			Module1.mg();
		}
		private unsafe void init()
		{
			this.m_bDisposed = false;
			this.m_pCodeObject = (CCodeObject*)0;
		}
		[HandleProcessCorruptedStateExceptions]
		protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				if (!this.m_bDisposed)
				{
					if (this.m_pCodeObject != (CCodeObject*)0)
					{
						Module1.mg();
						this.m_pCodeObject = (CCodeObject*)0;
					}
					this.m_bDisposed = true;
				}
				return;
			}
			this.FinalizeCodeObject();
		}
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
		~DBCode()
		{
			this.Dispose(false);
		}
	}
}
