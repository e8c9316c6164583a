/*
 * Covers the article jobs on tables built fresh in a temporary data folder for each test. Artikel
 * and PreisGruppen build the ARTIKEL and price tables; the tests then go through AI_Artikel,
 * AI_PreisGrp, AI_Filter, AI_Merker and AI_FilterXt and check both the return values and the
 * records they leave. Creation, prices, stock corrections, filters and marker lists are each
 * covered, plus an unknown article number and a filter with no matches.
 */
using System;
using System.Collections;
using System.Linq;
using MiroRo.Artikel;
using MiroRo.Filter;
using MiroRo.Merker;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The article jobs of MiroRo on tables in a temp data folder: articles with sizes
	/// and EAN codes, prices, stock corrections, the article filter and marker lists.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ArtikelTests : JobOrdner
	{
		private void Artikel(params Action<DBDatei>[] saetze)
		{
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("WARGRP", 'C', 4), F("FARBE", 'N', 3), F("GROESS", 'N', 3),
				F("BEZEICH", 'C', 30), F("LIEF_NR", 'C', 20), F("KAT_NR", 'C', 20), F("ERF_DATUM", 'D', 8) }, saetze);
		}
		/// <summary>
		/// Record builder setting only these four fields; every other ARTIKEL field stays at its
		/// default.
		/// </summary>
		private static Action<DBDatei> Art(string strIArtNr, string strArtNr, string strWG, int iFarbe) => t => { t.Put("IARTNR", strIArtNr); t.Put("ARTIKEL_NR", strArtNr); t.Put("WARGRP", strWG); t.Put("FARBE", iFarbe); };
		/// <summary>
		/// Also creates empty MANDANT and MANPRGR tables next to PREISGRP.
		/// </summary>
		private void PreisGruppen(params Action<DBDatei>[] saetze)
		{
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2),
				F("EK_PREIS", 'N', 9, 2), F("RED_SKONTO", 'N', 9, 2), F("VK1", 'N', 9, 2), F("VK2", 'N', 9, 2), F("VK3", 'N', 9, 2), F("PR_AKTIV", 'C', 3), F("MWST", 'N', 1) }, saetze);
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("HAUPTMANDA", 'C', 1) });
			Tabelle(m_strDbf + "MANPRGR", new[] { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2) });
		}
		/// <summary>
		/// Builds the filter result from the given infos with both flags false and asserts that
		/// erzeugeFilter succeeded.
		/// </summary>
		private AI_Filter.FILTER[] Filtere(params AI_Filter.INFO_STRUCT[] infos)
		{
			using (AI_Filter filter = new AI_Filter())
			{
				AI_Filter.FILTER[] v;
				Assert.True(filter.erzeugeFilter(out v, infos, false, false));
				return v;
			}
		}

		[Fact]
		public void ArtikelMitGroessenUndEANsWirdAngelegtUndUeberBeideNummernGeladen()
		{
			// Article numbers are 11 characters long and start with a 4-character part.
			// makeNextArtikelNr is traced below with these lengths.
			DBMem.SetMemInt("ARTIKNR.MEM", "A_GESLEN", 11);
			DBMem.SetMemInt("ARTIKNR.MEM", "A_LEN1", 4);
			Artikel(Art("000007", "01190000041", "0119", 0), Art("000003", "02200000099", "0220", 0));
			Tabelle(m_strDbf + "ART_TXT2", new[] { F("IARTNR", 'C', 6), F("ART", 'N', 2), F("POS", 'N', 2), F("TEXT", 'C', 40) });
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) });
			Tabelle(m_strDbf + "GROESSEN", new[] { F("GG", 'N', 3), F("TXT", 'C', 30), F("GR1", 'C', 5), F("GR2", 'C', 5), F("GR3", 'C', 5), F("GR4", 'C', 5) },
				t => { t.Put("GG", 5); t.Put("TXT", "Damen"); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			PreisGruppen();

			string strNr;
			using (AI_Artikel a = new AI_Artikel())
			{
				a.setWarGrp("119", false);
				a.setGroess(5, false);
				a.setBezeich("Wanderschuh", false);
				a.setBenutzer1("Futter Leder", false);
				Assert.True(a.setEAN_Code("4001234567892", 3));
				Assert.True(a.setEAN_Code("4001234567891", 2));
				// Warengruppe "119" appears as "0119". The highest 0119 number is 01190000041, so
				// the next is 01190000042; 02200000099 belongs to another group and is not
				// counted.
				Assert.True(a.makeNextArtikelNr(out strNr));
				Assert.Equal("01190000042", strNr);
				Assert.True(a.setArtikel_Nr(strNr, false));
				Assert.Equal(DBCode.__r4success, a.insert());
				// The new internal number is 000008, one past the highest existing 000007.
				Assert.Equal("000008", a.getIArtNr());
			}
			// Price group 1 is inserted first and then loaded to narrow its size range to 2-3,
			// which getGrVon and getGrBis read back.
			Assert.Equal(DBCode.__r4success, AI_PreisGrp.insert("", "000008", 1, 0));
			using (AI_PreisGrp g = new AI_PreisGrp())
			{
				Assert.True(g.loadPreisGrp("000008", 1));
				Assert.True(g.setGrAnfEnd(2, 3));
				Assert.True(g.setGrVonBis(2, 3));
			}

			using (AI_Artikel a = new AI_Artikel("000008"))
			{
				Assert.True(a.istGueltig());
				Assert.Equal("Wanderschuh", a.getBezeich());
				Assert.Equal("Futter Leder", a.getBenutzer1());
				Assert.Equal(new[] { "36", "37", "38", "39" }, a.getGroeBezAll());
				Assert.Equal(2u, a.getGrVon());
				Assert.Equal(3u, a.getGrBis());
				// The EANs were set for size 3 and then size 2. They come back as ...891 (size 2)
				// before ...892 (size 3).
				Assert.Equal(new[] { "4001234567891", "4001234567892" }, a.getEAN_Codes());
			}
			// The article number written with dashes, "0119-00-00042", finds the same article.
			using (AI_Artikel a = new AI_Artikel("0119-00-00042", false))
				Assert.Equal("000008", a.getIArtNr());
			// The barcode resolves to the internal number plus a two-digit size: 000008 and 03,
			// the size its EAN was set for.
			Assert.Equal("00000803", AI_Artikel.PruefeBarcode("4001234567892"));
		}

		[Fact]
		public void FilialpreisUndPreisgruppenpreisWerdenGesetztUndGelesen()
		{
			Artikel(Art("000008", "01190000042", "0119", 0));
			PreisGruppen(t => { t.Put("IARTNR", "000008"); t.Put("GRUPPE", "01"); t.Put("GRVON", 1); t.Put("GRBIS", 4); t.Put("VK1", 89.95); t.Put("VK2", 79.95); t.Put("PR_AKTIV", "1"); });
			Tabelle(m_strDbf + "FIL_PREI", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("VK1", 'N', 9, 2), F("VK2", 'N', 9, 2), F("VK3", 'N', 9, 2),
				F("EVK1", 'N', 9, 2), F("EVK2", 'N', 9, 2), F("EVK3", 'N', 9, 2), F("PR_AKTIV", 'C', 3), F("WAEHRUNG", 'C', 3) });
			Tabelle(m_strDbf + "RED_PROT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("PREIS_ALT", 'N', 9, 2), F("PREIS_NEU", 'N', 9, 2),
				F("AKTIV_ALT", 'C', 3), F("AKTIV_NEU", 'C', 3), F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 8) });

			using (AI_Artikel a = new AI_Artikel("000008"))
			{
				using (AI_PreisGrp g = a.getPreisGrp(0))
				{
					Assert.True(g.IstPersistent);
					Assert.True(g.setVK2(69.95));
					Assert.True(g.setPrAktiv("2"));
				}
				// After VK2 = 69.95 and PR_AKTIV "2", both getAktivPreis overloads give 69.95 for
				// branch 001.
				Assert.Equal(69.95, a.getAktivPreis("001", "01"), 2);
				Assert.Equal(69.95, a.getAktivPreis("001", 2), 2);

				// Branch "3" is stored as "003". Its VK1 of 84.95 with PR_AKTIV "1" applies only
				// to 003, while 001 keeps 69.95.
				ArrayList preise = new ArrayList { new AI_Artikel.STRUCT_SFilialPreise { strFil = "3", iPreisgruppe = 1, dFilVK1 = 84.95, strPreisAktiv = "1" } };
				Assert.Equal(1, a.setFilialPreisArray(preise, true));
				Assert.Equal(84.95, a.getAktivPreis("003", "01"), 2);
				Assert.Equal(69.95, a.getAktivPreis("001", "01"), 2);
				// A group the article does not have gives no price.
				Assert.Equal(0.0, a.getAktivPreis("003", "02"));

				ArrayList gelesen = new ArrayList();
				// One branch price is read back. It carries the branch's VK1 and the group's
				// current VK2.
				Assert.Equal(1, a.getFilialPreisArray(gelesen));
				AI_Artikel.STRUCT_SFilialPreise p = (AI_Artikel.STRUCT_SFilialPreise)gelesen[0];
				Assert.Equal("003", p.strFil);
				Assert.Equal(84.95, p.dFilVK1, 2);
				Assert.Equal(69.95, p.dVK2, 2);
			}
			using (DBDatei prot = new DBDatei("RED_PROT"))
			{
				// The first RED_PROT record logs the new branch price 84.95 for branch 003.
				prot.HISTop();
				Assert.Equal(84.95, prot.GetDouble("PREIS_NEU"), 2);
				Assert.Equal("003", prot.GetTrim("FILIALE"));
			}
		}

		[Fact]
		public void BestandskorrekturWirdGebuchtUndDerBestandJeFilialeGelesen()
		{
			Artikel(Art("000008", "01190000042", "0119", 0));
			PreisGruppen(t => { t.Put("IARTNR", "000008"); t.Put("GRUPPE", "01"); t.Put("GRVON", 1); t.Put("GRBIS", 4); t.Put("EK_PREIS", 40.0); t.Put("VK1", 90.0); });
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4), F("BGR2", 'N', 4), F("BGR3", 'N', 4), F("BGR4", 'N', 4),
				F("VGR1", 'N', 4), F("VGR2", 'N', 4), F("VGR3", 'N', 4), F("VGR4", 'N', 4) },
				t => { t.Put("IARTNR", "000008"); t.Put("FILIALE", "001"); t.Put("BGR1", 1); t.Put("BGR2", 1); t.Put("BGR3", 1); },
				t => { t.Put("IARTNR", "000008"); t.Put("FILIALE", "002"); t.Put("BGR2", 3); t.Put("VGR2", 1); });
			Tabelle(m_strDbf + "BKORRPRT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("DATUM", 'D', 8), F("UHRZEIT", 'C', 8), F("ART", 'N', 2), F("GRUND", 'C', 20),
				F("GRUND2", 'C', 40), F("BENUTZER", 'C', 4), F("BEGR1", 'N', 4), F("BEGR2", 'N', 4), F("BEGR3", 'N', 4), F("BEGR4", 'N', 4),
				F("EKB_SUM", 'N', 10, 2), F("EKN_SUM", 'N', 10, 2), F("VK1_SUM", 'N', 10, 2), F("VK_AKT_SUM", 'N', 10, 2) });

			using (AI_Artikel a = new AI_Artikel("000008"))
			{
				// The differences {0, 2, -1, 0} applied to branch 001's {1, 1, 1, 0} give {1, 3,
				// 0, 0}. Branch 002 is left at {0, 3, 0, 0}.
				Assert.True(a.korrigiereBestandDiff("001", new[] { 0, 2, -1, 0 }, "Umsatz Kasse", "", AI_Artikel.BKorrArtXChangeVerk));
				Assert.Equal(new[] { 1, 3, 0, 0 }, a.getBestAll("001"));
				Assert.Equal(new[] { 0, 3, 0, 0 }, a.getBestAll("002"));

				SortedList best, verk;
				Assert.True(a.getAllFilBestVerk(out best, out verk));
				// best is keyed by branch number as an int. verk[2] is branch 002's VGR fields,
				// {0, 1, 0, 0}.
				Assert.Equal(new[] { 1, 2 }, best.Keys.Cast<int>());
				Assert.Equal(new[] { 0, 1, 0, 0 }, (int[])verk[2]);
			}
			using (DBDatei prot = new DBDatei("BKORRPRT"))
			{
				prot.HISTop();
				// One protocol record with the per-size differences. EKB_SUM 40 equals EK_PREIS 40
				// times the net change of 2 - 1 = 1 piece.
				Assert.Equal(1, prot.recCount());
				Assert.Equal(AI_Artikel.BKorrArtXChangeVerk, prot.GetInt("ART"));
				Assert.Equal("Umsatz Kasse", prot.GetTrim("GRUND"));
				Assert.Equal(2, prot.GetInt("BEGR2"));
				Assert.Equal(-1, prot.GetInt("BEGR3"));
				Assert.Equal(40.0, prot.GetDouble("EKB_SUM"), 2);
			}
		}

		[Fact]
		public void FilterNachWarengruppeUndFarbeLiefertDieRichtigenArtikel()
		{
			Artikel(Art("000001", "01190000001", "0119", 12), Art("000002", "01190000002", "0119", 30),
				Art("000003", "02200000001", "0220", 15), Art("000004", "01190000003", "0119", 18));

			// Warengruppe selection "119" with colour 10-20. 000001 (12) and 000004 (18) pass,
			// 000002 fails on colour 30, and 000003 fails on group 0220.
			AI_Filter.FILTER[] v = Filtere(
				new AI_Filter.INFO_STRUCT { infoTyp = AI_Filter.INFO_TYP.FIL_WARENGRP, rfInfo = new AI_Filter.strVonBisListe { m_bAlle = false, m_bAuswahl = true, m_vstrAuswahl = new[] { "119" } } },
				new AI_Filter.INFO_STRUCT { infoTyp = AI_Filter.INFO_TYP.FIL_FARBE, rfInfo = new AI_Filter.lVonBisListe { m_bAlle = false, m_lVon = 10, m_lBis = 20 } });

			Assert.Equal(new[] { "000001", "000004" }, v.Select(f => f.m_rfStrIArtNr));
			Assert.Equal("01190000003", v[1].m_rfStrArtikNr);
		}

		[Fact]
		public void MerkerlisteNimmtArtikelAufUndDientAlsGespeicherterFilter()
		{
			Artikel(Art("000001", "01190000001", "0119", 0), Art("000002", "01190000002", "0119", 0), Art("000003", "01190000003", "0119", 0));
			Tabelle(m_strDbf + "MERKER", new[] { F("ID", 'C', 4), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("BENUTZER", 'C', 4), F("ANZ_ART", 'N', 6), F("ERFDAT", 'D', 8) });
			Tabelle(m_strDbf + "MERKELE", new[] { F("ID", 'C', 4), F("IARTNR", 'C', 6) });
			Tabelle(m_strDbf + "FILTER", new[] { F("ID", 'N', 6), F("ODER", 'L', 1) }, t => t.Put("ID", 7));
			// Filter 7 has one element, INFOTYP "200" with attribute "1", which is read back as a
			// marker-list filter on list 1.
			Tabelle(m_strDbf + "FILTELEM", new[] { F("ID", 'N', 6), F("INFOTYP", 'C', 3), F("TYP", 'C', 1), F("KENNUNG", 'C', 1), F("LFDNR", 'N', 3), F("ATTRIBUT", 'C', 20), F("PROPID", 'C', 10) },
				t => { t.Put("ID", 7); t.Put("INFOTYP", "200"); t.Put("TYP", "S"); t.Put("KENNUNG", "A"); t.Put("LFDNR", 1); t.Put("ATTRIBUT", "1"); });

			// The first marker list gets ID 1, stored as "0001".
			int iID = AI_Merker.insertObj("EANDOPLOE", false);
			Assert.Equal(1, iID);
			using (AI_Merker m = new AI_Merker(iID))
			{
				m.setText("EAN doppelt");
				m.insertArtikel("000003");
				m.insertArtikel("000001");
				// 000003 is inserted twice, yet ANZ_ART reads 2, so the repeat is not counted.
				m.insertArtikel("000003");
			}
			using (AI_Merker m = new AI_Merker(iID))
			{
				Assert.True(m.istGueltig());
				Assert.True(m.istElem("000001"));
				Assert.False(m.istElem("000002"));
			}
			using (DBDatei merker = new DBDatei("MERKER"))
			{
				merker.HISTop();
				Assert.Equal("0001", merker.GetStr("ID"));
				Assert.Equal("EAN doppelt", merker.GetTrim("TEXT"));
				Assert.Equal(2, merker.GetInt("ANZ_ART"));
			}

			using (AI_FilterXt filter = new AI_FilterXt(7, true))
			{
				Assert.Equal(AI_Filter.INFO_TYP.FIL_MERKER, filter.getFilterInfos().Single().infoTyp);
				Assert.True(filter.filterArtikel("000003"));
				Assert.True(filter.filterArtikel("000001"));
				Assert.False(filter.filterArtikel("000002"));
			}
		}

		[Fact]
		public void UnbekannteArtikelnummerLaedtKeinenArtikel()
		{
			Artikel(Art("000008", "01190000042", "0119", 0));
			PreisGruppen(t => { t.Put("IARTNR", "000008"); t.Put("GRUPPE", "01"); t.Put("GRVON", 1); t.Put("GRBIS", 4); t.Put("VK1", 89.95); });

			// The unknown number 000009 loads nothing: the article is invalid, its number reads
			// empty and its price is 0.
			using (AI_Artikel a = new AI_Artikel("000009"))
			{
				Assert.False(a.istGueltig());
				Assert.Equal("", a.getIArtNr());
				Assert.Equal(0.0, a.getAktivPreis("001", "01"));
				Assert.False(a.loadWithArtikel_Nr("0119-00-00043"));
				Assert.True(a.loadWithArtikel_Nr("0119-00-00042"));
				// A failed load after a successful one leaves the article invalid again.
				Assert.False(a.loadWithIArtNr("999999"));
				Assert.False(a.istGueltig());
			}
		}

		[Fact]
		public void FilterOhneTrefferLiefertEineLeereListe()
		{
			Artikel(Art("000001", "01190000001", "0119", 12), Art("000002", "02200000001", "0220", 12));

			// The range 0300-0399 covers neither 0119 nor 0220. The result is an empty array, not
			// null, since Assert.Empty passes.
			AI_Filter.FILTER[] v = Filtere(new AI_Filter.INFO_STRUCT { infoTyp = AI_Filter.INFO_TYP.FIL_WARENGRP, rfInfo = new AI_Filter.strVonBisListe { m_bAlle = false, m_strVon = "0300", m_strBis = "0399" } });

			Assert.Empty(v);
		}
	}
}
