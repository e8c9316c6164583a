/*
 * Runs the mail-order flow on a data set that a Python script writes into a temp folder, which
 * then becomes the working directory. A branch, a customer, a shop, a country and a shipping kind
 * are added. Bestelle inserts one order per call, and most tests invoice it with erzeugeRechnung
 * and then check one path: printing, mail, marketplace calls, accounting and archive exports,
 * carrier labels, the DZV branch flow over MariaDB and IPC, picking, or XML import and export.
 * Local loopback servers answer the outside calls. Process-wide values the tests change are
 * restored in Dispose or in finally blocks.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using MiroRo.Collections;
using MiroRo.DrareFen;
using MiroRo.Kunden;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The tests that make a data folder the working directory run one after another, and not
	/// beside other collections: the working directory, MiroRo's caches, the carrier ports and
	/// the certificate callback the mail order sets are process-wide.
	/// </summary>
	[CollectionDefinition("Arbeitsverzeichnis", DisableParallelization = true)]
	public class Arbeitsverzeichnis { }

	/// <summary>
	/// The mail order on the data set of data/make_data.py, made in temp and made the
	/// working directory, with a shop, a branch, a customer and a sale table added.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class VersandTests : IDisposable
	{
		/// <summary>
		/// Working directory before the constructor changes it; Dispose sets it back.
		/// </summary>
		private readonly string m_strAlt = Environment.CurrentDirectory;
		/// <summary>
		/// xUnit creates one instance per test, so each test gets its own GUID-named folder.
		/// </summary>
		private readonly string m_strOrdner = Path.Combine(Path.GetTempPath(), "versand-" + Guid.NewGuid().ToString("N"));
		private readonly string m_strDbf;
		private readonly string m_strSkript;
		/// <summary>
		/// The process-wide certificate callback as it was before StarteCarrier replaces it.
		/// Dispose puts it back.
		/// </summary>
		private readonly System.Net.Security.RemoteCertificateValidationCallback m_Zertifikate = System.Net.ServicePointManager.ServerCertificateValidationCallback;

		public VersandTests()
		{
			// Walks up from the test binaries until a folder holding data/make_data.py is found.
			// TrimEnd makes GetDirectoryName drop the last folder rather than a trailing slash. If
			// the root is reached without a match, GetDirectoryName yields null and Path.Combine
			// throws.
			string strSkript = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(strSkript, "data", "make_data.py")))
				strSkript = Path.GetDirectoryName(strSkript.TrimEnd('/'));
			m_strSkript = strSkript;
			// Both paths are quoted so spaces survive. WaitForExit makes the data set exist before
			// the paths below use it.
			using (Process p = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(strSkript, "data", "make_data.py") + "\" \"" + m_strOrdner + "\"") { UseShellExecute = false }))
				p.WaitForExit();
			m_strDbf = Path.Combine(m_strOrdner, "DBF") + "/";
			// The working directory switches first, then the cached collections are dropped, so
			// the next reads open this folder's tables.
			Environment.CurrentDirectory = m_strOrdner;
			AI_CollectionsBase.TerminateGlobalCollections();
			// Replaces the script's branch table with one branch 001. Later DZV tests rewrite it
			// with OR_MODUS.
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("PLZ", 'C', 10), F("ORT", 'C', 30), F("LAND", 'C', 3), F("FIRMA", 'C', 3), F("WAEHRUNG", 'C', 3), F("TYP", 'N', 1) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Versand GmbH"); t.Put("STRASSE", "Hafenstr. 3"); t.Put("PLZ", "20457"); t.Put("ORT", "Hamburg"); t.Put("LAND", "D"); t.Put("FIRMA", "1"); t.Put("WAEHRUNG", "EUR"); });
			// One customer with number 00004711 in tenant 001. Bestelle opens it as "4711", and
			// the first test expects getKundNr to give the padded number.
			Tabelle(m_strDbf + "KUNDEN", new[] { F("MANDANT", 'C', 3), F("NUMMER", 'C', 8), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("PLZ", 'C', 10), F("ORT", 'C', 30), F("LAND", 'C', 3), F("EMAIL", 'C', 60) },
				t => { t.Put("MANDANT", "001"); t.Put("NUMMER", "00004711"); t.Put("NAME1", "Anna Meier"); t.Put("STRASSE", "Lindenweg 7"); t.Put("PLZ", "50667"); t.Put("ORT", "Köln"); t.Put("LAND", "D"); t.Put("EMAIL", "anna@example.org"); });
			// The shop row 1 with branch and stock branch 001. The mail test later fills mail
			// settings into it through HISTop.
			using (DBDatei shop = new DBDatei("ISHOP"))
			{
				shop.appendBlank();
				shop.Put("ISHOPNR", 1);
				shop.Put("NAME1", "Webshop");
				shop.Put("FILIALE", "001");
				shop.Put("LAGERFIL", "001");
				shop.flush();
			}
			// Maps country code D to the two- and three-letter ISO codes used in addresses.
			using (DBDatei land = new DBDatei("LAENDER"))
			{
				land.appendBlank();
				land.Put("LKZ", "D");
				land.Put("ISO3166_A2", "DE");
				land.Put("ISO3166_A3", "DEU");
				land.Put("LAND", "Deutschland");
				land.flush();
			}
			// Shipping kind 000000 with service "0". It is the only row until Versandart adds
			// more, which ZahlartBehaeltIhreKontenUndVersandartIhrGewicht relies on.
			using (DBDatei art = new DBDatei("VS_ARTEN"))
			{
				art.appendBlank();
				art.Put("ID", "000000");
				art.Put("TEXT", "frei Haus");
				art.Put("AKTIV", true);
				art.Put("PACKDIENST", "0");
				art.flush();
			}
		}

		/// <summary>
		/// The number of sizes stays in AI_Einstellungen's process-wide value (the DZV routing
		/// reads it); read again without GROESSEN it is 0, so the next test counts its own sizes.
		/// </summary>
		public void Dispose()
		{
			foreach (string strDatei in Directory.GetFiles(m_strDbf, "GROESSEN.*"))
				File.Delete(strDatei);
			using (global::MiroRo.Misc.AI_Einstellungen e = new global::MiroRo.Misc.AI_Einstellungen())
				e.getMaxGroesse(true);
			AI_CollectionsBase.TerminateGlobalCollections();
			System.Net.ServicePointManager.ServerCertificateValidationCallback = m_Zertifikate;
			Environment.CurrentDirectory = m_strAlt;
			// Setting VERSAND_BEHALTEN keeps the folder for inspection. An IOException while
			// deleting is swallowed so cleanup cannot fail the test.
			if (Environment.GetEnvironmentVariable("VERSAND_BEHALTEN") == null) try { Directory.Delete(m_strOrdner, true); } catch (IOException) { }
		}

		/// <summary>
		/// Builds one header and one position of 59.95 each at 19 %, size position 3 and status
		/// deliverable, then inserts them for customer 4711 and returns the new order number.
		/// anpassen runs before the list is made, so its changes are in the first entry. weitere
		/// runs after that, so the copies it adds carry those changes.
		/// </summary>
		private static long Bestelle(int iMenge, Action<AI_VersandBestellung.STRUC_DOKUMENT, AI_VersandBestellung.STRUC_DOKUMENT_POS> anpassen = null,
			Action<System.Collections.Generic.List<AI_VersandBestellung.STRUC_DOKUMENT_POS>> weitere = null)
		{
			AI_VersandBestellung.STRUC_DOKUMENT kopf = new AI_VersandBestellung.STRUC_DOKUMENT();
			kopf.strNummer = "812345";
			kopf.dtDatum = new DateTime(2024, 3, 5);
			kopf.iZahlungsArt = AI_VersandBestellung.ZAHLART_RECHNUNG;
			kopf.strBemerkung = "Bitte beim Nachbarn abgeben";
			AI_VersandBestellung.STRUC_DOKUMENT_POS pos = new AI_VersandBestellung.STRUC_DOKUMENT_POS();
			pos.strIartNr = "1234";
			pos.strArtikelNr = "4711-01-00042";
			pos.strGroesse = "38";
			pos.iGroePos = 3;
			pos.iMenge = iMenge;
			pos.dPreis = 59.95;
			pos.dMwStProz = 19.0;
			pos.iStatus = AI_VersandBestellung.STATUS_BESTPOS_LIEFERBAR;
			pos.strBezeichnung = "Pumps schwarz";
			anpassen?.Invoke(kopf, pos);
			System.Collections.Generic.List<AI_VersandBestellung.STRUC_DOKUMENT_POS> positionen = new System.Collections.Generic.List<AI_VersandBestellung.STRUC_DOKUMENT_POS> { pos };
			weitere?.Invoke(positionen);
			// In a fresh data set the first order is expected as 10000001, which the tests pad
			// with D10 to 0010000001.
			using (AI_Kunde kunde = new AI_Kunde("001", "4711"))
				return AI_VersandBestellung.insert(7, kunde, new AI_Kunde.STRUCT_BV(), 1, kopf, positionen.ToArray(), null);
		}

		[Fact]
		public void BestellungWirdAngelegtUeberDieRechnungGeladenVerbuchtUndImStatusNachgefuehrt()
		{
			long lBestNr = Bestelle(2);
			Assert.Equal(10000001L, lBestNr);

			string strRechNr;
			// The order number goes in padded to ten digits, and the first invoice is 0000000001.
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
			Assert.Equal("0000000001", strRechNr);

			using (AI_VersandBestellung best = new AI_VersandBestellung())
			{
				// Finds the order through its invoice number alone.
				Assert.True(best.loadWithRechNr(strRechNr));
				Assert.Equal("0010000001", best.getBestNr());
				Assert.Equal("00004711", best.getKundNr());
				Assert.Equal("Pumps schwarz", best.getBezeich("1"));
				// The invoice booked the sale of both pieces and put the position in processing.
				Assert.Equal(AI_VersandBestellung.STATUS_BEST_VOLLSTAENDIG_INBEARBEITUNG, best.getStatus(true));
				AI_VersandBestellung.STRUC_RECH rech = best.getRechnung(strRechNr);
				Assert.Equal(AI_VersandBestellung.STATUS_RECH_ERZEUGT, rech.m_iStatus);

				// Closing position 1 as shipped moves the whole order to fully shipped, with both
				// pieces counted.
				Assert.True(best.erledigePos(true, 1));
				Assert.Equal(AI_VersandBestellung.STATUS_BEST_VOLLSTAENDIG_VERSANDT, best.aktualisiereBestStatus());
				Assert.Equal(2, best.getAnzPosVersandt("1"));
			}
			// The invoice booked one VERKAUF row per piece, so iMenge 2 gives two rows at 59.95.
			using (DBDatei vk = new DBDatei("VERKAUF"))
			{
				int n = 0;
				for (vk.HISTop(); !vk.eof(); vk.HISSkip())
				{
					// The stored article number is zero-padded, so leading zeros are trimmed
					// before comparing.
					Assert.Equal("1234", vk.GetTrim("IARTNR").TrimStart('0'));
					Assert.Equal(59.95, vk.GetDouble("PREIS"), 2);
					n++;
				}
				Assert.Equal(2, n);
			}
		}

		[Fact]
		public void RechnungWirdMitDenPositionenDerBestellungGedruckt()
		{
			string strDrucker = Path.Combine(m_strOrdner, "drucker");
			// The Versand subfolder matches Standarddrucker in the user global.ini, so the printed
			// PDF lands there.
			Directory.CreateDirectory(Path.Combine(strDrucker, "Versand"));
			File.WriteAllText(m_strDbf + "USER/global.ini", "[WINDRUCK]\r\nDrucker=" + strDrucker + "\r\nStandarddrucker=Versand\r\n");
			long lBestNr = Bestelle(2);
			string strRechNr;
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));

			Assert.True(AI_VersandBestellung.druckeRechnung(strRechNr, string.Empty, true));

			// Assert.Single requires exactly one PDF in the folder.
			string strText = global::MiroRo.BrisaTia.AI_PDF.getText(Assert.Single(Directory.GetFiles(Path.Combine(strDrucker, "Versand"), "*.pdf")));
			// The price is expected with a point as decimal separator.
			foreach (string s in new[] { "Rechnung " + strRechNr, "Anna Meier", "Lindenweg 7", "50667 Köln", "4711-01-00042", "38", "59.95" })
				Assert.Contains(s, strText);
		}

		[Fact]
		public void RechnungGehtPerMailAnDenKunden()
		{
			// Port 0 lets the server take a free port, which the shop row then reads from
			// smtp.Port.
			using (MailServer.SmtpServer smtp = new MailServer.SmtpServer(0, null))
			{
				using (DBDatei shop = new DBDatei("ISHOP"))
				{
					shop.HISTop();
					shop.Put("MAILSERVER", "127.0.0.1");
					shop.Put("MAILPORT", smtp.Port);
					shop.Put("FROMEMAIL", "shop@example.org");
					shop.flush();
				}
				// Mail template for the invoice-created trigger. The checks below expect %RECHNR%
				// and %BESTNR% to be replaced by the invoice number and the padded order number.
				using (DBDatei mail = new DBDatei("VS_MAIL"))
				{
					mail.appendBlank();
					mail.Put("ID", 1);
					mail.Put("MENUPOS", 1);
					mail.Put("TRIGGER", AI_VersandBestellung.MailTrigger_RechErzeug);
					mail.Put("BETREFF", "Ihre Rechnung %RECHNR%");
					mail.Put("TEXT", "Ihre Bestellung %BESTNR% ist unterwegs.");
					mail.flush();
				}
				long lBestNr = Bestelle(1);
				string strRechNr;
				Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));

				// Making the invoice sends exactly one mail, from the shop's sender to the
				// customer's EMAIL address.
				MailServer.Mail m = Assert.Single(smtp.Mails);
				Assert.Equal("shop@example.org", m.From);
				Assert.Equal(new[] { "anna@example.org" }, m.To);
				Assert.Contains("Ihre Rechnung " + strRechNr, m.Data);
				Assert.Contains("Ihre Bestellung 0010000001 ist unterwegs.", m.Data);
			}
		}

		/// <summary>
		/// Binds port 0 on loopback, reads the port the system assigned and frees it again for the
		/// server that is started next.
		/// </summary>
		private static int FreierPort()
		{
			System.Net.Sockets.TcpListener l = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
			l.Start();
			int iPort = ((System.Net.IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return iPort;
		}

		[Fact]
		public void GarreRelBestellungenWerdenGeholtUndEinePositionAlsVersandtGemeldet()
		{
			using (MarketplaceServer.MarketplaceApiServer server = new MarketplaceServer.MarketplaceApiServer(FreierPort()))
			{
				// Two orders with the accepted API key, one processed and one opened, each with
				// one line.
				server.Load(Newtonsoft.Json.Linq.JObject.Parse(@"{ ""api_keys"": [ ""his-test-key"" ], ""orders"": [
					{ ""order_id"": 7001, ""booking_id"": 8001, ""status"": ""processed"", ""items"": [ { ""lines"": [ { ""id"": 70011 } ] } ] },
					{ ""order_id"": 7002, ""booking_id"": 8002, ""status"": ""opened"", ""items"": [ { ""lines"": [ { ""id"": 70021 } ] } ] } ] }"));
				server.Start();
				// The URL is written without a trailing slash, next to the API key the server was
				// loaded with.
				File.WriteAllText(m_strDbf + "USER/ValdeZa.ini", "[garreRelAPI]\r\nURL=" + server.BaseUrl.TrimEnd('/') + "\r\nAPIKey=his-test-key\r\n");

				System.Collections.Generic.SortedList<long, global::PelbeZo.Model.Order> offen, geoeffnet;
				string strFehler;
				// The orders are split by status: processed 7001 goes to the first list and opened
				// 7002 to the second. strFehler becomes the failure message.
				Assert.True(AI_VersandBestellungCS.garreRelAPI_getOrders(1, out offen, out geoeffnet, out strFehler), strFehler);
				Assert.Equal(new[] { 7001L }, offen.Keys);
				Assert.Equal(new[] { 7002L }, geoeffnet.Keys);

				long lBestNr = Bestelle(1, (kopf, pos) =>
				{
					kopf.iFremdIDTyp = (int)AI_VersandBestellung.FREMDIDTYP.GARREREL;
					kopf.strFremdID = "7001";
					kopf.strPlattform = "garreRel";
					pos.strQBLineID = "70011";
					pos.strFiliale = "001";
				});
				Assert.True(AI_VersandBestellung.sendeStatusMeldungShipped(lBestNr.ToString("D10"), false));
				Assert.Equal("shipped", (string)server.Order(7001)["items"][0]["lines"][0]["status"]);
				using (DBDatei amz = new DBDatei("VSAMAZON"))
				{
					amz.HISTop();
					Assert.NotEqual("", amz.GetTrim("SHIPPINGID"));
				}

				// The marketplace does not know the order: 404.
				global::PelbeZo.Model.OrderStatusData status;
				string strJson;
				// The server does not know order 9999, so the call returns false with 404 in the
				// error text.
				Assert.False(AI_VersandBestellungCS.garreRelAPI_getOrderIdStatus(1, 9999L, out status, out strJson, out strFehler));
				Assert.Contains("404", strFehler);
			}
		}

		[Fact]
		public void GarreRelVersandpapiereLassenDieFolgendenAufrufeDurch()
		{
			using (MarketplaceServer.MarketplaceApiServer server = new MarketplaceServer.MarketplaceApiServer(FreierPort()))
			{
				// One order with two lines. out_of_stock is the cancel reason the later
				// cancellation uses.
				server.Load(Newtonsoft.Json.Linq.JObject.Parse(@"{ ""api_keys"": [ ""his-test-key"" ], ""cancel_reasons"": [ { ""reason"": ""out_of_stock"" } ], ""orders"": [
					{ ""order_id"": 7001, ""booking_id"": 8001, ""status"": ""processed"", ""items"": [ { ""lines"": [ { ""id"": 70011 }, { ""id"": 70012 } ] } ] } ] }"));
				server.Start();
				File.WriteAllText(m_strDbf + "USER/ValdeZa.ini", "[garreRelAPI]\r\nURL=" + server.BaseUrl.TrimEnd('/') + "\r\nAPIKey=his-test-key\r\n");
				// An order of the two lines of the marketplace order.
				long lBestNr = Bestelle(1, (kopf, pos) =>
				{
					kopf.iFremdIDTyp = (int)AI_VersandBestellung.FREMDIDTYP.GARREREL;
					kopf.strFremdID = "7001";
					kopf.strPlattform = "garreRel";
					pos.strQBLineID = "70011";
					pos.strFiliale = "001";
				}, positionen =>
				{
					AI_VersandBestellung.STRUC_DOKUMENT_POS zweite = positionen[0].DeepCopy();
					zweite.iPos = 2;
					zweite.strQBLineID = "70012";
					positionen.Add(zweite);
				});
				string strBestNr = lBestNr.ToString("D10");
				string strPdf = Path.Combine(m_strOrdner, "rechnung.pdf"), strFehler;
				// A minimal PDF header and end marker is enough content for the upload.
				File.WriteAllText(strPdf, "%PDF-1.4\n%%EOF\n");
				Assert.True(AI_VersandBestellungCS.garreRelAPI_uploadInvoiceOrderId(0, 7001, new System.Collections.Generic.List<long> { 70011 }, "0000000001", strPdf, out strFehler), strFehler);

				// Position 001 is reported shipped and its documents (two downloads) are fetched.
				System.Collections.Generic.List<string> lieferscheine, labels;
				string strDir = Path.Combine(m_strOrdner, "papiere");
				Directory.CreateDirectory(strDir);
				// Fetches the papers for position 001 only, one delivery note and one label, each
				// expected as a PDF.
				Assert.True(AI_VersandBestellungCS.Plattform_holeVSPapiere(AI_VersandParam.PlattformAPI.garreRel, strBestNr, null, strDir, out lieferscheine, out labels,
					new System.Collections.Generic.List<string> { "001" }, false, null));
				Assert.StartsWith("%PDF", File.ReadAllText(Assert.Single(lieferscheine)));
				Assert.StartsWith("%PDF", File.ReadAllText(Assert.Single(labels)));

				// The next calls of the process still reach the marketplace (they waited for a
				// connection the downloads kept open).
				DateTime dtStart = DateTime.Now;
				// Cancelling position 002 marks the order's second line, 70012, as cancelled.
				Assert.True(AI_VersandBestellungCS.Plattform_meldeStornierungen(AI_VersandParam.PlattformAPI.garreRel, strBestNr, new System.Collections.Generic.List<string> { "002" }, "out_of_stock"));
				Assert.Equal("cancelled", (string)server.Order(7001)["items"][0]["lines"][1]["status"]);
				Assert.True(AI_VersandBestellungCS.garreRelAPI_getOrderIdStatus(1, 7001L, out global::PelbeZo.Model.OrderStatusData status, out string strJson, out strFehler), strFehler);
				// The three calls must finish within 30 seconds.
				Assert.True(DateTime.Now - dtStart < TimeSpan.FromSeconds(30));
			}
		}

		[Fact]
		public void GarreRelRechnungsuploadDenDieBoerseAblehntGiltNichtAlsGesendet()
		{
			using (MarketplaceServer.MarketplaceApiServer server = new MarketplaceServer.MarketplaceApiServer(FreierPort()))
			{
				server.Load(Newtonsoft.Json.Linq.JObject.Parse(@"{ ""api_keys"": [ ""his-test-key"" ], ""orders"": [
					{ ""order_id"": 7001, ""booking_id"": 8001, ""status"": ""processed"", ""items"": [ { ""lines"": [ { ""id"": 70011 } ] } ] } ] }"));
				server.Start();
				File.WriteAllText(m_strDbf + "USER/ValdeZa.ini", "[garreRelAPI]\r\nURL=" + server.BaseUrl.TrimEnd('/') + "\r\nAPIKey=his-test-key\r\n");
				// the position carries a line the marketplace order does not have
				long lBestNr = Bestelle(1, (kopf, pos) =>
				{
					kopf.iFremdIDTyp = (int)AI_VersandBestellung.FREMDIDTYP.GARREREL;
					kopf.strFremdID = "7001";
					kopf.strPlattform = "garreRel";
					pos.strQBLineID = "70019";
					pos.strFiliale = "001";
				});
				string strRechNr;
				Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
				// The invoice PDF is put where the send step looks for it; its folder may not
				// exist yet, hence CreateDirectory.
				string strPdf = AI_VersandBestellung.getPDFFilePathRech(strRechNr);
				Directory.CreateDirectory(Path.GetDirectoryName(strPdf));
				File.WriteAllText(strPdf, "%PDF-1.4\n%%EOF\n");

				ApplicationException ex = Assert.Throws<ApplicationException>(() => AI_VersandBestellungCS.Plattform_sendeRechnung(AI_VersandParam.PlattformAPI.garreRel, strRechNr));
				Assert.Contains("70019", ex.Message);
			}
		}

		// The application INI (<N_USER><program>.ini) of this test process.
		private string AppIni => m_strDbf + "USER/" + Path.GetFileName(System.Windows.Forms.Application.ExecutablePath).Split('.')[0] + ".ini";

		[Fact]
		public void RechnungGehtInDenDatevExport()
		{
			// Revenue account 8400, customer prefix 1 and cost centre 200 for the export line.
			File.WriteAllText(m_strDbf + "USER/global.ini", "[Einstellungen]\r\nVersandDatevKonto=8400\r\nVersandDatevPraefixKunde=1\r\nVersandDatevKst=200\r\n");
			long lBestNr = Bestelle(2);
			string strRechNr;
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));

			string strZiel = Path.Combine(m_strOrdner, "fibu");
			// Exports invoices from yesterday to today. The flag false takes every invoice in the
			// range, not only new ones.
			Assert.True(AI_VersandBestellung.exportiereRechnungsdaten(DateTime.Today.AddDays(-1), DateTime.Today, false, false, strZiel, string.Empty));
			// The file name carries today's date; there is one header line and one invoice line.
			string[] zeilen = File.ReadAllLines(Path.Combine(strZiel, "DATEV_VERSAND_" + DateTime.Now.ToString("yyyyMMdd") + ".CSV"));
			Assert.Equal(2, zeilen.Length);
			// 2 × 59.95 = 119,90 with a comma, then the debit mark, account 8400, prefix 1 before
			// 004711, day and month, invoice number, cost centre 200 and the booking text.
			Assert.Equal("119,90;S;8400;1004711;" + DateTime.Today.ToString("ddMM") + ";" + strRechNr + ";200;Rechnung " + strRechNr, zeilen[1]);
			// The export stamps today as the invoice's accounting date, which the "only new" run
			// below uses to skip it.
			using (AI_VersandBestellung best = new AI_VersandBestellung(lBestNr.ToString("D10")))
				Assert.Equal(DateTime.Today, best.getRechnung(strRechNr).m_dtFibuDatum);

			// Exported invoices are not taken again with "only new".
			Assert.True(AI_VersandBestellung.exportiereRechnungsdaten(DateTime.Today.AddDays(-1), DateTime.Today, true, false, strZiel, string.Empty));
			// The file is rewritten and holds only its header line.
			Assert.Single(File.ReadAllLines(Path.Combine(strZiel, "DATEV_VERSAND_" + DateTime.Now.ToString("yyyyMMdd") + ".CSV")));
		}

		[Fact]
		public void GobdExportListetAuchDieRechnungEinesAnderenProzesses()
		{
			// Made first, so this order gets the lower number. Its own header number keeps the two
			// shop orders apart.
			long lBestNr2 = Bestelle(1, (kopf, pos) => kopf.strNummer = "812346");
			long lBestNr = Bestelle(1);
			string strZiel = Path.Combine(m_strOrdner, "gobd");
			// The order that made the first invoice keeps its tables open while another workstation's
			// process invoices the second order.
			using (AI_VersandBestellungCS best = new AI_VersandBestellungCS(lBestNr.ToString("D10")))
			{
				// Invoices this order in-process while the object keeps its tables open.
				Assert.Equal("0000000001", best.erzeugeRechnung(false, false, null));
				// The script invoices the other order and prints the result flag directly followed
				// by the invoice number, so success reads as True0000000002.
				File.WriteAllText("rechnung.cs", "string r; System.Console.Write(MiroRo.DrareFen.AI_VersandBestellungCS.erzeugeRechnung(\"" + lBestNr2.ToString("D10") + "\", out r, false, false, null) + r);");
				ProcessStartInfo psi = new ProcessStartInfo("csharp", "-r:MiroRo.dll rechnung.cs") { UseShellExecute = false, RedirectStandardOutput = true };
				// MONO_PATH points the script runner at the test binaries, so MiroRo.dll and its
				// references resolve.
				psi.EnvironmentVariables["MONO_PATH"] = AppDomain.CurrentDomain.BaseDirectory;
				using (Process p = Process.Start(psi))
				{
					// Output is read before WaitForExit, so a full output pipe cannot block the
					// child.
					Assert.EndsWith("True0000000002", p.StandardOutput.ReadToEnd());
					p.WaitForExit();
				}
				// Exports today's invoices of branch 001 while this process still holds its order
				// open.
				AI_VersandBestellungCS.GOBDExportCSV(DateTime.Today, DateTime.Today, strZiel, new System.Collections.Generic.List<string> { "001" });
			}
			// After the header line, the first column must list both invoices, including the one
			// the other process wrote.
			Assert.Equal(new[] { "0000000001", "0000000002" }, File.ReadAllLines(Path.Combine(strZiel, "VS_Rechnungen.csv")).Skip(1).Select(z => z.Split(';')[0]));
		}

		[Fact]
		public void TradeByteNachrichtenWerdenGeholtVerbuchtUndBestaetigt()
		{
			long lBestNr = Bestelle(1);
			string strRechNr;
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
			// The local message host is set up with account 4711, channel 12 and the credentials
			// written to HisImport.ini below.
			using (TradeByteServer.TradeByteHost tb = new TradeByteServer.TradeByteHost(FreierPort(), "4711", "12", "his", "geheim"))
			{
				File.WriteAllText(m_strDbf + "USER/HisImport.ini", "[TRADEBYTE]\r\nTRADEBYTE_SERVER=" + tb.BaseUrl + "\r\nTRADEBYTE_USERNAME=his\r\nTRADEBYTE_PASSWORD=geheim\r\nTRADEBYTE_ACCOUNTNR=4711\r\nTRADEBYTE_CHANNELID=12\r\n");
				// Queues an acknowledge message that refers to the invoice as the channel order
				// and to invoice plus 001 as the item.
				string strId = tb.Melde(new System.Collections.Generic.Dictionary<string, string> {
					{ "MESSAGE_TYPE", "ORDER_ACKNOWLEDGE" }, { "TB_ORDER_ID", "TB900" }, { "TB_ORDER_ITEM_ID", "TB900-1" },
					{ "CHANNEL_ORDER_ID", strRechNr }, { "CHANNEL_ORDER_ITEM_ID", strRechNr + "001" }, { "QUANTITY", "1" } });

				// Fetches and books the waiting messages. The host must then see the message as
				// processed.
				AI_VersandBestellungCS.TBMarketGetMessages("7");

				Assert.True(tb.IstVerarbeitet(strId));
				using (DBDatei trby = new DBDatei("VSP_TRBY"))
				{
					trby.select("VSP_TRBY");
					// The VSP_TRBY row is keyed by invoice plus position, and carries the host's
					// order ID and today's acknowledge date.
					Assert.Equal(0, trby.HISSeek(strRechNr + "001"));
					Assert.Equal("TB900", trby.GetTrim("TB_ID"));
					Assert.Equal(DateTime.Today, trby.GetDatum("MESACKDATE"));
				}
			}
		}

		/// <summary>
		/// The carrier stand-ins on the ports of NorveTor's endpoint configuration (this collection
		/// runs alone, after the carrier client tests; while a finishing run still holds the
		/// ports, this waits for them).
		/// </summary>
		private static CarrierServers.CarrierHost StarteCarrier()
		{
			// Accepts a server certificate only for HttpWebRequest calls to a loopback address, so
			// the local carrier hosts pass.
			System.Net.ServicePointManager.ServerCertificateValidationCallback = (o, cert, chain, err) => o is System.Net.HttpWebRequest r && r.RequestUri.IsLoopback;
			for (int i = 0; ; i++)
			{
				// A SocketException while the ports are busy is retried every 500 ms for i 0 to
				// 119, about 60 seconds. At i 120 the filter fails and the exception escapes.
				try { return new CarrierServers.CarrierHost(); }
				catch (System.Net.Sockets.SocketException) when (i < 120) { System.Threading.Thread.Sleep(500); }
			}
		}

		/// <summary>
		/// Adds a shipping kind with the given ID, service code and label folder, and a default
		/// weight of 2.0. Services 6 and 8 get their product settings, and any other service gets
		/// CL in DPD.
		/// </summary>
		private void Versandart(string strId, string strDienst, string strZiel)
		{
			using (DBDatei art = new DBDatei("VS_ARTEN"))
			{
				art.appendBlank();
				art.Put("ID", strId);
				art.Put("TEXT", "Paket " + strDienst);
				art.Put("AKTIV", true);
				art.Put("PACKDIENST", strDienst);
				art.Put("GKPMAPPING", strZiel);
				art.Put("DHLGEWICHT", 2.0);
				if (strDienst == "6")
				{
					art.Put("NO_DHL_INI", true);
					art.Put("DHLPRODUKT", "V01PAK");
					art.Put("DHLTEILNAH", "01");
					art.Put("INTRAKDNR", "2222222222");
				}
				else if (strDienst == "8")
				{
					// Austrian Post: product, label size and paper layout (no return label).
					art.Put("DHLPRODUKT", "10");
					art.Put("DHLTEILNAH", "100x150");
					art.Put("DHLVERFAHR", "A4");
				}
				else
					art.Put("DPD", "CL");
				art.flush();
			}
		}

		[Fact]
		public void LabelsVonDhlUndDpdWerdenErstelltGespeichertUndStorniert()
		{
			string strZiel = Path.Combine(m_strOrdner, "labels");
			Versandart("000010", "6", strZiel);
			Versandart("000011", "7", strZiel);
			// IDs 10, 11 and 12 map to services 6, 7 and 8, which are the numbers the loop passes
			// to getVersandart.
			Versandart("000012", "8", strZiel);
			// An empty ARTI_ART table is all the label code needs to find here.
			Tabelle(m_strDbf + "ARTI_ART", new[] { F("NUMMER", 'N', 2), F("TEXT", 'C', 30) });
			// Credentials for all three services, plus client and organisation IDs for service 8,
			// with a fresh GUID each run.
			File.WriteAllText(m_strDbf + "USER/global.ini", "[Einstellungen]\r\nVersandDHLGKP_Benutzer=user\r\nVersandDHLGKP_Pwd=pw\r\nVersandDPDCloud_Benutzer=4711\r\nVersandDPDCloud_Pwd=pw\r\n" +
				"VersandOePostClientID=4711\r\nVersandOePostOrgUnitID=1\r\nVersandOePostOrgUnitGUID=" + Guid.NewGuid() + "\r\n");
			using (StarteCarrier())
			{
				foreach (int iArt in new[] { 10, 11, 12 })
				{
					// iVersandkosten selects the shipping kind. The header number becomes 812310,
					// 812311 and 812312, one per order.
					long lBestNr = Bestelle(1, (kopf, pos) => { kopf.iVersandkosten = iArt; kopf.strNummer = "8123" + iArt; });
					string strRechNr;
					Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
					Assert.True(AI_VersandBestellung.erstelleLabelFuerRechnung(strRechNr, AI_VersandParam.getVersandart(iArt), true));

					string strPdf = Path.Combine(strZiel, AI_VersandBestellung.getPDFFileNameLabel(strRechNr));
					Assert.StartsWith("%PDF-", File.ReadAllText(strPdf));
					// The label must carry the customer's postcode.
					Assert.Contains("50667", File.ReadAllText(strPdf));
					// The label of the invoice is fetched, not booked again (DPD's and Post AT's is the
					// file moved into the Versandart's folder); a DPD check books nothing.
					string strLabel, strRetour, strFehler;
					AI_VersandLabel.getLabel(out strLabel, out strRetour, strRechNr);
					// For kinds 11 and 12 the label found is the file in the shipping kind's
					// folder.
					if (iArt != 10)
						Assert.Equal(strPdf, strLabel);
					if (iArt == 11)
						Assert.True(AI_VersandLabel.pruefeLabel(strRechNr, out strFehler), strFehler);
					using (AI_VersandBestellung best = new AI_VersandBestellung(lBestNr.ToString("D10")))
						Assert.Single(best.getRechnung(strRechNr).m_slVersandLabelIDs);
					if (iArt == 10)
					{
						// Cancelling the single label of kind 10 returns 1 and sets its VS_IDENT
						// row to status 2.
						Assert.Equal(1, AI_VersandLabel.storniereAlleLabels(strRechNr));
						using (DBDatei id = new DBDatei("VS_IDENT"))
						{
							id.HISTop();
							Assert.Equal(2, id.GetInt("STATUS"));
						}
					}
				}
			}
		}

		[Fact]
		public void LabelFuerEineAdresseOhnePostleitzahlWeistDerPaketdienstAb()
		{
			Versandart("000010", "6", Path.Combine(m_strOrdner, "labels"));
			using (DBDatei kunde = new DBDatei("KUNDEN"))
			{
				kunde.HISTop();
				// Clears the only customer's postcode, so the address the carrier gets has none.
				kunde.Put("PLZ", "");
				kunde.flush();
			}
			File.WriteAllText(m_strDbf + "USER/global.ini", "[Einstellungen]\r\nVersandDHLGKP_Benutzer=user\r\nVersandDHLGKP_Pwd=pw\r\n");
			using (StarteCarrier())
			{
				long lBestNr = Bestelle(1, (kopf, pos) => kopf.iVersandkosten = 10);
				string strRechNr;
				Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
				// The carrier's refusal comes back as an ApplicationException carrying its
				// "postcode or city" text.
				ApplicationException e = Assert.Throws<ApplicationException>(() => AI_VersandBestellung.erstelleLabelFuerRechnung(strRechNr, AI_VersandParam.getVersandart(10), true));
				Assert.Contains("postcode or city", e.Message);
			}
			using (DBDatei id = new DBDatei("VS_IDENT"))
				Assert.True(id.HISTop() != 0 || id.eof());
		}

		/// <summary>
		/// Environment value if set, else the given default.
		/// </summary>
		private static string Env(string strName, string strStandard) => Environment.GetEnvironmentVariable(strName) ?? strStandard;

		private static void Sql(HisSqlLib.HisConnection con, string strSql)
		{
			// HisCommand takes the connection by ref, so the helper passes its own parameter.
			using (HisSqlLib.HisCommand cmd = new HisSqlLib.HisCommand(ref con, strSql))
				cmd.ExecuteNonQuery();
		}

		/// <summary>
		/// The central DZV database on the MariaDB of this machine (HIS_MARIADB_* as the HisSqlLib
		/// tests), made from data/dzv/CreateTables.sql, reached as the program does (netz.ini,
		/// server MariaDB1).
		/// </summary>
		private HisSqlLib.HisConnection DzvDatenbank()
		{
			// Host, port, user and password default to a local server and can be changed through
			// the HIS_MARIADB_* variables.
			string strHost = Env("HIS_MARIADB_HOST", "127.0.0.1"), strPort = Env("HIS_MARIADB_PORT", "3306"), strUser = Env("HIS_MARIADB_USER", "hissql"), strPwd = Env("HIS_MARIADB_PASSWORD", "hissql");
			// netz.ini points the program at hissql.ini, which names MariaDB1 as the server with
			// the hisdzv database and the password in the form HisSqlLib's Verschluesselung gives
			// it.
			File.WriteAllText(Path.Combine(m_strOrdner, "netz.ini"), "[ini]\r\nglobal=" + Path.Combine(m_strOrdner, "hissql.ini") + "\r\n");
			File.WriteAllText(Path.Combine(m_strOrdner, "hissql.ini"), "[SQLServer]\r\nServerHis=MariaDB1\r\nServerList=MariaDB1\r\n[MariaDB1]\r\nDBTyp=2\r\nServer=" + strHost +
				"\r\nPort=" + strPort + "\r\nDatabase=hisdzv\r\nLogin=1\r\nUser=" + strUser + "\r\nPassword=" + HisSqlLib.QuaneNex.Verschluesselung(strPwd) + "\r\n");
			// Connects to the mysql schema first, because hisdzv may not exist yet.
			HisSqlLib.HisConnection root = new HisSqlLib.HisConnection(HisSqlLib.HisConnection.DBType.MariaDB, strHost, "mysql", int.Parse(strPort), strUser, strPwd, true);
			Sql(root, "CREATE DATABASE IF NOT EXISTS hisdzv");
			root.close();
			HisSqlLib.HisConnection con = new HisSqlLib.HisConnection(HisSqlLib.HisConnection.DBType.MariaDB, strHost, "hisdzv", int.Parse(strPort), strUser, strPwd, true);
			// Splits the script on semicolons and runs each piece that has a line other than
			// blanks or -- comments. The empty piece after the last semicolon is skipped. The
			// caller must close the connection that is returned.
			foreach (string strBefehl in File.ReadAllText(Path.Combine(m_strSkript, "data", "dzv", "CreateTables.sql")).Split(';'))
				if (strBefehl.Replace("\r", "").Split('\n').Where(z => !z.TrimStart().StartsWith("--")).Any(z => z.Trim().Length > 0))
					Sql(con, strBefehl);
			return con;
		}

		[Fact]
		public void DzvFilialeNimmtEinePositionAn()
		{
			// Two lines: the branch accepts the first, the second waits, so no papers are made yet.
			long lBestNr = Bestelle(1, (kopf, pos) => pos.strFiliale = "001");
			// Both positions of the order wait as requests to branch 001.
			Tabelle(m_strDbf + "VSP_BDZV", new[] { F("BESTNR", 'C', 10), F("POS", 'C', 3), F("FILIALE", 'C', 3), F("FIL_MODUS", 'N', 2), F("MENGE", 'N', 5), F("NR_ANFRAGE", 'N', 3),
				F("STATUS", 'N', 2), F("DATUM", 'D', 8), F("ZEIT", 'C', 6), F("EXP_DATUM", 'D', 8), F("EXP_ZEIT", 'C', 6) },
				t => { t.Put("BESTNR", lBestNr.ToString("D10")); t.Put("POS", "001"); t.Put("FILIALE", "001"); t.Put("STATUS", (int)AI_VersandBestellung.DZV_STATUS.Anfragen_an_die_filiale); },
				t => { t.Put("BESTNR", lBestNr.ToString("D10")); t.Put("POS", "002"); t.Put("FILIALE", "001"); t.Put("STATUS", (int)AI_VersandBestellung.DZV_STATUS.Anfragen_an_die_filiale); });
			HisSqlLib.HisConnection con = DzvDatenbank();
			Sql(con, "INSERT INTO bestellungen (masterfiliale, bestellnummer) VALUES ('001', '" + lBestNr.ToString("D10") + "')");
			// last_insert_id() links position 001 to the order row just inserted.
			Sql(con, "INSERT INTO bestellpositionen (bestellung, position, mengesoll) VALUES (last_insert_id(), '001', 1)");
			// Position 002 reuses that order ID by selecting it back from the existing position.
			Sql(con, "INSERT INTO bestellpositionen (bestellung, position, mengesoll) SELECT bestellung, '002', 1 FROM bestellpositionen");
			int iModus = AI_VersandParam.DZV.Modus;
			// The mode is process-wide. It is saved first and restored in finally, so a failing
			// assert cannot leave it changed for later tests.
			AI_VersandParam.DZV.Modus = AI_VersandParam.DZV.ModusTypBestellungDezentral;
			try
			{
				// The order number goes in without padding, with position 1 mapped to quantity 1.
				Assert.Equal(global::HisCloudLib.Basis.Errorcode.ALL_OK, AI_VersandBestellungCS.DZVannehmenPos(lBestNr.ToString(), new System.Collections.Generic.SortedList<int, int> { { 1, 1 } }));
			}
			finally
			{
				AI_VersandParam.DZV.Modus = iModus;
			}
			// Exactly one central position is accepted, with an actual quantity of 1.
			using (HisSqlLib.HisCommand cmd = new HisSqlLib.HisCommand(ref con, "SELECT COUNT(*) FROM bestellpositionen WHERE pos_angenommen IS NOT NULL AND mengeist = 1"))
				Assert.Equal(1L, Convert.ToInt64(cmd.ExecuteScalar()));
			con.close();
			using (DBDatei bdzv = new DBDatei("VSP_BDZV"))
			{
				bdzv.HISTop();
				// Position 001 becomes branch-accepted with the branch's DZV mode, and position
				// 002 keeps its request status.
				Assert.Equal((int)AI_VersandBestellung.DZV_STATUS.filialseitig_angenommen, bdzv.GetInt("STATUS"));
				Assert.Equal(global::MiroRo.Basisdaten.AI_Filiale.DZV_Modus_DZV, bdzv.GetInt("FIL_MODUS"));
				bdzv.HISSkip();
				Assert.Equal((int)AI_VersandBestellung.DZV_STATUS.Anfragen_an_die_filiale, bdzv.GetInt("STATUS"));
			}
		}

		/// <summary>
		/// Runs a scalar query and returns its result as a long.
		/// </summary>
		private static long Zahl(HisSqlLib.HisConnection con, string strSql)
		{
			using (HisSqlLib.HisCommand cmd = new HisSqlLib.HisCommand(ref con, strSql))
				return Convert.ToInt64(cmd.ExecuteScalar());
		}

		[Fact]
		public void DzvZentraleNimmtEinePositionOhneAnfrageAn()
		{
			// The branch is in DZV mode; position 2 is shipped already, position 1 has no request record yet.
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 3), F("WAEHRUNG", 'C', 3), F("OR_MODUS", 'N', 1) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Versand GmbH"); t.Put("FIRMA", "1"); t.Put("WAEHRUNG", "EUR"); t.Put("OR_MODUS", global::MiroRo.Basisdaten.AI_Filiale.DZV_Modus_DZV); });
			long lBestNr = Bestelle(1, (kopf, pos) => pos.strFiliale = "001", positionen => { AI_VersandBestellung.STRUC_DOKUMENT_POS p = positionen[0].DeepCopy(); p.iPos = 2; positionen.Add(p); });
			string strBestNr = lBestNr.ToString("D10");
			// Only position 002 has a VSP_BDZV row, and it is already shipped.
			Tabelle(m_strDbf + "VSP_BDZV", new[] { F("BESTNR", 'C', 10), F("POS", 'C', 3), F("FILIALE", 'C', 3), F("FIL_MODUS", 'N', 2), F("MENGE", 'N', 5), F("NR_ANFRAGE", 'N', 3),
				F("STATUS", 'N', 2), F("DATUM", 'D', 8), F("ZEIT", 'C', 6), F("EXP_DATUM", 'D', 8), F("EXP_ZEIT", 'C', 6) },
				t => { t.Put("BESTNR", strBestNr); t.Put("POS", "002"); t.Put("FILIALE", "001"); t.Put("STATUS", (int)AI_VersandBestellung.DZV_STATUS.VERSANDT); });
			HisSqlLib.HisConnection con = DzvDatenbank();
			Sql(con, "INSERT INTO bestellungen (masterfiliale, bestellnummer) VALUES ('001', '" + strBestNr + "')");
			Sql(con, "INSERT INTO bestellpositionen (bestellung, position, mengesoll) VALUES (last_insert_id(), '001', 1)");
			int iModus = AI_VersandParam.DZV.Modus;
			AI_VersandParam.DZV.Modus = AI_VersandParam.DZV.ModusTypBestellungDezentral;
			try
			{
				using (AI_VersandBestellungCS best = new AI_VersandBestellungCS(strBestNr))
					Assert.True(best.DZVannehmenPosZentral("001"));
			}
			finally
			{
				AI_VersandParam.DZV.Modus = iModus;
			}
			Assert.Equal(1L, Zahl(con, "SELECT COUNT(*) FROM bestellpositionen WHERE pos_angenommen IS NOT NULL"));
			con.close();
			using (DBDatei bdzv = new DBDatei("VSP_BDZV"))
			{
				bdzv.select("VSP_BDZV");
				// Seeks on order number plus position. The new row for 001 is expected with the
				// confirmed status.
				Assert.Equal(0, bdzv.HISSeek(strBestNr + "001"));
				Assert.Equal((int)AI_VersandBestellung.DZV_STATUS.zentrale_mangelfrei_bestaetigt, bdzv.GetInt("STATUS"));
			}
		}

		[Fact]
		public void DzvLeitetEineBestellungVonDerAnfrageBisZumVersand()
		{
			// The release prints the invoice; the documents carry a DHL label.
			string strDrucker = Path.Combine(m_strOrdner, "drucker");
			Directory.CreateDirectory(Path.Combine(strDrucker, "Versand"));
			// Prints go to the Versand folder, and the service 6 labels need the user and
			// password.
			File.WriteAllText(m_strDbf + "USER/global.ini", "[WINDRUCK]\r\nDrucker=" + strDrucker + "\r\nStandarddrucker=Versand\r\n[Einstellungen]\r\nVersandDHLGKP_Benutzer=user\r\nVersandDHLGKP_Pwd=pw\r\n");
			Versandart("000010", "6", Path.Combine(m_strOrdner, "labels"));
			// Two branches in DZV mode; the shop's transfer branch 002 has the two pieces 001 turns down.
			Action<DBDatei, string, string> filiale = (t, strNr, strName) =>
			{
				t.Put("NUMMER", strNr); t.Put("NAME1", strName); t.Put("STRASSE", "Hafenstr. 3"); t.Put("PLZ", "20457"); t.Put("ORT", "Hamburg"); t.Put("LAND", "D");
				t.Put("FIRMA", "1"); t.Put("WAEHRUNG", "EUR"); t.Put("OR_MODUS", global::MiroRo.Basisdaten.AI_Filiale.DZV_Modus_DZV);
			};
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("PLZ", 'C', 10), F("ORT", 'C', 30), F("LAND", 'C', 3), F("FIRMA", 'C', 3), F("WAEHRUNG", 'C', 3), F("TYP", 'N', 1), F("OR_MODUS", 'N', 1) },
				t => filiale(t, "001", "Versand GmbH"), t => filiale(t, "002", "Filiale Altona"));
			// Article 001234 in size group 5, with two pieces of size 3 in branch 002.
			using (DBDatei art = new DBDatei("ARTIKEL"))
			{
				art.appendBlank();
				art.Put("IARTNR", "001234");
				art.Put("ARTIKEL_NR", "4711-01");
				art.Put("GROESS", 5);
				art.flush();
			}
			using (DBDatei bestand = new DBDatei("ARTDAT"))
			{
				bestand.appendBlank();
				bestand.Put("IARTNR", "001234");
				bestand.Put("FILIALE", "002");
				bestand.Put("BGR3", 2);
				bestand.flush();
			}
			// Makes 002 the transfer branch for shop 001's position 001.
			using (DBDatei f2s = new DBDatei("VS_F2S"))
			{
				f2s.appendBlank();
				f2s.Put("ISHOPNR", "001");
				f2s.Put("POS", "001");
				f2s.Put("FILIALE", "002");
				f2s.flush();
			}
			// Copies the first position as positions 2 and 3, one piece each.
			Action<System.Collections.Generic.List<AI_VersandBestellung.STRUC_DOKUMENT_POS>> dreiPositionen = positionen =>
			{
				for (int i = 2; i <= 3; i++)
				{
					AI_VersandBestellung.STRUC_DOKUMENT_POS p = positionen[0].DeepCopy();
					p.iPos = i;
					positionen.Add(p);
				}
			};
			long lBestNr = Bestelle(1, (kopf, pos) => { kopf.iVersandkosten = 10; pos.strFiliale = "001"; }, dreiPositionen);
			string strBestNr = lBestNr.ToString("D10");
			HisSqlLib.HisConnection con = DzvDatenbank();
			// All three DZV settings are process-wide; they are saved here and restored in
			// finally.
			int iModus = AI_VersandParam.DZV.Modus, iRechnung = AI_VersandParam.DZV.RechnungVersenden, iLieferschein = AI_VersandParam.DZV.LieferscheinVersenden;
			AI_VersandParam.DZV.Modus = AI_VersandParam.DZV.ModusTypBestellungDezentral;
			AI_VersandParam.DZV.RechnungVersenden = 1;
			AI_VersandParam.DZV.LieferscheinVersenden = 1;
			global::MiroRo.IPC.IPCServer ipc = new global::MiroRo.IPC.IPCServer();
			// annehmen builds an acceptance of one piece per listed position. keine builds a
			// refusal of one position with nothing delivered.
			Func<int[], global::HisCloudLib.DZV.AnfrageBestellungAnnehmen> annehmen = pos => new global::HisCloudLib.DZV.AnfrageBestellungAnnehmen { bestellnummer = lBestNr.ToString(),
				positionen = pos.Select(p => new global::HisCloudLib.DZV.AnnahmePosition { position = p, mengesoll = 1, mengeist = 1 }).ToList() };
			Func<int, System.Collections.Generic.List<global::HisCloudLib.DZV.StornoPosition>> keine = p =>
				new System.Collections.Generic.List<global::HisCloudLib.DZV.StornoPosition> { new global::HisCloudLib.DZV.StornoPosition { position = p, mengesoll = 1, mengeist = 0 } };
			// Counts positions joined to their order, and each use appends its own condition.
			string strPositionen = "SELECT COUNT(*) FROM bestellpositionen JOIN bestellungen ON bestellungen.id = bestellpositionen.bestellung WHERE ";
			try
			{
				using (StarteCarrier())
				{
					// The request to branch 001.
					foreach (string strPos in new[] { "001", "002", "003" })
						Assert.True(AI_VersandBestellungCS.DZVinitPos(strBestNr, strPos));
					// Initialising the three positions files them all under branch 001.
					Assert.Equal(3L, Zahl(con, strPositionen + "masterfiliale = '001'"));

					// 001 accepts position 1, turns down 2 and cancels 3: both go to 002.
					Assert.Equal(global::HisCloudLib.Basis.Errorcode.ALL_OK, ipc.setDZVHisBestellungAnnehmen(annehmen(new[] { 1 })));
					// Refusal and cancellation both answer iTypConvert_Done.
					Assert.Equal(global::HisCloudLib.Basis.Errorcode.iTypConvert_Done, ipc.setDZVHisBestellungAblehnen(new global::HisCloudLib.DZV.AnfrageBestellungAblehnen { bestellnummer = lBestNr.ToString(), positionen = keine(2) }));
					Assert.Equal(global::HisCloudLib.Basis.Errorcode.iTypConvert_Done, ipc.setDZVHisBestellungStornieren(new global::HisCloudLib.DZV.AnfrageBestellungStornieren { bestellnummer = lBestNr.ToString(), positionen = keine(3) }));
					// 001's two refused rows are marked, and two new open rows are filed under
					// branch 002.
					Assert.Equal(2L, Zahl(con, strPositionen + "masterfiliale = '001' AND pos_abgelehnt IS NOT NULL"));
					Assert.Equal(2L, Zahl(con, strPositionen + "masterfiliale = '002' AND pos_abgelehnt IS NULL"));

					// 002 accepts both: every position is answered, the papers are released.
					Assert.Equal(global::HisCloudLib.Basis.Errorcode.ALL_OK, ipc.setDZVHisBestellungAnnehmen(annehmen(new[] { 2, 3 })));
					// Accepted position 1 at 001 and positions 2 and 3 at 002 make three rows
					// ready for papers.
					Assert.Equal(3L, Zahl(con, strPositionen + "pos_dokumentebereit IS NOT NULL"));

					// Each branch fetches its delivery note and label; fetched papers count as shipped.
					foreach (string strFil in new[] { "001", "002" })
					{
						// The query expects one order row per branch and returns its ID.
						long lId = Zahl(con, "SELECT id FROM bestellungen WHERE masterfiliale = '" + strFil + "'");
						global::HisCloudLib.Versand.DZVVersandPapiere papiere = ipc.DZVHisBestellungHoleDokumente(new global::HisCloudLib.DZV.AnfrageDokumente { id = lId.ToString() });
						Assert.StartsWith("%PDF", File.ReadAllText(papiere.m_strPDFLieferschein));
						Assert.StartsWith("%PDF", File.ReadAllText(papiere.m_strPDFLabel));
						// The one invoice goes with the papers of the branch whose position leads it.
						if (strFil == "001")
							Assert.True(papiere.m_bOK);
					}
					// Fetching the papers marks all three answered positions as printed and
					// delivered.
					Assert.Equal(3L, Zahl(con, strPositionen + "pos_gedruckt IS NOT NULL AND pos_ausgeliefert IS NOT NULL"));
					using (DBDatei bdzv = new DBDatei("VSP_BDZV"))
						for (bdzv.HISTop(); !bdzv.eof(); bdzv.HISSkip())
							Assert.Equal((int)AI_VersandBestellung.DZV_STATUS.VERSANDT, bdzv.GetInt("STATUS"));

					// By invoice, beside the IPC server: the positions of a next order go with it in one batch.
					new global::MiroRo.IPC.IPCStartServer("//127.0.0.1:" + FreierPort() + "/POSXChange");
					AI_VersandParam.DZV.Modus = AI_VersandParam.DZV.ModusTypRechnung;
					long lBestNr2 = Bestelle(1, (kopf, pos) => { kopf.strNummer = "812346"; pos.strFiliale = "001"; }, dreiPositionen);
					string strRechNr;
					Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr2.ToString("D10"), out strRechNr, false, false, null));
					Assert.True(AI_VersandBestellungCS.DZVinsertSatz(lBestNr2.ToString("D10"), strRechNr, false));
					// int.Parse drops the leading zeros of the invoice number, e.g. 0000000002
					// becomes 2. All three positions must carry order and invoice.
					Assert.Equal(3L, Zahl(con, strPositionen + "bestellnummer = " + lBestNr2 + " AND rechnungsnummer = " + int.Parse(strRechNr)));
				}
			}
			finally
			{
				AI_VersandParam.DZV.Modus = iModus;
				AI_VersandParam.DZV.RechnungVersenden = iRechnung;
				AI_VersandParam.DZV.LieferscheinVersenden = iLieferschein;
				con.close();
			}
		}

		[Fact]
		public void DzvFehlercodeKommtUeberDenIPCBeimAufruferAn()
		{
			// Without the central database (no netz.ini) a branch's rejection answers 101 over NetTcp.
			string strAdresse = "//127.0.0.1:" + FreierPort() + "/POSXChange";
			new global::MiroRo.IPC.IPCStartServer(strAdresse);
			long lBestNr = Bestelle(1, (kopf, pos) => pos.strFiliale = "001");
			int iModus = AI_VersandParam.DZV.Modus;
			AI_VersandParam.DZV.Modus = AI_VersandParam.DZV.ModusTypBestellungDezentral;
			try
			{
				// The client reaches the server at the same address and gets the error code back
				// unchanged. The position list is empty.
				Assert.Equal(global::HisCloudLib.Basis.Errorcode.ER_VERSAND_ABLEHNEN_DB, new global::MiroRo.IPC.ICPClient(strAdresse).setDZVHisBestellungAblehnen(new global::HisCloudLib.DZV.AnfrageBestellungAblehnen
					{ bestellnummer = lBestNr.ToString(), positionen = new System.Collections.Generic.List<global::HisCloudLib.DZV.StornoPosition>() }));
			}
			finally
			{
				AI_VersandParam.DZV.Modus = iModus;
			}
		}

		[Fact]
		public void DzvPapiereOhneBekanntenDatenbankServerSindNichtOK()
		{
			// The papers lie ready in the folder, but the connector's database server is not in the
			// server list: the positions cannot be marked printed, so the answer is no success.
			string strPapiere = Path.Combine(m_strOrdner, "papiere");
			Directory.CreateDirectory(strPapiere);
			File.WriteAllText(Path.Combine(strPapiere, "rechnung.pdf"), "%PDF");
			File.WriteAllText(Path.Combine(strPapiere, "label.pdf"), "%PDF");
			// The connector INI names MariaDB2, while hissql.ini lists only MariaDB1, and its
			// section points the papers at the prepared folder.
			File.WriteAllText(m_strDbf + "USER/HisCloudConnectorWin.ini", "[AI_VersandBestellungCS_DummySZ]\r\nDZVholeDokumente=1\r\nDZVholeDokumente_Verzeichnis=" + strPapiere +
				"\r\nDZVholeDokumente_PDFRechnung=rechnung.pdf\r\nDZVholeDokumente_PDFLabel=label.pdf\r\n[Connection]\r\ndbserver=MariaDB2\r\n");
			File.WriteAllText(Path.Combine(m_strOrdner, "netz.ini"), "[ini]\r\nglobal=" + Path.Combine(m_strOrdner, "hissql.ini") + "\r\n");
			File.WriteAllText(Path.Combine(m_strOrdner, "hissql.ini"), "[SQLServer]\r\nServerList=MariaDB1\r\n[MariaDB1]\r\nDBTyp=2\r\n");

			global::HisCloudLib.Versand.DZVVersandPapiere papiere = new global::MiroRo.IPC.IPCServer().DZVHisBestellungHoleDokumente(new global::HisCloudLib.DZV.AnfrageDokumente { id = "1" });

			// The label path is built from that folder and file name, even though the answer is
			// not OK.
			Assert.Equal(Path.Combine(strPapiere, "label.pdf"), papiere.m_strPDFLabel);
			Assert.False(papiere.m_bOK);
		}

		[Fact]
		public void RechnungWirdGeruestetUndGebucht()
		{
			using (DBDatei art = new DBDatei("ARTIKEL"))
			{
				art.appendBlank();
				art.Put("IARTNR", "001234");
				art.Put("ARTIKEL_NR", "4711-01");
				art.Put("GROESS", 5);
				art.flush();
			}
			// Size group 5 gives size position 3 the label 38, which the picking position shows.
			using (DBDatei gr = new DBDatei("GROESSEN"))
			{
				gr.appendBlank();
				gr.Put("GG", 5);
				gr.Put("GR3", "38");
				gr.flush();
			}
			// The picking station of this workstation.
			File.WriteAllText(m_strDbf + "ARBPLATZ/global.ini", "[Einstellungen]\r\nStation=3\r\n");
			long lBestNr = Bestelle(1);
			string strRechNr;
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));

			using (AI_VersandRuest ruest = new AI_VersandRuest(global::MiroRo.Misc.AI_Einstellungen.Station))
			{
				// An empty storage location and an empty filter yield exactly one position, the
				// invoice's single piece.
				global::MiroRo.Umlagern.AI_UmlRuest.structRuestPos pos = Assert.Single(ruest.holeLaufzettel(new global::MiroRo.Artikel.AI_Artikel.STRUCT_Lagerort(), ""));
				Assert.Equal(strRechNr, pos.m_strRechNr);
				Assert.Equal("38", pos.m_strGrBez.Trim());
				// Assigning cart W01 turns the slip into an existing one, which booking then
				// clears.
				Assert.True(ruest.setWagen("W01"));
				Assert.Equal(strRechNr, Assert.Single(ruest.holeVorhandenenLaufzettel()).m_strRechNr);
				Assert.True(ruest.buche());
				Assert.Empty(ruest.holeVorhandenenLaufzettel());
			}
			using (AI_VersandBestellung best = new AI_VersandBestellung(lBestNr.ToString("D10")))
				Assert.Equal(AI_VersandBestellung.STATUS_RUEST_ZU_DRUCKEN, best.getRechnung(strRechNr).m_iRuestStatus);
		}

		[Fact]
		public void Sm24BelegeTragenDieSendungsnummerEin()
		{
			long lBestNr = Bestelle(1);
			string strRechNr;
			Assert.True(AI_VersandBestellungCS.erzeugeRechnung(lBestNr.ToString("D10"), out strRechNr, false, false, null));
			string strImport = Path.Combine(m_strOrdner, "sm24");
			Directory.CreateDirectory(strImport);
			// The application INI names the folder from which SM24ImportXMLBelege reads.
			File.WriteAllText(AppIni, "[cyvimex]\r\nSportMarkenImport=" + strImport + "\r\n");
			// orderheadid is the invoice number as an integer, and the document carries one
			// tracking ID and one delivered piece.
			File.WriteAllText(Path.Combine(strImport, "Belege1.xml"), "<?xml version=\"1.0\"?><docdata><doc><head><orderheadid>" + int.Parse(strRechNr) +
				"</orderheadid><doctype>Bestellung</doctype><docsource>cyvimex</docsource><doctrackingids><item><trackingid>00340434161094042557</trackingid>" +
				"<shipper>DHL</shipper></item></doctrackingids></head><positions><position><webshoporderposid>1</webshoporderposid><sizes><size>" +
				"<count_delivered>1</count_delivered><count_returned>0</count_returned></size><count>1</count></sizes></position></positions></doc></docdata>");

			AI_VersandBestellungCS.SM24ImportXMLBelege("7");

			// A processed file moves to the verarbeitet subfolder, where its name may gain a
			// prefix.
			Assert.Single(Directory.GetFiles(Path.Combine(strImport, "verarbeitet"), "*Belege1.xml"));
			using (AI_VersandBestellung best = new AI_VersandBestellung(lBestNr.ToString("D10")))
				Assert.Equal(new[] { "00340434161094042557" }, best.getRechnung(strRechNr).m_slVersandLabelIDs.Keys);
		}

		[Fact]
		public void MeldezaExportSchreibtDieBestellungAlsXml()
		{
			using (DBDatei art = new DBDatei("ARTIKEL"))
			{
				art.appendBlank();
				art.Put("IARTNR", "001234");
				art.Put("ARTIKEL_NR", "4711-01");
				art.Put("GROESS", 5);
				// Supplier 00042 matches LIEFERER number 42, whose name fills the empty text.
				art.Put("LIEFERANT", "00042");
				art.flush();
			}
			using (DBDatei gr = new DBDatei("GROESSEN"))
			{
				gr.appendBlank();
				gr.Put("GG", 5);
				gr.Put("GR3", "38");
				gr.flush();
			}
			using (DBDatei lief = new DBDatei("LIEFERER"))
			{
				lief.appendBlank();
				lief.Put("NUMMER", 42);
				lief.Put("NAME1", "Schuhfabrik Pirmasens");
				lief.flush();
			}
			using (DBDatei ean = new DBDatei("EAN_CODE"))
			{
				ean.appendBlank();
				ean.Put("IARTNR", "001234");
				// The EAN row uses size position 3 written with two digits.
				ean.Put("GROESSE", "03");
				ean.Put("CODE", "4006381333931");
				ean.flush();
			}
			// Without an article text the supplier's name names the line.
			long lBestNr = Bestelle(2, (kopf, pos) => { pos.strBezeichnung = ""; pos.dRed_Preis = 59.95; });
			string strZiel = Path.Combine(m_strOrdner, "meldeza");
			// MappingZahlarten maps the invoice payment kind to 7, which appears as zahlart.
			File.WriteAllText(AppIni, "[HIS::ERP_ExportBestellXML]\r\nPfad=" + strZiel + "\r\nMappingZahlarten=" + AI_VersandBestellung.ZAHLART_RECHNUNG + ":7\r\n");

			int iBest = 0, iPos = 0;
			// Both counters return by ref: one order with one position exported.
			AI_VersandBestellungCS.MELDEZAExportXMLBestellung(null, ref iBest, ref iPos);

			Assert.Equal(1, iBest);
			Assert.Equal(1, iPos);
			System.Xml.XmlDocument xml = new System.Xml.XmlDocument();
			xml.Load(Path.Combine(strZiel, "order_" + lBestNr.ToString("D10") + ".xml"));
			Assert.Equal(lBestNr.ToString(), xml.SelectSingleNode("//orderhead/orders_id").InnerText);
			Assert.Equal("7", xml.SelectSingleNode("//orderhead/zahlart").InnerText);
			Assert.Equal("Köln", xml.SelectSingleNode("//orderhead/customers_city").InnerText);
			Assert.Equal("Bemerkung: Bitte beim Nachbarn abgeben", xml.SelectSingleNode("//orderhead/comments").InnerText);
			System.Xml.XmlNode pos1 = xml.SelectSingleNode("//orderpositions/*");
			Assert.Equal("4006381333931", pos1.SelectSingleNode("ean").InnerText);
			Assert.Equal("38", pos1.SelectSingleNode("sizename").InnerText);
			Assert.Equal("Schuhfabrik Pirmasens / Gr 38", pos1.SelectSingleNode("name").InnerText);
			Assert.Equal("2", pos1.SelectSingleNode("count").InnerText);
			Assert.Equal("119.9", pos1.SelectSingleNode("final_price").InnerText);
		}

		[Fact]
		public void UnbekannteBestellnummerLaedtNichts()
		{
			Bestelle(1);
			// An unknown order number loads nothing: not persistent, no order through an unknown
			// invoice, and an empty order number.
			using (AI_VersandBestellung best = new AI_VersandBestellung("0019999999"))
			{
				Assert.False(best.IstPersistent());
				Assert.False(best.loadWithRechNr("0000000042"));
				Assert.Equal("", best.getBestNr());
			}
			Assert.False(AI_VersandBestellung.sendeStatusMeldungShipped("0019999999", false));

			// An order for a customer the table does not know keeps it as a shop customer.
			AI_VersandBestellung.STRUC_DOKUMENT kopf = new AI_VersandBestellung.STRUC_DOKUMENT();
			kopf.strNummer = "812399";
			kopf.dtDatum = new DateTime(2024, 3, 5);
			AI_VersandBestellung.STRUC_DOKUMENT_POS pos = new AI_VersandBestellung.STRUC_DOKUMENT_POS();
			pos.strIartNr = "1234";
			pos.iGroePos = 3;
			pos.iMenge = 1;
			pos.iStatus = AI_VersandBestellung.STATUS_BESTPOS_LIEFERBAR;
			// Customer 999 of tenant 01 is not in KUNDEN. The order still becomes 10000002, the
			// one after Bestelle's.
			using (AI_Kunde kunde = new AI_Kunde("01", "999"))
				Assert.Equal(10000002L, AI_VersandBestellung.insert(7, kunde, new AI_Kunde.STRUCT_BV(), 1, kopf, new[] { pos }, null));
			using (DBDatei vsKunden = new DBDatei("VSKUNDEN"))
			{
				// The shop customer is expected in VSKUNDEN under the padded order number.
				vsKunden.select("VSKUNBNR");
				Assert.Equal(0, vsKunden.HISSeek("0010000002"));
			}
		}

		[Fact]
		public void ZahlartBehaeltIhreKontenUndVersandartIhrGewicht()
		{
			// The revenue and cost accounts of a payment kind are saved and read back.
			AI_VersandParam.Zahlart rechnung = AI_VersandParam.getZahlarten(false, false).First(z => z.m_iID == AI_VersandParam.Zahlart.RECHNUNG);
			rechnung.m_strFibuErloes = "8400";
			rechnung.m_strFibuKost = "100";
			// Stores the changed revenue and cost accounts, then reads the payment kinds again to
			// check them.
			Assert.True(AI_VersandParam.setZahlarten(new[] { rechnung }));
			rechnung = AI_VersandParam.getZahlarten(false, false).First(z => z.m_iID == AI_VersandParam.Zahlart.RECHNUNG);
			Assert.Equal("8400", rechnung.m_strFibuErloes);
			Assert.Equal("100", rechnung.m_strFibuKost);

			// A default weight of 2.5 kg keeps its decimals for DPD.
			using (DBDatei art = new DBDatei("VS_ARTEN"))
			{
				art.HISTop();
				// Changes the constructor's shipping kind 000000, the only row in VS_ARTEN.
				art.Put("DHLGEWICHT", 2.5);
				art.flush();
			}
			Assert.Equal(2.5, AI_VersandParam.getVersandart(0).m_dDPDGewicht);
			// The weight keeps its decimals both through the single read and in the list, and
			// Single confirms there is just one kind.
			Assert.Equal(2.5, AI_VersandParam.getVersandarten(false, false).Single().m_dDPDGewicht);
		}
	}
}
