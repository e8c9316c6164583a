// MidaVik.SharpZipLib.Zip: the renamed copy of SharpZipLib's zip classes the code names, as thin subclasses of the SharpZipLib package.
using System;
using System.IO;

namespace MidaVik.SharpZipLib.Zip
{
	public class ZipEntry : ICSharpCode.SharpZipLib.Zip.ZipEntry
	{
		public ZipEntry(string name) : base(name)
		{
		}

		internal ZipEntry(ICSharpCode.SharpZipLib.Zip.ZipEntry entry) : base(entry)
		{
		}
	}

	public class ZipOutputStream : ICSharpCode.SharpZipLib.Zip.ZipOutputStream
	{
		public ZipOutputStream(Stream baseOutputStream) : base(baseOutputStream)
		{
		}
	}

	public class ZipInputStream : ICSharpCode.SharpZipLib.Zip.ZipInputStream
	{
		public ZipInputStream(Stream baseInputStream) : base(baseInputStream)
		{
		}

		/// <summary>
		/// The next entry as this namespace's ZipEntry; null after the last one. The data of the
		/// entry is read from this stream as before.
		/// </summary>
		public new ZipEntry GetNextEntry()
		{
			ICSharpCode.SharpZipLib.Zip.ZipEntry entry = base.GetNextEntry();
			return entry == null ? null : new ZipEntry(entry);
		}
	}

	public class FastZip : ICSharpCode.SharpZipLib.Zip.FastZip
	{
	}
}
