using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using HisCloudLib.MobileApp;
using MiroRo.MobileApp;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// J30: the mobile-app backend for one app user, configured in HISPellenoRetailMobile.ini: its
	/// services, a photo taken by the app stored as the article's picture, the picture query
	/// (the thumbnail comes from mkstamp.exe, a Windows program outside the repository), the QR
	/// setup code.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class MobileAppTests : JobOrdner
	{
		[Fact]
		public void AppSiehtIhreDiensteUndLaedtEinArtikelbildHoch()
		{
			string strBildpool = Path.Combine(m_strOrdner, "bildpool");
			Directory.CreateDirectory(strBildpool);
			File.WriteAllText(m_strDbf + "HISPellenoRetailMobile.ini", "[MobileApp_Einstellungen]\r\nArtikelFilialanzeige=0\r\nUmsatzFilialanzeige=1\r\nUmsatzFilialgruppe=Nord\r\n"
				+ "[MobileApp_Einstellungen_1]\r\nNotiz=Verkauf Linz\r\n[MobileApp_Bilderupload]\r\nBildpool=" + strBildpool + "\r\nModus=0\r\n");
			Dictio("ARTIKEL", "ARTIKEL", "IARTNR");
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10) }, t => t.Put("NUMMER", "001"), t => t.Put("NUMMER", "003"));
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("BILD", 'L', 1) }, t => { t.Put("IARTNR", "123456"); t.Put("BILD", false); });

			Antwort_Anfrage_APPSTATUS status;
			Assert.True(AI_MobileApp.holeServices("App-001", new Anfrage_APPSTATUS { language = "en" }, out status));
			Assert.Equal("Verkauf Linz", status.displayname);
			Assert.Equal(new[] { "ARTIKEL:True", "UMSATZ:False", "BILDERUPLOAD:True", "WALKTALK:False" }, status.services.Select(s => s.service + ":" + s.success));
			Assert.StartsWith("Access denied", status.services[1].message);

			string strFoto = Convert.ToBase64String(new byte[] { 0xFF, 0xD8, 0xFF, 0xE0, 1, 2, 3 });
			Antwort_Anfrage_BILDERUPLOAD upload;
			AI_MobileApp.Bilderupload("App-001", new Anfrage_BILDERUPLOAD { bilder = new List<Anfrage_BILDERUPLOAD_Bild> {
				new Anfrage_BILDERUPLOAD_Bild { nrmodus = "internartnr", nr = "123456", dateiname = "IMG_1.jpg", image = strFoto },
				new Anfrage_BILDERUPLOAD_Bild { nrmodus = "internartnr", nr = "654321", dateiname = "IMG_2.jpg", image = strFoto } } }, out upload);
			Assert.Equal(new[] { true, false }, upload.bilder.Select(b => b.success));
			Assert.Equal("Nr unbekannt", upload.bilder[1].message);
			Assert.Equal(Convert.FromBase64String(strFoto), File.ReadAllBytes(Path.Combine(m_strDbf, "123", "123456.JPG")));
			Assert.True(File.Exists(Path.Combine(strBildpool, "IMG_2.jpg")));
			using (DBDatei artikel = new DBDatei("ARTIKEL"))
			{
				artikel.go(1);
				Assert.True(artikel.GetBool("BILD"));
			}

			// the picture query has mkstamp.exe make the thumbnail from a list file; without the
			// program no thumbnail comes back and the list stays
			Antwort_Anfrage_BILDER bild;
			AI_MobileApp.holeArtikelbild("App-001", new Anfrage_BILDER { bildnr = "123456" }, out bild);
			Assert.Equal("", bild.image);
			Assert.Equal("@LISTE\n123456\n", File.ReadAllText(Path.Combine(m_strDbf, "mkstamp_123456.txt")).Replace("\r\n", "\n"));

			// the setup code the app scans: a QR image named after the user and the note
			string strQR = new AI_MobileApp_AppSettings(1).createQRCode("YOUR_SYS_ID", "YOUR_SYS_KEY", m_strOrdner);
			Assert.Equal(Path.Combine(m_strOrdner, "App-001_Verkauf Linz.jpg"), strQR);
			using (System.Drawing.Image qr = System.Drawing.Image.FromFile(strQR))
				Assert.True(qr.Width > 100 && qr.Width == qr.Height);
		}
	}
}
