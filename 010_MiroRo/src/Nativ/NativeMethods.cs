using System;

/// <summary>
/// Functions of the native half called by name (module teardown, string access, order fields).
/// </summary>
internal static unsafe partial class NativeMethods
{
	public static char* CStringGetString(ATL.NativeChar* p) => (char*)p;

	/// <summary>
	/// Drops the cached collections; they are read again on their next use.
	/// </summary>
	public static void AI_TerminateGlobalCollections() => Module1.VerwirfCollections();
	public static void AI_TerminateAllGlobals() => Module1.VerwirfCollections();

	public static void FuelleDupFelder() => throw new NotImplementedException("NativeMethods.FuelleDupFelder");
	public static bool IsExtendDatabase() => throw new NotImplementedException("NativeMethods.IsExtendDatabase");
}
