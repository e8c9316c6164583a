using System;
using System.Collections.Generic;

namespace MiroRo.Filter
{
	/// <summary>
	/// Copies the native filter information (a list of INFO_STRUCT behind an InfoVector handle) to
	/// the managed array.
	/// </summary>
	internal static unsafe class AI_HisInterop
	{
		public static void copyData(std.InfoVector* vInfos, out AI_Filter.INFO_STRUCT[] rfVInfos, bool bToManaged)
		{
			if (!bToManaged)
				throw new NotImplementedException("AI_HisInterop.copyData (to native)");
			List<AI_Filter.INFO_STRUCT> l = Nativ.Objekt<List<AI_Filter.INFO_STRUCT>>(vInfos);
			rfVInfos = l == null ? new AI_Filter.INFO_STRUCT[0] : l.ToArray();
		}
	}
}
