/*
 * Tests how AI_MobileExport exports stock-take master data in three ways: as gzip XML files in a
 * folder, as one mail with the files attached to a local SMTP server, or as an FTP upload to a
 * local vsftpd that ImportInventur then fetches back. The constructor fills the job tables that
 * the export reads. Lies unzips and parses a written file so that the tests can check its
 * attributes. Each test creates its working folder under Ordner before exporting. The FTP test
 * starts the server process itself, waits for its port and kills it in a finally block.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;
using MailServer;
using MiroRo;
using MiroRo.Mobile;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The master data the MDE devices take to a stock-take, as gzip files, kept in a folder,
	/// mailed to the SMTP stand-in or put on vsftpd (both on 127.0.0.1), and the counts fetched back.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class MobileExportTests : JobDaten
	{
		/// <summary>
		/// The base class gets a single tag, on PREISGRP with the key expression IARTNR, and each
		/// Tab call below creates a table with fixed rows.
		/// </summary>
		public MobileExportTests() : base(Tag("PREISGRP", "PREISGRP", "IARTNR"))
		{
			Tab("SAISONS", new[] { F("NUMMER", 'C', 2), F("TEXT", 'C', 20), F("VON", 'C', 8), F("BIS", 'C', 8) },
				t => { t.Put("NUMMER", "24"); t.Put("TEXT", "Sommer 2024"); });
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("FIRMA", 'C', 2), F("NAME1", 'C', 30), F("NAME2", 'C', 30) },
				t => { t.Put("NUMMER", "001"); t.Put("FIRMA", "01"); t.Put("NAME1", "Zentrale"); });
			Tab("PERSONAL", new[] { F("NUMMER", 'C', 6), F("VORNAME", 'C', 20), F("NACHNAME", 'C', 20) },
				t => { t.Put("NUMMER", "000012"); t.Put("VORNAME", "Eva"); t.Put("NACHNAME", "Berg"); });
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("LIEFERANT", 'C', 5), F("BEZEICH", 'C', 30), F("GROESS", 'N', 4),
				F("FARBE", 'C', 3), F("SAISON", 'C', 2), F("FORM", 'C', 3), F("WEITE", 'C', 2), F("MATERIAL", 'C', 3), F("LIEF_NR", 'C', 20) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("BEZEICH", "Halbschuh"); t.Put("GROESS", 7); t.Put("SAISON", "24"); },
				t => { t.Put("IARTNR", "000102"); t.Put("ARTIKEL_NR", "12345678902"); t.Put("BEZEICH", "Stiefel"); t.Put("GROESS", 7); });
			// Only article 000101 has a price-group row. The 000103 row has no article and stays
			// out of the export, and 000102 with no row exports granf 0.
			Tab("PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRANF", 'N', 2), F("GREND", 'N', 2) },
				t => { t.Put("IARTNR", "000101"); t.Put("GRANF", 2); t.Put("GREND", 4); },
				t => { t.Put("IARTNR", "000103"); t.Put("GRANF", 1); t.Put("GREND", 3); });
			// Size grid 7 fills all four size columns, and both articles point to it through
			// GROESS.
			Tab("GROESSEN", new[] { F("NUMMER", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4) },
				t => { t.Put("NUMMER", 7); t.Put("TXT", "Damen"); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			Tab("EAN_CODE", new[] { F("EAN", 'C', 13), F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("AZ", 'C', 20) },
				t => { t.Put("EAN", "4006381333931"); t.Put("IARTNR", "000101"); t.Put("GROESSE", "03"); t.Put("AZ", "20240101"); });
		}

		/// <summary>
		/// The StreamReader picks the text encoding from a byte-order mark or defaults to UTF-8,
		/// ignoring the XML declaration. Disposing it also closes the GZipStream and the file.
		/// </summary>
		private XElement Lies(string strGz)
		{
			using (StreamReader r = new StreamReader(new GZipStream(File.OpenRead(strGz), CompressionMode.Decompress)))
				return XDocument.Load(r).Root;
		}

		[Fact]
		public void StammdatenFuerDieInventurWerdenAlsGzipGeschrieben()
		{
			string strTmp = Path.Combine(Ordner, "mde");
			Directory.CreateDirectory(strTmp);

			// With only a folder given, the export writes its files there and returns true on
			// success.
			Assert.True(new AI_MobileExport(strTmp).export4Inventur());

			XElement artikel = Lies(Path.Combine(strTmp, "artikel.xml.gz"));
			XElement[] a = artikel.Elements("artikel").ToArray();
			// Articles keep their table order, and only those present in ARTIKEL appear.
			Assert.Equal(new[] { "000101", "000102" }, a.Select(x => (string)x.Attribute("iartnr")));
			// The first article takes its upper size bound from its PREISGRP row, while the second
			// has no row and gets 0 as its lower bound.
			Assert.Equal("4", (string)a[0].Attribute("grend"));
			Assert.Equal("0", (string)a[1].Attribute("granf"));
			XElement gg = Lies(Path.Combine(strTmp, "groessen.xml.gz"));
			// The size file carries a maxgroesse element, and the grid's columns appear as
			// attributes under their upper-case field names.
			Assert.Equal("4", (string)gg.Element("maxgroesse").Attribute("groesse"));
			Assert.Equal("38", (string)gg.Element("groessen").Attribute("GR3"));
			XElement ean = Lies(Path.Combine(strTmp, "eancode.xml.gz")).Element("eancode");
			Assert.Equal("4006381333931", (string)ean.Attribute("ean"));
			// The AZ value stored in EAN_CODE is not carried over, so the attribute comes out
			// empty.
			Assert.Equal("", (string)ean.Attribute("az"));
			Assert.Equal("Berg", (string)Lies(Path.Combine(strTmp, "personal.xml.gz")).Element("personal").Attribute("nachname"));
			// The settings file is only checked for presence, not content.
			Assert.True(File.Exists(Path.Combine(strTmp, "hissettings.xml.gz")));
		}

		[Fact]
		public void StammdatenDateienLesenSichInIhrerErklaertenKodierung()
		{
			string strTmp = Path.Combine(Ordner, "mde");
			Directory.CreateDirectory(strTmp);

			Assert.True(new AI_MobileExport(strTmp).export4Inventur());

			// read from the bytes, as the device's parser reads them: the declaration names the encoding
			string[] dateien = Directory.GetFiles(strTmp, "*.xml.gz");
			// Seven files are expected, two more than the five opened by name in the first test.
			Assert.Equal(7, dateien.Length);
			// Loading straight from the GZipStream lets XDocument take the encoding from the
			// declaration, which fails if the bytes don't match it.
			foreach (string strGz in dateien)
				using (GZipStream gz = new GZipStream(File.OpenRead(strGz), CompressionMode.Decompress))
					Assert.Equal("root", XDocument.Load(gz).Root.Name.LocalName);
		}

		[Fact]
		public void StammdatenFuerDieInventurGehenPerMail()
		{
			string strTmp = Path.Combine(Ordner, "mde");
			Directory.CreateDirectory(strTmp);
			// Port 0 lets the server choose a port, read back through server.Port. The user name
			// and password match what the export logs in with below.
			using (SmtpServer server = new SmtpServer(0, null, "mde", "geheim"))
			{
				Assert.True(new AI_MobileExport("zentrale@example.org", "mde@example.org", "127.0.0.1", server.Port, "mde", "geheim", false, strTmp).export4Inventur());

				// All files go in a single mail to the one recipient, each as a named attachment.
				Mail mail = Assert.Single(server.Mails);
				Assert.Equal(new[] { "mde@example.org" }, mail.To);
				Assert.Equal("Stammdaten", mail.Header("Subject"));
				Assert.Contains("filename=artikel.xml.gz", mail.Data);
				Assert.Contains("filename=eancode.xml.gz", mail.Data);
			}
			// After mailing, the gzip files are removed from the working folder.
			Assert.Empty(Directory.GetFiles(strTmp));
		}

		[Fact]
		public void StammdatenGehenPerFtpUndZaehlungenKommenZurueck()
		{
			// The FTP root, an empty folder vsftpd needs as its secure_chroot_dir, the export's
			// working folder and the folder the counts come back into.
			string strRoot = Path.Combine(Ordner, "ftp"), strLeer = Path.Combine(Ordner, "leer"), strTmp = Path.Combine(Ordner, "mde"), strEingang = Path.Combine(Ordner, "eingang");
			foreach (string d in new[] { Path.Combine(strRoot, "mde"), strLeer, strTmp, strEingang })
				Directory.CreateDirectory(d);
			// The upload folder is handed to the ftp account so that anonymous sessions, which
			// vsftpd runs as that account, can write there.
			Process.Start("chown", "ftp \"" + Path.Combine(strRoot, "mde") + "\"").WaitForExit();
			int iPort = JobOrdner.FreierPort();
			string strConf = Path.Combine(Ordner, "vsftpd.conf");
			// background=NO keeps vsftpd in the foreground, so the started process is the server
			// that gets killed later. Passive mode is pinned to loopback and a fixed port range,
			// and the trailing empty string ends the file with a newline.
			File.WriteAllText(strConf, string.Join("\n", "listen=YES", "listen_ipv6=NO", "listen_address=127.0.0.1", "listen_port=" + iPort,
				"background=NO", "anonymous_enable=YES", "local_enable=NO", "no_anon_password=YES", "anon_root=" + strRoot, "write_enable=YES",
				"anon_upload_enable=YES", "anon_other_write_enable=YES", "anon_umask=022", "secure_chroot_dir=" + strLeer, "pasv_enable=YES",
				"pasv_address=127.0.0.1", "pasv_min_port=25040", "pasv_max_port=25049", "seccomp_sandbox=NO", "xferlog_enable=NO", "connect_from_port_20=NO", ""));
			// Error messages are not shown; on failure the text is read from getExceptionMsg
			// instead.
			AI_FTP.setShowErrorMsg(false);
			using (Process ftp = Process.Start(new ProcessStartInfo("/usr/sbin/vsftpd", strConf) { UseShellExecute = false, RedirectStandardError = true }))
			{
				try
				{
					// Polls up to 100 times at 100 ms, about ten seconds. If the port never opens,
					// the loop just ends and the export assertion fails.
					for (int i = 0; i < 100 && !Lauscht(iPort); i++)
						System.Threading.Thread.Sleep(100);
					AI_MobileExport mde = new AI_MobileExport("127.0.0.1", iPort, "anonymous", "his@", "/mde/", "/mde/", strTmp, true);

					// The assertion message carries AI_FTP's last exception text, so a failed
					// upload shows its cause.
					Assert.True(mde.export4Inventur("/mde/"), AI_FTP.getExceptionMsg());
					Assert.Contains("artikel.xml.gz", Directory.GetFiles(Path.Combine(strRoot, "mde")).Select(Path.GetFileName));
					// Downloads the .gz files from /mde/ into the incoming folder. LASTERROR
					// explains a false result.
					Assert.True(mde.ImportInventur(strEingang, "/mde/", false, ".gz"), mde.LASTERROR);
				}
				finally
				{
					// Kill runs even when an assertion throws, so vsftpd does not outlive the test
					// and keep its port.
					ftp.Kill();
					ftp.WaitForExit(5000);
				}
			}
			// All seven exported files came back through the server unchanged enough to parse.
			Assert.Equal(7, Directory.GetFiles(strEingang, "*.xml.gz").Length);
			Assert.Equal("Halbschuh", (string)Lies(Path.Combine(strEingang, "artikel.xml.gz")).Element("artikel").Attribute("bezeich"));
		}

		/// <summary>
		/// Returns true as soon as a TCP connection to the port succeeds and closes it at once.
		/// Only a SocketException counts as not listening; other exceptions propagate.
		/// </summary>
		private static bool Lauscht(int iPort)
		{
			try { using (new System.Net.Sockets.TcpClient("127.0.0.1", iPort)) return true; }
			catch (System.Net.Sockets.SocketException) { return false; }
		}
	}
}
