/*
 * Exercises the program's AI-intern reporting against a local CloudService on a free port. The
 * constructor loads one customer with one branch and one ECC access entry, then starts the
 * service. It points the URL under [CloudConnector_AIIntern] in global.ini at that service and
 * writes a MANDANT table whose main client carries the customer key. Umsatztabellen writes the
 * dBase tables that a sales report reads, all dated today. The tests send reports and read back
 * what the service stored, check timeouts and error codes against a slow or absent server, fetch
 * ECC access by GLN, and send the install info as a zip.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using CloudServer;
using HisCloudLib;
using HisCloudLib.AIIntern.ECCZugang;
using HisCloudLib.AIIntern.Umsatzmeldung;
using MiroRo;
using MiroRo.AI_CloudConnector.AIIntern;
using MiroRo.Misc;
using Newtonsoft.Json.Linq;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The sales and storno reports, the install info and the ECC access key against the
	/// cloud stand-in on 127.0.0.1, whose address [CloudConnector_AIIntern] URL in the global INI
	/// names. The main client carries the AI customer key.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class CloudTests : JobOrdner
	{
		private const string Kennung = "AB12CD34";
		private readonly CloudService m_Cloud;
		private readonly DateTime m_Heute = DateTime.Today;

		public CloudTests()
		{
			// FreierPort supplies a port for the service to listen on; it is used again further
			// down for servers that must not clash with this one.
			m_Cloud = new CloudService(FreierPort(), "YOUR_SYS_ID", "YOUR_SYS_KEY");
			// Both counters of branch 001 start at 1 with an old start date, so every row
			// Umsatztabellen writes for today counts as new.
			m_Cloud.Load(JObject.Parse(@"{ kunden: [ { kennung: '" + Kennung + @"', SendenAnzahlMax: 2, TimeOutSekundenMeldung: 20,
				filialen: [ { FilialNr: '001', Verkauf_IDVon: 1, Verkauf_DatumVon: '2020-01-01T00:00:00', Ruecknahme_IDVon: 1, Ruecknahme_DatumVon: '2020-01-01T00:00:00' } ],
				ecc: [ { GLN: '4000001000005', FTP_SERVER_URL: 'ftp.ecc.example', FTP_SERVER_USERNAME: 'e4711', FTP_SERVER_PASSWORD: 'x', WS_URL: 'https://ws.ecc.example',
					WS_APIKEY: '', WS_USERNAME_ECC: 'ecc', WS_USERNAME_GLOBALSTOCK: 'gs', WS_PASSWORD: 'y', WS_RETAILERID: '4711' } ] } ] }"));
			m_Cloud.Start();
			File.WriteAllText(m_strDbf + "global.ini", "[CloudConnector_AIIntern]\r\nURL=" + m_Cloud.Url + "\r\n");
			// Client 02 is written first and has no key. The key therefore sits on the second
			// record, the one marked HAUPTMANDA J.
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30), F("HAUPTMANDA", 'C', 1), F("AIKUNDKENN", 'C', 8), F("AIKUNDNR", 'C', 10), F("WAEHRUNG", 'C', 3) },
				t => { t.Put("NUMMER", "02"); t.Put("NAME", "Filialen"); },
				t => { t.Put("NUMMER", "01"); t.Put("NAME", "Zentrale"); t.Put("HAUPTMANDA", "J"); t.Put("AIKUNDKENN", Kennung); t.Put("AIKUNDNR", "10815"); t.Put("WAEHRUNG", "EUR"); });
		}

		/// <summary>
		/// The cloud service is stopped before the base class clears the working folder.
		/// </summary>
		public override void Dispose()
		{
			m_Cloud.Dispose();
			base.Dispose();
		}

		private void Umsatztabellen()
		{
			// Triples of table, tag name and key expression: eight tags over the six tables the
			// report reads.
			Dictio("ARTIKEL", "ARTIKEL", "IARTNR", "VERKAUF", "VERK_FID", "FILIALE+ID", "VERKAUF", "VERK_ID", "ID", "RCKNAHME", "RCK_FID", "FILIALE+ID",
				"RCKNAHME", "RCK_ID", "ID", "VSP_BVKA", "VSP_BVID", "VERKID", "VSP_BVKA", "VSP_BRID", "RCKID", "KUNDEN", "KUNDMAND", "MANDANT+NUMMER");
			// Size group 7 with nineteen size columns. Size position 03 selects GR3, which is why
			// V1 reports the size text 38.
			List<FIELD4INFONet> gr = new List<FIELD4INFONet> { F("GG", 'N', 4), F("TXT", 'C', 20) };
			for (int i = 1; i <= 19; i++)
				gr.Add(F("GR" + i, 'C', 4));
			Tabelle(m_strDbf + "GROESSEN", gr.ToArray(), t => { t.Put("GG", 7); t.Put("TXT", "Damen"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 4) },
				t => { t.Put("IARTNR", "123456"); t.Put("ARTIKEL_NR", "47110100001"); t.Put("GROESS", 7); });
			// IDs are stored as eight-digit zero-padded text. The date is split into JAHR, MONAT
			// and TAG, with the time in ZEIT, and the report joins them back into one DatumZeit.
			FIELD4INFONet[] umsatz = { F("FILIALE", 'C', 3), F("ID", 'C', 8), F("JAHR", 'N', 4), F("MONAT", 'N', 2), F("TAG", 'N', 2), F("ZEIT", 'C', 5), F("IARTNR", 'C', 6),
				F("GROESSE", 'C', 2), F("PREIS", 'N', 10, 2), F("WAEHRUNG", 'C', 3), F("MANDANT", 'C', 2), F("KUND_NR", 'C', 6) };
			// Returns a record writer for one sale or return line of branch 001 and client 01,
			// dated today at 10:15.
			Action<DBDatei> zeile(int id, string groesse, double preis, string kunde) => t =>
			{
				t.Put("FILIALE", "001"); t.Put("ID", id.ToString("D8")); t.Put("JAHR", m_Heute.Year); t.Put("MONAT", m_Heute.Month); t.Put("TAG", m_Heute.Day);
				t.Put("ZEIT", "10:15"); t.Put("IARTNR", "123456"); t.Put("GROESSE", groesse); t.Put("PREIS", preis); t.Put("WAEHRUNG", "EUR"); t.Put("MANDANT", "01"); t.Put("KUND_NR", kunde);
			};
			// V1 has customer 000042; V2 and V3 have no customer.
			Tabelle(m_strDbf + "VERKAUF", umsatz, zeile(1, "03", 59.9, "000042"), zeile(2, "04", 59.9, ""), zeile(3, "04", 49.9, ""));
			// R1 holds a positive price in the table but is expected at the cloud as -59.9, so
			// returns are reported negated.
			Tabelle(m_strDbf + "RCKNAHME", umsatz, zeile(1, "03", 59.9, "000042"));
			// Links sale 00000003 to order 70001, position 1, which is why V3 carries VSBestNr
			// 70001.
			Tabelle(m_strDbf + "VSP_BVKA", new[] { F("VERKID", 'C', 8), F("RCKID", 'C', 8), F("BESTNR", 'C', 8), F("POS", 'C', 3) },
				t => { t.Put("VERKID", "00000003"); t.Put("BESTNR", "70001"); t.Put("POS", "1"); });
			// The customer's names are expected in KundeName as NAME2, a comma, a space, NAME1 and
			// a trailing space.
			Tabelle(m_strDbf + "KUNDEN", new[] { F("MANDANT", 'C', 2), F("NUMMER", 'C', 6), F("NAME1", 'C', 20), F("NAME2", 'C', 20) },
				t => { t.Put("MANDANT", "01"); t.Put("NUMMER", "000042"); t.Put("NAME1", "Anna"); t.Put("NAME2", "Huber"); });
		}

		[Fact]
		public void UmsaetzeUndStornosKommenBeiDerCloudAn()
		{
			Umsatztabellen();

			AI_Umsatzmeldung.UmsatzmeldungSenden_HIS();

			List<JObject> gemeldet = m_Cloud.Umsaetze(Kennung);
			// The expected order is sales by ID, then returns.
			Assert.Equal(new[] { "V1", "V2", "V3", "R1" }, gemeldet.Select(u => (string)u["Typ"] + (int)u["ID"]));
			JObject v1 = gemeldet[0], v3 = gemeldet[2], r1 = gemeldet[3];
			Assert.Equal("001", (string)v1["FilialNr"]);
			Assert.Equal("47110100001", (string)v1["ArtikelNr"]);
			Assert.Equal("38", (string)v1["GroesseText"]);
			Assert.Equal(m_Heute.AddHours(10).AddMinutes(15), (DateTime)v1["DatumZeit"]);
			Assert.Equal("Huber, Anna ", (string)v1["KundeName"]);
			Assert.Equal("70001", (string)v3["VSBestNr"]);
			Assert.Equal(49.9m, (decimal)v3["Preis"]);
			Assert.Equal(-59.9m, (decimal)r1["Preis"]);
			// A successful run stores today as the time of the last sales report.
			Assert.Equal(DateTime.Now.ToString("yyyyMMdd"), AI_Umsatzmeldung.getTimestamp_MeldungUmsatz().ToString("yyyyMMdd"));

			// the till cancels sale 2: the next run reports the gap as a storno
			using (DBDatei vk = new DBDatei("VERKAUF"))
			{
				// The record is locked before deleteRec and unlocked afterwards.
				vk.go(2);
				vk.HISLock();
				vk.deleteRec();
				vk.unlock();
			}
			// The second run reports no new lines, so the count stays at 4. It reports the missing
			// V2 as cancelled and writes Timestamp_MeldungStorno into global.ini.
			AI_Umsatzmeldung.UmsatzmeldungSenden_HIS();

			gemeldet = m_Cloud.Umsaetze(Kennung);
			Assert.Equal(4, gemeldet.Count);
			Assert.Equal(new[] { "V2" }, gemeldet.Where(u => (bool?)u["Storniert"] == true).Select(u => (string)u["Typ"] + (int)u["ID"]));
			Assert.Contains("Timestamp_MeldungStorno=" + DateTime.Now.ToString("yyyyMMdd"), File.ReadAllText(m_strDbf + "global.ini"));
		}

		[Fact]
		public void UmsatzmeldungWartetSoLangeWieDieParameterVorgeben()
		{
			Umsatztabellen();
			// a cloud that answers the report after 3 seconds, where the parameters allow 1
			using (System.Net.HttpListener langsam = new System.Net.HttpListener())
			{
				string strUrl = "http://127.0.0.1:" + FreierPort() + "/";
				langsam.Prefixes.Add(strUrl);
				langsam.Start();
				// Accepts one request and answers only after 3 seconds. The catch covers
				// GetContext throwing when the listener is disposed before a request arrives.
				System.Threading.Tasks.Task.Run(() =>
				{
					byte[] antwort = System.Text.Encoding.UTF8.GetBytes("{\"errorcode\":0,\"AnzahlGesamt\":4}");
					try
					{
						System.Net.HttpListenerContext ctx = langsam.GetContext();
						System.Threading.Thread.Sleep(3000);
						ctx.Response.OutputStream.Write(antwort, 0, antwort.Length);
						ctx.Response.Close();
					}
					catch (Exception) { }
				});
				// The URL ends in api/, like the other URLs these tests write, so requests reach
				// the listener's prefix.
				File.WriteAllText(m_strDbf + "global.ini", "[CloudConnector_AIIntern]\r\nURL=" + strUrl + "api/\r\n");
				Basis_UmsatzParameter parameter = new Basis_UmsatzParameter { SendenAnzahlMax = 10, TimeOutSekundenMeldung = 1, ListeFilialen = new List<Filiale> {
					new Filiale { FilialNr = "001", Verkauf_IDVon = 1, Verkauf_DatumVon = new DateTime(2020, 1, 1), Ruecknahme_IDVon = 1, Ruecknahme_DatumVon = new DateTime(2020, 1, 1) } } };

				// The one-second TimeOutSekundenMeldung from the parameters is shorter than the
				// listener's delay, so the call ends with FEHLER_VERBINDUNG.
				Assert.Equal(AIIntern_Fehlercode.FEHLER_VERBINDUNG, AI_Umsatzmeldung.MeldungUmsatz(Kennung, parameter, out Response_MeldungUmsatz antwortMeldung));
			}
		}

		[Fact]
		public void UmsatzAusEinemDatenordnerTraegtDenGroessentext()
		{
			Umsatztabellen();
			// in a data folder the article's size table (7) is GROESSEN's record number
			List<FIELD4INFONet> gr = new List<FIELD4INFONet> { F("GG", 'N', 4) };
			for (int i = 1; i <= 19; i++)
				gr.Add(F("GR" + i, 'C', 4));
			// Replaces GROESSEN with seven records where GG equals the record number. Only record
			// 7 has 38 in GR3; all others hold 99 there.
			Tabelle(m_strDbf + "GROESSEN", gr.ToArray(), Enumerable.Range(1, 7).Select(n => (Action<DBDatei>)(t => { t.Put("GG", n); t.Put("GR3", n == 7 ? "38" : "99"); })).ToArray());
			foreach (string strTabelle in new[] { "ARTIKEL", "VERKAUF", "RCKNAHME", "VSP_BVKA", "KUNDEN" })
				using (new DBDatei(strTabelle)) { }
			// the folder's files under the names the program gives them
			foreach (string strDatei in Directory.GetFiles(m_strDbf))
				if (Path.GetExtension(strDatei) != Path.GetExtension(strDatei).ToUpper())
					File.Copy(strDatei, Path.ChangeExtension(strDatei, Path.GetExtension(strDatei).ToUpper()));
			Basis_UmsatzParameter parameter = new Basis_UmsatzParameter { ListeFilialen = new List<Filiale> { new Filiale { FilialNr = "001", Verkauf_IDVon = 1, Ruecknahme_IDVon = 1 } } };
			List<Basis_Umsatz.FilialUmsatz> umsaetze = null;
			int iAnzahl = 0;

			// Reads the folder given explicitly instead of sending anything. umsaetze starts as
			// null and is filled through ref, and iAnzahl receives a count.
			Assert.Equal(AIIntern_Fehlercode.OK, AI_Umsatzmeldung.ermittleUmsatz(parameter, ref umsaetze, ref iAnzahl, m_strDbf));

			// Expects one branch whose first line is V1, with the size text taken from GROESSEN
			// record 7.
			Basis_Umsatz.Umsatz v1 = Assert.Single(umsaetze).ListeFilialUmsatz[0];
			Assert.Equal("V1", v1.Typ + v1.ID);
			Assert.Equal("38", v1.GroesseText);
		}

		[Fact]
		public void UnbekannteKundenkennungBekommtDenFehlercodeDerCloud()
		{
			Basis_UmsatzParameter parameter;
			// Both an unknown eight-character key and a four-character key give
			// FEHLER_AI_KUNDENKENNUNG, and parameter is null on that error.
			Assert.Equal(AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG, AI_Umsatzmeldung.getUmsatzParameter("ZZ99ZZ99", out parameter));
			Assert.Null(parameter);
			Assert.Equal(AIIntern_Fehlercode.FEHLER_AI_KUNDENKENNUNG, AI_Umsatzmeldung.getUmsatzParameter("ZZ99", out parameter));

			// A free port that nothing listens on gives FEHLER_VERBINDUNG instead of a key error.
			File.WriteAllText(m_strDbf + "global.ini", "[CloudConnector_AIIntern]\r\nURL=http://127.0.0.1:" + FreierPort() + "/api/\r\n");
			Assert.Equal(AIIntern_Fehlercode.FEHLER_VERBINDUNG, AI_Umsatzmeldung.getUmsatzParameter(Kennung, out parameter));
		}

		[Fact]
		public void ECCZugangKommtFuerDieGLNAusDerCloud()
		{
			Response_ECCZugang antwort;
			// The loaded GLN returns exactly one access entry, and a GLN the service does not know
			// gives FEHLER_GLN.
			Assert.Equal(AIIntern_Fehlercode.OK, ECCZugang.getECCZugang(Kennung, "4000001000005", out antwort));
			Response_ECCZugang_GLN zugang = Assert.Single(antwort.ListeECCZugangGLN);
			Assert.Equal("e4711", zugang.FTP_SERVER_USERNAME);
			Assert.Equal("https://ws.ecc.example", zugang.WS_URL);

			Assert.Equal(AIIntern_Fehlercode.FEHLER_GLN, ECCZugang.getECCZugang(Kennung, "4000001000012", out antwort));
		}

		[Fact]
		public void InstallInfoGehtAlsZipAnDieCloud()
		{
			// HISKASSE.INI is expected in the zip beside global.ini.
			File.WriteAllText(m_strDbf + "HISKASSE.INI", "[Kasse]\r\nNummer=001\r\n");

			AI_InstallInfo.InstallInfoErzeugenSenden(AI_InstallInfo.InstallInfoModus.HisNotebook, -1);

			if (!AI_GlobaleFunktionenCS.OS_isWin7(true))
			{
				// the report is only made on Windows 7 and later (here: a kernel from 6.1 on)
				Assert.Empty(m_Cloud.InstallInfos());
				return;
			}
			// Expects one upload, named by its service and this machine. Its only file is a zip
			// whose name starts with the HisNotebook prefix and whose bytes are opened here as the
			// archive.
			JObject info = Assert.Single(m_Cloud.InstallInfos());
			Assert.Equal("installinfo_meldung_hisnotebook", (string)info["Service"]);
			Assert.Equal(Environment.MachineName, (string)info["ClientName"]);
			JProperty zip = Assert.Single(((JObject)info["Dateien"]).Properties());
			Assert.StartsWith("HIS_NOTEBOOKInstallInfo_HIS_NOTEBOOK_", zip.Name);
			using (ZipArchive archiv = new ZipArchive(new MemoryStream((byte[])zip.Value)))
				Assert.Equal(new[] { "HISKASSE.INI", "global.ini" }, archiv.Entries.Select(e => e.Name).OrderBy(n => n, StringComparer.Ordinal));
			// the system info is written beside the INIs (the mask HIS*.INI that takes it is case-sensitive here)
			Assert.Contains("UserName=" + Environment.UserName, File.ReadAllText(m_strDbf + "HisNotebook_Systeminfo.ini"));
			// A successful report leaves a time stamp behind. The XChange/InstallInfo folder does
			// not remain afterwards.
			Assert.NotEqual(DateTime.MinValue, AI_InstallInfo.getGlobalIni_InstallInfo_Meldung_TimeStamp(AI_InstallInfo.InstallInfoModus.HisNotebook, m_strDbf));
			Assert.False(Directory.Exists(m_strDbf + "XChange/InstallInfo"));
		}
	}
}
