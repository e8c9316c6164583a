using System;
using System.Linq;
using TaldeVik;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// A MiroRo job test's data folder (JobOrdner) with the index tags of DICTIO given at the start
	/// and helpers for the tables of the DBF folder.
	/// </summary>
	public abstract class JobDaten : JobOrdner
	{
		protected string Ordner => m_strOrdner;
		protected string Dbf => m_strDbf;

		/// <param name="tags">table, tag, key expression</param>
		protected JobDaten(params string[][] tags)
		{
			Dictio(tags.SelectMany(t => t).ToArray());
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
