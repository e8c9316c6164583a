/*
 * Every routine resolves its pointer through Objekt. A null pointer, or a handle on an object of
 * another type, gives an empty array or an exception with no message.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using MiroRo.Filter;

namespace HisGui
{
	/// <summary>
	/// The copies between a native buffer (a GCHandle on a managed list, see Handles.cs) and the
	/// managed arrays, and the conversion of a native exception.
	/// </summary>
	partial class AI_HisInterop
	{
		/// <summary>
		/// A null pointer gives null, and so does a target of another type, because of the as cast.
		/// </summary>
		private static unsafe T Objekt<T>(void* p) where T : class
		{
			return p == null ? null : GCHandle.FromIntPtr((IntPtr)p).Target as T;
		}

		public static unsafe void copyData(InfoBuffer* vInfos, out AI_Filter.INFO_STRUCT[] rfVInfos, bool bToManaged)
		{
			if (!bToManaged)
				throw new NotImplementedException("AI_HisInterop.copyData (INFO_STRUCT to native)");
			List<AI_Filter.INFO_STRUCT> l = Objekt<List<AI_Filter.INFO_STRUCT>>(vInfos);
			rfVInfos = l == null ? new AI_Filter.INFO_STRUCT[0] : l.ToArray();
		}

		public static unsafe void copyData(StringBuffer* vstr, out string[] rfVStr, bool bToManaged)
		{
			if (!bToManaged)
				throw new NotImplementedException("AI_HisInterop.copyData (strings to native)");
			List<string> l = Objekt<List<string>>(vstr);
			rfVStr = l == null ? new string[0] : l.ToArray();
		}

		public static unsafe void copyData(StringBuffer* vstr, string[]* rfVStr, bool bToManaged)
		{
			List<string> l = Objekt<List<string>>(vstr);
			// Toward native code, the list is refilled in place, so the handle stays valid. A null
			// array leaves the list empty.
			if (bToManaged)
				*rfVStr = l == null ? new string[0] : l.ToArray();
			else if (l != null)
			{
				l.Clear();
				if (*rfVStr != null)
					l.AddRange(*rfVStr);
			}
		}

		public static unsafe ApplicationException makeNETException(CAI_Exception* ex)
		{
			Exception e = Objekt<Exception>(ex);
			// The original exception is kept as the inner exception.
			return new ApplicationException(e == null ? "" : e.Message, e);
		}
	}
}
