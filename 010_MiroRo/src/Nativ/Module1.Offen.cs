/*
 * Adds one more native entry point, hyd, to the partial class Module1.
 */
using System;

internal static unsafe partial class Module1
{
	public unsafe static NativeChar* hyd(bool bRefresh) => throw new NotImplementedException("Module1.hyd");
}
