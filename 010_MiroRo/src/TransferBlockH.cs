/*
 * Declares TransferBlockH, whose static CopyFrom passes both raw pointers on to Module1.dur.
 */
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

// ReSharper disable InconsistentNaming

[MiscellaneousBits(64)]
[DebugInfoInPDB]
[NativeCppClass]
internal struct TransferBlockH
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockH* b, TransferBlockH* d)
    {
        Module1.dur(b, d);
    }
}
