/*
 * Imports article attributes from a CSV file, mapped by an ini file, and checks the changed
 * ARTIKEL records and the error protocol. The base constructor gets two ARTIKEL tags, and
 * resetStaticMember runs in both the constructor and Dispose, so no static import state carries
 * from one test to the next.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using MiroRo.ArtikelAttributeImport;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// Article attributes imported from a CSV file, the rows that fail in the error protocol.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ArtikelAttributeImportTests : JobDaten
	{
		public ArtikelAttributeImportTests() : base(Tag("ARTIKEL", "IARTNR", "IARTNR"), Tag("ARTIKEL", "ARTNR", "ARTIKEL_NR"))
		{
			AI_ArtikelAttributeImport.resetStaticMember();
			// Both articles start with colour 1. FARBEN knows only 1 "Schwarz" and 2 "Rot".
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("LIEF_NR", 'C', 20), F("FARBE", 'N', 3), F("GROESS", 'N', 3) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("FARBE", 1); },
				t => { t.Put("IARTNR", "000102"); t.Put("ARTIKEL_NR", "12345678902"); t.Put("FARBE", 1); });
			Tab("ARTATTRI", new[] { F("KENNUNG", 'N', 6), F("TEXT", 'C', 60), F("KURZ", 'C', 10), F("AKTIV", 'L', 1) },
				t => { t.Put("KENNUNG", 1003); t.Put("TEXT", "Farbe"); t.Put("AKTIV", true); },
				t => { t.Put("KENNUNG", 2001); t.Put("TEXT", "Fabrikartikelnr."); t.Put("AKTIV", true); });
			Tab("FARBEN", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30) },
				t => { t.Put("NUMMER", 1); t.Put("TEXT", "Schwarz"); }, t => { t.Put("NUMMER", 2); t.Put("TEXT", "Rot"); });
		}

		public override void Dispose()
		{
			AI_ArtikelAttributeImport.resetStaticMember();
			base.Dispose();
		}

		[Fact]
		public void AttributeWerdenAusCsvGesetztUndFehlerProtokolliert()
		{
			string strIni = Path.Combine(Ordner, "Attribute.ini");
			// Anzahl=3 names three attribute sections. The first maps the IArtNr column to the
			// article ID, and the two with Ersetzen=1 overwrite colour text and factory article
			// number.
			File.WriteAllText(strIni, "[Allgemein]\r\nHISAttribut_ArtikelID=HISIARTNR\r\nSpaltenmappingModus=0\r\nZeichensatz=UTF-8\r\nAnzahl=3\r\n" +
				"[Attribut001]\r\nHISAttribut=HISARTIKELID\r\nSpalteName=IArtNr\r\n" +
				"[Attribut002]\r\nHISAttribut=HISFARBE_TEXT\r\nSpalteName=Farbe\r\nErsetzen=1\r\n" +
				"[Attribut003]\r\nHISAttribut=HISFABRIKARTIKELNR\r\nSpalteName=Fabrikartikel\r\nErsetzen=1\r\n");
			string strCsv = Path.Combine(Ordner, "attribute.csv");
			// Row 101 uses the known colour "Rot". Row 102 uses "Lila", which FARBEN lacks.
			File.WriteAllText(strCsv, "IArtNr;Farbe;Fabrikartikel\r\n101;Rot;F-100\r\n102;Lila;F-200\r\n", Encoding.UTF8);

			SortedList<int, List<AI_ArtikelAttributeImport_Fehler>> fehler = null;
			AI_ArtikelAttributeImport.importArtikelAttribute(strCsv, strIni, false, ref fehler);
			AI_ArtikelAttributeImport.schreibeFehlerprotokollCSV(Ordner, new DateTime(2024, 5, 2, 8, 0, 0), ref fehler);

			// Article 000101 gets colour 2 ("Rot") and LIEF_NR F-100. Article 000102 keeps colour
			// 1 but still gets F-200, so one failing attribute does not stop the row's other
			// attributes.
			Assert.Equal(1, Zaehle("ARTIKEL", d => d.GetTrim("IARTNR") == "000101" && d.GetInt("FARBE") == 2 && d.GetTrim("LIEF_NR") == "F-100"));
			Assert.Equal(1, Zaehle("ARTIKEL", d => d.GetTrim("IARTNR") == "000102" && d.GetInt("FARBE") == 1 && d.GetTrim("LIEF_NR") == "F-200"));
			string[] protokoll = File.ReadAllLines(Path.Combine(Ordner, "Protokoll_ImportArtikelAttribute_20240502_080000.csv"), Encoding.Default);
			Assert.Equal(2, protokoll.Length);
			string[] zeile = protokoll[1].Split(';');
			Assert.Equal(new[] { "3", "102" }, zeile.Take(2));
			Assert.Equal("Lila", zeile[3]);
			Assert.StartsWith("Farbe", zeile[2]);
		}
	}
}
