/*
 * Maintenance routines over DBF tables opened through DBDatei. One deletes or counts records whose
 * named fields are all blank. One cross-checks WV_KOPF, WV_POS and WV_ANFOR for rows without their
 * linked partner and saves the findings to a text file the user picks. One rebuilds the statistics
 * tables ART_MON, WG_MONAT and WG_SAIS from goods receipts, sales and returns. Each routine opens
 * its tables, tests isValid on every required one before doing any work, lists the tables that
 * failed in a message box, and closes and disposes what it created at the end.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using TaldeVik;
using MiroRo.Misc;
using HISForm.Tools;
using System.Windows.Forms;


namespace HISMaintenance
{
	public static partial class Sonderprogramme
	{
		/// <summary>
		/// Löscht Datensätze in einer Datei, die oder deren benannten Felder leer sind
		/// </summary>
		/// <param name="strDatei">Dateiname ohne _.DBF</param>
		/// <param name="vstrFeld">Zu prüfende Felder</param>
		/// <param name="bNurPruefen">Soll nur die Anzahl der möglicherweise zu löschenden Sätze geliefert werden oder tatsächlich 
		/// gelöscht werden?</param>
		/// <returns>Rückgabewert:
		///  -1 = Datei konnte nicht geöffnet werden
		///  -2 = Mindestens eines der zu prüfenden Felder nicht gefunden
		///  >=0 = Anzahl der gelöschten oder zu löschenden Sätze
		/// </returns>
		public static  int loescheLeereDatensaetze(String strDatei, string [] vstrFeld, bool bNurPruefen)
		{
			// Doubles as the result code: it is set negative only on the two error paths and
			// otherwise counts the records that qualify.
			int iReturn = 0;

			using (DBDatei datei = new DBDatei(strDatei))
			{
				if (datei.isValid())
				{
					// A GetFeldPos result above 0 is taken as the field existing; one unknown
					// field makes ok false and the call returns -2 without touching any record.
					// With an empty vstrFeld ok stays true here and in the record test below, so
					// every record counts as empty.
					bool ok = true;
					// Prüfen, ob das Feld in der Datei ist
					foreach (string feld in vstrFeld)
					{
						ok = ok && datei.GetFeldPos(feld)>0;
					}
					if (ok)
					{
						// select() without a tag is used for a walk over all records, and top
						// moves to the first one before the loop starts.
						datei.select();	// alle Sätze
						datei.top();

						// Erster Datensatz, falls gelöscht auf den nächsten lebenden Datensatz positionieren
						if (datei.deleted())
							datei.HISSkip();

						// bis Ende der Datei
						while (!datei.eof())
						{
							// A record qualifies only when every named field, trimmed, is empty;
							// e.g. NAME "  " and ORT "X" give false, so that record is kept.
							ok = true;
							foreach (string feld in vstrFeld)
							{
								ok = ok && datei.GetTrim(feld) == String.Empty;
							}
							if (ok)
							{
								// der zu löschende Datensatz
								if (!bNurPruefen && datei.HISLock())
								{
									// Reached only after HISLock succeeded; a record that cannot
									// be locked is neither deleted nor counted, so a real run can
									// return less than a check run reported.
									datei.LoeschSatz();
									datei.unlock();
									iReturn++;
								}
								else if (bNurPruefen)
								{
									// In check mode each qualifying record is counted, and nothing
									// is locked or changed.
									iReturn++;
								}
							}
							// auf den nächsten gültigen Datensatz positionieren
							datei.HISSkip();
						}	// while (!datei.eof())
					}			// if (ok)
					else
					{
						iReturn = -2;
					}
				}				// if (datei.isValid())
				else
				{
					iReturn = -1;
				}
				// using endet hier mit schliessen und zerstören des Objektes datei
			}
			// By this point the using block has disposed the table on every path, including the -1
			// and -2 results.
			return iReturn;
		} // loescheLeereDatensaetze


		/// <summary>
		/// Prüfung der WV-kopf, WV_POS und WV_ANFOR, auf übriggebliebene Datensätze ohne Verknüpfung
		/// </summary>
		public static void pruefeWVDateien()
		{
			string iartnr;
			string verschi_nr;
			string groesse;
			// Collects one section per table that had findings; staying empty after all three
			// passes decides between the "no errors" message and the save dialog.
			string strReport = "";
			string strTemp;
			StreamWriter sw;
			// Pass count shown as "Schritt n/3" in the wait form title.
			int anzBearbeitungsschritte = 3;
			// Each table is opened with its own index tag selected so that HISSeek can look up by
			// key; a table that fails to open is reported in the else branch below.
			DBDatei dat_wv_kopf = new DBDatei("WV_KOPF");
			if (dat_wv_kopf.isValid())
				dat_wv_kopf.select("WV_KOPF");
			DBDatei dat_wv_pos = new DBDatei("WV_POS");
			if (dat_wv_pos.isValid())
				dat_wv_pos.select("WV_POS");
			DBDatei dat_wv_anfor = new DBDatei("WV_ANFOR");
			if (dat_wv_anfor.isValid())
				dat_wv_anfor.select("WV_ANFOR");

			if (dat_wv_kopf.isValid() && dat_wv_pos.isValid() && dat_wv_anfor.isValid())
			{
				AI_WaitForm wt = new AI_WaitForm();
				wt.NoEscape = false;
				wt.Text = String.Format("WV-Dateien prüfen");
				wt.NachfrageAbbrechen = true;
				wt.Show();
					// Pass 1: every WV_KOPF header needs at least one WV_POS row under the key
					// IARTNR+VERSCHI_NR.
					wt.Text = String.Format("WV-Dateien prüfen: Schritt {0}/{1}: {2}", 1, anzBearbeitungsschritte, "WV_KOPF");
					// Progress range is the record count of the table walked in this pass and is
					// reset before each of the three passes.
					wt.setRange(0, dat_wv_kopf.recCount(), 1);
					wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
					strTemp = "";
					// WV_KOPF is walked with select() and no tag, while WV_POS keeps its tag for
					// the seek.
					dat_wv_kopf.select();
					dat_wv_kopf.HISTop();
					while (!dat_wv_kopf.eof())
					{
						iartnr = dat_wv_kopf.GetStr("IARTNR");
						verschi_nr = dat_wv_kopf.GetStr("VERSCHI_NR");
						wt.stepIt();
						// The key is the plain concatenation of the two field strings as read, so
						// any padding in the fields is part of the key.
						if (dat_wv_pos.HISSeek(iartnr + verschi_nr) != DBCode.__r4success)
						{
							// One line per orphan header; the record number is zero-padded to nine
							// digits, so record 42 is written as 000000042.
							strTemp += String.Format("WV_KOPF ohne WV_POS: RecNo: {0:D9} IArtNr: {1} VerschiebeNr: {2} ErfDat: {3}\r\n",
													 dat_wv_kopf.recNo(), iartnr, verschi_nr, dat_wv_kopf.GetDatum("ERF_DAT").ToString("yyyy-MM-dd"));
						}
						dat_wv_kopf.HISSkip();
					}
					if (strTemp != string.Empty)
					{
						strReport = strReport + "FEHLER WV_KOPF:\r\n" + strTemp + "\r\n";
					}

					// Pass 2: each WV_POS row needs a WV_KOPF header with the same
					// IARTNR+VERSCHI_NR.
					wt.Text = String.Format("WV-Dateien prüfen: Schritt {0}/{1}: {2}", 2, anzBearbeitungsschritte, "WV_POS");
					wt.setRange(0, dat_wv_pos.recCount(), 1);
					wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
					strTemp = "";
					// WV_KOPF lost its tag for the walk in pass 1, so the tag is selected again
					// here before WV_KOPF is used for seeks.
					dat_wv_kopf.select("WV_KOPF");
					dat_wv_pos.select();
					dat_wv_pos.HISTop();
					while (!dat_wv_pos.eof())
					{
						iartnr = dat_wv_pos.GetStr("IARTNR");
						verschi_nr = dat_wv_pos.GetStr("VERSCHI_NR");
						groesse = dat_wv_pos.GetStr("GROESSE");
						wt.stepIt();
						if (dat_wv_kopf.HISSeek(iartnr + verschi_nr) != DBCode.__r4success)
						{
							strTemp += String.Format("WV_POS ohne WV_KOPF: RecNo: {0:D9} IArtNr: {1} VerschiebeNr: {2} ErfDat: {3}\r\n",
													 dat_wv_pos.recNo(), iartnr, verschi_nr, dat_wv_pos.GetDatum("ERF_DAT").ToString("yyyy-MM-dd"));
						}
						dat_wv_pos.HISSkip();
					}
					if (strTemp != string.Empty)
					{
						strReport = strReport + "FEHLER WV_POS:\r\n" + strTemp + "\r\n";
					}


					// Pass 3: each WV_ANFOR row is checked against both the header and the
					// position, so one row can add up to two lines.
					wt.Text = String.Format("WV-Dateien prüfen: Schritt {0}/{1}: {2}", 3, anzBearbeitungsschritte, "WV_ANFOR");
					wt.setRange(0, dat_wv_anfor.recCount(), 1);
					wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
					strTemp = "";
					// As in pass 2, WV_POS gets its tag back after its own walk, because here it
					// is searched with a three-part key.
					dat_wv_pos.select("WV_POS");
					dat_wv_anfor.select();
					dat_wv_anfor.HISTop();
					while (!dat_wv_anfor.eof())
					{
						iartnr = dat_wv_anfor.GetStr("IARTNR");
						verschi_nr = dat_wv_anfor.GetStr("VERSCHI_NR");
						groesse = dat_wv_anfor.GetStr("GROESSE");
						wt.stepIt();
						// WV_KOPF still has its tag from pass 2, so it is searched by
						// IARTNR+VERSCHI_NR without selecting again.
						if (dat_wv_kopf.HISSeek(iartnr + verschi_nr) != DBCode.__r4success)
						{
							strTemp += String.Format("WV_ANFOR ohne WV_KOPF: RecNo: {0:D9} IArtNr: {1} VerschiebeNr: {2} Ab-Datum: {3} AZ-Datum: {4}\r\n",
													 dat_wv_anfor.recNo(), iartnr, verschi_nr, dat_wv_anfor.GetDatum("ABDATUM").ToString("yyyy-MM-dd"), dat_wv_anfor.GetStr("AZDAT"));
						}
						// The position key adds GROESSE, so a WV_POS row for the same article and
						// shift number but another size does not count as a match.
						if (dat_wv_pos.HISSeek(iartnr + verschi_nr + groesse) != DBCode.__r4success)
						{
							strTemp += String.Format("WV_ANFOR ohne WV_POS: RecNo: {0:D9} IArtNr: {1} VerschiebeNr: {2} Groesse: {3} Ab-Datum: {4} AZ-Datum: {5}\r\n",
													 dat_wv_anfor.recNo(), iartnr, verschi_nr, groesse, dat_wv_anfor.GetDatum("ABDATUM").ToString("yyyy-MM-dd"), dat_wv_anfor.GetStr("AZDAT"));
						}
						else
						{
							// Year 1 is DateTime's minimum year and is taken as an unset date;
							// this test runs only when the WV_POS row was found, and it reads that
							// row's ABDATUM.
							if (dat_wv_pos.GetDatum("ABDATUM").Year == 1)
							{
								strTemp += String.Format("Ab-Datum in WV_POS nicht gesetzt: RecNo: {0:D9} IArtNr: {1} VerschiebeNr: {2} Groesse: {3} Ab-Datum: {4} AZ-Datum: {5}\r\n",
														 dat_wv_anfor.recNo(), iartnr, verschi_nr, groesse, dat_wv_anfor.GetDatum("ABDATUM").ToString("yyyy-MM-dd"), dat_wv_anfor.GetStr("AZDAT"));
							}
						}
						dat_wv_anfor.HISSkip();
					}
					if (strTemp != string.Empty)
					{
						strReport = strReport + "FEHLER WV_ANFOR:\r\n" + strTemp + "\r\n";
					}
					// The wait form is closed before any message box or save dialog is shown.
					wt.Close();
					wt.Dispose();
				

				if (strReport == string.Empty)
				{
					MessageBox.Show("Keine Fehler gefunden");
				}
				else
				{
					// If the user cancels the dialog, the report is dropped without further
					// notice.
					SaveFileDialog dlgSave = new SaveFileDialog();
					dlgSave.Filter = "txt Datei (*.txt)|*.txt";
					if (dlgSave.ShowDialog() == DialogResult.OK)
					{
						// The writer is opened with append false, so an existing file of that name
						// is replaced.
						using (sw = new System.IO.StreamWriter(dlgSave.FileName, false))
						{
							sw.WriteLine(strReport);
							sw.Flush();
							sw.Close();
						}
					}
				}
			}
			else
			{
				// Reached when at least one of the three tables failed to open; no pass runs, and
				// each failing table name is added followed by a line break.
				strReport = "Folgende Datenbanken konnten nicht geöffnet werden. Funktion wird abgebrochen!";
				if (!dat_wv_kopf.isValid())
				{
					strReport += "WV_KOPF\r\n";
				}
				if (!dat_wv_pos.isValid())
				{
					strReport += "WV_POS\r\n";
				}
				if (!dat_wv_anfor.isValid())
				{
					strReport += "WV_ANFOR\r\n";
				}
				MessageBox.Show(strReport);

			}

			// Runs on both paths: close only for tables that opened, Dispose for every table
			// object.
			if (dat_wv_kopf != null)
			{
				if (dat_wv_kopf.isValid())
					dat_wv_kopf.close();
				dat_wv_kopf.Dispose();
			}
			if (dat_wv_pos != null)
			{
				if (dat_wv_pos.isValid())
					dat_wv_pos.close();
				dat_wv_pos.Dispose();
			}
			if (dat_wv_anfor != null)
			{
				if (dat_wv_anfor.isValid())
					dat_wv_anfor.close();
				dat_wv_anfor.Dispose();
			}
		}

		/// <summary>
		/// Baut die Datei ART_MON.DBF neu auf
		/// </summary>
		/// <param name="bART_MON">Soll ART_MON neu aufgebaut werden?</param>
		/// <param name="bWG_MONAT">Soll WG_MONAT neu aufgebaut werden?</param>
		/// <param name="bWG_SAIS">Soll WG_SAIS neu aufgebaut werden?</param>
		public static void MonBuch(bool bART_MON, bool bWG_MONAT, bool bWG_SAIS)
		{
			// Second branch value used next to each record's own FILIALE; every ART_MON booking is
			// made once with FILIALE and once with this value.
			string strSumZeiFIL = AI_Einstellungen.SumZeiFIL();
			int iAnzBearbeitungsschritte = 3;

			DBDatei datART = null;
			DBDatei datPGR = null;
			DBDatei datMPGR = null;
			DBDatei datEIN = null;
			DBDatei datVERK = null;
			DBDatei datRCK = null;
			DBDatei datART_MON = null;
			DBDatei datWG_MONAT = null;
			DBDatei datWG_SAIS = null;
			String strArtNr;
			String strFilNr;
			String strMandant;
			String strSaiNr;
			String strArtSaiNr;
			String strWG;
			String strLiNr;
			String strFarbe;
			String strMonat;
			String strJahr;
			String strVKGr;
			double dVK;// VK
			double dEK;
			double dEKNetto;
			double dUmsatz;
			DateTime dtUmsatz;
			int iSaison;
			int iSai;
			int iMaxGroesse = 19;
			int iLenLiefNr = 4;
			int itemp;
			bool bCheck;
			int iFurnart;
			bool bMandant;
			SortedList<string, string> listeFilialeMandant = null;


			// int.MaxValue is treated as no stored value and replaced by 2; only the first digit
			// of iFurnart is used later, for the goods group of article 000000.
			iFurnart = DBMem.GetMemInt("SYSTEM.MEM", "P_FURNART");
			if (iFurnart == int.MaxValue)
				iFurnart = 2;

			// Mandantenpreisgruppen nur, wenn die Dateien vorhanden sind
			bMandant = File.Exists(DBCode.GetDBF() + "MANDANT.DBF") && File.Exists(DBCode.GetDBF() + "MANPRGR.DBF");
			// The branch-to-mandant list is loaded only when both mandant files exist, and every
			// read of it is guarded by bMandant, so it is never used while null.
			if (bMandant)
				listeFilialeMandant = Misc.ladeListeFilialeMandant();

			// Maximale Größe bestimmen
			using (AI_Einstellungen dlg = new AI_Einstellungen())
			{
				// iMaxGroesse caps how many BGR columns are summed per receipt; iLenLiefNr is the
				// width of the all-zero supplier number used for article 000000.
				iMaxGroesse = dlg.getMaxGroesse();
				iLenLiefNr = dlg.getLenLiefNr();
			}

			// Each table is opened with the index tag its later HISSeek calls need, e.g. ARTIKEL
			// by IARTNR. MANPRGR and the three target tables are created only when needed, so
			// their variables can stay null.
			datART = new DBDatei("ARTIKEL");
			if (datART.isValid()) datART.select("IARTNR");
			datPGR = new DBDatei("PREISGRP");
			if (datPGR.isValid()) datPGR.select("PREISGRP");
			if (bMandant)
			{
				datMPGR = new DBDatei("MANPRGR");
				if (datMPGR.isValid()) datMPGR.select("MANPRGR");
			}
			datEIN = new DBDatei("ART_EING");
			if (datEIN.isValid()) datEIN.select("ART_EING");
			datVERK = new DBDatei("VERKAUF");
			if (datVERK.isValid()) datVERK.select("VERKDAT");
			datRCK = new DBDatei("RCKNAHME");
			if (datRCK.isValid()) datRCK.select("RCKDAT");
			if (bART_MON)
			{
				datART_MON = new DBDatei("ART_MON");
				if (datART_MON.isValid()) datART_MON.select("ART_MON");
			}
			if (bWG_MONAT)
			{
				datWG_MONAT = new DBDatei("WG_MONAT");
				if (datWG_MONAT.isValid()) datWG_MONAT.select("WG_MONAT");
			}
			if (bWG_SAIS)
			{
				datWG_SAIS = new DBDatei("WG_SAIS");
				if (datWG_SAIS.isValid()) datWG_SAIS.select("WG_SAIS");
			}


			// An optional table is required only when its flag is set, so for example a missing
			// WG_SAIS does not block an ART_MON-only rebuild.
			if (datART.isValid() && datPGR.isValid() &&
				(!bMandant || datMPGR.isValid()) &&
				datEIN.isValid() && datVERK.isValid() && datRCK.isValid() &&
				(!bART_MON || datART_MON.isValid()) &&
				(!bWG_MONAT || datWG_MONAT.isValid()) &&
				(!bWG_SAIS || datWG_SAIS.isValid())
				)
			{
				AI_WaitForm wt = new AI_WaitForm();
				wt.NoEscape = true;
				wt.Text = String.Format("Monatswerte zu berechnen (art_mon)");
				wt.m_ProgressBar.Style = ProgressBarStyle.Continuous;
				wt.Show();

				// ART_MON zurücksetzen
				if (bART_MON)
				{
					// ART_MON rows are kept and only their ten counters set to 0, so the passes
					// below add into existing rows; a row that cannot be locked keeps its old
					// values.
					wt.Text = String.Format("Monatswerte zu berechnen (art_mon): Schritt {0}/{1}: {2}", 1, iAnzBearbeitungsschritte, "ART_MON zurücksetzen");
					wt.setRange(0, datART_MON.recCount(), 1);
					wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
					datART_MON.HISTop();
					while (!datART_MON.eof())
					{
						wt.stepIt();
						if (datART_MON.HISLock())
						{
							datART_MON.Put("EINGANG", 0);
							datART_MON.Put("VERKAUF", 0);
							datART_MON.Put("REG_VERK", 0);
							datART_MON.Put("UMSATZ", 0);
							datART_MON.Put("VERK_VK", 0);
							datART_MON.Put("VERK_EKB", 0);
							datART_MON.Put("VERK_EKN", 0);
							datART_MON.Put("EING_EKB", 0);
							datART_MON.Put("EING_EKN", 0);
							datART_MON.Put("EING_VK", 0);
							datART_MON.unlock();
						}
						datART_MON.HISSkip();
					}
				}

				// WG_MONAT
				if (bWG_MONAT)
				{
					// WG_MONAT and WG_SAIS are emptied completely instead, so their contents come
					// only from the passes below.
					datWG_MONAT.zap();
				}

				// WG_SAIS
				if (bWG_SAIS)
				{
					datWG_SAIS.zap();
				}

				// Eingang durchlaufen
				wt.Text = String.Format("Monatswerte zu berechnen (art_mon): Schritt {0}/{1}: {2}", 2, iAnzBearbeitungsschritte, "Wareneineingänge");
				// Receipt pass: books piece counts and purchase and sales values of each receipt
				// into the chosen targets.
				wt.setRange(0, datEIN.recCount(), 1);
				wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
				datEIN.HISTop();
				while (!datEIN.eof())
				{
					strArtNr = datEIN.GetStr("IARTNR");
					wt.m_LbText.Text = String.Format("IArtNr: {0}", strArtNr);
					wt.stepIt();
					// Receipts with a blank article number, or with a STORNO date whose year is
					// not 1, are skipped.
					if (strArtNr.Trim() != string.Empty && datEIN.GetDatum("STORNO").Year == 1)
					{
						strFilNr = datEIN.GetStr("FILIALE");
						if (bMandant)
						{
							if (listeFilialeMandant.ContainsKey(strFilNr))
								strMandant = listeFilialeMandant[strFilNr];
							else
								strMandant = string.Empty;
						}
						else
						{
							strMandant = string.Empty;
						}
						iSai = 0;
						dEK = datEIN.GetDouble("EK_PREIS");
						// RED_SKONTO is taken as the net purchase price and passed on as dEKNetto.
						dEKNetto = datEIN.GetDouble("RED_SKONTO");
						dVK = 0.0;
						// dVK 0 and VK group "00" are the start values; if the mandant lookup
						// leaves both unchanged, PREISGRP is tried next.
						strVKGr = "00";
						// GRVON..GRBIS is the receipt's size range; it limits the BGR columns
						// summed and is compared with GRBIS of the price-group rows.
						int iStart = datEIN.GetInt("GRVON"), iEnd = datEIN.GetInt("GRBIS");
						strMonat = datEIN.GetStr("MONAT");
						strJahr = datEIN.GetStr("JAHR");
						try
						{
							// An impossible date such as month 13 makes the constructor throw and
							// the receipt is skipped; a year before 1980 is skipped too.
							dtUmsatz = new DateTime(datEIN.GetInt("JAHR"), datEIN.GetInt("MONAT"), datEIN.GetInt("TAG"));
							if (dtUmsatz.Year < 1980)
							{
								datEIN.HISSkip();
								continue;
							}
						}
						catch
						{
							datEIN.HISSkip();
							continue;
						}
						strSaiNr = "";
						strArtSaiNr = "";
						strWG = "";
						strLiNr = "";
						strFarbe = "";

						// Receipts whose article is not found in ARTIKEL are not booked anywhere.
						if (datART.HISSeek(strArtNr) == DBCode.__r4success)
						{
							// Pieces are the sum of the size columns in the range, clamped to
							// 1..iMaxGroesse; e.g. GRVON 3, GRBIS 25 and iMaxGroesse 19 sum BGR3
							// to BGR19, and GRVON above GRBIS gives 0.
							for (int i = Math.Max(1, iStart); i <= Math.Min(iEnd, iMaxGroesse); i++)
							{
								iSai += datEIN.GetInt("BGR" + i.ToString());
							}
							// int.MaxValue from getSaison means no season for this date; strSaiNr
							// then stays empty and all season bookings are skipped.
							itemp = MiroRo.Basisdaten.AI_Saison.getSaison(dtUmsatz);
							if (itemp < int.MaxValue)
							{
								strSaiNr = String.Format("{0:D02}", itemp);
							}
							iSaison = datART.GetInt("SAISON");
							// Non-negative seasons are zero-padded to two digits (5 gives "05");
							// negative ones keep the first two characters of the number, so -5
							// gives "-5" and -12 gives "-1".
							if (iSaison >= 0)
							{
								strArtSaiNr = String.Format("{0:D02}", iSaison);
							}
							else
							{
								strArtSaiNr = iSaison.ToString().Substring(0, 2);
							}
							strWG = datART.GetStr("WARGRP");
							strLiNr = datART.GetStr("LIEFERANT");
							strFarbe = String.Format("{0:D02}", datART.GetInt("FARBE"));

							// The mandant price group is tried first, only for branches that have
							// a mandant in the list.
							if (bMandant && strMandant != string.Empty)
							{
								// suche nach Manpgr
								datMPGR.HISSeek(strMandant + strArtNr);
								// Walks the MANPRGR rows of this mandant and article in index
								// order, keeping the VK1 of the last row read; it stops at the
								// first row whose GRBIS reaches GRVON, else the last matching row
								// wins.
								while ((datMPGR.GetStr("IARTNR") == strArtNr) && (datMPGR.GetStr("MANDANT") == strMandant) && (!datMPGR.eof()))
								{

									// Manpgr bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
									dVK = datMPGR.GetDouble("VK1");
									// VK group is the sales price in tens, capped at 99: VK 249.90
									// gives "24", VK 1500 gives 150 and is capped to "99", and VK
									// under 10 gives "00".
									strVKGr = String.Format("{0:D02}", Convert.ToInt32(Math.Min(Math.Floor(dVK / 10.0), 99.0)));
									if (datMPGR.GetInt("GRBIS") >= iStart)
										// alle Größen abgedeckt
									{
										break;
									}
									datMPGR.HISSkip();
								} // while (datMPGR.GetStr("IARTNR")==strArtNr)
							} // if (bMandant)
							// PREISGRP is used only while both values are still at their start,
							// e.g. with no mandant or no MANPRGR row.
							if (dVK == 0 && strVKGr == "00")
							{
								// Suche nach Datei preisgrp oder gleichlautend
								datPGR.HISSeek(strArtNr);
								while (datPGR.GetStr("IARTNR") == strArtNr && !datPGR.eof())
								{

									// Preisgruppe bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
									dVK = datPGR.GetDouble("VK1");
									strVKGr = String.Format("{0:D02}", Convert.ToInt32(Math.Min(Math.Floor(dVK / 10.0), 99.0)));
									if (datPGR.GetInt("GRBIS") >= iStart)
										// alle Größen abgedeckt
									{
										break;
									}
									datPGR.HISSkip();
								} // while(datPGR.GetStr("IARTNR")==strArtNr)
							} // if ( dVK==0 && strVKGr=="00")

							// Each receipt is booked six times into ART_MON: with FILIALE and with
							// strSumZeiFIL, each by year and month, by year with month "xx", and,
							// when a season exists, with year "xxxx" and the season in the month
							// field.
							if (bART_MON)
							{
								// einzelner ArtNr je Filialen.Monat.Jahr speichern
								MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, strMonat, iSai, dEK, dEKNetto, dVK);
								MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, strMonat, iSai, dEK, dEKNetto, dVK);
								// einzelner ArtNr je Filialen.Jahr speichern
								MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, "xx", iSai, dEK, dEKNetto, dVK);
								MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, "xx", iSai, dEK, dEKNetto, dVK);
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
								{
									MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strFilNr, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dVK);
									MonBuch_ART_MON_EingSpeich(ref datART_MON, strArtNr, strSumZeiFIL, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dVK);
								}
							}
							if (bWG_MONAT)
							{
								// Warengruppe in Filialen.Jahr.Monat speichern
								MonBuch_WG_MONAT_EingSpeich(ref datWG_MONAT, strWG, strFilNr, strMonat, strJahr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dVK);
							}
							if (bWG_SAIS)
							{
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
									MonBuch_WG_SAIS_EingSpeich(ref datWG_SAIS, strWG, strFilNr, strSaiNr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dVK);
							}
						}
					}	// IF strArtNr != 000000
					// Every path through the loop, the continue branches included, moves on with
					// HISSkip before the next eof test.
					datEIN.HISSkip();

				}	// while (!datEIN.eof())


				// Verkauf durchlaufen
				wt.Text = String.Format("Monatswerte zu berechnen (art_mon): Schritt {0}/{1}: {2}", 3, iAnzBearbeitungsschritte, "Verkäufe");
				// Sales pass: same targets as the receipt pass, with one piece per sale and the
				// prices read from the sale record itself.
				wt.setRange(0, datVERK.recCount(), 1);
				wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
				datVERK.HISTop();
				while (!datVERK.eof())
				{
					strArtNr = datVERK.GetStr("IARTNR");
					wt.m_LbText.Text = String.Format("{0}.{1}.{2}", datVERK.GetStr("TAG"), datVERK.GetStr("MONAT"), datVERK.GetStr("JAHR"));
					wt.stepIt();
					// A blank article number is always skipped; article 000000 is taken only when
					// WG_MONAT or WG_SAIS is rebuilt, and the inner test repeats that rule.
					if (strArtNr.Trim() != string.Empty && (strArtNr != "000000" || (strArtNr == "000000" && (bWG_MONAT | bWG_SAIS))))
					{
				   if (!(strArtNr == "000000" && !(bWG_MONAT || bWG_SAIS)))
					{
						strFilNr = datVERK.GetStr("FILIALE");
						if (bMandant)
						{
							if (listeFilialeMandant.ContainsKey(strFilNr))
								strMandant = listeFilialeMandant[strFilNr];
							else
								strMandant = string.Empty;
						}
						else
						{
							strMandant = string.Empty;
						}

						// Verkauf definiert sich: Absolute Menge, Umsatz, Ermäßigung
						iSai = 1;

						// Turnover is PREIS, and the VK for the VK group is PREIS plus RABATT;
						// e.g. PREIS 80 and RABATT 20 give VK 100 and group "10".
						dUmsatz = datVERK.GetDouble("PREIS");
						dVK = dUmsatz + datVERK.GetDouble("RABATT");
						strVKGr = String.Format("{0:D02}", Convert.ToInt32(Math.Min(Math.Floor(dVK / 10.0), 99.0)));
						// EK values of the sale are kept; only a zero EK or EK net is filled in
						// from the price groups below.
						dEK = datVERK.GetDouble("EKB");
						dEKNetto = datVERK.GetDouble("EKN");
						// The sold size takes the place of the receipt's GRVON as the bound
						// compared with GRBIS in the price-group lookups.
						int iGroesse = datVERK.GetInt("GROESSE");
						strMonat = datVERK.GetStr("MONAT");
						strJahr = datVERK.GetStr("JAHR");
						try
						{
							dtUmsatz = new DateTime(datVERK.GetInt("JAHR"), datVERK.GetInt("MONAT"), datVERK.GetInt("TAG"));
							if (dtUmsatz.Year < 1980)
							{
								datVERK.HISSkip();
								continue;
							}
						}
						catch
						{
							datVERK.HISSkip();
							continue;
						}
						strSaiNr = "";
						strArtSaiNr = "";
						strWG = "";
						strLiNr = "";
						strFarbe = "";

						// Saison berechnen
						itemp = MiroRo.Basisdaten.AI_Saison.getSaison(dtUmsatz);
						if (itemp < int.MaxValue)
						{
							strSaiNr = String.Format("{0:D02}", itemp);
						}
						bCheck = false;
						// suche Artikel im Artikelstamm - bei '0000000' mit Standarddaten arbeiten!
						if (strArtNr != "000000" && datART.HISSeek(strArtNr) == DBCode.__r4success)
						{
							// Only for a real article found in ARTIKEL; season, goods group,
							// supplier and colour are read as in the receipt pass.
							bCheck = true;
							iSaison = datART.GetInt("SAISON");
							if (iSaison >= 0)
							{
								strArtSaiNr = String.Format("{0:D02}", iSaison);
							}
							else
							{
								strArtSaiNr = iSaison.ToString().Substring(0, 2);
							}
							strWG = datART.GetStr("WARGRP");
							strLiNr = datART.GetStr("LIEFERANT");
							strFarbe = String.Format("{0:D02}", datART.GetInt("FARBE"));

							if (bMandant)
							{
								// MANPRGR fills only values that are still 0; the first row read
								// supplies them, a later row fills only what is still 0, and the
								// walk stops at the first row whose GRBIS reaches the sold size.
								if (dEK == 0 || dEKNetto == 0)
								{
									if (strMandant != string.Empty)
									{
										// suche nach Manpgr
										datMPGR.HISSeek(strMandant + strArtNr);
										while ((datMPGR.GetStr("IARTNR") == strArtNr) && (datMPGR.GetStr("MANDANT") == strMandant) && (!datMPGR.eof()))
										{

											// Manpgr bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
											if (dEK == 0) dEK = datMPGR.GetDouble("EK_PREIS");
											if (dEKNetto == 0) dEKNetto = datMPGR.GetDouble("RED_SKONTO");

											if (datMPGR.GetInt("GRBIS") >= iGroesse)
												// alle Größen abgedeckt
											{
												break;
											}
											datMPGR.HISSkip();
										} // while (datMPGR.GetStr("IARTNR")==strArtNr)
									} // if(strMandant!=string.Empty)
								} // if(dEK==0 || dEKNetto==0)
							} // if (bMandant)
							// PREISGRP is the fallback for any value still 0 after the mandant
							// lookup, walked with the same stop rule.
							if (dEK == 0 || dEKNetto == 0)
							{
								// Suche nach Datei preisgrp oder gleichlautend
								datPGR.HISSeek(strArtNr);
								while (datPGR.GetStr("IARTNR") == strArtNr && !datPGR.eof())
								{

									// Preisgruppe bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
									if (dEK == 0) dEK = datPGR.GetDouble("EK_PREIS");
									if (dEKNetto == 0) dEKNetto = datPGR.GetDouble("RED_SKONTO");

									if (datPGR.GetInt("GRBIS") >= iGroesse)
										// alle Größen abgedeckt
									{
										break;
									}
									datPGR.HISSkip();
								} // while(datPGR.GetStr("IARTNR")==strArtNr)
							} // if ( dEK==0 || dEKNetto==0)
						} // if (datART.HISSeek(strArtNr) == DBCode.__r4success)
						else if (strArtNr == "000000" && (bWG_MONAT || bWG_SAIS))
						{
							// Article 000000 has no master record, so fixed values build the keys:
							// goods group "A00" plus one digit, article season "00", iLenLiefNr
							// zeros as supplier, colour "00".
							bCheck = true;
							// bei Artikel 000000 falls gewünscht mit Standarddaten arbeiten.
							strArtSaiNr = new string('0', 2);
							// With size 0 the digit is the first digit of iFurnart (2 gives
							// "A002"); otherwise it is the second character of the two-digit size,
							// so size 7 gives "A007" and size 23 gives "A003".
							if (iGroesse == 0) strWG = "A00" + iFurnart.ToString().Substring(0, 1);
							else strWG = "A00" + String.Format("{0:D02}", iGroesse).Substring(1, 1);
							strLiNr = new string('0', iLenLiefNr);
							strFarbe = new string('0', 2);
						}

						// bCheck stays false when the article is not in ARTIKEL, and such a sale
						// is not booked anywhere.
						if (bCheck)
						{
							// Article 000000 feeds only WG_MONAT and WG_SAIS, never ART_MON; the
							// six ART_MON keys match those of the receipt pass.
							if (bART_MON && strArtNr!="000000")
							{
								// einzelner ArtNr je Filialen.Monat.Jahr speichern
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, strMonat, iSai, dEK, dEKNetto, dUmsatz, dVK);
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, strMonat, iSai, dEK, dEKNetto, dUmsatz, dVK);
								// einzelner ArtNr je Filialen.Jahr speichern
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, "xx", iSai, dEK, dEKNetto, dUmsatz, dVK);
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, "xx", iSai, dEK, dEKNetto, dUmsatz, dVK);
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
								{
									MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
									MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
								}
							}
							if (bWG_MONAT)
							{
								// Warengruppe in Filialen.Jahr.Monat speichern
								MonBuch_WG_MONAT_UmsSpeich(ref datWG_MONAT, strWG, strFilNr, strMonat, strJahr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
							}
							if (bWG_SAIS)
							{
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
									MonBuch_WG_SAIS_UmsSpeich(ref datWG_SAIS, strWG, strFilNr, strSaiNr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
							}
						}
					}	// IF Not (strArtNr=="000000" And Not (bWG_MONAT Or bWG_SAIS))
			   } // IF strArtNr != 000000
					// Advances on every path, as in the receipt pass.
					datVERK.HISSkip();
				}	// while (!datVERK.eof())

				// Rücknahmen durchlaufen
				wt.Text = String.Format("Monatswerte zu berechnen (art_mon): Schritt {0}/{1}: {2}", 3, iAnzBearbeitungsschritte, "Verkäufe");
				// Returns pass: the same lookups, defaults and six-way ART_MON bookings as the
				// sales pass, reading the RCKNAHME record.
				wt.setRange(0, datRCK.recCount(), 1);
				wt.m_ProgressBar.Value = wt.m_ProgressBar.Minimum;
				datRCK.HISTop();
				while (!datRCK.eof())
				{
					strArtNr = datRCK.GetStr("IARTNR");
					wt.m_LbText.Text = String.Format("{0}.{1}.{2}", datRCK.GetStr("TAG"), datRCK.GetStr("MONAT"), datRCK.GetStr("JAHR"));
					wt.stepIt();
					if (strArtNr.Trim() != string.Empty && (strArtNr != "000000" || (strArtNr == "000000" && (bWG_MONAT | bWG_SAIS))))
					{
						strFilNr = datRCK.GetStr("FILIALE");
						if (bMandant)
						{
							if (listeFilialeMandant.ContainsKey(strFilNr))
								strMandant = listeFilialeMandant[strFilNr];
							else
								strMandant = string.Empty;
						}
						else
						{
							strMandant = string.Empty;
						}

						// Verkauf definiert sich: Absolute Menge, Umsatz, Ermäßigung
						iSai = -1;

						// iSai is -1 here where a sale passes 1, so each return is handed to the
						// same storage methods with a negative piece count.
						dUmsatz = datRCK.GetDouble("PREIS");
						dVK = dUmsatz + datRCK.GetDouble("RABATT");
						strVKGr = String.Format("{0:D02}", Convert.ToInt32(Math.Min(Math.Floor(dVK / 10.0), 99.0)));
						dEK = datRCK.GetDouble("EKB");
						dEKNetto = datRCK.GetDouble("EKN");
						int iGroesse = datRCK.GetInt("GROESSE");
						strMonat = datRCK.GetStr("MONAT");
						strJahr = datRCK.GetStr("JAHR");
						try
						{
							dtUmsatz = new DateTime(datRCK.GetInt("JAHR"), datRCK.GetInt("MONAT"), datRCK.GetInt("TAG"));
							if (dtUmsatz.Year < 1980)
							{
								datRCK.HISSkip();
								continue;
							}
						}
						catch
						{
							datRCK.HISSkip();
							continue;
						}
						strSaiNr = "";
						strArtSaiNr = "";
						strWG = "";
						strLiNr = "";
						strFarbe = "";

						// Saison berechnen
						itemp = MiroRo.Basisdaten.AI_Saison.getSaison(dtUmsatz);
						if (itemp < int.MaxValue)
						{
							strSaiNr = String.Format("{0:D02}", itemp);
						}
						bCheck = false;
						// suche Artikel im Artikelstamm - bei '0000000' mit Standarddaten arbeiten!
						if (strArtNr != "000000" && datART.HISSeek(strArtNr) == DBCode.__r4success)
						{
							bCheck = true;
							iSaison = datART.GetInt("SAISON");
							if (iSaison >= 0)
							{
								strArtSaiNr = String.Format("{0:D02}", iSaison);
							}
							else
							{
								strArtSaiNr = iSaison.ToString().Substring(0, 2);
							}
							strWG = datART.GetStr("WARGRP");
							strLiNr = datART.GetStr("LIEFERANT");
							strFarbe = String.Format("{0:D02}", datART.GetInt("FARBE"));

							if (bMandant)
							{
								if (dEK == 0 || dEKNetto == 0)
								{
									if (strMandant != string.Empty)
									{
										// suche nach Manpgr
										datMPGR.HISSeek(strMandant + strArtNr);
										while ((datMPGR.GetStr("IARTNR") == strArtNr) && (datMPGR.GetStr("MANDANT") == strMandant) && (!datMPGR.eof()))
										{

											// Manpgr bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
											if (dEK == 0) dEK = datMPGR.GetDouble("EK_PREIS");
											if (dEKNetto == 0) dEKNetto = datMPGR.GetDouble("RED_SKONTO");

											if (datMPGR.GetInt("GRBIS") >= iGroesse)
												// alle Größen abgedeckt
											{
												break;
											}
											datMPGR.HISSkip();
										} // while (datMPGR.GetStr("IARTNR")==strArtNr)
									} // if(strMandant!=string.Empty)
								} // if(dEK==0 || dEKNetto==0)
							} // if (bMandant)
							if (dEK == 0 || dEKNetto == 0)
							{
								// Suche nach Datei preisgrp oder gleichlautend
								datPGR.HISSeek(strArtNr);
								while (datPGR.GetStr("IARTNR") == strArtNr && !datPGR.eof())
								{

									// Preisgruppe bietet Einzelnes VK für die gesamte GrößenSpanne des Artikels an
									if (dEK == 0) dEK = datPGR.GetDouble("EK_PREIS");
									if (dEKNetto == 0) dEKNetto = datPGR.GetDouble("RED_SKONTO");

									if (datPGR.GetInt("GRBIS") >= iGroesse)
										// alle Größen abgedeckt
									{
										break;
									}
									datPGR.HISSkip();
								} // while(datPGR.GetStr("IARTNR")==strArtNr)
							} // if ( dEK==0 || dEKNetto==0)
						} // if (datART.HISSeek(strArtNr) == DBCode.__r4success)
						else if (strArtNr == "000000" && (bWG_MONAT || bWG_SAIS))
						{
							bCheck = true;
							// bei Artikel 000000 falls gewünscht mit Standarddaten arbeiten.
							strArtSaiNr = new string('0', 2);
							// Same default goods group as for sales: first digit of iFurnart for
							// size 0, else the second digit of the two-digit size.
							if (iGroesse == 0) strWG = "A00" + iFurnart.ToString().Substring(0, 1);
							else strWG = "A00" + String.Format("{0:D02}", iGroesse).Substring(1, 1);
							strLiNr = new string('0', iLenLiefNr);
							strFarbe = new string('0', 2);
						}

						if (bCheck)
						{
							// Returns of 000000 are kept out of ART_MON in the same way as sales.
							if (bART_MON && strArtNr != "000000")
							{
								// einzelner ArtNr je Filialen.Monat.Jahr speichern
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, strMonat, iSai, dEK, dEKNetto, dUmsatz, dVK);
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, strMonat, iSai, dEK, dEKNetto, dUmsatz, dVK);
								// einzelner ArtNr je Filialen.Jahr speichern
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, strJahr, "xx", iSai, dEK, dEKNetto, dUmsatz, dVK);
								MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, strJahr, "xx", iSai, dEK, dEKNetto, dUmsatz, dVK);
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
								{
									MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strFilNr, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
									MonBuch_ART_MON_UmsSpeich(ref datART_MON, strArtNr, strSumZeiFIL, "xxxx", strSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
								}
							}
							if (bWG_MONAT)
							{
								// Warengruppe in Filialen.Jahr.Monat speichern
								MonBuch_WG_MONAT_UmsSpeich(ref datWG_MONAT, strWG, strFilNr, strMonat, strJahr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
							}
							if (bWG_SAIS)
							{
								// einzelner ArtNr je Filialen.Saison speichern
								if (strSaiNr != string.Empty)
									MonBuch_WG_SAIS_UmsSpeich(ref datWG_SAIS, strWG, strFilNr, strSaiNr, strVKGr, strLiNr, strFarbe, strArtSaiNr, iSai, dEK, dEKNetto, dUmsatz, dVK);
							}
						}
					}	// IF strArtNr != 000000
					// Advances on every path, including the continue branches for bad dates.
					datRCK.HISSkip();
				}	// while (!datRCK.eof())


				// The wait form is closed before the closing message, which appears only after all
				// passes ran.
				wt.Close();
				wt.Dispose();
				MessageBox.Show("Berechnung beendet!", "Monbuch 3", MessageBoxButtons.OK);
			}
			else
			{
				// The tests mirror the open condition: MANPRGR and the target tables are examined
				// only when their flag is set, because their variables are null otherwise.
				string strErrorMeld = "Folgende Datenbanken konnten nicht geöffnet werden. Funktion wird abgebrochen!";
				if (!datART.isValid())
				{
					strErrorMeld += "ARTIKEL\r\n";
				}
				if (!datPGR.isValid())
				{
					strErrorMeld += "PREISGRP\r\n";
				}
				if (bMandant && !datMPGR.isValid())
				{
					strErrorMeld += "MANPRGR\r\n";
				}
				if (!datEIN.isValid())
				{
					strErrorMeld += "ART_EING\r\n";
				}
				if (!datVERK.isValid())
				{
					strErrorMeld += "VERKAUF\r\n";
				}
				if (!datRCK.isValid())
				{
					strErrorMeld += "RCKNAHME\r\n";
				}
				if (bART_MON && !datART_MON.isValid())
				{
					strErrorMeld += "ART_MON\r\n";
				}
				if (bWG_MONAT && !datWG_MONAT.isValid())
				{
					strErrorMeld += "WG_MONAT\r\n";
				}
				if (bWG_SAIS && !datWG_SAIS.isValid())
				{
					strErrorMeld += "WG_SAIS\r\n";
				}
				MessageBox.Show(strErrorMeld);
			}

			// Tables that were never created stay null and are skipped; opened ones are closed
			// before Dispose.
			if (datART != null)
			{
				if (datART.isValid())
					datART.close();
				datART.Dispose();
			}
			if (datPGR != null)
			{
				if (datPGR.isValid())
					datPGR.close();
				datPGR.Dispose();
			}
			if (datMPGR != null)
			{
				if (datMPGR.isValid())
					datMPGR.close();
				datMPGR.Dispose();
			}
			if (datEIN != null)
			{
				if (datEIN.isValid())
					datEIN.close();
				datEIN.Dispose();
			}
			if (datVERK != null)
			{
				if (datVERK.isValid())
					datVERK.close();
				datVERK.Dispose();
			}
			if (datRCK != null)
			{
				if (datRCK.isValid())
					datRCK.close();
				datRCK.Dispose();
			}
			if (datART_MON != null)
			{
				if (datART_MON.isValid())
					datART_MON.close();
				datART_MON.Dispose();
			}
			if (datWG_MONAT != null)
			{
				if (datWG_MONAT.isValid())
					datWG_MONAT.close();
				datWG_MONAT.Dispose();
			}
			if (datWG_SAIS != null)
			{
				if (datWG_SAIS.isValid())
					datWG_SAIS.close();
				datWG_SAIS.Dispose();
			}
		} // MonBuch
	}
}
