/// <summary>
/// 006's native module: only the copy routine of the value-type shell std.br, which has no fields
/// to copy.
/// </summary>
internal static unsafe class Module1
{
	internal static void acf(std.br* target, std.br* source)
	{
	}
}
