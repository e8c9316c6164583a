/*
 * Answers every settings query of AI_Einstellungen by reading the value where it is kept at the
 * moment of the call, with nothing held between calls. INI-backed getters and static properties go
 * through the IniBool, IniInt, IniDouble, IniText and IniListe helpers into section Einstellungen
 * of the global INI, and setters write through SetzeIni into the same keys the getters read.
 * Customer switches come from SYSTEM.MEM via Kunde, field lengths from DBGetFeldLen, counts from
 * the Module1 collections, and country data from the LAENDER lookups in Land. Many static
 * properties create a short-lived AI_Einstellungen in a using block and call an instance getter on
 * it. The SPoCC image task and target settings live in numbered sections of their own.
 */
using System;
using TaldeVik;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Misc
{
	partial class AI_Einstellungen
	{
		// Where the settings are kept. SYSTEM.MEM, ARTIKNR.MEM and KALK.MEM hold those the data shows
		// (P_WAEHR, P_ISWARGRP, P_EORCHETR, A_GESLEN, A_MASKE, K_SVER); the customer switches are
		// SYSTEM.MEM logicals P_<name> like P_EORCHETR and P_MIVALIO; lengths and counts come from
		// the tables themselves; every other setting is a key of section [Einstellungen] of the
		// global INI named as the setting (flags 1/0; a missing key gives 0, false or "").
		private const string Sektion = "Einstellungen";
		/// <summary>
		/// Reads the key as an integer with default 0 and counts every nonzero value as true, so 1,
		/// 2 or -1 all switch a flag on while a missing key or 0 leaves it off; SetzeIni writes
		/// flags as 1 and 0 to match.
		/// </summary>
		private static bool IniBool(string strKey) => MiroRoNET.GetIniGlobal(Sektion, strKey, 0) != 0;
		/// <summary>
		/// Integer setting of section Einstellungen; a missing key yields 0, so a caller cannot
		/// tell a missing key from an explicit 0.
		/// </summary>
		private static int IniInt(string strKey) => MiroRoNET.GetIniGlobal(Sektion, strKey, 0);
		/// <summary>
		/// Floating-point setting of section Einstellungen with 0.0 as the default for a missing
		/// key.
		/// </summary>
		private static double IniDouble(string strKey) => MiroRoNET.GetIniGlobal(Sektion, strKey, 0.0);
		/// <summary>
		/// Text setting of section Einstellungen; a missing key yields the empty string given as
		/// default.
		/// </summary>
		private static string IniText(string strKey) => MiroRoNET.GetIniGlobal(Sektion, strKey, "");
		/// <summary>
		/// A comma-separated text setting split by Liste, so a missing key gives an empty array.
		/// </summary>
		private static string[] IniListe(string strKey) => Liste(IniText(strKey));
		/// <summary>
		/// Splits on commas, drops empty pieces and trims the rest, e.g. "A, B,,C" gives A, B and
		/// C. Empty pieces are dropped before trimming, so a blank between commas as in "A, ,B"
		/// survives as an empty string: A, "" and B.
		/// </summary>
		private static string[] Liste(string s) => Array.ConvertAll(s.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries), x => x.Trim());
		/// <summary>
		/// First character of a text setting, or a space when it is empty, so "AB" gives 'A' and a
		/// missing key gives ' '.
		/// </summary>
		private static char Zeichen(string s) => s.Length > 0 ? s[0] : ' ';
		/// <summary>
		/// Writes one setting into section Einstellungen of the global INI as text and returns what
		/// SetIniGlobal reports. Booleans become 1 and 0 so IniBool reads them back; everything
		/// else goes through Convert.ToString with the invariant culture, so 12.5 is written as
		/// 12.5 and never as 12,5 whatever the regional settings.
		/// </summary>
		private static bool SetzeIni(string strKey, object wert)
		{
			string s = wert is bool ? ((bool)wert ? "1" : "0") : Convert.ToString(wert, System.Globalization.CultureInfo.InvariantCulture);
			return MiroRoNET.SetIniGlobal(s, Sektion, strKey);
		}
		/// <summary>
		/// Customer switch: the name, upper-cased with invariant rules and prefixed with P_, is
		/// read as a logical of SYSTEM.MEM, so Kunde("Garterex") reads P_GARTEREX.
		/// </summary>
		private static bool Kunde(string strName) => DBMem.GetMemBool("SYSTEM.MEM", "P_" + strName.ToUpperInvariant());

		/// <summary>
		/// The highest n for which the table has a field <prefix>n (GR1 ... of GROESSEN, VK1 ... of
		/// PREISGRP).
		/// </summary>
		private static int Felder(string strTabelle, string strPrefix)
		{
			// Counts the fields prefix1, prefix2 ... in order and stops at the first one missing,
			// so a table with gr1 to gr30 gives 30 and one with only gr1, gr2 and gr4 gives 2.
			int n = 0;
			using (DBDatei d = new DBDatei(strTabelle, DBDatei.SHARED, false))
			{
				// An invalid table ends the loop at once and gives 0; the bound of 99 caps the
				// count even when fields go further, and a GetFeldPos above 0 counts as the field
				// being present.
				while (d.isValid() && n < 99 && d.GetFeldPos(strPrefix + (n + 1)) > 0)
					n++;
				// The table is closed explicitly before the using block disposes it.
				d.close();
			}
			return n;
		}

		/// <summary>
		/// The numbers of the SPoCC image tasks [SPoCCBildAufgabe1], [SPoCCBildAufgabe2] ... up to
		/// the first without a Name, those with Aktiv=1; and of the image targets [SPoCCBildZiel1]
		/// ... up to the first without a Name.
		/// </summary>
		private static List<int> AktiveAufgaben()
		{
			// Walks the sections SPoCCBildAufgabe1, SPoCCBildAufgabe2 ... and stops at the first
			// whose Name is empty or missing, so a gap ends the list. Example: tasks 1 and 3 have
			// Aktiv=1, task 2 has Aktiv=0 and task 4 has no Name: the result is 1 and 3, and a
			// task 5 after the gap is never seen. Every call rereads the INI.
			List<int> l = new List<int>();
			for (int i = 1; MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + i, "Name", "") != ""; i++)
			{
				// Aktiv counts as set for any nonzero integer, as with IniBool.
				if (MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + i, "Aktiv", 0) != 0)
					l.Add(i);
			}
			return l;
		}
		private static List<int> Ziele()
		{
			// Same walk as AktiveAufgaben over the SPoCCBildZiel sections, but every target up to
			// the first without a Name is taken, so the list is always 1, 2, ... n with no gaps.
			List<int> l = new List<int>();
			for (int i = 1; MiroRoNET.GetIniGlobal("SPoCCBildZiel" + i, "Name", "") != ""; i++)
				l.Add(i);
			return l;
		}
		/// <summary>
		/// Pattern used by many properties below: a fresh AI_Einstellungen is created for each
		/// read, its instance getter supplies the value, and the using block disposes the object
		/// once the value has been taken.
		/// </summary>
		public static int PersonalLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPersonalLen();
			}
		}
		/// <summary>
		/// Customer switch read as P_DALNORAOBRANOR of SYSTEM.MEM through Kunde.
		/// </summary>
		public unsafe static bool DalnoRaObranor => Kunde("DalnoRaObranor");
		public unsafe static bool Garterex => Kunde("Garterex");
		/// <summary>
		/// Reads P_EORCHETR directly rather than through Kunde, which for this name would look up
		/// P_DORRATOR.
		/// </summary>
		public static bool dorraTor => DBMem.GetMemBool("SYSTEM.MEM", "P_EORCHETR");
		public unsafe static bool Strauch => Kunde("Strauch");
		/// <summary>
		/// P_FENVITRO of SYSTEM.MEM via Kunde.
		/// </summary>
		public unsafe static bool Fenvitro => Kunde("Fenvitro");
		/// <summary>
		/// The settings object of the native half holds nothing of its own: every setting is read
		/// where it is kept (.MEM files, INI).
		/// </summary>
		public unsafe void initPtr()
		{
			// Stores the pointer Nativ.Zeiger returns for an empty placeholder object; the null
			// check means repeated calls keep the first pointer instead of creating another.
			if (this.m_pEinstellungen == null)
				this.m_pEinstellungen = Nativ.Zeiger<CAI_Einstellungen>(new object());
		}
		public unsafe void FreeNative()
		{
			// Hands the pointer to Nativ.Freigeben and resets the field to null, so a later
			// initPtr creates a new one.
			Nativ.Freigeben(this.m_pEinstellungen);
			this.m_pEinstellungen = null;
		}
		/// <summary>
		/// Highest n with a field gr&lt;n&gt; in GROESSEN, counted by Felder; 30 when gr1 to gr30
		/// exist.
		/// </summary>
		public unsafe int AI_Einstellungen_getMaxGroesse(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Felder("groessen", "gr");
		/// <summary>
		/// Flag Fedas of section Einstellungen, read anew on every call like the flags after it.
		/// </summary>
		public unsafe bool AI_Einstellungen_getFedas(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("Fedas");
		public unsafe bool AI_Einstellungen_getEASWrpGleichHISWgrp(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("EASWrpGleichHISWgrp");
		public unsafe bool AI_Einstellungen_getMinusBestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("MinusBestand");
		/// <summary>
		/// Only the first character of EtiDruck is used, a space when the key is missing.
		/// </summary>
		public unsafe char AI_Einstellungen_getEtiDruck(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Zeichen(IniText("EtiDruck"));
		/// <summary>
		/// Position settings for the parts of the article number; each is a separate integer key
		/// and 0 when it is missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getPosInArtNrWarengruppen(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrWarengruppen");
		public unsafe int AI_Einstellungen_getPosInArtNrFarbe(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrFarbe");
		public unsafe int AI_Einstellungen_getPosInArtNrMaterial(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrMaterial");
		public unsafe int AI_Einstellungen_getPosInArtNrWeite(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrWeite");
		public unsafe int AI_Einstellungen_getPosInArtNrSaison(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrSaison");
		public unsafe int AI_Einstellungen_getPosInArtNrForm(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrForm");
		public unsafe int AI_Einstellungen_getPosInArtNrLief(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrLief");
		public unsafe int AI_Einstellungen_getPosInArtNrLfdNr(CAI_Einstellungen* m_pEinstellungen) => IniInt("PosInArtNrLfdNr");
		public static string SumZeiFIL() => IniText("SumZeiFIL");
		/// <summary>
		/// SumZeiFIL's text passed through Nativ.Text for the native caller; the static SumZeiFIL
		/// above serves managed callers with the same key.
		/// </summary>
		public unsafe char* AI_Einstellungen_getSumZeiFIL(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(SumZeiFIL());
		/// <summary>
		/// Total article number length A_GESLEN of ARTIKNR.MEM, the same value
		/// AI_Einstellungen_getArtikelLen returns.
		/// </summary>
		public unsafe int AI_Einstellungen_getLenArtikel_Nr(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe bool AI_Einstellungen_getAutoUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("AutoUml");
		/// <summary>
		/// Static twin of the getter above; both read the same AutoUml key, as do the other static
		/// twins KassUml, BestaetUml and WindowsUml.
		/// </summary>
		public unsafe static bool AutoUml(bool bRefresh) => IniBool("AutoUml");
		public unsafe int AI_Einstellungen_getKassUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("KassUml");
		public unsafe static int KassUml(bool bRefresh) => IniInt("KassUml");
		public unsafe bool AI_Einstellungen_getBestaetUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("BestaetUml");
		public unsafe static bool BestaetUml(bool bRefresh) => IniBool("BestaetUml");
		/// <summary>
		/// BestaetAnf is an integer key, unlike the flag BestaetUml before it.
		/// </summary>
		public unsafe int AI_Einstellungen_getBestaetAnf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("BestaetAnf");
		public unsafe bool AI_Einstellungen_getWindowsUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("WindowsUml");
		public unsafe static bool WindowsUml(bool bRefresh) => IniBool("WindowsUml");
		public unsafe bool AI_Einstellungen_getAnfBar(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("AnfBar");
		/// <summary>
		/// PPC_InvImport and PPC_WvImport are plain integers, 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getPPC_InvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("PPC_InvImport");
		public unsafe int AI_Einstellungen_getPPC_WvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("PPC_WvImport");
		public unsafe bool AI_Einstellungen_getLagerortErweitert(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("LagerortErweitert");
		public unsafe bool AI_Einstellungen_getLagerortErweitertVirtuell(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("LagerortErweitertVirtuell");
		/// <summary>
		/// Segment lengths of the extended storage location, one key per segment from Fil to Fach;
		/// each is 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getLenLagerortFil(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenLagerortFil");
		public unsafe int AI_Einstellungen_getLenLagerortEtage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenLagerortEtage");
		public unsafe int AI_Einstellungen_getLenLagerortGang(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenLagerortGang");
		public unsafe int AI_Einstellungen_getLenLagerortRegal(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenLagerortRegal");
		public unsafe int AI_Einstellungen_getLenLagerortFach(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenLagerortFach");
		/// <summary>
		/// First character of LagerortModus, a space when the key is missing.
		/// </summary>
		public unsafe char AI_Einstellungen_getLagerortModus(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Zeichen(IniText("LagerortModus"));
		public unsafe bool AI_Einstellungen_getWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("WindowsInventur");
		/// <summary>
		/// P_MASTER24 of SYSTEM.MEM via Kunde.
		/// </summary>
		public unsafe static bool Master24 => Kunde("Master24");
		/// <summary>
		/// Writes 1 or 0, which AI_Einstellungen_getWindowsInventur reads back as true or false.
		/// </summary>
		public unsafe bool AI_Einstellungen_setWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bWinInv) => SetzeIni("WindowsInventur", bWinInv);
		/// <summary>
		/// Day and month are written as given, e.g. 31 and 12 become BilanzStichtagTag=31 and
		/// BilanzStichtagMonat=12; the &amp;&amp; means the month is only written when the day
		/// write reports success.
		/// </summary>
		public unsafe bool AI_Einstellungen_setBilanzStichtag(CAI_Einstellungen* m_pEinstellungen, int iTag, int iMonat) => SetzeIni("BilanzStichtagTag", iTag) && SetzeIni("BilanzStichtagMonat", iMonat);
		/// <summary>
		/// These read the keys the setter above writes.
		/// </summary>
		public unsafe int getBilanzStichtagDay(bool bRefresh) => IniInt("BilanzStichtagTag");
		public unsafe int getBilanzStichtagMonth(bool bRefresh) => IniInt("BilanzStichtagMonat");
		/// <summary>
		/// Setters that drop the result SetzeIni returns.
		/// </summary>
		public unsafe void setBilanzStichtagDay(int value) => SetzeIni("BilanzStichtagTag", value);
		public unsafe void setBilanzStichtagMonth(int value) => SetzeIni("BilanzStichtagMonat", value);
		public unsafe int AI_Einstellungen_getMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("MaxBilanzStichtagWarnung");
		/// <summary>
		/// The number of days is written to MaxBilanzStichtagWarnung, the key the getter above
		/// reads.
		/// </summary>
		public unsafe bool AI_Einstellungen_setMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, int iAnzTage) => SetzeIni("MaxBilanzStichtagWarnung", iAnzTage);
		public unsafe int AI_Einstellungen_getInvBewSchema(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("InvBewSchema");
		public unsafe bool AI_Einstellungen_setInvBewSchema(CAI_Einstellungen* m_pEinstellungen, int iSchema) => SetzeIni("InvBewSchema", iSchema);
		public unsafe bool AI_Einstellungen_getInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("InvMisch");
		public unsafe bool AI_Einstellungen_setInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bEkMisch) => SetzeIni("InvMisch", bEkMisch);
		/// <summary>
		/// Read as a double; the setter below writes it with the invariant culture, e.g. 42.5.
		/// </summary>
		public unsafe double AI_Einstellungen_getInvRohG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniDouble("InvRohG");
		public unsafe bool AI_Einstellungen_setInvRohG(CAI_Einstellungen* m_pEinstellungen, double dInvRohG) => SetzeIni("InvRohG", dInvRohG);
		public unsafe int AI_Einstellungen_getReklTage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("ReklTage");
		public unsafe bool AI_Einstellungen_setReklTage(CAI_Einstellungen* m_pEinstellungen, int iReklTage) => SetzeIni("ReklTage", iReklTage);
		/// <summary>
		/// StockMngWVArten as a list: "A,B" gives A and B, a missing key an empty array.
		/// </summary>
		public unsafe string[] getStockMngWVArten(bool bRefresh) => IniListe("StockMngWVArten");
		public unsafe int AI_Einstellungen_getStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("StockMngDiffMakeWV");
		/// <summary>
		/// iModus is stored as the integer given.
		/// </summary>
		public unsafe bool AI_Einstellungen_setStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, int iModus) => SetzeIni("StockMngDiffMakeWV", iModus);
		public unsafe bool AI_Einstellungen_getStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("StockMngDiffUmlWV");
		public unsafe bool AI_Einstellungen_setStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bUmlagern) => SetzeIni("StockMngDiffUmlWV", bUmlagern);
		public unsafe bool AI_Einstellungen_getStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("StockMngDiffPrintWV");
		public unsafe bool AI_Einstellungen_setStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bPrint) => SetzeIni("StockMngDiffPrintWV", bPrint);
		/// <summary>
		/// StockMngBestKorrTxt's text handed to the native caller through Nativ.Text.
		/// </summary>
		public unsafe char* AI_Einstellungen_getStockMngBestKorrTxt(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Nativ.Text(IniText("StockMngBestKorrTxt"));
		/// <summary>
		/// The country of LAENDER for a car code (LKZ), an ISO 3166 alpha-2 or alpha-3 code, in this
		/// order: strISO its numeric ISO 3166 code (ISO3166), alpha-2 (ISO3166_A2) or alpha-3
		/// (ISO3166_A3), strLandText its name (LAND); false, both empty, when there is none.
		/// </summary>
		public unsafe static bool ErmittleLandISO(string strLand, out string strISO, out string strLandText, bool bRefresh) => LandISO(strLand, "iso3166", out strISO, out strLandText, bRefresh);
		/// <summary>
		/// Same lookup as ErmittleLandISO, but strISO gets the row's iso3166_a2 field. When the row
		/// is found but that field is empty the result is false while strLandText still holds the
		/// country name.
		/// </summary>
		public unsafe static bool ErmittleLandISO_Alpha2(string strLkz, out string strISO, out string strLandText, bool bRefresh) => LandISO(strLkz, "iso3166_a2", out strISO, out strLandText, bRefresh);
		/// <summary>
		/// Alpha-3 variant with the same rules, reading field iso3166_a3.
		/// </summary>
		public unsafe static bool ErmittleLandISO_Alpha3(string strLkz, out string strISO, out string strLandText, bool bRefresh) => LandISO(strLkz, "iso3166_a3", out strISO, out strLandText, bRefresh);

		/// <summary>
		/// The name (LAND) of the country with this ISO 3166 code (numeric, alpha-2 or alpha-3); ""
		/// when there is none.
		/// </summary>
		public unsafe static string ErmittleLandAusISO(string strISO, bool bRefresh)
		{
			// Null or blank input gives "" without a search; the code is trimmed, so " DE " is
			// matched as DE.
			string s = (strISO ?? "").Trim();
			// A row matches on its numeric code through DBSatz.GleicheNr or on either alpha code
			// ignoring case, so "de" finds a row whose iso3166_a2 is DE; the row Suche returns is
			// the one used.
			DBSatz satz = s == "" ? null : Module1.Laender.Suche(l => DBSatz.GleicheNr(l.GetTrim("iso3166", false), s)
				|| string.Equals(l.GetTrim("iso3166_a2", false), s, StringComparison.OrdinalIgnoreCase)
				|| string.Equals(l.GetTrim("iso3166_a3", false), s, StringComparison.OrdinalIgnoreCase), bRefresh);
			// Country name trimmed, or "" when nothing matched.
			return satz == null ? "" : satz.GetTrim("land", false);
		}

		/// <summary>
		/// Both out values are "" when Land finds no row. True needs a row and a non-empty value in
		/// strFeld; a row with an empty code field still fills strLandText but returns false.
		/// </summary>
		private static bool LandISO(string strLand, string strFeld, out string strISO, out string strLandText, bool bRefresh)
		{
			DBSatz satz = Land(strLand, bRefresh);
			strISO = satz == null ? "" : satz.GetTrim(strFeld, false);
			strLandText = satz == null ? "" : satz.GetTrim("land", false);
			return satz != null && strISO != "";
		}

		/// <summary>
		/// Finds the LAENDER row for a code by trying the fields lkz, iso3166_a2 and iso3166_a3 in
		/// that order and returning the first hit, so a code that is the car code of one row and
		/// the alpha-2 code of another resolves to the car-code row. Blank or null input gives null
		/// at once.
		/// </summary>
		private static DBSatz Land(string strLand, bool bRefresh)
		{
			string s = (strLand ?? "").Trim();
			if (s == "")
				return null;
			foreach (string strFeld in new[] { "lkz", "iso3166_a2", "iso3166_a3" })
			{
				DBSatz satz = Module1.Laender.SucheText(strFeld, s, bRefresh);
				if (satz != null)
					return satz;
				// Only the first search gets the caller's bRefresh; the later ones pass false.
				bRefresh = false;
			}
			return null;
		}



		/// <summary>
		/// P_GSAG of SYSTEM.MEM via Kunde.
		/// </summary>
		public unsafe bool AI_Einstellungen_getGSAG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Kunde("GSAG");
		public unsafe bool AI_Einstellungen_getZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("ZebraCH");
		public unsafe bool AI_Einstellungen_setZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bZebraCH) => SetzeIni("ZebraCH", bZebraCH);
		public unsafe bool AI_Einstellungen_getSalamander(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("Salamander");
		public unsafe bool AI_Einstellungen_setSalamander(CAI_Einstellungen* m_pEinstellungen, bool bSalamander) => SetzeIni("Salamander", bSalamander);
		public unsafe bool AI_Einstellungen_getOptica(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("Optica");
		public unsafe bool AI_Einstellungen_setOptica(CAI_Einstellungen* m_pEinstellungen, bool bOpticaSystem) => SetzeIni("Optica", bOpticaSystem);
		public unsafe int AI_Einstellungen_getAbschlussJahr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("AbschlussJahr");
		public unsafe int AI_Einstellungen_getAbschlussMonat(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("AbschlussMonat");
		/// <summary>
		/// Length of the field nummer of table kunden as DBGetFeldLen reports it; the other Len
		/// getters below read their tables the same way.
		/// </summary>
		public static int LenKundenNr => TaldeVik.DBCode.DBGetFeldLen("kunden", "nummer");
		public unsafe int AI_Einstellungen_getPersonalLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => TaldeVik.DBCode.DBGetFeldLen("personal", "nummer");
		public unsafe int AI_Einstellungen_getArtikelLen(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe int AI_Einstellungen_getFilialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => TaldeVik.DBCode.DBGetFeldLen("filialen", "nummer");
		/// <summary>
		/// Integer keys FestBestellFiliale, VersandFiliale and VersandLager, 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getFestBestellFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("FestBestellFiliale");
		public unsafe int AI_Einstellungen_getVersandFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("VersandFiliale");
		public unsafe int AI_Einstellungen_getVersandLager(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("VersandLager");
		/// <summary>
		/// Systemland as text from the INI; the static Systemland property below reads it through
		/// an instance getter.
		/// </summary>
		public unsafe char* AI_Einstellungen_getSystemland(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Nativ.Text(IniText("Systemland"));
		/// <summary>
		/// P_WAEHR of SYSTEM.MEM with surrounding blanks trimmed, e.g. "EUR  " becomes "EUR".
		/// </summary>
		public unsafe char* AI_Einstellungen_getWaehrung(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("SYSTEM.MEM", "P_WAEHR").Trim());
		public unsafe bool AI_Einstellungen_getEVUS(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => Kunde("EVUS");
		public unsafe bool AI_Einstellungen_getSammelArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("SammelArtikel");
		public unsafe int AI_Einstellungen_getSammelFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("SammelFiliale");
		public unsafe bool AI_Einstellungen_getRedProtFuehren(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("RedProtFuehren");
		/// <summary>
		/// Read from section Einstellungen of the workstation's global INI, not the user's, so each
		/// workstation keeps its own Station number; 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getStation(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => MiroRoNET.GetIniArbGlobal(Sektion, "Station", 0);
		/// <summary>
		/// A_MASKE is passed on untrimmed, unlike the currency above; ArtikelMitMaske reads the
		/// same mask.
		/// </summary>
		public unsafe char* AI_Einstellungen_getArtikelMaske(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE"));
		/// <summary>
		/// Length from P_ISWARGRP of SYSTEM.MEM, while the colour and material lengths below come
		/// from the INI.
		/// </summary>
		public unsafe int AI_Einstellungen_getISWargrpLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => DBMem.GetMemInt("SYSTEM.MEM", "P_ISWARGRP");
		public unsafe int AI_Einstellungen_getISFarbeLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("ISFarbeLen");
		public unsafe int AI_Einstellungen_getISMaterialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("ISMaterialLen");
		/// <summary>
		/// The shop exports' licensed number of articles. Nothing shows where the licence keeps it,
		/// so none is licensed and no setting raises it: the licence check refuses.
		/// </summary>
		public unsafe int AI_Einstellungen_getISMaxArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => 0;
		public unsafe bool AI_Einstellungen_getDispoDatum(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("DispoDatum");
		/// <summary>
		/// The standard VAT rate: K_SVER of KALK.MEM (0 when it is missing).
		/// </summary>
		public unsafe double AI_Einstellungen_getUmsatzSteuer1(CAI_Einstellungen* m_pEinstellungen, bool bRefresh)
		{
			// GetMemDouble fills d through ref; its value is used only when the call returns true,
			// so a failed read gives 0 even if d was changed.
			double d = 0.0;
			return DBMem.GetMemDouble("KALK.MEM", "K_SVER", ref d) ? d : 0.0;
		}
		/// <summary>
		/// The second rate is an INI key of its own, 0.0 when missing.
		/// </summary>
		public unsafe double AI_Einstellungen_getUmsatzSteuer2(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniDouble("UmsatzSteuer2");
		/// <summary>
		/// Length of lieferer.nummer from the table definition.
		/// </summary>
		public unsafe int AI_Einstellungen_getLenLiefNr(CAI_Einstellungen* m_pEinstellungen, bool bAusDatei) => TaldeVik.DBCode.DBGetFeldLen("lieferer", "nummer");
		public unsafe int AI_Einstellungen_getLenWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => TaldeVik.DBCode.DBGetFeldLen("wargrp", "nummer");
		public unsafe int AI_Einstellungen_getLenEASWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("LenEASWarenGrpNr");
		public unsafe int AI_Einstellungen_getLenFarbNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("farben", "nummer");
		/// <summary>
		/// Number of records Module1.Farben.Saetze(false) returns; saisons, formen, material,
		/// preiskl and weiten are counted the same way.
		/// </summary>
		public unsafe int AI_Einstellungen_getAnzFarben(CAI_Einstellungen* m_pEinstellungen) => Module1.Farben.Saetze(false).Count;
		public unsafe int AI_Einstellungen_getLenSaisonNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("saisons", "nummer");
		public unsafe int AI_Einstellungen_getAnzSaisons(CAI_Einstellungen* m_pEinstellungen) => Module1.Saisons.Saetze(false).Count;
		public unsafe int AI_Einstellungen_getLenArtikelArtenNr(CAI_Einstellungen* m_pEinstellungen) => IniInt("LenArtikelArtenNr");
		/// <summary>
		/// Article kinds are counted through Module1.Liste over ArtikelArtColl rather than a Saetze
		/// call.
		/// </summary>
		public unsafe int AI_Einstellungen_getAnzArtikelArten(CAI_Einstellungen* m_pEinstellungen) => Module1.Liste(Module1.ArtikelArtColl(), false).Count;
		public unsafe int AI_Einstellungen_getLenFormNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("formen", "nummer");
		public unsafe int AI_Einstellungen_getAnzFormen(CAI_Einstellungen* m_pEinstellungen) => Module1.Formen.Saetze(false).Count;
		/// <summary>
		/// Counted through Module1.Liste over GroessenColl, like the article kinds.
		/// </summary>
		public unsafe int AI_Einstellungen_getAnzGroessengang(CAI_Einstellungen* m_pEinstellungen) => Module1.Liste(Module1.GroessenColl(), false).Count;
		public unsafe int AI_Einstellungen_getLenMaterialNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("material", "nummer");
		public unsafe int AI_Einstellungen_getAnzMaterial(CAI_Einstellungen* m_pEinstellungen) => Module1.Materialien.Saetze(false).Count;
		public unsafe int AI_Einstellungen_getLenPreisklNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("preiskl", "nummer");
		public unsafe int AI_Einstellungen_getAnzPreisklassen(CAI_Einstellungen* m_pEinstellungen) => Module1.Preisklassen.Saetze(false).Count;
		/// <summary>
		/// AnzVertSchl comes from the INI, unlike the neighbouring counts taken from the tables.
		/// </summary>
		public unsafe int AI_Einstellungen_getAnzVertSchl(CAI_Einstellungen* m_pEinstellungen) => IniInt("AnzVertSchl");
		public unsafe int AI_Einstellungen_getLenWeiteNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("weiten", "nummer");
		public unsafe int AI_Einstellungen_getAnzWeiten(CAI_Einstellungen* m_pEinstellungen) => Module1.Weiten.Saetze(false).Count;
		public unsafe int AI_Einstellungen_getLenZielgrpNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("zielgrp", "nummer");
		/// <summary>
		/// Length of the field kasse of filstat, not of a nummer field.
		/// </summary>
		public unsafe int AI_Einstellungen_getLenKassenNr(CAI_Einstellungen* m_pEinstellungen) => TaldeVik.DBCode.DBGetFeldLen("filstat", "kasse");
		/// <summary>
		/// MaxAnzFilialen as an INI integer, 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getMaxAnzFilialen(CAI_Einstellungen* m_pEinstellungen) => IniInt("MaxAnzFilialen");
		/// <summary>
		/// Each VirtuellBestand flag is a separate key of section Einstellungen.
		/// </summary>
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandVersand");
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersandAnforderung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandVersandAnforderung");
		public unsafe bool AI_Einstellungen_getVirtuellBestandKundenauswahl(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandKundenauswahl");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineVerkauf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandOnlineVerkauf");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWE(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandOnlineWE");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandOnlineWV");
		public unsafe bool AI_Einstellungen_getVirtuellBestandAnforderungen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("VirtuellBestandAnforderungen");
		public unsafe bool AI_Einstellungen_getClearingCenterExport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("ClearingCenterExport");
		public unsafe bool AI_Einstellungen_getHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("HTMLShopText");
		public unsafe bool AI_Einstellungen_setHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("HTMLShopText", bWert);
		public unsafe bool AI_Einstellungen_getBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("BLACKOUT");
		public unsafe bool AI_Einstellungen_setBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("BLACKOUT", bWert);
		/// <summary>
		/// Reads the integer key MaxILNLieferanten; the setter below writes the same key.
		/// </summary>
		public unsafe int AI_Einstellungen_getMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, bool bRefresh, bool bLizenz) => IniInt("MaxILNLieferanten");
		public unsafe bool AI_Einstellungen_setMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, int iWert) => SetzeIni("MaxILNLieferanten", iWert);
		public unsafe bool AI_Einstellungen_getUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("UniversalImport");
		public unsafe bool AI_Einstellungen_setUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("UniversalImport", bWert);
		public unsafe bool AI_Einstellungen_getUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("UniversalImportECC");
		public unsafe bool AI_Einstellungen_setUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("UniversalImportECC", bWert);
		public unsafe bool AI_Einstellungen_getUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("UniversalImportDCC");
		public unsafe bool AI_Einstellungen_setUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("UniversalImportDCC", bWert);
		public unsafe bool AI_Einstellungen_getUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("UniversalImportDCCviaSPoCC");
		public unsafe bool AI_Einstellungen_setUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("UniversalImportDCCviaSPoCC", bWert);
		public unsafe bool AI_Einstellungen_getUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("UniversalImportSPoCC");
		public unsafe bool AI_Einstellungen_setUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("UniversalImportSPoCC", bWert);
		public unsafe bool AI_Einstellungen_getSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("SPoCCGGBestimmen");
		public unsafe bool AI_Einstellungen_setSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("SPoCCGGBestimmen", bWert);
		public unsafe bool AI_Einstellungen_getSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("SPoCCArtikelEingabe");
		public unsafe bool AI_Einstellungen_setSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("SPoCCArtikelEingabe", bWert);
		public unsafe int AI_Einstellungen_getSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniInt("SPoCCVorschauQualitaet");
		public unsafe bool AI_Einstellungen_setSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, int iWert) => SetzeIni("SPoCCVorschauQualitaet", iWert);
		public unsafe bool AI_Einstellungen_getSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("SPoCCWWSBildVerwenden");
		public unsafe bool AI_Einstellungen_setSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("SPoCCWWSBildVerwenden", bWert);
		public unsafe bool AI_Einstellungen_getSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("SPoCCBilderUeberschreiben");
		public unsafe bool AI_Einstellungen_setSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("SPoCCBilderUeberschreiben", bWert);
		public unsafe bool AI_Einstellungen_getAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => IniBool("AnzeigeHerstellerbestand");
		public unsafe bool AI_Einstellungen_setAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bWert) => SetzeIni("AnzeigeHerstellerbestand", bWert);
		/// <summary>
		/// Comma list DieseBilder of the task's own section, e.g. task 2 reads [SPoCCBildAufgabe2]
		/// DieseBilder, split and trimmed by Liste.
		/// </summary>
		public unsafe static string[] getSPoCCBildAufgabeDieseBilder(int iAufgabeNr, bool bRefresh) => Liste(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "DieseBilder", ""));
		public unsafe static string[] getSPoCCBildAufgabeZuordnungen(int iAufgabeNr, bool bRefresh) => Liste(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Zuordnungen", ""));
		/// <summary>
		/// The task getters build the section name from the number, so iAufgabeNr 3 reads
		/// [SPoCCBildAufgabe3]; any number is accepted, and a missing section gives "" or false.
		/// </summary>
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Name", ""));
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZuordnen(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Zuordnen", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAktiv(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Aktiv", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "EinzelBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAlleBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "AlleBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "GewaehlteBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeRest1zu1(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Rest1zu1", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "NameBasisArtikelNr", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "NameBasisIArtNr", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "ZielEinzelBilder", ""));
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "ZipEinzelBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabe360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "360GradBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "NuriShopBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "NurAktiveArtikelBilder", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Ziel360GradBilder", ""));
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Zip360GradBilder", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "BildNameIstZipName", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "AufgabeNameIstZipName", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabe(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildAufgabe" + iAufgabeNr, "Aufgabe", ""));
		/// <summary>
		/// Number of active tasks as AktiveAufgaben counts them, up to the first task without a
		/// Name.
		/// </summary>
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv(CAI_Einstellungen* m_pEinstellungen) => AktiveAufgaben().Count;
		/// <summary>
		/// Maps a position in the list of active tasks to a task number: with tasks 1 and 3 active,
		/// position 0 gives 1 and position 1 gives 3, while 2 or -1 gives 0. The INI is scanned
		/// once for the bound and again for the element.
		/// </summary>
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabePositionInVector) => iAufgabePositionInVector >= 0 && iAufgabePositionInVector < AktiveAufgaben().Count ? AktiveAufgaben()[iAufgabePositionInVector] : 0;
		/// <summary>
		/// Target getters read [SPoCCBildZiel&lt;n&gt;] the way the task getters read theirs, "" or
		/// false when the key is missing.
		/// </summary>
		public unsafe char* AI_Einstellungen_getSPoCCBildZielName(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Name", ""));
		public unsafe char* AI_Einstellungen_getSPoCCBildZielTypTxt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "TypTxt", ""));
		public unsafe bool AI_Einstellungen_getSPoCCBildZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "FTP", 0) != 0;
		public unsafe bool AI_Einstellungen_getSPoCCBildZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Ordner", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildZielURL(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "URL", ""));
		public unsafe char* AI_Einstellungen_getSPoCCBildZielUser(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "User", ""));
		/// <summary>
		/// Passwort is returned as stored in the target's section.
		/// </summary>
		public unsafe char* AI_Einstellungen_getSPoCCBildZielPasswort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Passwort", ""));
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "ZielFTP", ""));
		public unsafe char* AI_Einstellungen_getSPoCCBildZielFingerprint(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Fingerprint", ""));
		/// <summary>
		/// UebertragungsArt and Port are integers, 0 when missing.
		/// </summary>
		public unsafe int AI_Einstellungen_getSPoCCBildZielUebertragungsArt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "UebertragungsArt", 0);
		public unsafe int AI_Einstellungen_getSPoCCBildZielPort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Port", 0);
		public unsafe bool AI_Einstellungen_getSPoCCBildZielPassiv(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Passiv", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "ZielOrdner", ""));
		/// <summary>
		/// Static dispatch settings are plain keys of section Einstellungen, read anew on each
		/// access.
		/// </summary>
		public unsafe static bool VersandImportNr => IniBool("VersandImportNr");
		public unsafe static int VersandEtiDruck => IniInt("VersandEtiDruck");
		public unsafe static bool VersandErwRab => IniBool("VersandErwRab");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielZipOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "ZipOrdner", 0) != 0;
		public unsafe char* AI_Einstellungen_getSPoCCBildZiel(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "Ziel", ""));
		public unsafe char* AI_Einstellungen_getSPoCCBildZielNameErgaenzen(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => Nativ.Text(MiroRoNET.GetIniGlobal("SPoCCBildZiel" + iZielNr, "NameErgaenzen", ""));
		/// <summary>
		/// Since Ziele has no gaps, position p gives p + 1 while p is below the count: with three
		/// targets, 0 gives 1, 2 gives 3 and 3 gives 0.
		/// </summary>
		public unsafe int AI_Einstellungen_getSPoCCBildZielNr(CAI_Einstellungen* m_pEinstellungen, int iZielPositionInVector) => iZielPositionInVector >= 0 && iZielPositionInVector < Ziele().Count ? Ziele()[iZielPositionInVector] : 0;
		/// <summary>
		/// P_ZALNENIA24 of SYSTEM.MEM via Kunde.
		/// </summary>
		public unsafe static bool Zalnenia24 => Kunde("Zalnenia24");
		public unsafe static bool Lantenia => Kunde("Lantenia");
		public unsafe static bool VersandMitNettoRech => IniBool("VersandMitNettoRech");
		/// <summary>
		/// Same using pattern as PersonalLen, through the instance getter getSystemland.
		/// </summary>
		public static string Systemland
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getSystemland();
			}
		}
		/// <summary>
		/// Looks the code up with Land (car code, then alpha-2, then alpha-3) without refresh and
		/// reads its ist_eu flag; an unknown or blank code gives false. Land runs twice, once for
		/// the null check and once for the flag.
		/// </summary>
		public unsafe static bool istEU_Land(string strSysLand) => Land(strSysLand, false) != null && Land(strSysLand, false).GetBool("ist_eu", false);
		public unsafe static bool VersandAoA => IniBool("VersandAoA");
		public unsafe static bool VersandDatevZahlartKto => IniBool("VersandDatevZahlartKto");
		public unsafe static bool VersandDatevAmazon => IniBool("VersandDatevAmazon");
		/// <summary>
		/// Text keys of the DATEV export are returned as stored, "" when missing.
		/// </summary>
		public unsafe static string VersandDatevAmazonKostSt => IniText("VersandDatevAmazonKostSt");
		public unsafe static bool VersandDatevIShopKto => IniBool("VersandDatevIShopKto");
		public unsafe static string VersandDatevKst => IniText("VersandDatevKst");
		public unsafe static string VersandDatevAmazonDebitKto => IniText("VersandDatevAmazonDebitKto");
		public unsafe static bool VersandDatevKundName => IniBool("VersandDatevKundName");
		public unsafe static string VersandDatevPraefixKunde => IniText("VersandDatevPraefixKunde");
		public unsafe static bool VersandDatevPorto => IniBool("VersandDatevPorto");
		public unsafe static string VersandDatevPortoErloesKto => IniText("VersandDatevPortoErloesKto");
		public unsafe static string VersandDatevAmazonErloesKto => IniText("VersandDatevAmazonErloesKto");
		public unsafe static string VersandDatevKonto => IniText("VersandDatevKonto");
		/// <summary>
		/// Reimport and poll flags, one key each, false when missing.
		/// </summary>
		public unsafe static bool VersandDHLReimport => IniBool("VersandDHLReimport");
		public unsafe static bool VersandDHLPoll => IniBool("VersandDHLPoll");
		public unsafe static bool VersandDHLGKPReimport => IniBool("VersandDHLGKPReimport");
		public unsafe static bool VersandDHLGKPPoll => IniBool("VersandDHLGKPPoll");
		public unsafe static bool VersandDPDReimport => IniBool("VersandDPDReimport");
		public unsafe static bool VersandDPDPoll => IniBool("VersandDPDPoll");
		public unsafe static bool Syraren => Kunde("Syraren");
		public unsafe static bool VelroDex => Kunde("VelroDex");
		/// <summary>
		/// Same using pattern through getMaxGroesse.
		/// </summary>
		public static int MaxGroesse
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getMaxGroesse();
			}
		}
		/// <summary>
		/// Same using pattern through getStation; AI_Einstellungen_getStation reads the workstation
		/// INI.
		/// </summary>
		public static int Station
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getStation();
			}
		}
		/// <summary>
		/// LiefNummerTyp as an INI integer, 0 when missing.
		/// </summary>
		public unsafe static int LiefNummerTyp => IniInt("LiefNummerTyp");
		/// <summary>
		/// The length of ishop.ishopnr turned into text with the invariant culture, e.g. 5 becomes
		/// "5".
		/// </summary>
		public unsafe static string LenShopNr => TaldeVik.DBCode.DBGetFeldLen("ishop", "ishopnr").ToString(System.Globalization.CultureInfo.InvariantCulture);
		public static string StockMngBestKorrTxt
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getStockMngBestKorrTxt();
			}
		}
		public static bool LagerortErweitertVirtuell
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLagerortErweitertVirtuell();
			}
		}
		/// <summary>
		/// Account names and passwords for the shipping services are plain text keys of section
		/// Einstellungen, "" when missing.
		/// </summary>
		public unsafe static string VersandDHLGKP_Benutzer => IniText("VersandDHLGKP_Benutzer");
		public unsafe static string VersandDHLGKP_Pwd => IniText("VersandDHLGKP_Pwd");
		public unsafe static string VersandDPDCloud_Benutzer => IniText("VersandDPDCloud_Benutzer");
		public unsafe static string VersandDPDCloud_Pwd => IniText("VersandDPDCloud_Pwd");
		/// <summary>
		/// Integer IDs, 0 when missing; the GUID below is kept as text.
		/// </summary>
		public unsafe static int VersandOePostClientID => IniInt("VersandOePostClientID");
		public unsafe static int VersandOePostOrgUnitID => IniInt("VersandOePostOrgUnitID");
		public unsafe static string VersandOePostOrgUnitGUID => IniText("VersandOePostOrgUnitGUID");
		public unsafe static string VersandChannelGuru_Benutzer => IniText("VersandChannelGuru_Benutzer");
		public unsafe static bool Dorteno => Kunde("Dorteno");
		/// <summary>
		/// Text key VersandDHLGKP_EKP, returned as stored.
		/// </summary>
		public unsafe static string VersandDHLGKP_EKP => IniText("VersandDHLGKP_EKP");
		public unsafe static bool RundSObranor => Kunde("RundSObranor");
		public unsafe static string VersandChannelGuru_Pwd => IniText("VersandChannelGuru_Pwd");
		/// <summary>
		/// The article number in the mask of ARTIKNR.MEM (A_MASKE): each '9' of the mask takes the
		/// next character of the number, the other characters of the mask stand as they are; what the
		/// mask has no room for is appended.
		/// </summary>
		public static string ArtikelMitMaske(string strArtikelNr)
		{
			// The mask is read on every call, untrimmed. Worked example: mask 999-99 with number
			// 12345 gives 123-45; number 1234567 gives 123-45 followed by 67, i.e. 123-4567; mask
			// A99 with 12 gives A12.
			string strMaske = DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE");
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			int i = 0;
			foreach (char c in strMaske)
			{
				// The check runs before each mask character, so once the number is used up no
				// later mask character is added: mask 99-99 with 12 gives 12, not 12-.
				if (i >= strArtikelNr.Length)
					break;
				// Only '9' consumes a character of the number; every other mask character is
				// copied, even between digits.
				sb.Append(c == '9' ? strArtikelNr[i++] : c);
			}
			// Whatever the mask had no '9' for is appended; when every character was used,
			// Substring(i) is empty.
			return sb.Append(strArtikelNr.Substring(i)).ToString();
		}
		/// <summary>
		/// Same using pattern as PersonalLen through getPosInArtNrForm; the PosInArtNr properties
		/// below follow it.
		/// </summary>
		public static int PosInArtNrForm
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrForm();
			}
		}
		public static int PosInArtNrWeite
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrWeite();
			}
		}
		public static int PosInArtNrFarbe
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrFarbe();
			}
		}
		public static int PosInArtNrSaison
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrSaison();
			}
		}
		public static int PosInArtNrWarengruppen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrWarengruppen();
			}
		}
		public static int PosInArtNrMaterial
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrMaterial();
			}
		}
		public static bool LagerortErweitert
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLagerortErweitert();
			}
		}
		/// <summary>
		/// Instance form of ArtikelMitMaske with the same result.
		/// </summary>
		public string getArtikelMitMaske(string m_rfStrArtikNr) => ArtikelMitMaske(m_rfStrArtikNr);
		public unsafe static bool VersandPDFStruktur => IniBool("VersandPDFStruktur");
		/// <summary>
		/// LagerortChaos flag of section Einstellungen, a key apart from LagerortErweitert.
		/// </summary>
		public unsafe static bool LagerortChaos => IniBool("LagerortChaos");
		public static int LenArtikel_Nr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenArtikel_Nr();
			}
		}
		public static bool VirtuellBestandKundenauswahl
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandKundenauswahl();
			}
		}
		public unsafe static bool Meltatro => Kunde("Meltatro");
		public static int LenLagerortGang
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenLagerortGang();
			}
		}
		/// <summary>
		/// IsFilPreiValid is an INI flag like the others, false when missing.
		/// </summary>
		public unsafe static bool IsFilPreiValid => IniBool("IsFilPreiValid");
		public static bool VirtuellBestandVersand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandVersand();
			}
		}
		public unsafe static bool VersandMwStAusland => IniBool("VersandMwStAusland");
		/// <summary>
		/// Same using pattern through getFedas.
		/// </summary>
		public static bool Fedas
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getFedas();
			}
		}
		/// <summary>
		/// Plain static field: assigning it writes nothing to the INI; the INI key InvMisch is read
		/// and written through AI_Einstellungen_getInvMisch and AI_Einstellungen_setInvMisch.
		/// </summary>
		public static bool InvMisch;  // FIELD
		/// <summary>
		/// Plain static field, likewise apart from the INI key InvRohG.
		/// </summary>
		public static double InvRohG;  // FIELD
		public unsafe static int VersandRechNrMitPraefix => IniInt("VersandRechNrMitPraefix");
		public unsafe static bool TelriTo => Kunde("TelriTo");
		public unsafe static string VersandNachsendText => IniText("VersandNachsendText");
		/// <summary>
		/// Same using pattern through getMinusBestand.
		/// </summary>
		public static bool MinusBestand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getMinusBestand();
			}
		}
		/// <summary>
		/// Number of price fields vk1, vk2 ... of PREISGRP via Felder, e.g. 6 when vk1 to vk6 exist
		/// and vk7 does not.
		/// </summary>
		public unsafe static int AnzahlPreise => Felder("preisgrp", "vk");
		public unsafe static bool VersandVerkRech => IniBool("VersandVerkRech");
		/// <summary>
		/// Plain static field, apart from the INI key InvBewSchema.
		/// </summary>
		public static int InvBewSchema;  // FIELD
		/// <summary>
		/// Same using pattern through getReklTage.
		/// </summary>
		public static int ReklTage
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getReklTage();
			}
		}
		/// <summary>
		/// SysLanguage as an INI integer, 0 when missing.
		/// </summary>
		public unsafe static int SysLanguage => IniInt("SysLanguage");
		public static bool AnzeigeHerstellerbestand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzeigeHerstellerbestand();
			}
		}
		public static bool VirtuellBestandOnlineVerkauf
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineVerkauf();
			}
		}
		public static bool VirtuellBestandOnlineWE
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineWE();
			}
		}
		public static bool VirtuellBestandOnlineWV
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineWV();
			}
		}
		public static bool VirtuellBestandAnforderungen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandAnforderungen();
			}
		}
		/// <summary>
		/// Same using pattern through getVersandLager.
		/// </summary>
		public static int VersandLager
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVersandLager();
			}
		}
		public static int FilialLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getFilialLen();
			}
		}
		public unsafe static bool VersandUmlagern => IniBool("VersandUmlagern");
		public static bool VirtuellBestandVersandAnforderung
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandVersandAnforderung();
			}
		}
		public static int ArtikelLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getArtikelLen();
			}
		}
		/// <summary>
		/// Same source as AI_Einstellungen_getLenWarenGrpNr: the length of wargrp.nummer.
		/// </summary>
		public unsafe static int MaxStellenWarengruppen => TaldeVik.DBCode.DBGetFeldLen("wargrp", "nummer");
		public static int AnzArtikelArten
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzArtikelArten();
			}
		}
		/// <summary>
		/// Through getWaehrung; each read creates and disposes its own AI_Einstellungen.
		/// </summary>
		public static string Waehrung
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getWaehrung();
			}
		}
		public static int LenFarbNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenFarbNr();
			}
		}
		public static int LenLiefNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenLiefNr();
			}
		}
		public static int LenWarenGrpNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenWarenGrpNr();
			}
		}
		public static int LenEASWarenGrpNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenEASWarenGrpNr();
			}
		}
		/// <summary>
		/// P_RUNDSEIGENRIEDEN of SYSTEM.MEM via Kunde.
		/// </summary>
		public unsafe static bool RundSEigenrieden => Kunde("RundSEigenrieden");
		public static int AnzFarben
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzFarben();
			}
		}
		public static int AnzWeiten
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzWeiten();
			}
		}
		public unsafe static bool VirtuellBestandManuell => IniBool("VirtuellBestandManuell");
		/// <summary>
		/// SPoCC connection values are text keys returned as stored, "" when missing.
		/// </summary>
		public unsafe static string SPoCCBaseURL => IniText("SPoCCBaseURL");
		public unsafe static string SPoCCUserToken => IniText("SPoCCUserToken");
		public unsafe static string SPoCCUserTokenGSuTS => IniText("SPoCCUserTokenGSuTS");
		public unsafe static string SPoCCUserTokenReserve => IniText("SPoCCUserTokenReserve");
		public unsafe static string SPoCCRetailerID => IniText("SPoCCRetailerID");
		/// <summary>
		/// Same using pattern through getSalamander.
		/// </summary>
		public static bool Salamander
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getSalamander();
			}
		}
		public static int PPC_WvImport
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPPC_WvImport();
			}
		}
		/// <summary>
		/// Same using pattern through getISMaxArtikel.
		/// </summary>
		public static int ISMaxArtikel
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISMaxArtikel();
			}
		}
		public unsafe static bool WelroZo => Kunde("WelroZo");
		/// <summary>
		/// Same using pattern through getHTMLShopText.
		/// </summary>
		public static bool HTMLShopText
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getHTMLShopText();
			}
		}
		/// <summary>
		/// Einheiten as a comma list, empty when missing.
		/// </summary>
		public unsafe static string[] getEinheiten() => IniListe("Einheiten");
		public unsafe static bool Klauser => Kunde("Klauser");
		public static int ISFarbeLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISFarbeLen();
			}
		}
		public static int ISMaterialLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISMaterialLen();
			}
		}
		public static int LenArtikelArtenNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenArtikelArtenNr();
			}
		}
		public static int LenFormNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenFormNr();
			}
		}
		public static int LenMaterialNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenMaterialNr();
			}
		}
		public static int LenWeiteNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenWeiteNr();
			}
		}
		public static int LenSaisonNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenSaisonNr();
			}
		}
		public static int LenPreisklNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenPreisklNr();
			}
		}
		/// <summary>
		/// Same using pattern through getISWargrpLen.
		/// </summary>
		public static int ISWargrpLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISWargrpLen();
			}
		}
		/// <summary>
		/// Last of the using-pattern properties, through getDispoDatum.
		/// </summary>
		public static bool DispoDatum
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getDispoDatum();
			}
		}
	}
}
