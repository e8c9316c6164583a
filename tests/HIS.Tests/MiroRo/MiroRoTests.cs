using System;
using System.IO;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// MiroRo joined to its data: a data folder in temp made the working directory (netz.mem,
	/// tables written through 003, the global INI), the cached collections dropped before and after.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class MiroRoTests : JobOrdner
	{
		[Fact]
		public void FilialeWirdAusDerFilialtabelleGelesen()
		{
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("ORT", 'C', 30), F("TYP", 'N', 1) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("ORT", "Linz"); },
				t => { t.Put("NUMMER", "003"); t.Put("NAME1", "Filiale Wels"); t.Put("ORT", "Wels"); t.Put("TYP", 1); });

			using (AI_Filiale fil = AI_Filiale.getObject(3))
			{
				Assert.True(fil.isValid());
				Assert.Equal("003", fil.getNummer());
				Assert.Equal("Filiale Wels", fil.getName1());
				Assert.Equal("Wels", fil.getOrt());
				Assert.Equal(AI_Filiale.enumFILIALTYP.ONLINE, fil.getFilTyp());
			}
			Assert.False(AI_Filiale.getObject(9).isValid());
		}

		[Fact]
		public void LaufwerkWirdNachDerGlobalenIniAufDenNetzwerkpfadAbgebildet()
		{
			File.WriteAllText(m_strDbf + "global.ini", "[LaufwerkMapping]\r\nUNCPfadD=\\\\host\\share\r\n");

			Assert.Equal("\\\\host\\share\\Bilder\\Neu\\", AI_Einstellungen.getUNCPfadVerzeichnis("d:\\Bilder\\Neu", true));
			Assert.Equal("E:\\Daten\\", AI_Einstellungen.getUNCPfadVerzeichnis("E:\\Daten", true));
		}
	}
}
