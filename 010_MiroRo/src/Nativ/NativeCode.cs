/// <summary>
/// The settings object hands its texts out as native strings (Nativ.Text).
/// </summary>
internal static unsafe partial class NativeCode
{
	public static char* ByteArrayToCString(char* p) => p;
}
