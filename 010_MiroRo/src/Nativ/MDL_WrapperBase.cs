using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace MiroRo
{
	/// <summary>
	/// The base class of the business classes that wrap a native object (AI_Filiale, AI_Artikel
	/// ...): the constructor calls init(), Dispose releases the native side through the derived
	/// Dispose(bool) once.
	/// </summary>
	public class MDL_WrapperBase : IDisposable
	{
		protected bool Disposed;

		public MDL_WrapperBase()
		{
			init();
		}

		~MDL_WrapperBase()
		{
			Dispose(false);
		}

		protected virtual void init()
		{
			this.Disposed = false;
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			this.Disposed = true;
		}

		public void Dispose()
		{
			if (!Disposed)
				Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
