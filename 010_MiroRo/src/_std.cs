/*
 * Declares the structs TransferBlockA through TransferBlockG, each with one static CopyFrom that
 * hands both raw pointers to its own Module1 function. None of them declares a size or a Destroy
 * helper here, so copying is the only operation these types offer in this file.
 */
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

// ReSharper disable InconsistentNaming

[MiscellaneousBits(64)]
[NativeCppClass]
[DebugInfoInPDB]
internal struct TransferBlockA
{
    /// <summary>
    /// Both arguments pass through unchanged with no null check, so callers must pass valid
    /// TransferBlockA pointers.
    /// </summary>
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockA* b, TransferBlockA* d)
    {
        Module1.dcq(b, d);
    }
}

[MiscellaneousBits(64)]
[DebugInfoInPDB]
[NativeCppClass]
internal struct TransferBlockB
{
    /// <summary>
    /// Follows the same pointer-forwarding pattern as TransferBlockA, through Module1.dcx.
    /// </summary>
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockB* b, TransferBlockB* d)
    {
        Module1.dcx(b, d);
    }
}

[NativeCppClass]
[DebugInfoInPDB]
[MiscellaneousBits(64)]
internal struct TransferBlockC
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockC* b, TransferBlockC* d)
    {
        Module1.ddd(b, d);
    }
}

[DebugInfoInPDB]
[NativeCppClass]
[MiscellaneousBits(64)]
internal struct TransferBlockD
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockD* b, TransferBlockD* d)
    {
        Module1.ddk(b, d);
    }
}

[NativeCppClass]
[MiscellaneousBits(64)]
[DebugInfoInPDB]
internal struct TransferBlockE
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockE* b, TransferBlockE* d)
    {
        Module1.deg(b, d);
    }
}

[MiscellaneousBits(64)]
[NativeCppClass]
[DebugInfoInPDB]
internal struct TransferBlockF
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockF* b, TransferBlockF* d)
    {
        Module1.deo(b, d);
    }
}

[MiscellaneousBits(64)]
[NativeCppClass]
[DebugInfoInPDB]
internal struct TransferBlockG
{
    [SpecialName]
    public static unsafe void CopyFrom(TransferBlockG* b, TransferBlockG* d)
    {
        Module1.ddq(b, d);
    }
}
