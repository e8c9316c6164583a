using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using TaldeVik;

namespace MiroRo.Misc
{
	partial class AI_GlobalFnkt
	{
		/// <summary>
		/// Appends one protocol record to PROTOKOL (DATUM, ZEIT, IARTNR, ARTIKELNR, FILIALE, ART,
		/// INFO1 ... INFO4 for the four further texts); the engine's return code, 0 on success.
		/// </summary>
		public unsafe static int SchreibeProtokollDBF(string rfStrIArtNr, string rfStrArtikelNr, string rfStrFil, string rfStrArt, string str4, string str5, string str6, string str7)
		{
			using (DBDatei db = DBSatz.Oeffne("protokol"))
			{
				int rc = db.NeuAppend();
				if (rc != DBCode.__r4success)
					return rc;
				DateTime dt = DateTime.Now;
				db.PutDatum("datum", dt);
				db.Put("zeit", dt.ToString("HH:mm:ss", CultureInfo.InvariantCulture));
				db.Put("iartnr", rfStrIArtNr ?? "");
				db.Put("artikelnr", rfStrArtikelNr ?? "");
				db.Put("filiale", rfStrFil ?? "");
				db.Put("art", rfStrArt ?? "");
				db.Put("info1", str4 ?? "");
				db.Put("info2", str5 ?? "");
				db.Put("info3", str6 ?? "");
				db.Put("info4", str7 ?? "");
				db.flush();
				db.unlock();
				return DBCode.__r4success;
			}
		}

		/// <summary>
		/// The decade ("1", "2", "3") of a DEKADE field as ARTBEST and FIL_VORM keep it: a decade
		/// stays as it is, a day written as a letter ("A" day 1, "K" day 11 ...) becomes the decade
		/// of that day; anything else comes back unchanged.
		/// </summary>
		public unsafe static string MakeTagToDekade(string sDekade)
		{
			string s = (sDekade ?? "").Trim().ToUpperInvariant();
			if (s == "1" || s == "2" || s == "3")
				return s;
			if (s.Length == 1 && s[0] >= 'A' && s[0] <= 'Z')
				return global::Module1.MakeHisAltDekade(s[0] - 64).ToString(CultureInfo.InvariantCulture);
			return sDekade;
		}

		/// <summary>
		/// The text in upper case by German rules (umlauts included); null gives "".
		/// </summary>
		public unsafe static string AI_MakeUpper(string str0) => (str0 ?? "").ToUpper(CultureInfo.GetCultureInfo("de-DE"));
	}
}
