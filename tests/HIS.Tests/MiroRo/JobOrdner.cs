using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using MiroRo.Collections;
using TaldeVik;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The data folder of a MiroRo job test: a folder in temp with netz.mem made the working
	/// directory, DICTIO with the index tags the test names, the cached collections dropped before
	/// and after.
	/// </summary>
	public abstract class JobOrdner : IDisposable
	{
		private readonly string m_strAlt = Environment.CurrentDirectory;
		protected readonly string m_strOrdner;
		protected readonly string m_strDbf;

		protected JobOrdner()
		{
			m_strOrdner = Path.Combine(Path.GetTempPath(), "miroro-" + Guid.NewGuid().ToString("N"));
			m_strDbf = Path.Combine(m_strOrdner, "DBF") + "/";
			Directory.CreateDirectory(m_strDbf);
			SchreibeNetzMem(Path.Combine(m_strOrdner, "netz.mem"), m_strDbf);
			Environment.CurrentDirectory = m_strOrdner;
			AI_CollectionsBase.TerminateGlobalCollections();
		}

		public virtual void Dispose()
		{
			AI_CollectionsBase.TerminateGlobalCollections();
			Environment.CurrentDirectory = m_strAlt;
			Directory.Delete(m_strOrdner, true);
		}

		/// <summary>
		/// DICTIO with the tags given as (table, tag, key expression), written once before the
		/// tables are opened.
		/// </summary>
		protected void Dictio(params string[] tags)
		{
			List<Action<DBDatei>> saetze = new List<Action<DBDatei>>();
			for (int i = 0; i + 2 < tags.Length; i += 3)
			{
				string datei = tags[i], name = tags[i + 1], ausdruck = tags[i + 2];
				saetze.Add(t => { t.Put("DATEI", datei); t.Put("NAME", name); t.Put("EXPRESSION", ausdruck); });
			}
			Tabelle(m_strDbf + "DICTIO", new[] { F("DATEI", 'C', 10), F("NAME", 'C', 12), F("EXPRESSION", 'C', 200), F("FILTER", 'C', 100), F("UNIQUE", 'L', 1), F("DESCENDING", 'L', 1) }, saetze.ToArray());
		}

		public static int FreierPort()
		{
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			return port;
		}
	}
}
