using System;
using System.IO;
using MiroRo.Collections;
using TaldeVik;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The data folder a MiroRo job test runs on: netz.mem in temp made the working directory, the
	/// index tags of DICTIO, tables written through 003, the cached collections dropped before and
	/// after.
	/// </summary>
	public abstract class JobDaten : IDisposable
	{
		private readonly string m_strAlt = Environment.CurrentDirectory;
		protected readonly string Ordner;
		protected readonly string Dbf;

		/// <param name="tags">table, tag, key expression</param>
		protected JobDaten(params string[][] tags)
		{
			Ordner = Path.Combine(Path.GetTempPath(), "miroro-" + Guid.NewGuid().ToString("N"));
			Dbf = Path.Combine(Ordner, "DBF") + "/";
			Directory.CreateDirectory(Dbf);
			SchreibeNetzMem(Path.Combine(Ordner, "netz.mem"), Dbf);
			Environment.CurrentDirectory = Ordner;
			Tabelle(Dbf + "DICTIO", new[] { F("DATEI", 'C', 10), F("NAME", 'C', 12), F("EXPRESSION", 'C', 200), F("FILTER", 'C', 100), F("UNIQUE", 'L', 1), F("DESCENDING", 'L', 1) },
				Array.ConvertAll(tags, t => (Action<DBDatei>)(d => { d.Put("DATEI", t[0]); d.Put("NAME", t[1]); d.Put("EXPRESSION", t[2]); })));
			AI_CollectionsBase.TerminateGlobalCollections();
		}

		public virtual void Dispose()
		{
			AI_CollectionsBase.TerminateGlobalCollections();
			Environment.CurrentDirectory = m_strAlt;
			Directory.Delete(Ordner, true);
		}

		protected static string[] Tag(string strTabelle, string strTag, string strAusdruck) => new[] { strTabelle, strTag, strAusdruck };

		/// <summary>
		/// A table in the DBF folder.
		/// </summary>
		protected void Tab(string strName, FIELD4INFONet[] felder, params Action<DBDatei>[] saetze) => Tabelle(Dbf + strName, felder, saetze);

		/// <summary>
		/// The number of records of a table (not deleted) that meet the condition.
		/// </summary>
		protected int Zaehle(string strName, Func<DBDatei, bool> bedingung)
		{
			int n = 0;
			using (DBDatei d = new DBDatei(strName))
			{
				d.select();
				for (d.HISTop(); !d.eof(); d.HISSkip())
					if (bedingung(d))
						n++;
			}
			return n;
		}
	}
}
