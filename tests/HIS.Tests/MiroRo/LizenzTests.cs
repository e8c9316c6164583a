/*
 * Checks that licence activation and the mobile-app licence refuse what no valid entry or setting
 * covers, using INI files written into the DBF folder.
 */
using System.Collections.Generic;
using System.IO;
using MiroRo;
using MiroRo.Lizenz;
using MiroRo.MobileApp;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The licence checks stay in force; no key is made, so what is not licensed is refused.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class LizenzTests : JobOrdner
	{
		[Fact]
		public void ModulOhneAktivierteEinstellungenBleibtGesperrt()
		{
			string strIni = m_strDbf + "HisSql.ini";
			// The POSXChange entry is encrypted with a different key, so activation with it fails.
			File.WriteAllText(strIni, "[Lizenz]\r\nPOSXChange=" + QuaneNex.Verschluesselung("003#####", "anderer Schluessel") + "\r\n");
			SortedList<int, AI_Lizenz.AI_LizenzParameter> parameter = new SortedList<int, AI_Lizenz.AI_LizenzParameter> { { 1, new AI_Lizenz.AI_LizenzParameter("Kassen", 8) } };

			Assert.False(AI_Lizenz.LizenzAktivierung("POSXChange", strIni, "Lizenz", "POSXChange", "", parameter, new SortedList<string, string> { { "Kassen", "003" } }));
			// Asking for an entry the INI lacks is refused too, and the check writes no such entry
			// into the file.
			Assert.False(AI_Lizenz.LizenzAktivierung("POSXChange", strIni, "Lizenz", "Fehlt", "", parameter, new SortedList<string, string> { { "Kassen", "003" } }));
			Assert.DoesNotContain("Fehlt", File.ReadAllText(strIni));
		}

		[Fact]
		public void AppLizenzWirdAufEinemZweitenGeraetAbgelehnt()
		{
			File.WriteAllText(m_strDbf + "HISPellenoRetailMobile.ini", "[MobileApp_Lizenz]\r\nAnzahl=1\r\n"
				+ "[MobileApp_Einstellungen_1]\r\nPassword=apfel\r\nDevice=Geraet-A\r\nAppVersion=2.1.0\r\n"
				+ "[MobileApp_Einstellungen_2]\r\nPassword=birne\r\n");
			AI_MobileApp_LizenzSettings lizenz = new AI_MobileApp_LizenzSettings();
			string strMeldung = "";

			// User 1 is bound to Geraet-A, so a request from another device is refused with a
			// message naming the bound device.
			Assert.False(lizenz.pruefeLizenz("App-001", "apfel", "RetailMobile Geraet-B", "2.1.0", ref strMeldung));
			Assert.Contains("Geraet-A", strMeldung);
			Assert.False(lizenz.pruefeLizenz("App-002", "birne", "Geraet-C", "2.1.0", ref strMeldung));
			Assert.StartsWith("Ungültiger Benutzer", strMeldung);
			// The right device with the wrong password is refused as well.
			Assert.False(lizenz.pruefeLizenz("App-001", "falsch", "Geraet-A", "2.1.0", ref strMeldung));

			// The device "RetailMobile Geraet-A" is accepted, while the stored Device stays
			// "Geraet-A".
			Assert.True(lizenz.pruefeLizenz("App-001", "apfel", "RetailMobile Geraet-A", "2.1.0", ref strMeldung));
			Assert.Equal("Geraet-A", new AI_MobileApp_AppSettings(1).Device);
		}
	}
}
