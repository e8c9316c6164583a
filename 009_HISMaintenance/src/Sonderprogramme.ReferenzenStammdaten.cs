/*
 * Removes records from several database files when the key they carry no longer resolves in a
 * related file, and reports progress in an AI_WaitForm. Each public method opens the file being
 * cleaned, shared or exclusive by bExclusive, and opens the related file with a named select. It
 * then walks the cleaned file from its top record and builds or reads a key for each record. When
 * the key is blank or not found, it locks the record and passes it to LoeschSatz. When anything
 * was marked, it flushes and closes the file, and it reindexes only in exclusive mode. Every
 * method returns 0 whatever it found, so callers get no count or error back.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using HISForm.Tools;

namespace HISMaintenance {
	public static partial class Sonderprogramme {

		#region bereinigeReferenzen_Versand

		/// <summary>
		/// Runs two passes over the order files. Pass one drops VSK_BEST records whose BESTNR is
		/// blank or not found in VSP_BEST. Pass two then drops VSP_BEST records whose BESTNR is not
		/// found in the VSK_BEST that pass one has just cleaned. The passes must run in this order:
		/// pass two sees the state after pass one, so a VSP_BEST record keeps only a VSK_BEST
		/// partner that survived pass one.
		/// </summary>
		public static int bereinigeReferenzen_Versand(ref AI_WaitForm wait, bool bExclusive) {
			int maxStep = 2;
			int curStep = 0;

			// When the caller passes null, a new form is created and shown here, and the ref
			// parameter hands it back to the caller. A form the caller passes in is reused without
			// calling Show. Every method below follows the same pattern.
			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Versand-/Kundenbestellungen bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Versand-/Kundenbestellungen bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "VSK_BEST";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			bool saveDel = false;
			using(TaldeVik.DBDatei HDkunde = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei HDvers = new TaldeVik.DBDatei()) {
					// The cleaned file gets !bExclusive as an extra open argument, and the lookup
					// file does not. Both use EXCLUSIVE or SHARED as bExclusive chooses.
					if(HDkunde.OpenDatei("VSK_BEST", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(HDvers.OpenDatei("VSP_BEST", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& HDvers.select("VSP_BEST") == TaldeVik.DBCode.__r4success) {

							string bestNr;
							// The progress bar spans the record count and advances once per loop
							// pass, so one tick stands for one visited record.
							wait.setRange(0, HDkunde.recCount(), 1);
							HDkunde.select();
							HDkunde.top();
							// Only the first record is checked for the deleted flag before the
							// loop starts. Every later move goes through HISSkip.
							if(!HDkunde.eof() && HDkunde.deleted()) HDkunde.HISSkip();
							while(!HDkunde.eof()) {
								wait.stepIt();
								bestNr = HDkunde.GetStr("BESTNR");
								// A blank BESTNR is treated the same as a missing partner, and the
								// check is made on the trimmed value. For example, a BESTNR of "
								// " is removed without any seek.
								if(bestNr.Trim() == String.Empty 
										|| HDvers.HISSeek(bestNr) != TaldeVik.DBCode.__r4success) {
									saveDel = true;
									// If the lock fails, the record stays as it is, but saveDel is
									// already true, so the flush and reindex below still run.
									if(HDkunde.HISLock()) {
										HDkunde.LoeschSatz();
										HDkunde.unlock();
									}
								}
								HDkunde.HISSkip();
							}
							// The flush is skipped when no record was marked, which leaves
							// untouched files alone.
							if(saveDel) HDkunde.flush();
							HDkunde.close();
							HDvers.close();
							// The reindex runs after both files are closed, and only in exclusive
							// mode and only when something was marked.
							if(saveDel && bExclusive) reindexDatei("VSK_BEST", false);
						}
					}
				}
			}

			// VSK_BEST is opened again here, after the first block closed it, and is now used as
			// the lookup file for the second pass.
			using(TaldeVik.DBDatei HD3 = new TaldeVik.DBDatei()) {
				if(HD3.OpenDatei("VSK_BEST", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
						&& HD3.select("VSK_BEST") == TaldeVik.DBCode.__r4success) {
					List<string> tbl3 = new List<string>();
					// Each name in this list adds one progress step and one pass against VSK_BEST.
					// With the single entry, curStep reaches 2, which equals maxStep.
					tbl3.Add("VSP_BEST");
					foreach(string tblName in tbl3) {
						curStep++;
						wait.Text = string.Format("Versand-/Kundenbestellungen bereinigen: Schritt {0}/{1}", curStep, maxStep);
						wait.m_LbText.Text = tblName;
						wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
						wait.Refresh();

						saveDel = false;
						using(TaldeVik.DBDatei HD4 = new TaldeVik.DBDatei()) {
							if(HD4.OpenDatei(tblName, (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
								string bestNr;
								wait.setRange(0, HD4.recCount(), 1);
								HD4.select();
								HD4.top();
								if(!HD4.eof() && HD4.deleted()) HD4.HISSkip();
								while(!HD4.eof()) {
									wait.stepIt();
									bestNr = HD4.GetStr("BESTNR");
									if(bestNr.Trim() == String.Empty 
											|| HD3.HISSeek(bestNr) != TaldeVik.DBCode.__r4success) {
										saveDel = true;
										if(HD4.HISLock()) {
											HD4.LoeschSatz();
											HD4.unlock();
										}
									}
									HD4.HISSkip();
								}
								if(saveDel) HD4.flush();
								HD4.close();
								if(saveDel && bExclusive) reindexDatei(tblName, false);
							}
						}
					}
				}
				// This close runs even when the open or select above failed, and in that case step
				// two is never shown.
				HD3.close();
			}
            return 0;
		}
		#endregion

		#region bereinigeReferenzen_Firmen

		/// <summary>
		/// Drops FIRMEN records whose NUMMER is blank or does not appear in the FIRMA field of any
		/// FILIALEN record. No seek is used here: each FIRMEN record scans FILIALEN from its top,
		/// so the cost grows with the product of both record counts.
		/// </summary>
		public static int bereinigeReferenzen_Firmen(ref AI_WaitForm wait, bool bExclusive) {
			int maxStep = 1;
			int curStep = 0;

			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Firmen bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Firmen bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "FIRMEN";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			#region FILIALEN
			//bereinige Firmendatei: lösche Datensätze, die in FILIALEN nicht mehr referenziert sind
			bool saveDel = false;
			using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei hdFiliale = new TaldeVik.DBDatei()) {
					if(hd.OpenDatei("FIRMEN", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(hdFiliale.OpenDatei("FILIALEN", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& hdFiliale.select("FILIALEN") == TaldeVik.DBCode.__r4success
							) {

							string sKey;
							bool found;
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = hd.GetStr("NUMMER");
								if(sKey.Trim() == String.Empty) {
									found = false;
								} else {
									found = false;
									// The lookup file is rewound for each FIRMEN record. found is
									// set before the skip, so the scan stops one record after the
									// first match.
									hdFiliale.HISTop();
									while(!found && !hdFiliale.eof()) {
										// The comparison uses the untrimmed strings and must match
										// exactly. For example, NUMMER "12 " does not match FIRMA
										// "12" unless both carry the same padding.
										found = hdFiliale.GetStr("FIRMA") == sKey;
										hdFiliale.HISSkip();
									}
								}
								if(!found) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel) hd.flush();
							hd.close();
							hdFiliale.close();
							if(saveDel && bExclusive) reindexDatei("FIRMEN", false);
						}
					}
				}
			}
			#endregion
			return 0;
		}
		#endregion

		#region bereinigeReferenzen_Filialgruppen

		/// <summary>
		/// Drops FGRUPPEN records whose NAME is blank or cannot be found by HISSeek in FGRUPFIL
		/// under the FGRUPFIL tag. The caption texts repeat the wording used for the company
		/// cleanup.
		/// </summary>
		public static int bereinigeReferenzen_Filialgruppen(ref AI_WaitForm wait, bool bExclusive) {
			int maxStep = 1;
			int curStep = 0;

			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Firmen bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Firmen bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "FGRUPPEN";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			#region FGRUPFIL
			//bereinige Filialgruppen: lösche Datensätze, die in FGRUPFIL nicht mehr referenziert sind
			bool saveDel = false;
			using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei hdFilGru = new TaldeVik.DBDatei()) {
					if(hd.OpenDatei("FGRUPPEN", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(hdFilGru.OpenDatei("FGRUPFIL", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& hdFilGru.select("FGRUPFIL") == TaldeVik.DBCode.__r4success) {

							string sKey;
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = hd.GetStr("NAME");
								// The untrimmed NAME is passed to the seek, and only the blank
								// test uses the trimmed value.
								if(sKey.Trim() == String.Empty || hdFilGru.HISSeek(sKey) != TaldeVik.DBCode.__r4success) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel) hd.flush();
							hd.close();
							hdFilGru.close();
							if(saveDel && bExclusive) reindexDatei("FGRUPPEN", false);
						}
					}
				}
			}
			#endregion
			return 0;
		}
		#endregion

		#region bereinigeReferenzen_VERKAUF

		/// <summary>
		/// Both files, MANDANT.DBF and MANPRGR.DBF, must exist in the GetDBF directory. Otherwise
		/// the method returns 0 before any form is created, so a null wait stays null for the
		/// caller.
		/// </summary>
		public static int bereinigeReferenzen_VERKAUF(ref AI_WaitForm wait, bool bExclusive, bool bPack) {
			int maxStep = 1;
			int curStep = 0;

			// GetDBF is concatenated directly with the file name, so this check relies on that
			// path already ending in a separator.
			if(!File.Exists(TaldeVik.DBCode.GetDBF() + "MANDANT.DBF")
					|| !File.Exists(TaldeVik.DBCode.GetDBF() + "MANPRGR.DBF")
					) return 0;

			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Verkäufe bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Verkäufe bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "VERK_RAB";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			#region VERKAUF
			//bereinige VERK_RAB: lösche Datensätze, die in VERKAUF nicht mehr referenziert sind
			bool saveDel = false;
			using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei hdFiliale = new TaldeVik.DBDatei()) {
					// Drops VERK_RAB records whose VERK_ID is blank or cannot be found in VERKAUF
					// under the VERK_ID tag. The lookup handle keeps the name hdFiliale from the
					// company version.
					if(hd.OpenDatei("VERK_RAB", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(hdFiliale.OpenDatei("VERKAUF", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& hdFiliale.select("VERK_ID") == TaldeVik.DBCode.__r4success
							) {

							string sKey;
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = hd.GetStr("VERK_ID");
								if(sKey.Trim() == String.Empty || hdFiliale.HISSeek(sKey) != TaldeVik.DBCode.__r4success) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							// When bPack is set and at least one record was marked, pack runs
							// first and the flush follows.
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							hdFiliale.close();
							if(saveDel && bExclusive) reindexDatei("VERK_RAB", false);
						}
					}
				}
			}
			#endregion

			return 0;
		}
		#endregion

		#region bereinigeReferenzen_RCKNAHME

		/// <summary>
		/// Works like the VERKAUF version, but on the RCK_RAB file against RCKNAHME, keyed by
		/// RCK_ID. It also has the same early return when MANDANT.DBF or MANPRGR.DBF is missing.
		/// </summary>
		public static int bereinigeReferenzen_RCKNAHME(ref AI_WaitForm wait, bool bExclusive, bool bPack) {
			int maxStep = 1;
			int curStep = 0;

			if(!File.Exists(TaldeVik.DBCode.GetDBF() + "MANDANT.DBF")
					|| !File.Exists(TaldeVik.DBCode.GetDBF() + "MANPRGR.DBF")
					) return 0;

			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Rücknahmen bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Rücknahmen bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "RCK_RAB";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			//bereinige RCK_RAB: lösche Datensätze, die in RCKNAHME nicht mehr referenziert sind
			bool saveDel = false;
			using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei hdFiliale = new TaldeVik.DBDatei()) {
					if(hd.OpenDatei("RCK_RAB", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(hdFiliale.OpenDatei("RCKNAHME", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& hdFiliale.select("RCK_ID") == TaldeVik.DBCode.__r4success
							) {

							string sKey;
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = hd.GetStr("RCK_ID");
								if(sKey.Trim() == String.Empty || hdFiliale.HISSeek(sKey) != TaldeVik.DBCode.__r4success) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							hdFiliale.close();
							if(saveDel && bExclusive) reindexDatei("RCK_RAB", false);
						}
					}
				}
			}

			return 0;
		}
		#endregion

		#region bereinigeReferenzen_ARTBESTP

		/// <summary>
		/// Keeps a DISPPREP record only if its trimmed REF_PREIS appears among the REF_PREIS values
		/// of ARTBESTP records with the same AUF_NRINT. A record with a blank AUF_NRINT is always
		/// dropped. A record with a blank REF_PREIS is also dropped, because blanks are never added
		/// to the collected set.
		/// </summary>
		public static int bereinigeReferenzen_ARTBESTP(ref AI_WaitForm wait, bool bExclusive, bool bPack) {
			int maxStep = 1;
			int curStep = 0;

			if(!File.Exists(TaldeVik.DBCode.GetDBF() + "MANDANT.DBF")
					|| !File.Exists(TaldeVik.DBCode.GetDBF() + "MANPRGR.DBF")
					) return 0;

			bool setBack = wait == null;
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Bestellprotokoll bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			curStep++;
			wait.Text = string.Format("Bestellprotokoll bereinigen: Schritt {0}/{1}", curStep, maxStep);
			wait.m_LbText.Text = "DISPPREP";
			wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
			wait.Refresh();

			bool saveDel = false;
			// Caches, for each AUF_NRINT, the distinct non-blank trimmed REF_PREIS values from
			// ARTBESTP. ARTBESTP is then read only once per order number, not once per DISPPREP
			// record.
			SortedList<string, List<string>> preis = new SortedList<string, List<string>>();
			using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
				using(TaldeVik.DBDatei hdArtBest = new TaldeVik.DBDatei()) {
					if(hd.OpenDatei("DISPPREP", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
						if(hdArtBest.OpenDatei("ARTBESTP", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
							&& hdArtBest.select("ARTBEPID") == TaldeVik.DBCode.__r4success
							) {

							string sKey;
							string preisKey;
							string artBestKey;
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = hd.GetStr("AUF_NRINT");
								preisKey = hd.GetTrim("REF_PREIS");
								// The cache is keyed by the untrimmed AUF_NRINT. It is filled the
								// first time a non-blank key appears, and later DISPPREP records
								// with that key reuse the list.
								if(sKey.Trim() != String.Empty && !preis.ContainsKey(sKey)) {
									preis.Add(sKey, new List<string>());
									// The seek places the cursor, and the walk collects records
									// while AUF_NRINT still equals the key. For example, ARTBESTP
									// rows A1/P1, A1/P2 and A1/P1 give the list {P1, P2}.
									for(hdArtBest.HISSeek(sKey); hdArtBest.GetStr("AUF_NRINT") == sKey && !hdArtBest.eof(); hdArtBest.HISSkip()) {
										artBestKey = hdArtBest.GetTrim("REF_PREIS");
										if(artBestKey != String.Empty && !preis[sKey].Contains(artBestKey))
											preis[sKey].Add(artBestKey);
									}
								}
								// The blank test must come first: blank keys are never added to
								// preis, so preis[sKey] would throw. With the list {P1, P2}, a
								// DISPPREP row A1/P2 is kept and a row A1/P3 is removed.
								if(sKey.Trim() == String.Empty || !preis[sKey].Contains(preisKey)) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							hdArtBest.close();
							if(saveDel && bExclusive) reindexDatei("DISPPREP", false);
						}
					}
				}
			}
			return 0;
		}

		#endregion

		#region bereinigeReferenzen_ZAHLSAMM
		/// <summary>
		/// Cleans three files, VERKSAMM, VTXTSAMM and RUCKSAMM, whose records point to ZAHLSAMM
		/// through a till code plus a number. Each of the three is one progress step. If ZAHLSAMM
		/// cannot be opened or selected, none of the three is touched.
		/// </summary>
		public static int bereinigeReferenzen_ZAHLSAMM(ref AI_WaitForm wait, bool bExclusive, bool bPack) {
			int maxStep = 3;
			int curStep = 0;

			bool setBack = wait == null;
			bool saveDel;
			// Maps each key to true when its seek in ZAHLSAMM failed, so a true value means the
			// key is missing and the record is removed. The map is shared by all three passes, so
			// a key is looked up in ZAHLSAMM only once.
			SortedList<string, bool> keyXexists = new SortedList<string, bool>();
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Referenzen zu ZAHLSAMM bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			string sKey;
			using(TaldeVik.DBDatei curSAMM = new TaldeVik.DBDatei()) {
				if(curSAMM.OpenDatei("ZAHLSAMM", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
					&& curSAMM.select("ZAHLSAMM") == TaldeVik.DBCode.__r4success
					) {
					curStep++;
					wait.Text = string.Format("Referenzen zu ZAHLSAMM bereinigen: Schritt {0}/{1}", curStep, maxStep);
					wait.m_LbText.Text = "VERKSAMM";
					wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
					wait.Refresh();

					#region VERKSAMM
					saveDel = false;
					using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
						if(hd.OpenDatei("VERKSAMM", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								// The key is the till string followed by NUMMER padded to six
								// digits. For example, C_KASSE "01" and NUMMER 42 give "01000042".
								sKey = string.Format("{0}{1:D06}", hd.GetStr("C_KASSE"), hd.GetInt("NUMMER"));
								if(sKey.Trim() == String.Empty) {
									hd.HISSkip();
									continue;
								}
								// Only the first lookup of a key performs a seek. Later records
								// with the same key read the cached result.
								if(!keyXexists.ContainsKey(sKey)) {
									keyXexists.Add(sKey, !(curSAMM.HISSeek(sKey) == TaldeVik.DBCode.__r4success));
								}
								if(keyXexists[sKey]) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							if(saveDel && bExclusive) reindexDatei("VERKSAMM", false);
						}
					}
					#endregion

					#region VTXTSAMM
					curStep++;
					wait.Text = string.Format("Referenzen zu ZAHLSAMM bereinigen: Schritt {0}/{1}", curStep, maxStep);
					wait.m_LbText.Text = "VTXTSAMM";
					wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
					wait.Refresh();

					saveDel = false;
					using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
						if(hd.OpenDatei("VTXTSAMM", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								// VTXTSAMM takes its till code from the KASSE field, while the
								// other two files use C_KASSE. The number format is the same in
								// all three.
								sKey = string.Format("{0}{1:D06}", hd.GetStr("KASSE"), hd.GetInt("NUMMER"));
								if(sKey.Trim() == String.Empty) {
									hd.HISSkip();
									continue;
								}
								if(!keyXexists.ContainsKey(sKey)) {
									keyXexists.Add(sKey, !(curSAMM.HISSeek(sKey) == TaldeVik.DBCode.__r4success));
								}
								if(keyXexists[sKey]) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							if(saveDel && bExclusive) reindexDatei("VTXTSAMM", false);
						}
					}
					#endregion

					#region RUCKSAMM
					curStep++;
					wait.Text = string.Format("Referenzen zu ZAHLSAMM bereinigen: Schritt {0}/{1}", curStep, maxStep);
					wait.m_LbText.Text = "RUCKSAMM";
					wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
					wait.Refresh();

					saveDel = false;
					using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
						if(hd.OpenDatei("RUCKSAMM", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								sKey = string.Format("{0}{1:D06}", hd.GetStr("C_KASSE"), hd.GetInt("NUMMER"));
								if(sKey.Trim() == String.Empty) {
									hd.HISSkip();
									continue;
								}
								if(!keyXexists.ContainsKey(sKey)) {
									keyXexists.Add(sKey, !(curSAMM.HISSeek(sKey) == TaldeVik.DBCode.__r4success));
								}
								if(keyXexists[sKey]) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							if(saveDel && bExclusive) reindexDatei("RUCKSAMM", false);
						}
					}
					#endregion
				}
				// ZAHLSAMM is closed here even when its open or select failed.
				curSAMM.close();
			}
			return 0;
		}


		#endregion

		#region bereinigeReferenzen_ABSCHLUS
		/// <summary>
		/// Drops ABSCHDET records whose key cannot be found by HISSeek in ABSCHLUS under the
		/// ABSCHNR tag. It caches one seek result per key in the same way as the ZAHLSAMM version.
		/// </summary>
		public static int bereinigeReferenzen_ABSCHLUS(ref AI_WaitForm wait, bool bExclusive, bool bPack) {
			int maxStep = 1;
			int curStep = 0;

			bool setBack = wait == null;
			bool saveDel;
			SortedList<string, bool> keyXexists = new SortedList<string, bool>();
			if(setBack) wait = new AI_WaitForm();
			wait.NoEscape = true;
			wait.Text = string.Format("Referenzen zu ABSCHLUS bereinigen");
			wait.m_LbText.Text = String.Empty;
			wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
			if(setBack) wait.Show();

			string sKey;
			using(TaldeVik.DBDatei curABSCHLUS = new TaldeVik.DBDatei()) {
				if(curABSCHLUS.OpenDatei("ABSCHLUS", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED)) == TaldeVik.DBCode.__r4success
					&& curABSCHLUS.select("ABSCHNR") == TaldeVik.DBCode.__r4success
					) {
					curStep++;
					wait.Text = string.Format("Referenzen zu ABSCHLUS bereinigen: Schritt {0}/{1}", curStep, maxStep);
					wait.m_LbText.Text = "ABSCHDET";
					wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
					wait.Refresh();

					#region ABSCHDET
					saveDel = false;
					using(TaldeVik.DBDatei hd = new TaldeVik.DBDatei()) {
						if(hd.OpenDatei("ABSCHDET", (bExclusive ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED), !bExclusive) == TaldeVik.DBCode.__r4success) {
							wait.setRange(0, hd.recCount(), 1);
							hd.select();
							hd.top();
							if(!hd.eof() && hd.deleted()) hd.HISSkip();
							while(!hd.eof()) {
								wait.stepIt();
								// The key joins the raw KASSE, DATUM and ZEIT strings without
								// separators or trimming. The ABSCHNR order must therefore use the
								// same layout for the seek to succeed.
								sKey = string.Format("{0}{1}{2}", hd.GetStr("KASSE"), hd.GetStr("DATUM"), hd.GetStr("ZEIT"));
								if(sKey.Trim() == String.Empty) {
									hd.HISSkip();
									continue;
								}
								if(!keyXexists.ContainsKey(sKey)) {
									keyXexists.Add(sKey, !(curABSCHLUS.HISSeek(sKey) == TaldeVik.DBCode.__r4success));
								}
								if(keyXexists[sKey]) {
									saveDel = true;
									if(hd.HISLock()) {
										hd.LoeschSatz();
										hd.unlock();
									}
								}
								hd.HISSkip();
							}
							if(saveDel && bPack) hd.pack();
							if(saveDel) hd.flush();
							hd.close();
							if(saveDel && bExclusive) reindexDatei("ABSCHDET", false);
						}
					}
					#endregion
				}
				curABSCHLUS.close();
			}
			// Returns 0 whether or not ABSCHLUS could be opened and whether or not any record was
			// removed.
			return 0;
		}


		#endregion



	}
}
