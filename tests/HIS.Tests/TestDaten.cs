using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using TaldeVik;
using Xunit;

// Many tests make a temp data folder the working directory, where DBCode reads netz.mem: they run
// one after another, so no test sees another's working directory.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace HIS.Tests
{
	/// <summary>
	/// The data the table-layer tests build in temp: Clipper .MEM files (netz.mem) and tables.
	/// </summary>
	internal static class TestDaten
	{
		/// <summary>
		/// Clipper .MEM with character variables only.
		/// </summary>
		public static void SchreibeMem(string strDatei, Dictionary<string, string> vars)
		{
			List<byte> b = new List<byte>();
			foreach (KeyValuePair<string, string> v in vars)
			{
				byte[] h = new byte[32];
				Encoding.ASCII.GetBytes(v.Key).CopyTo(h, 0);
				h[11] = (byte)('C' | 0x80);
				h[16] = (byte)(v.Value.Length + 1);
				b.AddRange(h);
				b.AddRange(Encoding.ASCII.GetBytes(v.Value + "\0"));
			}
			b.Add(0x1A);
			File.WriteAllBytes(strDatei, b.ToArray());
		}

		/// <summary>
		/// netz.mem whose folder variables all point at strOrdner.
		/// </summary>
		public static void SchreibeNetzMem(string strDatei, string strOrdner)
		{
			Dictionary<string, string> vars = new Dictionary<string, string>();
			foreach (string strVar in new[] { "N_DBF", "N_USER", "N_SCHUH", "N_ARBPLATZ", "N_BILDER", "N_MEMO" })
				vars[strVar] = strOrdner;
			SchreibeMem(strDatei, vars);
		}

		public static FIELD4INFONet F(string n, char t, int l, int d = 0) => new FIELD4INFONet(n, t, l, d, 0);

		public static void Tabelle(string strPfad, FIELD4INFONet[] felder, params Action<DBDatei>[] saetze)
		{
			using (DBDatei t = new DBDatei())
			{
				Assert.Equal(0, t.HISCreate(strPfad, felder, false));
				foreach (Action<DBDatei> satz in saetze)
				{
					t.appendBlank();
					satz(t);
				}
				t.close();
			}
		}
	}
}
