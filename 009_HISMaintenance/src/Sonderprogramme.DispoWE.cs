/*
 * Finds AufNrInt values that the ARTBESTP scan reports and, on request, gives each AufNrInt and
 * IArtNr pair a new AufNrInt in ARTBESTP, DISPPREP, ARTBEST, DISPPREI, FIL_VORM, ART_EING and
 * ART_EINP. The public method opens eight DBDatei files and reads ARTBESTP without a filter. It
 * reads every other file only for the AufNrInt keys found there, logs the problems and builds a
 * table of new numbers. It then writes a CSV overview and a second CSV listing articles whose
 * goods-receipt quantity or price values do not appear in the dispo file. Files are rewritten only
 * after the user answers Yes and a zip backup succeeds, with ARTBESTP first, and the finally block
 * closes and disposes every file that was created.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using TaldeVik;

namespace HISMaintenance
{
	/// <summary>
	/// Klasse f&uuml;r spezielle Korrekturprogramme, die einmalig bei speziellen Problem bei Kunden genutzt werden k&ouml;nnen
	/// </summary>
	public static partial class Sonderprogramme
	{

		/// <summary>
		/// Betrifft HIS-Version 8: korrigiert die Datei DISPPREP (Dispo) bzw. WL (ARTIBESTP) und WE (ART_EING; ART_EINP) und ARTIKEL (beide Dateien: ARTBEST, ARTBESTP, DISPPREP, DISPPREI, FIL_VORM, ART_EING, ART_EINP)
		/// Hat der Kunde fehlerhafte AufNrInt, dann wird deren AufNrInt neu vergeben, so dass sie nicht mehr Mehrfach in Dispo bzw. WL vorkommt ()
		/// </summary>
		public static void korrigiereDispoWEAufNrInt()
		{
			// Second-precision timestamp in the form yyyyMMdd_HHmmss, shared by the text log, both
			// CSV files and the backup folder and zip, so everything from one run carries the same
			// suffix.
			string strDS = System.DateTime.Now.ToString("yyyyMMdd_HHmmss");
			// Protokoll-Datei (nur Text)
			string strDateiProtokoll = "Debug\\HISMaintenance\\HISMaintenance_KorrekturDispoAufNrInt_" + strDS + ".txt";

			// DBDatei für Aufträge (WL)
			DBDatei DATEI_ARTBESTP = null;
			// DBDatei für Dispo
			DBDatei DATEI_DISPREP = null;
			// DBDatei für WL-Aufträge
			DBDatei DATEI_ARTBEST = null;
			// DBDatei für Dispo-Preiszeilen
			DBDatei DATEI_DISPREI = null;
			// DBDatei für Vormerkungen
			DBDatei DATEI_FILVORM = null;
			// DBDatei für Wareneingänge
			DBDatei DATEI_AEING = null;
			// DBDatei für Wareneingangs-Positionen
			DBDatei DATEI_AEINP = null;
			// DBDatei für Artikel
			DBDatei DATEI_ARTIKEL = null;

			// Declared outside the try so that catch and finally can end the wait display; each
			// path that ends it also sets it to null, so the finally block never ends it a second
			// time.
			HISForm.Tools.AI_Waiter Waiter = null;

			try
			{
				Waiter = new HISForm.Tools.AI_Waiter(null, true, true);
				Waiter.TitelText = "Korrektur AUF_NRINT in Dispo + WE (HIS V8 Bug)";
				Waiter.InfoText = "Prüfung läuft";
				// The wait display stays up while all files are opened and read, and is ended
				// before any dialog is shown.
				Waiter.BeginWait();

				DBCode.Write_Prot("Start Pruefung", strDateiProtokoll, true);

				DBCode.Write_Prot("Oeffne Dateien", strDateiProtokoll, true);

				// ARTBESTP-Positionen lesen
				DATEI_ARTBESTP = new DBDatei("ARTBESTP");
				// select is only called on a file that reports valid; an invalid file is left
				// unselected but is still passed to the reading step below.
				if (DATEI_ARTBESTP.isValid()) DATEI_ARTBESTP.select("ARTBEPID");
				// DISPREP-Positionen lesen
				DATEI_DISPREP = new DBDatei("DISPPREP");
				if (DATEI_DISPREP.isValid()) DATEI_DISPREP.select();
				// ARTBEST-Positionen lesen
				DATEI_ARTBEST = new DBDatei("ARTBEST");
				if (DATEI_ARTBEST.isValid()) DATEI_ARTBEST.select();
				// DISPREI-Positionen lesen
				DATEI_DISPREI = new DBDatei("DISPPREI");
				if (DATEI_DISPREI.isValid()) DATEI_DISPREI.select(""); // ORDER_BY bei Select funktioniert noch nicht, deswege ohne Sortierung
				// FILVORM-Positionen lesen
				DATEI_FILVORM = new DBDatei("FIL_VORM");
				if (DATEI_FILVORM.isValid()) DATEI_FILVORM.select();
				// ART_EING Positionen lesen
				DATEI_AEING = new DBDatei("ART_EING");
				if (DATEI_AEING.isValid()) DATEI_AEING.select();
				// ART_EINP-Positionen lesen
				DATEI_AEINP = new DBDatei("ART_EINP");
				if (DATEI_AEINP.isValid()) DATEI_AEINP.select();
				// ARTIKEL-Positionen lesen
				DATEI_ARTIKEL = new DBDatei("ARTIKEL");
				// ARTIKEL is not scanned like the other files; it is only used later for HISSeek
				// lookups by IArtNr while the manual-check CSV is written.
				if (DATEI_ARTIKEL.isValid()) DATEI_ARTIKEL.select("ARTIKEL");

				// ARTBESTP-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei ARTBESTP", strDateiProtokoll, true);
				// Read with a null key filter; the result maps AufNrInt to IArtNr to a list of
				// ints. The code treats its keys as the set of duplicated AufNrInt: every later
				// file is read only for these keys, and an empty result ends the run.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_ARTBESTP =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_ARTBESTP, "ARTBESTP", null);
				// Count here is the number of distinct AufNrInt keys, not the number of records.
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_ARTBESTP.Count), strDateiProtokoll, true);

				// Wenn keine Fehler bei ARTBESTP ist eine Korrektur nicht notwendig
				if (LISTE_NRINT_ARTBESTP.Count == 0)
				{
					Waiter.EndWait();
					// Cleared so the finally block does not end the wait display again after the
					// return below.
					Waiter = null;
					MessageBox.Show("Es wurden keine mehrfach vergebenen AufNrInt gefunden.\r\nEs ist keine Korrektur nötig!\r\n\r\nFunktion wird beendet!");
					DBCode.Write_Prot("Es wurden keine mehrfach vergebenen AufNrInt gefunden.\r\nEs ist keine Korrektur nötig!", strDateiProtokoll, true);
					// The finally block still runs after this return, so every opened file is
					// closed.
					return;
				}

				// DISPREP-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei DISPPREP", strDateiProtokoll, true);
				// These four maps start empty and are passed by ref to the longer reading
				// overload. They are read afterwards as one quantity and one price per AufNrInt
				// and IArtNr, and as lists of all quantities and prices per IArtNr.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_DISPREP_MNG = new System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_DISPREP_PRS = new System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_DISPREP_ARTIKEL_MNG = new System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_DISPREP_ARTIKEL_PRS = new System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>>();
				// Each call gets its own copy of the ARTBESTP keys, so the key set used by the
				// later reads is a separate list object.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_DISPREP =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_DISPREP, "DISPPREP", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys), ref LISTE_NRINT_DISPREP_MNG, ref LISTE_NRINT_DISPREP_PRS, ref LISTE_DISPREP_ARTIKEL_MNG, ref LISTE_DISPREP_ARTIKEL_PRS);
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_DISPREP.Count), strDateiProtokoll, true);

				// ARTBEST-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei ARTBEST", strDateiProtokoll, true);
				// ARTBEST, DISPPREI, FIL_VORM and ART_EINP use the short overload, which collects
				// no quantity or price data.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_ARTBEST =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_ARTBEST, "ARTBEST", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys));
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_ARTBEST.Count), strDateiProtokoll, true);

				// DISPREI-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei DISPPREI", strDateiProtokoll, true);
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_DISPREI =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_DISPREI, "DISPPREI", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys));
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_DISPREI.Count), strDateiProtokoll, true);

				// FILVORM-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei FIL_VORM", strDateiProtokoll, true);
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_FILVORM =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_FILVORM, "FIL_VORM", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys));
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_FILVORM.Count), strDateiProtokoll, true);

				// ART_EING-Datei auslesen
				DBCode.Write_Prot("Pruefe Datei ART_EING", strDateiProtokoll, true);
				// Same four-map set as for DISPPREP; later the single ART_EING values per pair are
				// compared with the DISPPREP per-article lists.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_AEING_MNG = new System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_AEING_PRS = new System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_AEING_ARTIKEL_MNG = new System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_AEING_ARTIKEL_PRS = new System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>>();
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_AEING =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_AEING, "ART_EING", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys), ref LISTE_NRINT_AEING_MNG, ref LISTE_NRINT_AEING_PRS, ref LISTE_AEING_ARTIKEL_MNG, ref LISTE_AEING_ARTIKEL_PRS); ;
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_AEING.Count), strDateiProtokoll, true);

				// Position der Wareneingänge auslesen
				DBCode.Write_Prot("Pruefe Datei ART_EINP", strDateiProtokoll, true);
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> LISTE_NRINT_AEINP =
						korrigiereDispoWEAufNrInt_leseDatei(ref DATEI_AEINP, "ART_EINP", new System.Collections.Generic.List<string>(LISTE_NRINT_ARTBESTP.Keys));
				DBCode.Write_Prot(String.Format("  Anzahl: {0}", LISTE_NRINT_AEINP.Count), strDateiProtokoll, true);

				// Problembehandlung ausgeben
				// ARTBESTP

				foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> el1 in LISTE_NRINT_ARTBESTP)
				{
					// For ARTBESTP only IArtNr with more than one entry under the same AufNrInt
					// are logged.
					foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.List<int>> el2 in el1.Value)
					{
						if (el2.Value.Count > 1) DBCode.Write_Prot(String.Format("  Problem AufNrInt {0} / IArtNr {1} / Anzahl DS: {2} (mehrfache DS zu gleicher IArtNr)", el1.Key, el2.Key, el2.Value.Count), strDateiProtokoll, true);
					}
				}
				// FILVORM
				foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> el1 in LISTE_NRINT_FILVORM)
				{
					// Every FIL_VORM entry for an affected AufNrInt is logged whatever its count,
					// since the log text announces that these entries are deleted during the
					// correction.
					foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.List<int>> el2 in el1.Value)
					{
						DBCode.Write_Prot(String.Format("  AufNrInt {0} / IArtNr {1} / Anzahl DS: {2} (Vormerkung vorhanden / wird bei Korrektur geloescht!)", el1.Key, el2.Key, el2.Value.Count), strDateiProtokoll, true);
					}
				}

				// The wait display is ended before the modal question and cleared so that catch
				// and finally skip it.
				Waiter.EndWait();
				Waiter = null;
				bool blnStartKorrektur = false;
				// Only the answer is stored here. The new numbers and both CSV files are produced
				// whether the user answers Yes or No, and the data files are changed later only on
				// Yes. Count() is the LINQ extension and yields the same value as Count.
				blnStartKorrektur = (MessageBox.Show("Es wurden " + LISTE_NRINT_ARTBESTP.Count().ToString() + " mehrfach vergebene AufNrInt gefunden.\r\n" + "\r\n" +
					"Soll die Korrektur gestartet werden?\r\n", "Frage", MessageBoxButtons.YesNo)
						== System.Windows.Forms.DialogResult.Yes);

				// Neue AufNrInt generieren
				DBCode.Write_Prot("Ermittle neue AufNrInt", strDateiProtokoll, true);
				// Maps each old AufNrInt to a map from IArtNr to its new AufNrInt; every
				// correction call receives this table, and the last CSV column shows its entries.
				System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, string>> LISTE_NRINT_KONVERTIERUNG = new System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, string>>();
				string strAufNrInt;
				string strOrigAufNrInt;
				string strIArtNr;
				// Reused for every AufNrInt and cleared at the start of each, it orders all int
				// entries of one AufNrInt across its IArtNr, so numbering follows their ascending
				// order.
				System.Collections.Generic.SortedList<int, string> LISTE_NEUE_AUFNRINT = new System.Collections.Generic.SortedList<int, string>();
				int intAufNrIntNr = 0;
				foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> el1 in LISTE_NRINT_ARTBESTP)
				{
					strOrigAufNrInt = el1.Key;
					// The new number keeps the first 15 characters of the old one and appends a
					// counter; a key shorter than 15 characters makes Substring throw, and the
					// outer catch reports it.
					strAufNrInt = strOrigAufNrInt.Substring(0, 15);
					LISTE_NEUE_AUFNRINT.Clear();
					foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.List<int>> el2 in el1.Value)
					{
						strIArtNr = el2.Key;
						foreach (int el3 in el2.Value)
						{
							// SortedList.Add throws on an existing key, so the same int under two
							// IArtNr of one AufNrInt ends the run through the outer catch.
							LISTE_NEUE_AUFNRINT.Add(el3, strIArtNr);
						}
					}
					LISTE_NRINT_KONVERTIERUNG.Add(el1.Key, new System.Collections.Generic.SortedList<string, string>());
					// The counter restarts for every AufNrInt, so a new number is distinct only
					// together with its 15-character prefix.
					intAufNrIntNr = 0;
					foreach (System.Collections.Generic.KeyValuePair<int, string> el3 in LISTE_NEUE_AUFNRINT)
					{
						intAufNrIntNr++;
						strIArtNr = el3.Value;
						// An IArtNr keeps the number of its lowest int, but its later ints still
						// advance the counter. Example: IArtNr A with ints 7 and 12 and B with 9
						// sort as 7→A, 9→B, 12→A. A gets suffix 001 and B gets 002, the third step
						// is skipped, and 003 is never used.
						if (!LISTE_NRINT_KONVERTIERUNG[strOrigAufNrInt].ContainsKey(strIArtNr))
						{
							// D03 pads to at least three digits, so 1 gives 001; from 1000 on the
							// suffix has four digits and the new number is one character longer.
							LISTE_NRINT_KONVERTIERUNG[strOrigAufNrInt].Add(strIArtNr, String.Format("{0}{1:D03}", strAufNrInt, intAufNrIntNr));
						}
					}
				}

				DBCode.Write_Prot("Schreibe CSV-Protokoll-Datei", strDateiProtokoll, true);

				// Each IArtNr is added at most once, so an article with mismatches under several
				// AufNrInt gets a single row in the manual CSV.
				List<string> LISTE_IARTNR_PREISERROR = new List<string>();

				// Both CSV names are derived from the text log name by replacing its extension, so
				// they share its folder and timestamp.
				string strDateiProtokoll_CSV = strDateiProtokoll.Replace(".txt", ".csv");
				string strDateiProtokoll_CSV_Fehler = strDateiProtokoll.Replace(".txt", "_MANUELL.csv");

				// The false argument makes StreamWriter overwrite an existing file instead of
				// appending to it.
				using (System.IO.StreamWriter outFile = new System.IO.StreamWriter(strDateiProtokoll_CSV, false))
				{
					using (System.IO.StreamWriter outFileArtikel = new System.IO.StreamWriter(strDateiProtokoll_CSV_Fehler, false))
					{


						// One row per AufNrInt and IArtNr pair of ARTBESTP. The columns are the
						// entry counts per file, the ART_EING and DISPPREP values per pair, the
						// per-article value lists, the two Ja/Nein checks, the ARTBESTP entry
						// count and the new AufNrInt.
						outFile.WriteLine(@"AufNrInt;IArtNr;ARTBEST;DISPREI;DISPREP;ART_EING;ART_EINP;EKB AufNrInt ART_EING;EKB AufNrInt DISPPREP;EKN AufNrInt ART_EING;EKN AufNrInt DISPPREP;EKB IArtNr ART_EING;EKB IArtNr DISPPREP;EKN IArtNr ART_EING;EKN IArtNr DISPPREP;EKB AufNrInt ART_EING in DISPPREP?;EKN AufNrInt ART_EING in DISPPREP?;Anz DS;AufNrInt NEU");
						outFileArtikel.WriteLine("IArtNr;ArtikelNr");
						foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> el1 in LISTE_NRINT_ARTBESTP)
						{
							strOrigAufNrInt = el1.Key;
							foreach (System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.List<int>> el2 in el1.Value)
							{
								strIArtNr = el2.Key;
								string strZeile;
								strZeile = strOrigAufNrInt + ";";
								strZeile += strIArtNr + ";";
								// The column stays empty when the file has no entry for this pair;
								// otherwise it holds the number of ints collected for it.
								strZeile += ((LISTE_NRINT_ARTBEST.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_ARTBEST[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_ARTBEST[strOrigAufNrInt][strIArtNr].Count.ToString() : "") + ";";
								strZeile += ((LISTE_NRINT_DISPREI.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_DISPREI[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_DISPREI[strOrigAufNrInt][strIArtNr].Count.ToString() : "") + ";";
								strZeile += ((LISTE_NRINT_DISPREP.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_DISPREP[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_DISPREP[strOrigAufNrInt][strIArtNr].Count.ToString() : "") + ";";
								strZeile += ((LISTE_NRINT_AEING.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_AEING[strOrigAufNrInt][strIArtNr].Count.ToString() : "") + ";";
								strZeile += ((LISTE_NRINT_AEINP.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEINP[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_AEINP[strOrigAufNrInt][strIArtNr].Count.ToString() : "") + ";";

								// The quantity maps fill the EKB columns and the price maps fill
								// the EKN columns. "0.00" uses the current culture's decimal
								// separator, so under a German culture 1.5 becomes 1,50, and the
								// semicolon delimiter keeps that comma from splitting the column.
								strZeile += ((LISTE_NRINT_AEING_MNG.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_MNG[strOrigAufNrInt].ContainsKey(strIArtNr)) ? String.Format("{0:0.00}", LISTE_NRINT_AEING_MNG[strOrigAufNrInt][strIArtNr]) : "") + ";";
								strZeile += ((LISTE_NRINT_DISPREP_MNG.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_DISPREP_MNG[strOrigAufNrInt].ContainsKey(strIArtNr)) ? String.Format("{0:0.00}", LISTE_NRINT_DISPREP_MNG[strOrigAufNrInt][strIArtNr]) : "") + ";";
								strZeile += ((LISTE_NRINT_AEING_PRS.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_PRS[strOrigAufNrInt].ContainsKey(strIArtNr)) ? String.Format("{0:0.00}", LISTE_NRINT_AEING_PRS[strOrigAufNrInt][strIArtNr]) : "") + ";";
								strZeile += ((LISTE_NRINT_DISPREP_PRS.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_DISPREP_PRS[strOrigAufNrInt].ContainsKey(strIArtNr)) ? String.Format("{0:0.00}", LISTE_NRINT_DISPREP_PRS[strOrigAufNrInt][strIArtNr]) : "") + ";";

								// EKB Artikel (gesamt)
								if (LISTE_AEING_ARTIKEL_MNG.ContainsKey(strIArtNr))
								{
									// All values of the article go into one column with two
									// decimals, each followed by a space, so two values give "a b
									// " with a trailing space.
									foreach (double el3 in LISTE_AEING_ARTIKEL_MNG[strIArtNr])
									{
										strZeile += String.Format("{0:0.00} ", el3);
									}
								}
								strZeile += ";";
								// EKB Artikel (gesamt)
								if (LISTE_DISPREP_ARTIKEL_MNG.ContainsKey(strIArtNr))
								{
									foreach (double el3 in LISTE_DISPREP_ARTIKEL_MNG[strIArtNr])
									{
										strZeile += String.Format("{0:0.00} ", el3);
									}
								}
								strZeile += ";";
								// EKN Artikel (gesamt)
								if (LISTE_AEING_ARTIKEL_PRS.ContainsKey(strIArtNr))
								{
									// The price lists fill the two EKN article columns, ART_EING
									// first and DISPPREP second, matching the header order.
									foreach (double el3 in LISTE_AEING_ARTIKEL_PRS[strIArtNr])
									{
										strZeile += String.Format("{0:0.00} ", el3);
									}
								}
								strZeile += ";";
								// EKN Artikel (gesamt)
								if (LISTE_DISPREP_ARTIKEL_PRS.ContainsKey(strIArtNr))
								{
									foreach (double el3 in LISTE_DISPREP_ARTIKEL_PRS[strIArtNr])
									{
										strZeile += String.Format("{0:0.00} ", el3);
									}
								}
								strZeile += ";";

								// Writes Ja when the ART_EING quantity for this pair occurs among
								// the DISPPREP quantities of the whole article, and Nein
								// otherwise. The column stays empty when either side has no data.
								// List.Contains compares doubles exactly, so 1.5 and 1.4999999
								// count as different.
								if (
									(LISTE_NRINT_AEING_MNG.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_MNG[strOrigAufNrInt].ContainsKey(strIArtNr) && LISTE_DISPREP_ARTIKEL_MNG.ContainsKey(strIArtNr)))
								{
									strZeile += ((LISTE_DISPREP_ARTIKEL_MNG[strIArtNr].Contains(LISTE_NRINT_AEING_MNG[strOrigAufNrInt][strIArtNr])) ? "Ja" : "Nein") + ";";
								}
								else
								{
									strZeile += ";";
								}
								// Same check for the price maps, filling the EKN column.
								if ((LISTE_NRINT_AEING_PRS.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_PRS[strOrigAufNrInt].ContainsKey(strIArtNr) && LISTE_DISPREP_ARTIKEL_PRS.ContainsKey(strIArtNr)))
								{
									strZeile += ((LISTE_DISPREP_ARTIKEL_PRS[strIArtNr].Contains(LISTE_NRINT_AEING_PRS[strOrigAufNrInt][strIArtNr])) ? "Ja" : "Nein") + ";";
								}
								else
								{
									strZeile += ";";
								}

								// Anzahl DS mit gleicher IArtNr und gleicher AufNrInt
								strZeile += el2.Value.Count.ToString() + ";";
								// Empty only when the pair has no entry in the conversion table,
								// which happens when its int list is empty.
								strZeile += ((LISTE_NRINT_KONVERTIERUNG.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_KONVERTIERUNG[strOrigAufNrInt].ContainsKey(strIArtNr)) ? LISTE_NRINT_KONVERTIERUNG[strOrigAufNrInt][strIArtNr] : "") + ";";
								// Datei speichern
								outFile.WriteLine(strZeile);

								// Diejenigen Fehler raussortieren, die behandelt werden sowohl für Wareneingangsbelege und Artikelstammensträge müssen behandelt werden
								if (!LISTE_IARTNR_PREISERROR.Contains(strIArtNr))
								{
									// An article goes to the manual CSV when its ART_EING quantity
									// or price for this AufNrInt is absent from the DISPPREP
									// values of that article. A pair where either side has no data
									// does not count as a mismatch.
									if (
											(LISTE_NRINT_AEING_MNG.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_MNG[strOrigAufNrInt].ContainsKey(strIArtNr) && LISTE_DISPREP_ARTIKEL_MNG.ContainsKey(strIArtNr) && !LISTE_DISPREP_ARTIKEL_MNG[strIArtNr].Contains(LISTE_NRINT_AEING_MNG[strOrigAufNrInt][strIArtNr]))
											||
											(LISTE_NRINT_AEING_PRS.ContainsKey(strOrigAufNrInt) && LISTE_NRINT_AEING_PRS[strOrigAufNrInt].ContainsKey(strIArtNr) && LISTE_DISPREP_ARTIKEL_PRS.ContainsKey(strIArtNr) && !LISTE_DISPREP_ARTIKEL_PRS[strIArtNr].Contains(LISTE_NRINT_AEING_PRS[strOrigAufNrInt][strIArtNr]))
										)
									{
										// The article number is written through the display mask
										// only when the seek reports __r4success; otherwise the
										// row holds just the IArtNr and an empty second column.
										if (DATEI_ARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success)
										{
											outFileArtikel.WriteLine(strIArtNr + ";" + MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(DATEI_ARTIKEL.GetTrim("ARTIKEL_NR")));
										}
										else
										{
											outFileArtikel.WriteLine(strIArtNr + ";");
										}

										// Recorded after the row is written, so later AufNrInt of
										// the same article skip the whole check.
										LISTE_IARTNR_PREISERROR.Add(strIArtNr);
									}
								}
							}
						}
						// Closing here flushes both CSV files before the correction starts; the
						// enclosing using blocks still dispose the writers when they end.
						outFile.Close();
						outFileArtikel.Close();
					}

					// Korrektur durchführen
					if (blnStartKorrektur)
					{
						// A fresh wait display for the backup and correction phase; if anything
						// throws, catch and finally end it.
						Waiter = new HISForm.Tools.AI_Waiter(null, true, true);
						Waiter.TitelText = "Korrektur AUF_NRINT in Dispo + WE (HIS V8 Bug)";
						Waiter.InfoText = "Sicherung und Korrektur läuft";
						Waiter.BeginWait();
						DBCode.Write_Prot("Start Korrektur", strDateiProtokoll, true);

						// GetDBF() is concatenated with no separator, so the code relies on it
						// ending in one; the BACKUP folder is created beside the data files when
						// missing.
						string strBackupFile = DBCode.GetDBF() + "BACKUP";
						if (!System.IO.Directory.Exists(strBackupFile)) System.IO.Directory.CreateDirectory(strBackupFile);
						// File.Copy without an overwrite flag throws when the target exists; the
						// per-second timestamp gives each run its own subfolder.
						strBackupFile = strBackupFile + "\\" + "Korrektur_DispoAufNrInt_" + strDS;
						if (!System.IO.Directory.Exists(strBackupFile)) System.IO.Directory.CreateDirectory(strBackupFile);
						DBCode.Write_Prot("Sicherung-ZIP wird erzeugt: " + strBackupFile + ".zip", strDateiProtokoll, true);

						// Dateien in temporäres Verzeichnis kopieren
						System.IO.File.Copy(DBCode.GetDBF() + "ARTBEST.DBF", System.IO.Path.Combine(strBackupFile, "ARTBEST.DBF"));
						// Nine files are copied: the .DBF of the seven files that can be
						// corrected, plus the .DBT of ARTBEST and ARTBESTP. ARTIKEL is not copied.
						System.IO.File.Copy(DBCode.GetDBF() + "ARTBEST.DBT", System.IO.Path.Combine(strBackupFile, "ARTBEST.DBT"));
						System.IO.File.Copy(DBCode.GetDBF() + "DISPPREI.DBF", System.IO.Path.Combine(strBackupFile, "DISPPREI.DBF"));
						System.IO.File.Copy(DBCode.GetDBF() + "FIL_VORM.DBF", System.IO.Path.Combine(strBackupFile, "FIL_VORM.DBF"));
						System.IO.File.Copy(DBCode.GetDBF() + "ARTBESTP.DBF", System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBF"));
						System.IO.File.Copy(DBCode.GetDBF() + "ARTBESTP.DBT", System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBT"));
						System.IO.File.Copy(DBCode.GetDBF() + "DISPPREP.DBF", System.IO.Path.Combine(strBackupFile, "DISPPREP.DBF"));
						System.IO.File.Copy(DBCode.GetDBF() + "ART_EING.DBF", System.IO.Path.Combine(strBackupFile, "ART_EING.DBF"));
						System.IO.File.Copy(DBCode.GetDBF() + "ART_EINP.DBF", System.IO.Path.Combine(strBackupFile, "ART_EINP.DBF"));
						// The correction runs only when createZip returns true; the zip of the
						// nine copies is what remains as the backup once the temporary folder is
						// removed.
						if (MidaVik.MidaVik.createZip(strBackupFile + ".zip",
								new string[]{
									System.IO.Path.Combine(strBackupFile, "ARTBEST.DBF"),
										System.IO.Path.Combine(strBackupFile, "ARTBEST.DBT"),
										System.IO.Path.Combine(strBackupFile, "DISPPREI.DBF"),
										System.IO.Path.Combine(strBackupFile, "FIL_VORM.DBF"),
										System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBF"),
										System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBT"),
										System.IO.Path.Combine(strBackupFile, "DISPPREP.DBF"),
										System.IO.Path.Combine(strBackupFile, "ART_EING.DBF"),
										System.IO.Path.Combine(strBackupFile, "ART_EINP.DBF") }, true, false))
						{
							// Failures while removing the temporary copies are swallowed and do
							// not stop the correction. Directory.Delete without recursion fails if
							// any copy remains, so the folder can be left behind.
							try
							{
								// Temporäre Dateien löschen
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ARTBEST.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ARTBEST.DBT"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "DISPPREI.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "FIL_VORM.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ARTBESTP.DBT"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "DISPPREP.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ART_EING.DBF"));
								System.IO.File.Delete(System.IO.Path.Combine(strBackupFile, "ART_EINP.DBF"));
								// temporäres Verzeichnis löschen
								System.IO.Directory.Delete(strBackupFile);
							}
							catch (Exception) { }
							// ARTBESTP
							DBCode.Write_Prot("Korrigiere Datei ARTBESTP", strDateiProtokoll, true);

							// ARTBESTP is always corrected, because an empty ARTBESTP result ended
							// the run earlier; every other file is corrected only when its own
							// result has entries.
							int intKorrAnzARTBESTP = 0;
							int intDelAnzARTBESTP = 0;
							// The delete list is derived from the same map that was read from this
							// file. korrDatei's return value is logged as the corrected count and
							// its ref argument as the deleted count.
							System.Collections.Generic.List<int> LISTE_ARTBESTP_RECNO_DEL = getListeRecNoLoeschen("ARTBESTP", LISTE_NRINT_ARTBESTP);
							// Every file receives the same conversion table and the same FIL_VORM
							// map.
							intKorrAnzARTBESTP = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_ARTBESTP, "ARTBESTP", LISTE_ARTBESTP_RECNO_DEL, ref intDelAnzARTBESTP, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
							DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzARTBESTP, intDelAnzARTBESTP), strDateiProtokoll, true);

							// DISPREP
							int intKorrAnzDISPREP = 0;
							int intDelAnzDISPREP = 0;
							// Skipped when DISPPREP holds none of the duplicated AufNrInt; its
							// counters then stay 0 in the summary.
							if (LISTE_NRINT_DISPREP.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei DISPPREP", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_DISPREP_RECNO_DEL = getListeRecNoLoeschen("DISPPREP", LISTE_NRINT_DISPREP);
								intKorrAnzDISPREP = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_DISPREP, "DISPPREP", LISTE_DISPREP_RECNO_DEL, ref intDelAnzDISPREP, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzDISPREP, intDelAnzDISPREP), strDateiProtokoll, true);
							}

							// ARTBEST
							int intKorrAnzARTBEST = 0;
							int intDelAnzARTBEST = 0;
							if (LISTE_NRINT_ARTBEST.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei ARTBEST", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_ARTBEST_RECNO_DEL = getListeRecNoLoeschen("ARTBEST", LISTE_NRINT_ARTBEST);
								intKorrAnzARTBEST = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_ARTBEST, "ARTBEST", LISTE_ARTBEST_RECNO_DEL, ref intDelAnzARTBEST, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzARTBEST, intDelAnzARTBEST), strDateiProtokoll, true);
							}

							// DISPREI
							int intKorrAnzDISPREI = 0;
							int intDelAnzDISPREI = 0;
							if (LISTE_NRINT_DISPREI.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei DISPPREI", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_DISPREI_RECNO_DEL = getListeRecNoLoeschen("DISPPREI", LISTE_NRINT_DISPREI);
								intKorrAnzDISPREI = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_DISPREI, "DISPPREI", LISTE_DISPREI_RECNO_DEL, ref intDelAnzDISPREI, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzDISPREI, intDelAnzDISPREI), strDateiProtokoll, true);
							}

							// FILVORM
							int intKorrAnzFILVORM = 0;
							int intDelAnzFILVORM = 0;
							if (LISTE_NRINT_FILVORM.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei FIL_VORM", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_FILVORM_RECNO_DEL = getListeRecNoLoeschen("FIL_VORM", LISTE_NRINT_FILVORM);
								// For FIL_VORM the same map is passed both as the file's own map
								// and as the shared FIL_VORM argument.
								intKorrAnzFILVORM = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_FILVORM, "FIL_VORM", LISTE_FILVORM_RECNO_DEL, ref intDelAnzFILVORM, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzFILVORM, intDelAnzFILVORM), strDateiProtokoll, true);
							}

							// ART_EING
							int intKorrAnzAEING = 0;
							int intDelAnzAEING = 0;
							if (LISTE_NRINT_AEING.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei ART_EING", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_AEING_RECNO_DEL = getListeRecNoLoeschen("ART_EING", LISTE_NRINT_AEING);
								intKorrAnzAEING = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_AEING, "ART_EING", LISTE_AEING_RECNO_DEL, ref intDelAnzAEING, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzAEING, intDelAnzAEING), strDateiProtokoll, true);
							}

							// ART_EINP
							int intKorrAnzAEINP = 0;
							int intDelAnzAEINP = 0;
							if (LISTE_NRINT_AEINP.Count > 0)
							{
								DBCode.Write_Prot("Korrigiere Datei ART_EINP", strDateiProtokoll, true);
								System.Collections.Generic.List<int> LISTE_AEINP_RECNO_DEL = getListeRecNoLoeschen("ART_EINP", LISTE_NRINT_AEINP);
								intKorrAnzAEINP = korrigiereDispoWEAufNrInt_korrDatei(ref DATEI_AEINP, "ART_EINP", LISTE_AEINP_RECNO_DEL, ref intDelAnzAEINP, LISTE_NRINT_KONVERTIERUNG, LISTE_NRINT_FILVORM, strDateiProtokoll);
								DBCode.Write_Prot(String.Format("  Anzahl DS korrigiert: {0} / Anzahl DS geloescht: {1}", intKorrAnzAEINP, intDelAnzAEINP), strDateiProtokoll, true);
							}

							// Ended and cleared before the summary dialog, so finally does not end
							// it again.
							Waiter.EndWait();
							Waiter = null;

							// The summary lists every file, with 0 for files that were skipped.
							MessageBox.Show("Korrektur beendet!!\r\n\r\nAnzahl korrigierte / gelöschte Datensätze\r\n" +
									String.Format("ARTBESP: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzARTBESTP, intDelAnzARTBESTP) +
									String.Format("DISPPREP: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzDISPREP, intDelAnzDISPREP) +
									String.Format("ARTBEST: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzARTBEST, intDelAnzARTBEST) +
									String.Format("DISPPREI: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzDISPREI, intDelAnzDISPREI) +
									String.Format("FIL_VORM: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzFILVORM, intDelAnzFILVORM) +
									String.Format("ART_EING: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzAEING, intDelAnzAEING) +
									String.Format("ART_EINP: korrigiert {0} / gelöscht {1}\r\n", intKorrAnzAEINP, intDelAnzAEINP)
								);

							DBCode.Write_Prot("Ende Korrektur", strDateiProtokoll, true);
						}
						else
						{
							Waiter.EndWait();
							Waiter = null;

							// With no valid zip, no data file is changed. This return skips the
							// price-mismatch message below although both CSV files are already
							// written, and finally still closes the files.
							DBCode.Write_Prot("Fehler bei Sicherung-ZIP!\r\n\r\nFunktion wird abgebrochen!\r\n\r\nDIe Korrektur wurde nicht durchgeführt!" + strBackupFile + ".zip", strDateiProtokoll, true);
							MessageBox.Show("Fehler bei Sicherung-ZIP!\r\n\r\nFunktion wird abgebrochen!\r\n\r\nDIe Korrektur wurde nicht durchgeführt!");
							return;
						}

					}
					else
					{
						// After a No answer the CSV files remain as a report only.
						DBCode.Write_Prot("Ende OHNE Korrektur", strDateiProtokoll, true);
					}

					// Wenn Fälle vorliegen, in denen die Preise nicht  Bestellung = Wareneingang passen, dann die entsprechenden Belege mit dem Anwender anschauen
					if (LISTE_IARTNR_PREISERROR.Count > 0)
					{
						// Shown whether or not the correction ran, because the mismatch list comes
						// from the analysis alone.
						MessageBox.Show("Es wurden Wareneingänge mit unpassenden Preisen gefunden.\r\n\r\n" +
																		"Dem Anwender muss die Datei " +
																		strDateiProtokoll_CSV_Fehler +
																		" zur Verfügung gestellt werden!\r\n\r\n" +
																		"Für die in der Daten genannten Artikel müssen die Preise (EK und VK) in den Wareneingängen und im Artikelstamm kontrolliert und ggf. manuell korrigiert werden!", "ACHTUNG");
					}
					else
					{
						MessageBox.Show("Es wurden keine Wareneingänge mit unpassenden gefunden.\r\n\r\n" +
																		"Es ist keine manuelle Korrektur nötig!", "HINWEIS");
						try
						{
							// With no mismatches the manual CSV holds only its header line, so it
							// is removed; a failed delete is ignored.
							System.IO.File.Delete(strDateiProtokoll_CSV_Fehler);
						}
						catch { };
					}
				}
			}
			catch (Exception ex)
			{
				// Any throw from reading, from the Substring and Add rules above, from a file copy
				// or from a correction lands here. The full exception text is shown, and the
				// finally block still runs after the return.
				if (Waiter != null)
				{
					Waiter.EndWait();
					Waiter = null;
				}

				MessageBox.Show("FEHLER: " + ex.ToString());
				return;
			}
			finally
			{
				// Already null on the normal paths, since every path that ends the wait display
				// also clears it.
				if (Waiter != null)
				{
					Waiter.EndWait();
					Waiter = null;
				}

				// Each file is closed only if valid and disposed in any case. A file whose
				// constructor threw stays null and is skipped, and the later files are still
				// handled.
				if (DATEI_ARTBESTP != null)
				{
					if (DATEI_ARTBESTP.isValid()) DATEI_ARTBESTP.close();
					DATEI_ARTBESTP.Dispose();
				}
				if (DATEI_DISPREP != null)
				{
					if (DATEI_DISPREP.isValid()) DATEI_DISPREP.close();
					DATEI_DISPREP.Dispose();
				}
				if (DATEI_ARTBEST != null)
				{
					if (DATEI_ARTBEST.isValid()) DATEI_ARTBEST.close();
					DATEI_ARTBEST.Dispose();
				}
				if (DATEI_DISPREI != null)
				{
					if (DATEI_DISPREI.isValid()) DATEI_DISPREI.close();
					DATEI_DISPREI.Dispose();
				}
				if (DATEI_FILVORM != null)
				{
					if (DATEI_FILVORM.isValid()) DATEI_FILVORM.close();
					DATEI_FILVORM.Dispose();
				}
				if (DATEI_AEING != null)
				{
					if (DATEI_AEING.isValid()) DATEI_AEING.close();
					DATEI_AEING.Dispose();
				}
				if (DATEI_AEINP != null)
				{
					if (DATEI_AEINP.isValid()) DATEI_AEINP.close();
					DATEI_AEINP.Dispose();
				}
				if (DATEI_ARTIKEL != null)
				{
					if (DATEI_ARTIKEL.isValid()) DATEI_ARTIKEL.close();
					DATEI_ARTIKEL.Dispose();
				}
			} // finally
		} // korrigiereDispoWEAufNrInt

		#region Hilfsprozeduren

		/// <summary>Liest eine Bestell- bzw. Dispo-Datei</summary>
		/// <param name="DATEI">Bestell- bzw. Dispo-Datei</param>
		/// <param name="strDatei">Name der gelesenen Datei</param>
		/// <param name="listAufNrInt">Liste der betrachteten AufNrInt</param>		
		private static System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, System.Collections.Generic.List<int>>> korrigiereDispoWEAufNrInt_leseDatei(ref DBDatei DATEI, string strDatei, System.Collections.Generic.List<string> listAufNrInt)
		{
			// The short overload starts the four auxiliary maps as null and passes them by ref to
			// the longer overload.
			System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_MNG = null;
			System.Collections.Generic.SortedList<string, System.Collections.Generic.SortedList<string, double>> LISTE_NRINT_PRS = null;
			System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_ARTIKEL_MNG = null;
			System.Collections.Generic.SortedList<string, System.Collections.Generic.List<double>> LISTE_ARTIKEL_PRS = null;

			// The four maps are discarded after the call; only the returned map from AufNrInt to
			// IArtNr to ints reaches the caller.
			return korrigiereDispoWEAufNrInt_leseDatei(ref DATEI, strDatei, listAufNrInt, ref LISTE_NRINT_MNG, ref LISTE_NRINT_PRS, ref LISTE_ARTIKEL_MNG, ref LISTE_ARTIKEL_PRS);
		} // korrigiereDispoWEAufNrInt_leseDatei

		#endregion


	} // Sonderprogramme
} // HISMaintenance
