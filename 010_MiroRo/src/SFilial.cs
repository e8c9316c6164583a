/*
 * Declares two sequentially laid-out native structs, SFilialPreise at 96 bytes and SFilialEti at
 * 12 bytes. Each has static CopyFrom and Destroy helpers that pass raw pointers unchanged to
 * Module1 functions, so callers must supply valid struct pointers.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

// ReSharper disable InconsistentNaming

[StructLayout(LayoutKind.Sequential, Size = 96)]
[MiscellaneousBits(65)]
[DebugInfoInPDB]
[NativeCppClass]
internal struct SFilialPreise
{
    [SpecialName]
    public static unsafe void CopyFrom(SFilialPreise* b, SFilialPreise* d)
    {
        Module1.daa(b, d);
    }

    [SpecialName]
    public static unsafe void Destroy(SFilialPreise* b)
    {
        Module1.dab(b);
    }
}

[NativeCppClass]
[DebugInfoInPDB]
[MiscellaneousBits(65)]
[StructLayout(LayoutKind.Sequential, Size = 12)]
internal struct SFilialEti
{
    [SpecialName]
    public static unsafe void CopyFrom(SFilialEti* b, SFilialEti* d)
    {
        Module1.dac(b, d);
    }

    [SpecialName]
    public static unsafe void Destroy(SFilialEti* b)
    {
        Module1.dad(b);
    }
}
