/*
 * Tests AI_ProzNachlass issuing percentage coupons into PROZGUTK and redeeming them at the till
 * into PROZGUTP. The constructor registers two PROZGUTK tags, one by client, reference and
 * position and one by client and campaign id, and creates empty customer, staff, coupon and
 * redemption tables. The first test issues coupons to two customers with two percentages, reads
 * the next reference number, redeems one coupon and fails to redeem an unknown one. The second
 * shows that an empty argument throws before any row is written, and that the reduction and
 * turnover-limit values are stored.
 */
using System;
using MiroRo.ProzNachlass;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// Percentage coupons issued to customers and redeemed at the till.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ProzNachlassTests : JobDaten
	{
		public ProzNachlassTests() : base(Tag("PROZGUTK", "PROZGUTK", "MANDANT+REF_NR+POS"), Tag("PROZGUTK", "PROZGUID", "MANDANT+ID_AKTION"))
		{
			Tab("KUNDEN", new[] { F("NUMMER", 'C', 6), F("NAME1", 'C', 30) });
			Tab("PERSONAL", new[] { F("NUMMER", 'C', 6), F("NACHNAME", 'C', 30) });
			Tab("PROZGUTK", new[] { F("MANDANT", 'C', 2), F("REF_NR", 'C', 10), F("POS", 'C', 3), F("STATUS", 'C', 1), F("ID_AKTION", 'C', 10), F("AKTIONTXT", 'C', 40),
				F("KUNDNR", 'C', 6), F("PERSNR", 'C', 6), F("AUSSTDATUM", 'D', 8), F("PROZENT", 'N', 6, 2), F("MEHRFACH", 'C', 1), F("ZAEHLER", 'N', 5),
				F("GUELTIGVON", 'D', 8), F("GUELTIGBIS", 'D', 8), F("EINZEL_BON", 'C', 1), F("HISREDUZ", 'C', 1), F("KASSEREDU", 'C', 1), F("RAB_VKART", 'N', 2),
				F("RED_GRUND", 'C', 3), F("MIN_VK", 'N', 10, 2), F("MAX_VK", 'N', 10, 2) });
			Tab("PROZGUTP", new[] { F("MANDANT", 'C', 2), F("REF_NR", 'C', 10), F("POS", 'C', 3), F("EINLDATUM", 'D', 8), F("EINLZEIT", 'C', 5), F("EINLGUTNR", 'C', 13),
				F("EINGLFILNR", 'C', 3), F("EINLKASSNR", 'C', 2), F("BELEGNR", 'N', 8), F("BELEGPOS", 'N', 4), F("EINLBETRAG", 'N', 10, 2), F("EINLPERSNR", 'C', 6),
				F("EINLREDGRU", 'C', 3), F("EINLKUNDNR", 'C', 6), F("AZ", 'C', 20) });
		}

		[Fact]
		public void CouponWirdKundenAusgestelltUndAnDerKasseEingeloest()
		{
			using (AI_ProzNachlass nachlass = new AI_ProzNachlass())
			{
				int iSaetze;
				// Returns 1 on success. Each customer gets its own reference number with one
				// position per percentage.
				Assert.Equal(1, nachlass.schreibeKunden("01", "3", "", "Frühjahr", new[] { "4711", "815" }, "12", "20240301", "20240331",
					false, true, true, true, 0, 0, 1, 0, new[] { 10.0, 20.0 }, out iSaetze));
				// Two customers times two percentages give 4 records.
				Assert.Equal(4, iSaetze);
				string strRefNr;
				nachlass.HoleNaechsteNr("01", "3", out strRefNr);
				// References are the "3" passed in, padded to three digits, followed by a
				// seven-digit counter. After 0030000001 and 0030000002, the next is 0030000003.
				Assert.Equal("0030000003", strRefNr);

				// Redeeming reference 0030000001, position 2 returns 1 and books 8.90 for customer
				// 4711.
				Assert.Equal(1, nachlass.CouponEinloesungKasse("01", "0030000001", "2", new DateTime(2024, 3, 9), "10:15", "2000000000017", "003", "01", 77, 1, 8.90, 12, 0, 4711));
				// An unknown reference gives a negative result instead of an exception.
				Assert.Equal(-50, nachlass.CouponEinloesungKasse("01", "0030000009", "1", DateTime.Today, "10:16", "", "003", "01", 78, 1, 1, 12, 0, 0));
			}

			using (DBDatei k = new DBDatei("PROZGUTK"))
			{
				k.select("PROZGUTK");
				// HISSeek returns 0 when found. The key is client 01, reference 0030000001 and
				// position 002, the first customer's second percentage.
				Assert.Equal(0, k.HISSeek("010030000001002"));
				// Customer numbers are stored zero-padded to six digits.
				Assert.Equal("004711", k.GetTrim("KUNDNR"));
				Assert.Equal(20.0, k.GetDouble("PROZENT"));
				Assert.Equal("1", k.GetTrim("STATUS"));
				// The redemption above set the counter to 1 and the status to "1".
				Assert.Equal(1, k.GetInt("ZAEHLER"));
				Assert.Equal("1", k.GetTrim("EINZEL_BON"));
				// The yyyyMMdd end string is stored as a date.
				Assert.Equal(new DateTime(2024, 3, 31), k.GetDatum("GUELTIGBIS"));
				Assert.Equal(0, k.HISSeek("010030000002001"));
				Assert.Equal("000815", k.GetTrim("KUNDNR"));
				// The second customer's coupon carries the first reference as campaign id, so
				// every coupon of one call shares it.
				Assert.Equal("0030000001", k.GetTrim("ID_AKTION"));
			}
			// The redemption row copies the coupon's customer and the amount paid.
			Assert.Equal(1, Zaehle("PROZGUTP", p => p.GetTrim("REF_NR") == "0030000001" && p.GetTrim("POS") == "2" && p.GetDouble("EINLBETRAG") == 8.90 && p.GetTrim("EINLKUNDNR") == "004711"));
		}

		[Fact]
		public void CouponUebernimmtReduzierungUndUmsatzgrenzen()
		{
			using (AI_ProzNachlass nachlass = new AI_ProzNachlass())
			{
				int iSaetze;
				// With the empty argument that the next call fills, the call throws
				// FormatException, and the count below shows that no coupon row was written first.
				Assert.ThrowsAny<FormatException>(() => nachlass.schreibeKunden("01", "3", "", "Sommer", new[] { "4711" }, "", "20240601", "20240630",
					false, true, false, true, 50, 200, 1, 2, new[] { 10.0 }, out iSaetze));
				Assert.Equal(0, Zaehle("PROZGUTK", k => true));
				Assert.Equal(1, nachlass.schreibeKunden("01", "3", "", "Sommer", new[] { "4711" }, "12", "20240601", "20240630",
					false, true, false, true, 50, 200, 1, 2, new[] { 10.0 }, out iSaetze));
			}

			using (DBDatei k = new DBDatei("PROZGUTK"))
			{
				k.select("PROZGUTK");
				k.HISTop();
				// The two reduction flags come out as "0" and "1", and the reduction reason is
				// padded to three characters.
				Assert.Equal("0", k.GetTrim("HISREDUZ"));
				Assert.Equal("1", k.GetTrim("KASSEREDU"));
				Assert.Equal("002", k.GetTrim("RED_GRUND"));
				// The 50 and 200 passed in become the turnover limits MIN_VK and MAX_VK.
				Assert.Equal(50.0, k.GetDouble("MIN_VK"));
				Assert.Equal(200.0, k.GetDouble("MAX_VK"));
			}
		}
	}
}
