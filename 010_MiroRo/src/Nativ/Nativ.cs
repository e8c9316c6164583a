using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

/// <summary>
/// The native half's pointers: a pointer to one of the handle types (Handles.cs) is the IntPtr of a
/// GCHandle on a managed object of the native half (a DBSatz, a DBSatzListe, a list ...).
/// </summary>
internal static unsafe class Nativ
{
	/// <summary>
	/// A new handle on o (null gives null); Freigeben releases it.
	/// </summary>
	public static T* Zeiger<T>(object o) where T : unmanaged
	{
		if (o == null)
			return null;
		NativObjekt n = o as NativObjekt;
		if (n != null)
			return (T*)n.Handle;
		return (T*)GCHandle.ToIntPtr(GCHandle.Alloc(o));
	}

	public static O Objekt<O>(void* p) where O : class
	{
		if (p == null)
			return null;
		return GCHandle.FromIntPtr((IntPtr)p).Target as O;
	}

	/// <summary>
	/// Releases a handle made by Zeiger; an object of the native half
	/// (NativObjekt) drops its one handle.
	/// </summary>
	public static void Freigeben(void* p)
	{
		if (p == null)
			return;
		GCHandle h = GCHandle.FromIntPtr((IntPtr)p);
		NativObjekt n = h.Target as NativObjekt;
		if (n != null)
		{
			if (!n.Gecacht)
				n.FreigebenHandle();
		}
		else
			h.Free();
	}

	// Native strings: unmanaged UTF-16 copies kept in a small ring per thread; the oldest buffer is
	// freed when its slot is reused.
	private const int RingGroesse = 16;
	[ThreadStatic] private static IntPtr[] s_Ring;
	[ThreadStatic] private static int s_iRing;

	public static char* Text(string s)
	{
		if (s_Ring == null)
			s_Ring = new IntPtr[RingGroesse];
		if (s_Ring[s_iRing] != IntPtr.Zero)
			Marshal.FreeHGlobal(s_Ring[s_iRing]);
		IntPtr p = Marshal.StringToHGlobalUni(s ?? "");
		s_Ring[s_iRing] = p;
		s_iRing = (s_iRing + 1) % RingGroesse;
		return (char*)p;
	}

	/// <summary>
	/// The native ANSI string of s (the sbyte* the native half returns), from the same ring.
	/// </summary>
	public static sbyte* AnsiText(string s)
	{
		if (s_Ring == null)
			s_Ring = new IntPtr[RingGroesse];
		if (s_Ring[s_iRing] != IntPtr.Zero)
			Marshal.FreeHGlobal(s_Ring[s_iRing]);
		IntPtr p = Marshal.StringToHGlobalAnsi(s ?? "");
		s_Ring[s_iRing] = p;
		s_iRing = (s_iRing + 1) % RingGroesse;
		return (sbyte*)p;
	}
}
