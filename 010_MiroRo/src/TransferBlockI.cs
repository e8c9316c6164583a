/*
 * Declares TransferBlockI, whose static CopyFrom hands both raw pointers to Module1.eap unchanged.
 */
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

// ReSharper disable InconsistentNaming

[NativeCppClass]
[DebugInfoInPDB]
[MiscellaneousBits(64)]
internal struct TransferBlockI
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockI* b, TransferBlockI* d)
    {
        Module1.eap(b, d);
    }
}
