/*
 * Loads an in-process B2B service with one login and one article of two sizes, writes that
 * service's URL into the global INI, and queries stock through AlrovanB2BBestellung. The service
 * records every requested EAN in Requests. That lets the test confirm that both the successful
 * query and the rejected login reached it, in call order.
 */
using System.IO;
using System.Net;
using System.Xml.Linq;
using B2BServer;
using MiroRo.B2BBestellung;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The supplier's stock query (SOAP over HTTPS) against the B2B stand-in on 127.0.0.1,
	/// whose address [AlrovanB2BBestellung] URL in the global INI names.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class B2BTests : JobOrdner
	{
		private readonly AlrovanService m_Service = new AlrovanService(0);

		public B2BTests()
		{
			m_Service.Load(XElement.Parse(@"<b2b><login gln='4000001000005' user='his' password='geheim'/>
				<item id='62.300.17' ean='4055000000000'>
					<size ean='4055000000017' size='38' onstock='4' inproduction='0' date=''/>
					<size ean='4055000000024' size='39' onstock='0' inproduction='6' date='2025-03-01'/>
				</item></b2b>"));
			// The client takes the service address from this INI section, so the file must be
			// written before the first AlrovanB2BBestellung call in a test.
			File.WriteAllText(m_strDbf + "global.ini", "[AlrovanB2BBestellung]\r\nURL=" + m_Service.Url + "\r\n");
			// trusts the stand-in's loopback certificate, as the carrier tests do
			ServicePointManager.ServerCertificateValidationCallback = (s, c, ch, e) => s is HttpWebRequest r && r.RequestUri.IsLoopback;
		}

		public override void Dispose()
		{
			m_Service.Dispose();
			base.Dispose();
		}

		[Fact]
		public void BestandJeGroesseKommtVomLieferanten()
		{
			using (AlrovanB2BBestellung b2b = new AlrovanB2BBestellung())
			{
				AlrovanB2BBestellung.B2BBestandsInfo[] bestand;
				string strFehler;
				// The query is made with the EAN of size 39, but the answer lists both sizes of
				// the item in the order they were loaded. Return code 1 means success; strFehler
				// is passed as the assert message so that a failure shows the supplier's error
				// text.
				int rc = b2b.AlrovanB2BBestand("4055000000024", "his", "geheim", "4000001000005", out bestand, out strFehler);
				Assert.True(rc == 1, strFehler);
				Assert.Equal("", strFehler);
				Assert.Equal(2, bestand.Length);
				Assert.Equal("4055000000017", bestand[0].GTIN);
				Assert.Equal("38", bestand[0].Groesse);
				Assert.Equal(4, bestand[0].MengeLager);
				Assert.Equal(6, bestand[1].MengeProduktion);
				Assert.Equal("2025-03-01", bestand[1].Auslieferungstermin);

				// A wrong password makes the call return 0 with a null array and the error text
				// "ID: Login failed".
				Assert.Equal(0, b2b.AlrovanB2BBestand("4055000000017", "his", "falsch", "4000001000005", out bestand, out strFehler));
				Assert.Null(bestand);
				Assert.Equal("ID: Login failed", strFehler);
			}
			// Requests holds one EAN per call, including the call whose login failed.
			Assert.Equal(new[] { "4055000000024", "4055000000017" }, m_Service.Requests);
		}
	}
}
