/*
 * Native struct whose static AssignFrom passes the target and source pointers, in that order, to
 * Module1.acf.
 */
namespace std
{
    [Microsoft.VisualC.DebugInfoInPDB]
    [Microsoft.VisualC.MiscellaneousBits(64)]
    [System.Runtime.CompilerServices.NativeCppClass]
    internal unsafe struct br
    {
        public static void AssignFrom(std.br* target, std.br* source)
        {
            Module1.acf(target, source);
        }
    }
}
