/*
 * Provides static selection calls and the construction and disposal steps of the wrapper instance.
 * Apart from the constructor and the disposal methods, each public method is a one-line overload
 * that fills in default arguments and forwards to a longer overload of the same name. A short call
 * therefore walks down a chain of overloads until it reaches the widest signature. The usual
 * defaults are true for bLeerErlaubt, 1 for the sort or select column, null for the parent window,
 * and a trailing flag that is false everywhere except in the SelektiereIShop overloads, which pass
 * true. Each overload hands back the forwarded bool and fills its out parameter from the forwarded
 * call. Disposal follows the Dispose(bool) pattern: the class's own step runs first and the base
 * class runs last, even when that step throws.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace HisGui
{
	public sealed partial class AI_Selektiere : GUI_WrapperBase
	{
		public AI_Selektiere()
		{
			// If init throws, bInitOk stays false and the finally block passes the half-built object
			// to base.Dispose(true) before the exception leaves the constructor. The caller never
			// receives an instance, yet the base part is still released. Setting bInitOk must stay
			// the last statement in the try block, or a late failure would skip that cleanup.
			bool bInitOk = false;
			// init() is the only work in the constructor. Any state it builds is in place before
			// the object can be used, because no other constructor path exists.
			try
			{
				init();
				bInitOk = true;
			}
			finally
			{
				if (!bInitOk)
				{
					// Calling base.Dispose directly, not this.Dispose, skips the override below.
					// So ank does not run for an object whose init() failed, and only the base
					// part is released. True is passed because the object is being torn down
					// synchronously on the constructing thread, not by the finalizer.
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// bDispose is true when called through Dispose() and false when called from finalization.
		/// The U1 marshalling attribute makes the flag cross interop as a single byte. Each branch
		/// pairs this class's own step with the matching base call in a finally block, so the base
		/// release runs even if the local step throws. The exception then still propagates after
		/// the base has finished.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected sealed override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDispose)
		{
			if (bDispose)
			{
				try
				{
					// This step runs before the base call so that this class's part is released
					// while the base part is still intact. Reversing the order would leave it
					// working against an already released base.
					ank();
				}
				finally
				{
					// The flag given to the base matches the branch. Passing false here would make
					// the base skip the managed cleanup it does only when disposing.
					base.Dispose(true);
				}
			}
			else
			{
				try
				{
					// On the finalizer path only anl runs, not ank. Work that touches other
					// managed objects belongs in ank, because those objects may already have been
					// finalized when this branch runs.
					anl();
				}
				finally
				{
					// This runs even if anl throws, so the base class's own cleanup is not lost
					// during finalization.
					base.Dispose(false);
				}
			}
		}

		/// <summary>
		/// This is the disposing-only step. It currently delegates to anl, so both paths share the
		/// same cleanup, and the disposing path can later add work that the finalizer path must not
		/// do.
		/// </summary>
		private void ank()
		{
			anl();
		}

		/// <summary>
		/// This is the step shared by both disposal paths and run before the base class. Code added
		/// here runs during finalization too, so it may release only what this object owns
		/// directly.
		/// </summary>
		private void anl()
		{
		}

		/// <summary>
		/// This starts the SelektiereObj overloads that return several picked rows as string[] from
		/// the two-dimensional rfStrAuswahlliste. The widest public form here still adds false as a
		/// ninth argument. The return value marshals as a one-byte bool.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa, int iSortspa, IWin32Window rfParent)
		{
			// Only the trailing flag is added here. The parent window and both column indexes come
			// from the caller unchanged.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa, int iSortspa)
		{
			// The parent window becomes null here, so the forwarded call gets no owner window.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, iSortspa, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa)
		{
			// iSortspa defaults to 1. For example, SelektiereObj(out a, list, "X", hdr, false, 3)
			// forwards as (list, "X", hdr, false, 3, 1, null, false).
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// With no column indexes given, the select column and the sort column both default to
			// 1.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader)
		{
			// bLeerErlaubt defaults to true when the caller does not pass it.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, rfStrHeader, true, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste, string rfStrCaption)
		{
			// Headers default to null, and every later argument takes its default.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, rfStrCaption, null, true, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string[] rfStrItems, string[,] rfStrAuswahlliste)
		{
			// The shortest form passes only the list. It forwards as (list, null, null, true, 1,
			// 1, null, false), so caption and headers are both null.
			return SelektiereObj(out rfStrItems, rfStrAuswahlliste, null, null, true, 1, 1, null, false);
		}

		/// <summary>
		/// These string-out overloads mirror the string[] ones above with the same defaults. The
		/// compiler picks between them only by the type of the out variable, so declaring the
		/// variable as string instead of string[] quietly selects this single-result family.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa, int iSortspa, IWin32Window rfParent)
		{
			// Like the array form, this adds false as the ninth argument and keeps the caller's
			// parent window.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa, int iSortspa)
		{
			// The parent window defaults to null, as in the array family.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, iSortspa, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSelSpa)
		{
			// iSortspa defaults to 1 when only the select column is given.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, iSelSpa, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// Both column indexes default to 1.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, rfStrHeader, bLeerErlaubt, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption, string[] rfStrHeader)
		{
			// bLeerErlaubt defaults to true.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, rfStrHeader, true, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste, string rfStrCaption)
		{
			// Headers default to null.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, rfStrCaption, null, true, 1, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereObj(out string rfStrItem, string[,] rfStrAuswahlliste)
		{
			// This forwards as (list, null, null, true, 1, 1, null, false), matching the shortest
			// array form.
			return SelektiereObj(out rfStrItem, rfStrAuswahlliste, null, null, true, 1, 1, null, false);
		}

		/// <summary>
		/// The SelektiereFirma overloads take no list, caption or headers, only bLeerErlaubt and a
		/// sort column. This form adds a null parent window. The two-argument form passes 1 for the
		/// sort column here, so a call with only the flag forwards as (flag, 1, null).
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFirma(out string[] rfStrFirmen, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFirma(out rfStrFirmen, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFirma(out string[] rfStrFirmen, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereFirma(out rfStrFirmen, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-result variant. It has the same chain and defaults as the string[]
		/// form above.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFirma(out string rfStrFirm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFirma(out rfStrFirm, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFirma(out string rfStrFirm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1 here too.
			return SelektiereFirma(out rfStrFirm, bLeerErlaubt, 1);
		}

		/// <summary>
		/// The SelektiereFiliale family adds a parent window level and a trailing false. A call
		/// with only the flag walks three steps: (flag) becomes (flag, 1), then (flag, 1, null),
		/// then (flag, 1, null, false).
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string[] rfStrFilialen, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is fixed to false and cannot be changed from these overloads.
			return SelektiereFiliale(out rfStrFilialen, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string[] rfStrFilialen, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// Passing null leaves the selection without an owner window.
			return SelektiereFiliale(out rfStrFilialen, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string[] rfStrFilialen, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereFiliale(out rfStrFilialen, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-result variant, with the same three-step chain as the array form.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is false, as in the array form.
			return SelektiereFiliale(out rfStrFil, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// The parent window defaults to null.
			return SelektiereFiliale(out rfStrFil, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFiliale(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereFiliale(out rfStrFil, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereLager has the same layout as SelektiereFiliale: parent window, then null
		/// parent, then sort column 1, with a trailing false at the widest level.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string[] rfStrLager, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is false.
			return SelektiereLager(out rfStrLager, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string[] rfStrLager, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// The parent window defaults to null.
			return SelektiereLager(out rfStrLager, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string[] rfStrLager, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereLager(out rfStrLager, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-result variant. It is chosen when the out variable is a plain string.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is false.
			return SelektiereLager(out rfStrFil, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// The parent window defaults to null.
			return SelektiereLager(out rfStrFil, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLager(out string rfStrFil, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereLager(out rfStrFil, bLeerErlaubt, 1);
		}

		/// <summary>
		/// bBenutzerMandanten is passed through unchanged at every level, and only the later
		/// arguments get defaults. The widest form here adds a null parent window, with no trailing
		/// flag.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string[] rfStrMandanten, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereMandant(out rfStrMandanten, bBenutzerMandanten, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string[] rfStrMandanten, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereMandant(out rfStrMandanten, bBenutzerMandanten, bLeerErlaubt, 1);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string[] rfStrMandanten, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten)
		{
			// bLeerErlaubt defaults to true. A call with only bBenutzerMandanten therefore
			// forwards as (flag, true, 1, null).
			return SelektiereMandant(out rfStrMandanten, bBenutzerMandanten, true);
		}

		/// <summary>
		/// This is the single-result variant, with the same chain and defaults.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string rfStrMan, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereMandant(out rfStrMan, bBenutzerMandanten, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string rfStrMan, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereMandant(out rfStrMan, bBenutzerMandanten, bLeerErlaubt, 1);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMandant(out string rfStrMan, [MarshalAs(UnmanagedType.U1)] bool bBenutzerMandanten)
		{
			// bLeerErlaubt defaults to true.
			return SelektiereMandant(out rfStrMan, bBenutzerMandanten, true);
		}

		/// <summary>
		/// SelektiereKunde has two branches: one with an explicit rfStrMandant, and one without it,
		/// which the overloads below reach separately. rfStrMandant is never given a default, so a
		/// caller that needs it must always pass it.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string[] rfStrKunden, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// The parent window defaults to null.
			return SelektiereKunde(out rfStrKunden, rfStrMandant, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string[] rfStrKunden, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// For the string[] result, the sort column defaults to 1.
			return SelektiereKunde(out rfStrKunden, rfStrMandant, bLeerErlaubt, 1);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string[] rfStrKunden, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// This branch has no rfStrMandant. It forwards to the matching four-argument overload
			// with a null parent.
			return SelektiereKunde(out rfStrKunden, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string[] rfStrKunden, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1 for the array result.
			return SelektiereKunde(out rfStrKunden, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-result branch with rfStrMandant. Its default sort column differs from
		/// the array branch, as the next overloads show.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string rfStrKunde, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereKunde(out rfStrKunde, rfStrMandant, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string rfStrKunde, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// Here the default sort column is 2, not 1. Switching the out variable between string
			// and string[] therefore also changes the sort order that is used.
			return SelektiereKunde(out rfStrKunde, rfStrMandant, bLeerErlaubt, 2);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string rfStrKunde, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// The single-result branch without rfStrMandant adds a null parent.
			return SelektiereKunde(out rfStrKunde, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereKunde(out string rfStrKunde, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The default sort column is 2 here as well, matching the other single-result branch.
			return SelektiereKunde(out rfStrKunde, bLeerErlaubt, 2);
		}

		/// <summary>
		/// SelektierePersonal exists only with a string result, with and without rfStrMandant. Both
		/// branches default the sort column to 2.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePersonal(out string rfStrPersonal, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektierePersonal(out rfStrPersonal, rfStrMandant, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePersonal(out string rfStrPersonal, string rfStrMandant, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 2.
			return SelektierePersonal(out rfStrPersonal, rfStrMandant, bLeerErlaubt, 2);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePersonal(out string rfStrPersonal, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// This branch has no rfStrMandant and adds a null parent window.
			return SelektierePersonal(out rfStrPersonal, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePersonal(out string rfStrPersonal, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 2.
			return SelektierePersonal(out rfStrPersonal, bLeerErlaubt, 2);
		}

		/// <summary>
		/// In SelektiereLief, the array form defaults the sort column to 1 and the single form
		/// defaults it to 2, the same split as SelektiereKunde.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLief(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereLief(out rfStrItems, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLief(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1 for the array result.
			return SelektiereLief(out rfStrItems, bLeerErlaubt, 1);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLief(out string rfStrLieferer, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// This is the single-result variant, with a null parent added.
			return SelektiereLief(out rfStrLieferer, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLief(out string rfStrLieferer, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 2 for the single result.
			return SelektiereLief(out rfStrLieferer, bLeerErlaubt, 2);
		}

		/// <summary>
		/// SelektiereLiefILN has only a single-result form. It adds a null parent and defaults the
		/// sort column to 2.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLiefILN(out string rfStrLieferer, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereLiefILN(out rfStrLieferer, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereLiefILN(out string rfStrLieferer, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 2.
			return SelektiereLiefILN(out rfStrLieferer, bLeerErlaubt, 2);
		}

		/// <summary>
		/// SelektiereWarGrp has the same shape as SelektiereFiliale: the caller's parent window
		/// with a trailing false, then a null parent, then sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is false.
			return SelektiereWarGrp(out rfStrItems, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereWarGrp(out rfStrItems, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereWarGrp(out rfStrItems, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-result variant, with the same chain as the array form.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string rfStrWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektiereWarGrp(out rfStrWarGrp, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string rfStrWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereWarGrp(out rfStrWarGrp, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWarGrp(out string rfStrWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereWarGrp(out rfStrWarGrp, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereFarbe returns either an int or a string, and the out variable's type picks the
		/// overload. Neither form takes a parent window here. Both add null and default the sort
		/// column to 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFarbe(out int rflFarbe, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFarbe(out rflFarbe, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFarbe(out int rflFarbe, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereFarbe(out rflFarbe, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the string-result variant, with the same defaults as the int form.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFarbe(out string rfStrFarbe, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFarbe(out rfStrFarbe, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFarbe(out string rfStrFarbe, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereFarbe(out rfStrFarbe, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereForm follows the SelektiereFarbe layout: string and int results, a null parent
		/// and sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereForm(out string rfStrForm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereForm(out rfStrForm, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereForm(out string rfStrForm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereForm(out rfStrForm, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant. It is chosen when the out variable is an int.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereForm(out int rflForm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereForm(out rflForm, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereForm(out int rflForm, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereForm(out rflForm, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereMaterial has the same layout, with string and int results, a null parent and
		/// sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMaterial(out string rfStrMaterial, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereMaterial(out rfStrMaterial, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMaterial(out string rfStrMaterial, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereMaterial(out rfStrMaterial, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant of SelektiereMaterial.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMaterial(out int rflMaterial, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereMaterial(out rflMaterial, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereMaterial(out int rflMaterial, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereMaterial(out rflMaterial, bLeerErlaubt, 1);
		}

		/// <summary>
		/// bMitStdSais is passed through unchanged and is never defaulted. Only bLeerErlaubt must
		/// be given, and the sort column defaults to 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSaison(out string rfStrSaison, [MarshalAs(UnmanagedType.U1)] bool bMitStdSais, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereSaison(out rfStrSaison, bMitStdSais, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSaison(out string rfStrSaison, [MarshalAs(UnmanagedType.U1)] bool bMitStdSais, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereSaison(out rfStrSaison, bMitStdSais, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant. It passes bMitStdSais through in the same way.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSaison(out int rflSaison, [MarshalAs(UnmanagedType.U1)] bool bMitStdSais, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereSaison(out rflSaison, bMitStdSais, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSaison(out int rflSaison, [MarshalAs(UnmanagedType.U1)] bool bMitStdSais, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereSaison(out rflSaison, bMitStdSais, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereWeite has string and int results, a null parent and sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWeite(out string rfStrWeite, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereWeite(out rfStrWeite, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWeite(out string rfStrWeite, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereWeite(out rfStrWeite, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant of SelektiereWeite.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWeite(out int rflWeite, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereWeite(out rflWeite, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereWeite(out int rflWeite, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereWeite(out rflWeite, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektierePreisklasse has the same layout: string and int results, a null parent and
		/// sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisklasse(out string rfStrPreisklasse, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektierePreisklasse(out rfStrPreisklasse, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisklasse(out string rfStrPreisklasse, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektierePreisklasse(out rfStrPreisklasse, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant of SelektierePreisklasse.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisklasse(out int rflPreisklasse, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektierePreisklasse(out rflPreisklasse, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisklasse(out int rflPreisklasse, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektierePreisklasse(out rflPreisklasse, bLeerErlaubt, 1);
		}

		/// <summary>
		/// Unlike the other families, each SelektierePreisaktion overload forwards straight to the
		/// five-argument form instead of to the next shorter overload. Each one passes every
		/// default at once, with false as the trailing flag.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektierePreisaktion(out rfStrItems, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			// A null parent and the trailing false are supplied together.
			return SelektierePreisaktion(out rfStrItems, bLeerErlaubt, iSortspa, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string[] rfStrItems, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1, and the parent and flag take their defaults in the
			// same call.
			return SelektierePreisaktion(out rfStrItems, bLeerErlaubt, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string[] rfStrItems)
		{
			// With no arguments besides the out variable, the call forwards as (true, 1, null,
			// false).
			return SelektierePreisaktion(out rfStrItems, true, 1, null, false);
		}

		/// <summary>
		/// This is the single-result variant. It also forwards directly to the five-argument form.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string rfStrPreisaktion, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektierePreisaktion(out rfStrPreisaktion, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string rfStrPreisaktion, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektierePreisaktion(out rfStrPreisaktion, bLeerErlaubt, iSortspa, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string rfStrPreisaktion, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektierePreisaktion(out rfStrPreisaktion, bLeerErlaubt, 1, null, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektierePreisaktion(out string rfStrPreisaktion)
		{
			// This forwards as (true, 1, null, false), the same defaults as the array form.
			return SelektierePreisaktion(out rfStrPreisaktion, true, 1, null, false);
		}

		/// <summary>
		/// SelektiereArtiArt has string and int results, a null parent and sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereArtiArt(out string rfStrArtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereArtiArt(out rfStrArtiArt, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereArtiArt(out string rfStrArtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereArtiArt(out rfStrArtiArt, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant of SelektiereArtiArt.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereArtiArt(out int rflArtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereArtiArt(out rflArtiArt, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereArtiArt(out int rflArtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereArtiArt(out rflArtiArt, bLeerErlaubt, 1);
		}

		/// <summary>
		/// The two result types of SelektiereEtiArt do not share a default sort column, as the next
		/// overloads show.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereEtiArt(out string rfStrEtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereEtiArt(out rfStrEtiArt, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereEtiArt(out string rfStrEtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The string-result form defaults the sort column to 0, while the int-result form
			// below uses 1. Switching the out variable's type therefore changes which column is
			// passed.
			return SelektiereEtiArt(out rfStrEtiArt, bLeerErlaubt, 0);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereEtiArt(out int rflEtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereEtiArt(out rflEtiArt, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereEtiArt(out int rflEtiArt, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The int-result form defaults the sort column to 1.
			return SelektiereEtiArt(out rflEtiArt, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereGroessengang has no shorter forms, so callers must always give the sort
		/// column. Only the null parent is added.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereGroessengang(out string rfStrGG, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereGroessengang(out rfStrGG, bLeerErlaubt, iSortspa, null);
		}

		/// <summary>
		/// This is the int-result variant. The sort column is again required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereGroessengang(out int rflGG, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereGroessengang(out rflGG, bLeerErlaubt, iSortspa, null);
		}

		/// <summary>
		/// SelektiereZielGrp has only a string result. It adds a null parent and defaults the sort
		/// column to 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereZielGrp(out string rfStrZielGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereZielGrp(out rfStrZielGrp, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereZielGrp(out string rfStrZielGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereZielGrp(out rfStrZielGrp, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereSignal has the same shape: a string result, a null parent and sort column 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSignal(out string rfStrSignal, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereSignal(out rfStrSignal, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereSignal(out string rfStrSignal, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereSignal(out rfStrSignal, bLeerErlaubt, 1);
		}

		/// <summary>
		/// The int[] form of SelektiereIShop has no parent-window level here. It adds null directly
		/// and defaults the sort column to 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out int[] rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out int[] rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, 1);
		}

		/// <summary>
		/// Unlike the other families, the SelektiereIShop overloads that take a parent pass true as
		/// the trailing flag, not false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string[] rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is true.
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, rfParent, true);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string[] rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, null);
		}

		/// <summary>
		/// The sort column defaults to 1. A call with only the flag forwards as (flag, 1), then
		/// (flag, 1, null), then (flag, 1, null, true).
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string[] rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-string variant, with the trailing flag also true.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, rfParent, true);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, null);
		}

		/// <summary>
		/// The sort column defaults to 1.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out string rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the single-int variant, with the trailing flag also true. The out variable's
		/// type picks among the int[], string[], string and int forms.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out int rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, rfParent, true);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out int rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereIShop(out rflIShop, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereIShop(out int rflIShop, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereIShop(out rflIShop, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereFedas has string and int results and follows the SelektiereFiliale chain, with
		/// a trailing false at the parent level.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out string rfStrFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			// The trailing flag is false.
			return SelektiereFedas(out rfStrFedasWarGrp, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out string rfStrFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFedas(out rfStrFedasWarGrp, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out string rfStrFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			return SelektiereFedas(out rfStrFedasWarGrp, bLeerErlaubt, 1);
		}

		/// <summary>
		/// This is the int-result variant, with the same chain and trailing false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out int rflFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa, IWin32Window rfParent)
		{
			return SelektiereFedas(out rflFedasWarGrp, bLeerErlaubt, iSortspa, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out int rflFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, int iSortspa)
		{
			return SelektiereFedas(out rflFedasWarGrp, bLeerErlaubt, iSortspa, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereFedas(out int rflFedasWarGrp, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The sort column defaults to 1.
			return SelektiereFedas(out rflFedasWarGrp, bLeerErlaubt, 1);
		}

		/// <summary>
		/// SelektiereDrucker takes no sort column. Its chain adds only the parent window and the
		/// trailing false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereDrucker(out string rfStrDrucker, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt, IWin32Window rfParent)
		{
			return SelektiereDrucker(out rfStrDrucker, bLeerErlaubt, rfParent, false);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereDrucker(out string rfStrDrucker, [MarshalAs(UnmanagedType.U1)] bool bLeerErlaubt)
		{
			// The parent window defaults to null.
			return SelektiereDrucker(out rfStrDrucker, bLeerErlaubt, null);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool SelektiereDrucker(out string rfStrDrucker)
		{
			// bLeerErlaubt defaults to true. A call with only the out variable forwards as (true,
			// null), then (true, null, false).
			return SelektiereDrucker(out rfStrDrucker, true);
		}
	}
}
