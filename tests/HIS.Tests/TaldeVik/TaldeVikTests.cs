/*
 * Tests the TaldeVik table layer (DBDatei, DBMem, DBCode) against tables that each test builds in
 * a new temp folder, using the helpers in TestDaten. The constructor writes netz.mem, makes the
 * folder the working directory and creates an index dictionary plus an ARTIKEL table. Dispose
 * restores the old working directory and removes the folder. The tests cover writing and reading
 * each field type, index order against record order, deleted records, reusing a deleted record on
 * append, .MEM variables, text lookup and the log file.
 */
using System;
using System.IO;
using System.Linq;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.TaldeVik
{
	/// <summary>
	/// Each test builds a data folder in temp (netz.mem, DICTIO, tables) and makes it the working
	/// directory, where DBCode reads netz.mem; the collection keeps these tests from running side by
	/// side with others that change the working directory.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class TaldeVikTests : IDisposable
	{
		private readonly string m_strAlt = Environment.CurrentDirectory;
		private readonly string m_strOrdner;
		private readonly string m_strDbf;

		public TaldeVikTests()
		{
			string d = m_strOrdner = Path.Combine(Path.GetTempPath(), "taldevik-" + Guid.NewGuid().ToString("N"));
			// The trailing "/" lets table names be appended directly, as in m_strDbf + "DICTIO".
			m_strDbf = Path.Combine(d, "DBF") + "/";
			Directory.CreateDirectory(m_strDbf);
			SchreibeNetzMem(Path.Combine(d, "netz.mem"), m_strDbf);
			// This is set before any table is created, so every DBDatei opened afterwards finds
			// netz.mem in the working directory.
			Environment.CurrentDirectory = d;
			// The single DICTIO row defines index ARTIKEL1 on IARTNR for table ARTIKEL, which the
			// tests pick with select("ARTIKEL1").
			Tabelle(m_strDbf + "DICTIO", new[] { F("DATEI", 'C', 10), F("NAME", 'C', 10), F("EXPRESSION", 'C', 100), F("FILTER", 'C', 100), F("UNIQUE", 'L', 1), F("DESCENDING", 'L', 1) },
				t => { t.Put("DATEI", "ARTIKEL"); t.Put("NAME", "ARTIKEL1"); t.Put("EXPRESSION", "IARTNR"); });
			// Records are stored in the order 300, 100, 200, 200, so index order (100 first)
			// differs from record order (record 1 is 300). The duplicate 200 lets a seek land on a
			// second record once the first is deleted.
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("NAME", 'C', 20), F("MENGE", 'N', 6), F("PREIS", 'N', 10, 2), F("AKTIV", 'L', 1), F("DATUM", 'D', 8), F("INFO", 'M', 10), F("AZ", 'C', 4), F("AZDAT", 'C', 8) },
				t => t.Put("IARTNR", "300"), t => t.Put("IARTNR", "100"), t => t.Put("IARTNR", "200"), t => t.Put("IARTNR", "200"));
		}
		public void Dispose()
		{
			// The old directory is restored before the delete because, on Windows, a folder that
			// is the current directory cannot be removed.
			Environment.CurrentDirectory = m_strAlt;
			Directory.Delete(m_strOrdner, true);
		}

		[Fact]
		public void OeffnetNachNamenUndSchreibtUndLiestJedenFeldtyp()
		{
			using (DBDatei a = new DBDatei("ARTIKEL"))
			{
				Assert.True(a.isValid());
				Assert.Equal(0, a.select("ARTIKEL1"));
				Assert.Equal(0, a.HISSeek("300"));
				// HISLock must succeed before the writes. unlock and flush follow so the reads
				// below return the stored values.
				Assert.True(a.HISLock());
				a.Put("NAME", "Größe Müller");
				a.Put("MENGE", 42);
				a.Put("PREIS", 12.5);
				a.Put("AKTIV", true);
				a.PutDatum("DATUM", new DateTime(2024, 2, 29));
				a.Put("INFO", "Notiz über Ärger");
				a.unlock();
				a.flush();
				Assert.Equal("Größe Müller", a.GetTrim("NAME"));
				// GetStr returns the value padded to the full field width of 20, while GetTrim
				// drops the padding.
				Assert.Equal(20, a.GetStr("NAME").Length);
				Assert.Equal(42, a.GetInt("MENGE"));
				Assert.Equal(12.5, a.GetDouble("PREIS"));
				Assert.True(a.GetBool("AKTIV"));
				Assert.Equal(new DateTime(2024, 2, 29), a.GetDatum("DATUM"));
				// GetDatum4 gives the date as dd.MM.yyyy, with day first and dots between the
				// parts.
				Assert.Equal("29.02.2024", a.GetDatum4("DATUM"));
				Assert.Equal("Notiz über Ärger", a.GetStr("INFO"));
				a.close();
			}
			// The table holds OEM text: ü is byte 0x81 in code page 850.
			Assert.Contains((byte)0x81, File.ReadAllBytes(Directory.GetFiles(m_strDbf, "ARTIKEL.*", SearchOption.TopDirectoryOnly).First(f => f.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase))));
		}

		/// <summary>
		/// The four-argument OpenDatei with the DBF folder put in front opens for writing, as the
		/// shorter overloads do.
		/// </summary>
		[Fact]
		public void OpenDateiMitPfadvorgabeOeffnetZumSchreiben()
		{
			using (DBDatei a = new DBDatei())
			{
				// Records written through this handle are read back below through a new DBDatei,
				// which proves the write reached the file.
				Assert.Equal(0, a.OpenDatei("ARTIKEL", DBDatei.SHARED, false, true));
				a.HISTop();
				Assert.True(a.HISLock());
				a.Put("NAME", "geschrieben");
				a.unlock();
				a.flush();
				a.close();
			}
			using (DBDatei a = new DBDatei("ARTIKEL"))
			{
				a.HISTop();
				Assert.Equal("geschrieben", a.GetTrim("NAME"));
				a.close();
			}
		}

		[Fact]
		public void SeekUndSkipGehenUeberGeloeschteSaetze()
		{
			using (DBDatei a = new DBDatei("ARTIKEL"))
			{
				a.select("ARTIKEL1");
				// The plain seek finds the first of the two "200" records. After deleteRec marks
				// it, HISSeek passes over it and lands on the other one.
				Assert.Equal(0, a.seek("200"));
				int iErster = a.recNo();
				a.deleteRec();
				Assert.Equal(0, a.HISSeek("200"));
				Assert.NotEqual(iErster, a.recNo());
				Assert.False(a.deleted());
				Assert.Equal(0, a.HISTop());
				Assert.Equal("100", a.GetTrim("IARTNR"));
				Assert.Equal(0, a.HISSkip());
				Assert.NotEqual(iErster, a.recNo());
				Assert.Equal("200", a.GetTrim("IARTNR"));
				Assert.Equal(0, a.HISSkip());
				Assert.Equal("300", a.GetTrim("IARTNR"));
				// select() with no name drops the index, so HISTop moves to record 1 in file
				// order, the "300" row.
				a.select();
				Assert.Equal(0, a.HISTop());
				Assert.Equal(1, a.recNo());
				a.close();
			}
		}

		[Fact]
		public void NeuAppendNimmtDenGeloeschtenSatzWiederUndStempeltAZ()
		{
			using (DBDatei a = new DBDatei("ARTIKEL"))
			{
				a.select("ARTIKEL1");
				a.HISSeek("300");
				int iSatz = a.recNo();
				a.Put("NAME", "alt");
				// LoeschSatz marks the "300" record as deleted. NeuAppend then reuses that record:
				// the count stays 4, the record number is the same, and the old NAME is blanked.
				Assert.Equal(0, a.LoeschSatz());
				Assert.True(a.deleted());
				Assert.Equal(0, a.NeuAppend());
				Assert.Equal(4, a.recCount());
				Assert.Equal(iSatz, a.recNo());
				Assert.False(a.deleted());
				Assert.Equal("", a.GetTrim("NAME"));
				// AZDAT holds, as yyyyMMdd, the epoch the test uses plus GetAZ seconds. GetAZ must
				// lie within 5 seconds before now.
				Assert.Equal(new DateTime(1992, 1, 1).AddSeconds(a.GetAZ()).ToString("yyyyMMdd"), a.GetStr("AZDAT"));
				uint uJetzt = (uint)(DateTime.Now - new DateTime(1992, 1, 1)).TotalSeconds;
				Assert.InRange(a.GetAZ(), uJetzt - 5, uJetzt);
				// No deleted record is left to reuse, so this append grows the table from 4 to 5.
				Assert.Equal(0, a.NeuAppend());
				Assert.Equal(5, a.recCount());
				a.close();
			}
		}

		[Fact]
		public void MemDateiHinUndZurueck()
		{
			// The value is written under a 13-character name and read back under its first 11
			// characters, P_KND_SYRIN, with a lower-case file name. Lookups therefore ignore case
			// and match names cut to 11 characters.
			DBMem.SetMemStr("TEST.MEM", "P_KND_SYRINEX", "Größe", true);
			DBMem.SetMemInt("TEST.MEM", "P_FURNART", 7);
			Assert.Equal("Größe", DBMem.GetMemStr("test.mem", "P_KND_SYRIN"));
			Assert.Equal(7, DBMem.GetMemInt("TEST.MEM", "p_furnart"));
			double d = 19;
			// A missing double returns false and leaves the ref value at 19. A missing bool reads
			// false and a missing int reads int.MaxValue.
			Assert.False(DBMem.GetMemDouble("TEST.MEM", "K_SVER", ref d));
			Assert.Equal(19, d);
			Assert.False(DBMem.GetMemBool("TEST.MEM", "P_EORCHETR"));
			Assert.Equal(int.MaxValue, DBMem.GetMemInt("TEST.MEM", "P_FEHLT"));
		}

		[Fact]
		public void DBGetTextFuelltDiePlatzhalter()
		{
			// Row 117/10/4 holds a text with {0} and {1}. DBGetText fills them from its extra
			// arguments in order.
			Tabelle(m_strDbf + "HISTEXT", new[] { F("PROGNR", 'N', 6), F("DLGNR", 'N', 4), F("TXTNR", 'N', 6), F("TEXT", 'C', 254) },
				t => { t.Put("PROGNR", 117); t.Put("DLGNR", 10); t.Put("TXTNR", 4); t.Put("TEXT", "Start am {0} um {1}"); });
			Assert.Equal("Start am 01.02.2024 um 12:00", DBCode.DBGetText(117, 10, 4, "01.02.2024", "12:00"));
		}

		[Fact]
		public void Write_ProtSchreibtNurWennEingeschaltet()
		{
			DBCode.Write_Prot("aus", "", false);
			DBCode.Write_Prot("Lauf beendet");
			// Single() requires exactly one line, so the earlier call with false must have written
			// nothing. The written line ends with the message after a space.
			Assert.EndsWith(" Lauf beendet", File.ReadAllLines(m_strDbf + "HISProt.txt").Single());
		}

		[Fact]
		public void EineTabelleDieEsNichtGibtIstNichtGueltig()
		{
			using (DBDatei d = new DBDatei("GIBTSNICHT"))
			{
				Assert.False(d.isValid());
				Assert.NotEqual(DBCode.__r4success, d.OpenDatei("GIBTSNICHT"));
			}
		}

		[Fact]
		public void EinFeldDasEsNichtGibtWirftUndHatKeinePosition()
		{
			using (DBDatei a = new DBDatei("ARTIKEL"))
			{
				a.HISTop();
				// An unknown field name gives position 0 from GetFeldPos, but GetStr throws
				// ArgumentException for it.
				Assert.Equal(0, a.GetFeldPos("GIBTSNICHT"));
				Assert.Throws<ArgumentException>(() => a.GetStr("GIBTSNICHT"));
				a.close();
			}
		}
	}
}
