/*
 * Runs the cloud connector's AI-intern service handler against a real MariaDB. The constructor
 * writes a netz.ini whose global entry names a sql.ini, puts the HISDB connection settings into
 * that file, opens HisServer on that section, recreates the two umsatzmeldung tables and seeds one
 * branch row. Sql runs raw statements for setup and checks. Anfrage wraps an action name and a
 * parameter object into a request, asserts the echoed id and success, and returns the answer's
 * data. The single test posts sales, reads the parameters that follow from them, posts a storno,
 * and asks for an action that does not exist.
 */
using System;
using System.Collections.Generic;
using System.IO;
using HisCloudConnectorWin;
using HisCloudLib;
using HisCloudLib.AIIntern.Umsatzmeldung;
using HisSqlLib;
using Newtonsoft.Json.Linq;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The cloud connector's handler of the AI-intern services on the central database,
	/// MariaDB on 127.0.0.1 (tests/HIS.Tests.VB/HisSqlLib/start-servers.sh, the same HIS_MARIADB_*
	/// settings), reached through 016 as the program reaches it: netz.ini -> INI -> server section.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class CloudConnectorTests : JobOrdner
	{
		/// <summary>
		/// Returns def when the variable is unset or empty, so the tests reach a local server with
		/// default settings when nothing is configured.
		/// </summary>
		private static string Env(string name, string def) => string.IsNullOrEmpty(Environment.GetEnvironmentVariable(name)) ? def : Environment.GetEnvironmentVariable(name);

		private readonly HisServer m_Server;

		public CloudConnectorTests()
		{
			// Both INI files are written before HisServer is constructed, because the HISDB
			// section is looked up through netz.ini's global entry.
			string strIni = Path.Combine(m_strOrdner, "sql.ini");
			File.WriteAllText(Path.Combine(m_strOrdner, "netz.ini"), "[ini]\r\nglobal=" + strIni + "\r\n");
			// DBTyp is the numeric value of the MariaDB enum member, and the password is written
			// through QuaneNex.Verschluesselung rather than as plain text.
			File.WriteAllText(strIni, "[SQLServer]\r\nServerHis=HISDB\r\nServerList=HISDB\r\n[HISDB]\r\nDBTyp=" + (int)HisConnection.DBType.MariaDB
				+ "\r\nServer=" + Env("HIS_MARIADB_HOST", "127.0.0.1") + "\r\nPort=" + Env("HIS_MARIADB_PORT", "3306") + "\r\nDatabase=" + Env("HIS_MARIADB_DB", "hissqllib")
				+ "\r\nLogin=1\r\nUser=" + Env("HIS_MARIADB_USER", "hissql") + "\r\nPassword=" + QuaneNex.Verschluesselung(Env("HIS_MARIADB_PASSWORD", "hissql")) + "\r\n");
			m_Server = new HisServer("HISDB");
			// Dropping first lets every run start from empty tables, whatever an earlier run left.
			// The backquoted names contain a dot, so each is one table name and not
			// database.table.
			Sql("drop table if exists `umsatzmeldung.filialen`, `umsatzmeldung.umsatz`");
			Sql("create table `umsatzmeldung.filialen` (aikundenkennung varchar(8), filialnr varchar(3), verkauf_id_von int, verkauf_datum_von datetime,"
				+ " ruecknahme_id_von int, ruecknahme_datum_von datetime, timestamp_update datetime, primary key (aikundenkennung, filialnr))");
			// timestamp_delete defaults to a year-1000 value, so a row that has not been cancelled
			// is one with year(timestamp_delete) equal to 1000. The storno check below counts on
			// this.
			Sql("create table `umsatzmeldung.umsatz` (aikundenkennung varchar(8), filialnr varchar(3), typ char(1), id int, datumzeit datetime, iartnr varchar(6),"
				+ " artikelnr varchar(20), groesse_pos varchar(2), groesse_text varchar(10), preis decimal(10,2), waehrung varchar(3), kunde_name varchar(60),"
				+ " bestnrpos varchar(20), timestamp_insert datetime, timestamp_update datetime, timestamp_delete datetime default '1000-01-01 00:00:00',"
				+ " abrechnung_id int null, primary key (aikundenkennung, typ, id))");
			// Seeds branch 001 of the customer key with both ID counters at 1. The parameter query
			// later shows these counters moved past the posted rows.
			Sql("insert into `umsatzmeldung.filialen` values (@k, '001', 1, @d, 1, @d, null)", "@k", "AB12CD34", "@d", new DateTime(2025, 1, 1));
		}

		/// <summary>
		/// Opens a new connection on every call. Parameters come as name/value pairs, and the i + 1
		/// bound drops an odd trailing item. Statements that begin with lowercase select return the
		/// scalar; all others return the affected row count.
		/// </summary>
		private object Sql(string strSql, params object[] parameter)
		{
			HisConnection con = new HisConnection(m_Server);
			using (con)
			{
				con.open();
				using (HisCommand cmd = new HisCommand(ref con, strSql))
				{
					for (int i = 0; i + 1 < parameter.Length; i += 2)
						cmd.Parameters.Add((string)parameter[i], parameter[i + 1]);
					return strSql.StartsWith("select") ? cmd.ExecuteScalar() : cmd.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Calls the handler directly, without HTTP. The request id is set to the action name so
		/// that its echo can be checked. Service-level error codes still arrive inside data of a
		/// successful answer.
		/// </summary>
		private JObject Anfrage(string strAction, object parameter)
		{
			HisServer server = m_Server;
			AnwortCloud antwort = new HISServiceAIIntern("", ref server).getAntwortCloud(new AnfrageCloud { reqestid = strAction, action = strAction, parameter = JToken.FromObject(parameter) });
			Assert.Equal(strAction, antwort.reqestid);
			Assert.True(antwort.success);
			return antwort.data;
		}

		/// <summary>
		/// All lines share one article and size. Only ID 2 gets an order number, and the handler
		/// stores it joined with VSBestPos as 70001/1.
		/// </summary>
		private static Basis_Umsatz.Umsatz Zeile(string strTyp, int id, decimal preis) => new Basis_Umsatz.Umsatz
		{
			Typ = strTyp, ID = id, DatumZeit = DateTime.Today.AddHours(11), IArtNr = "123456", ArtikelNr = "47110100001", GroessePosition = "03", GroesseText = "38",
			Preis = preis, Waehrung = "EUR", KundeName = "", VSBestNr = id == 2 ? "70001" : "", VSBestPos = "1"
		};

		/// <summary>
		/// Posts V1, V2 and R1. Each ID counter is then expected at the highest reported ID of its
		/// type plus one: for V, max 2 gives 3; for R, max 1 gives 2.
		/// </summary>
		[Fact]
		public void UmsatzmeldungWirdGespeichertUndStelltDieFilialeWeiter()
		{
			Basis_Umsatz.FilialUmsatz fil = new Basis_Umsatz.FilialUmsatz("001");
			fil.ListeFilialUmsatz.AddRange(new[] { Zeile("V", 1, 59.9m), Zeile("V", 2, 49.9m), Zeile("R", 1, -59.9m) });
			JObject meldung = Anfrage("aiintern_umsatzmeldung_meldungumsatz", new Request_MeldungUmsatz { AI_Kundenkennung = "AB12CD34", Umsatz = new Basis_Umsatz { ListeFilialUmsatz = new List<Basis_Umsatz.FilialUmsatz> { fil } } });
			Assert.Equal(0, (int)meldung["errorcode"]);
			Assert.Equal(3, (int)meldung["AnzahlInsert"]);
			Assert.Equal("70001/1", Sql("select bestnrpos from `umsatzmeldung.umsatz` where typ = @t and id = @i", "@t", "V", "@i", 2));

			Basis_UmsatzParameter parameter = Anfrage("aiintern_umsatzmeldung_parameterumsatz", new Request_ParameterUmsatz { AI_Kundenkennung = "AB12CD34" })["UmsatzParameter"].ToObject<Basis_UmsatzParameter>();
			Filiale f = Assert.Single(parameter.ListeFilialen);
			Assert.Equal(3, f.Verkauf_IDVon);
			Assert.Equal(2, f.Ruecknahme_IDVon);
			// SendenAnzahlMax is not seeded anywhere in this test, so the 500 comes from the
			// handler.
			Assert.Equal(500, parameter.SendenAnzahlMax);

			Assert.Equal(1, (int)Anfrage("aiintern_umsatzmeldung_parameterstorno", new Request_ParameterStorno { AI_Kundenkennung = "AB12CD34" })["StornoParameter"]["Verkauf_StornoIDVon"]);
			// The storno names V2, which exists, and V9, which does not. Both count in
			// AnzahlGesamt, but only V2 is marked deleted. The marking sets timestamp_delete and
			// does not remove the row.
			JObject storno = Anfrage("aiintern_umsatzmeldung_meldungstorno", new Request_MeldungStorno { AI_Kundenkennung = "AB12CD34", Storno = new Basis_Storno { ListeStorno = new List<Basis_Storno.Storno> { new Basis_Storno.Storno { Typ = "V", ID = 2 }, new Basis_Storno.Storno { Typ = "V", ID = 9 } } } });
			Assert.Equal(2, (int)storno["AnzahlGesamt"]);
			Assert.Equal(1, (int)storno["AnzahlDelete"]);
			Assert.Equal(1L, Convert.ToInt64(Sql("select count(*) from `umsatzmeldung.umsatz` where year(timestamp_delete) > 1000")));

			// An unknown action still gives a successful answer, since Anfrage asserts success,
			// and its data carries kServiceNichtVorhanden.
			Assert.Equal((int)HisCloudLib.Basis.Errorcode.kServiceNichtVorhanden, (int)Anfrage("aiintern_gibtesnicht", new Request_ParameterStorno { AI_Kundenkennung = "AB12CD34" })["errorcode"]);
		}
	}
}
