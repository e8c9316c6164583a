/*
 * Imports cash-register data through a batch dialog, books and deletes the imported records, and
 * loads them from the WEIMPKAS and WVIMPKAS tables into grid data sources. An import replaces
 * m_BackOfficeFilter with a filter for unbooked records imported today, then reloads through
 * ladeDaten. Each load scans a DBDatei index one branch at a time, filters every record and,
 * depending on its flags, collects the record IDs, fills an UltraDataSource, or both. Booking
 * takes IDs from the ugWE grid, books them, refreshes only those rows of m_udsWE in place and
 * reloads with the current filter. The lookup object m_Artikel is created on first use and shared
 * by all load and refresh passes.
 */
#define TRACE
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using TaldeVik;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinDataSource;

using HisGui;


namespace HisGui.BackOffice
{
	public partial class frmHISBackOfficeTool : HISForm.AI_Form
	{
		/// <summary>
		/// Runs only when checkBlock returns false, and writes a protocol entry before and after
		/// the import. The form stays disabled while the import runs and is re-enabled in finally,
		/// even after an exception. On an exception the "Ende 2" entry replaces the normal end
		/// entry and the full exception text is shown.
		/// </summary>
		private void btnMDEImport_Click(object sender, System.EventArgs e)
		{
			if (checkBlock() == false)
			{
				this.Enabled = false;
				try
				{
					schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Import MDE - Start");
					importiereMDESalamander();
					schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Import MDE - Ende");
				}
				catch (Exception ex)
				{
					schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Import MDE - Ende 2");
					MessageBox.Show(ex.ToString());
				}
				finally
				{
					this.Enabled = true;
					this.BringToFront();
				}
			}
		}

		/// <summary>
		/// Imports and then books everything by calling the two "Alle" click handlers directly,
		/// with their buttons as sender. Each of those handlers runs checkBlock again. If the
		/// import throws, neither booking step runs, because all three calls share one try block.
		/// </summary>
		private void btnMDEImportBuchung_Click(object sender, System.EventArgs e)
		{
			if (checkBlock() == false)
			{
				this.Enabled = false;
				try
				{
					importiereMDESalamander();
					btnBucheWE_Alle_Click(this.btnBucheWE_Alle, new EventArgs());
					btnBucheWV_Alle_Click(this.btnBucheWV_Alle, new EventArgs());
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.ToString());
				}
				finally
				{
					this.Enabled = true;
					this.BringToFront();
				}
			}
		}

		private void importiereMDESalamander()
		{
			// Taken before the batch dialog, so that sucheProtokoll at the end searches protocol
			// entries from the start of this import.
			DateTime dtVon = System.DateTime.Now;

			frmBatchModus frm = new frmBatchModus(true, m_strFiliale, new string[] { "/IMPORTMDESALA" });
			// Setting the wait seconds to 2 lets the batch dialog close after a short pause once
			// its work ends, so no further input is needed.
			frm.setzeWarteSekundenEnde(2);
			frm.ShowDialog();

			DateTime dtBis = System.DateTime.Now;
			
			// The new filter replaces the form's current filter, so later reloads such as the one
			// in bucheWE also show only unbooked records from the import days.
			m_BackOfficeFilter = new MiroRo.BackOffice.AI_BackOfficeFilter();
			// In branch mode only the configured branch is selected. Otherwise m_bFilialauswahl
			// keeps its default and the load scans the whole table.
			if (m_HISBackOfficeToolSettings.Filialmodus())
			{
				m_BackOfficeFilter.m_bFilialauswahl = true;
				m_BackOfficeFilter.m_listFilialen = new List<string>();
				m_BackOfficeFilter.m_listFilialen.Add(m_HISBackOfficeToolSettings.Filiale);
			}
			m_BackOfficeFilter.m_bStatusGebucht = false;
			m_BackOfficeFilter.m_bStatusUngebucht = true;
			m_BackOfficeFilter.m_bImportDatum = true;
			// Widens the range to whole days. For an import that starts at 23:58 and ends at 00:01
			// the next day, the range runs from 00:00:00 on the first day to 23:59:59 on the
			// second.
			m_BackOfficeFilter.m_dtImportDatumZeitVon = new DateTime(dtVon.Year, dtVon.Month, dtVon.Day, 0, 0, 0);
			m_BackOfficeFilter.m_dtImportDatumZeitBis = new DateTime(dtBis.Year, dtBis.Month, dtBis.Day, 23, 59, 59);	//wg. Tagesübergang

			setzeFilter(m_BackOfficeFilter);
			ladeDaten(m_BackOfficeFilter, false, true, true, false, m_bTabProtokolle);
			sucheProtokoll(dtVon, MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.ImportMDE);
		}

		
		/// <summary>
		/// Collects only the IDs of matching records. The temporary UltraDataSource exists because
		/// the core overload takes it by ref; it is never filled and is disposed afterwards.
		/// </summary>
		private void ladeWareneingang(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, out List<String> listIDs)
		{
			UltraDataSource uds = new UltraDataSource();

			ladeWareneingang(ref wait, BackOfficeFilter, true, out listIDs, false, ref uds);

			uds.Dispose();
		}

		/// <summary>
		/// Fills udsWE with one row per matching record and builds no ID list, so the out list
		/// stays null.
		/// </summary>
		private void ladeWareneingang(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, ref UltraDataSource udsWE)
		{
			List<String> listIDs;

			ladeWareneingang(ref wait, BackOfficeFilter, false, out listIDs, true, ref udsWE);
		}

		/// <summary>
		/// Core loader: either or both outputs can be requested. listIDs is assigned first, so
		/// callers get a value even when the table cannot be opened and the method returns early.
		/// </summary>
		private void ladeWareneingang(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter  BackOfficeFilter, Boolean bIDListe, out List<String> listIDs, Boolean bDataSource, ref UltraDataSource udsWE)
		{
			Boolean bOK, bGebucht=false;
			if (bIDListe == true)
				listIDs = new List<string>();
			else
				listIDs = null;

			Int32 iFilialen;
			Int32 iEinFila;
			String strFilialNr, strMandant;
			Int32 iGroessenindex;
			String strIArtNr, strArtikelNr, strGroesse, strArtikelGroesse, strDatumZeit, strBuchungDatumZeit, strPersNr, strPersName, strLiefName, strQuelle;
			String strBuchungDatumZeitVon, strBuchungDatumZeitBis, strVorgangDatumZeitVon, strVorgangDatumZeitBis, strImportDatumZeitVon, strImportDatumZeitBis;

			// The early return happens before udsWE is cleared, so on an invalid table the data
			// source keeps its old rows.
			DBDatei dbDatei = new DBDatei("WEIMPKAS");
			MiroRo.BackOffice.AI_KasseWE WE = new MiroRo.BackOffice.AI_KasseWE();
            if (dbDatei.isValid() == false)
				return;

			// The index choice and the booking bounds work together. A booking-date filter uses
			// index WEIMPKBU with 14-digit yyyyMMddHHmmss bounds. Without that filter, showing
			// only unbooked records uses the same index with 14 blanks as both bounds. Otherwise
			// index WEIMPKAS is used with empty bounds, which switches off every booking-date
			// check.
			if (BackOfficeFilter.m_bBuchungDatum == true)
			{
				dbDatei.select("WEIMPKBU");
				strBuchungDatumZeitVon = BackOfficeFilter.m_dtBuchungDatumZeitVon.ToString("yyyyMMddHHmmss");
				strBuchungDatumZeitBis = BackOfficeFilter.m_dtBuchungDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				if (BackOfficeFilter.m_bStatusGebucht == false)
				{
					dbDatei.select("WEIMPKBU");
					// With equal blank bounds, the scan of a sought branch stops at the first
					// record whose BUCHDAT+BUCHZEIT sorts outside the blanks.
					strBuchungDatumZeitVon = new String(' ', 14);
					strBuchungDatumZeitBis = new String(' ', 14);
				}
				else
				{
					dbDatei.select("WEIMPKAS");
					strBuchungDatumZeitVon = String.Empty;
					strBuchungDatumZeitBis = String.Empty;
				}
			}            
			// When the process-date and import-date filters are off, their bounds stay empty. The
			// checks further down test the filter flags, not these strings, so empty bounds are
			// never compared.
			if (BackOfficeFilter.m_bVorgangDatum == true)
			{
				strVorgangDatumZeitVon = BackOfficeFilter.m_dtVorgangDatumZeitVon.ToString("yyyyMMddHHmmss");
				strVorgangDatumZeitBis = BackOfficeFilter.m_dtVorgangDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				strVorgangDatumZeitVon = String.Empty;
				strVorgangDatumZeitBis = String.Empty;
			}
			if (BackOfficeFilter.m_bImportDatum == true)
			{
				strImportDatumZeitVon = BackOfficeFilter.m_dtImportDatumZeitVon.ToString("yyyyMMddHHmmss");
				strImportDatumZeitBis = BackOfficeFilter.m_dtImportDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				strImportDatumZeitVon = String.Empty;
				strImportDatumZeitBis = String.Empty;
			}

			if (wait != null)
			{
				wait.reset();
				wait.MeldText = DBCode.DBGetText(117, 7, 15);
				// The range uses the record count of the whole table, not of the selected
				// branches, so with a branch selection the bar can stop short of its end.
				wait.setRange(1, dbDatei.recCount()+1, 1);
				wait.m_ProgressBar.Value = 1;
			}
			// Notifications are suspended after the clear, so bound grids are not updated for
			// every added row. They are resumed at the end, and a cancel only leaves the while
			// loop, so it still reaches that point.
			if (bDataSource == true)
			{
				udsWE.Rows.Clear();
				udsWE.SuspendBindingNotifications();
			}

			// Math.Max guarantees at least one pass. With branch selection on and an empty list,
			// iFilialen is 1, the test below fails (1 <= 0 is false), and the whole table is
			// scanned from the top.
			if (BackOfficeFilter.m_bFilialauswahl == true)
				iFilialen = Math.Max(BackOfficeFilter.m_listFilialen.Count(), 1);
			else
				iFilialen = 1;

			for (iEinFila = 1; iEinFila <= iFilialen; iEinFila++)
			{
				if ((BackOfficeFilter.m_bFilialauswahl == true) && (iEinFila <= BackOfficeFilter.m_listFilialen.Count()))
				{
					// The seek key is the branch number followed by the lower booking bound. For
					// example, "12" plus 14 blanks positions the index at the first unbooked
					// record of branch "12".
					strFilialNr = BackOfficeFilter.m_listFilialen[iEinFila - 1];
					strMandant = String.Empty;
					dbDatei.HISSeek((strFilialNr+strBuchungDatumZeitVon));
				}
				else
				{
					strFilialNr = String.Empty;
					strMandant = string.Empty;
					dbDatei.HISTop();
				}
				// Relies on the index being ordered by branch and then booking date and time. For
				// a sought branch, the first record of another branch or outside the booking
				// bounds ends that branch's scan instead of being skipped.
				while (dbDatei.eof() == false)
				{
					if ((wait != null) && (wait.Cancelled == true))
						break;
					// The range breaks apply only when a branch was sought. When all branches are
					// scanned, the booking range is checked record by record further down.
					if (strFilialNr != string.Empty)
					{
						if (strFilialNr != dbDatei.GetStr("FILIALE"))
							break;
						if (strBuchungDatumZeitVon != string.Empty)
							if (String.Compare(dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT"), strBuchungDatumZeitVon) < 0)
								break;
						if (strBuchungDatumZeitBis != string.Empty)
							if (String.Compare(dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT"), strBuchungDatumZeitBis) > 0)
								break;
					}
					if (wait!=null)
					{
						wait.stepIt();
						wait.BringToFront();
					}
					bOK = true;
					// Gebucht-Prüfungen
					if (bOK == true)
					{
						// The status check runs only when exactly one of the two status flags is
						// set, or neither is. If both are false, every record is rejected.
						if ((BackOfficeFilter.m_bStatusGebucht != true) || (BackOfficeFilter.m_bStatusUngebucht != true))
						{
							bGebucht = dbDatei.GetBool("GEBUCHT");
							if ((bGebucht == true) && (BackOfficeFilter.m_bStatusGebucht == false))
								bOK = false;
							if ((bGebucht == false) && (BackOfficeFilter.m_bStatusUngebucht == false))
								bOK = false;
						}
					}
					// Datum-Prüfungen
					if (bOK == true)
					{
						// Only needed when scanning all branches, because a sought branch already
						// breaks on the booking bounds above.
						if ((BackOfficeFilter.m_bBuchungDatum == true) && (strFilialNr == string.Empty))
						{
							strBuchungDatumZeit = dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT");
							if ((String.Compare(strBuchungDatumZeit, strBuchungDatumZeitVon) < 0) || (String.Compare(strBuchungDatumZeit, strBuchungDatumZeitBis) > 0))
								bOK = false;
						}
						if (bOK == true)
						{
							if (BackOfficeFilter.m_bVorgangDatum == true)
							{
								strDatumZeit = dbDatei.GetStr("DATUM") + dbDatei.GetStr("ZEIT");
								if ((String.Compare(strDatumZeit, strVorgangDatumZeitVon) < 0) || (String.Compare(strDatumZeit, strVorgangDatumZeitBis) > 0))
									bOK = false;
							}
						}
						if (bOK == true)
						{
							if (BackOfficeFilter.m_bImportDatum == true)
							{
								strDatumZeit = dbDatei.GetStr("ERFDAT") + dbDatei.GetStr("ERFZEIT");
								if ((String.Compare(strDatumZeit, strImportDatumZeitVon) < 0) || (String.Compare(strDatumZeit, strImportDatumZeitBis) > 0))
									bOK = false;
							}
						}
					}
					if (bOK == true)
					{
						// The company (Mandant) is looked up per matching row when scanning all
						// branches, because each row may belong to another branch. For a sought
						// branch it is looked up once per branch.
						if ((strFilialNr == string.Empty) || (strMandant == string.Empty))
						{
							String strFilialNrSuche;
							if (strFilialNr != string.Empty)
								strFilialNrSuche = strFilialNr;
							else
							{
								strFilialNrSuche = dbDatei.GetStr("FILIALE");
								strMandant = string.Empty;
							}
							// The branch object is disposed after its company (Mandant) is read.
							// The company is then passed to getArtikelGroesse for the article
							// lookup.
							using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(strFilialNrSuche))
							{
								strMandant = Filiale.getMandant();
							}
						}
					}
					if (bOK == true)
					{
						// The ID is added even if WE.load later fails, so the ID list can contain
						// records that get no grid row.
						String strID = dbDatei.GetStr("ID");
						if (bIDListe == true)
							listIDs.Add(strID);
						if ((bDataSource == true) && (WE.load(strID) == true))
						{
							strIArtNr = WE.getIArtNr();
							iGroessenindex = WE.getGroessenindex();
							strArtikelNr = WE.getArtikelNr();
							strGroesse = WE.getGroessentext();
							strLiefName = String.Empty;
							strQuelle = String.Empty;
							strPersNr = WE.getPersonalNr();
							strPersName = holePersonalName(strPersNr);
							// Created on first use and passed by ref, so one article object is
							// reused for every row and every later call.
							if (m_Artikel == null)
								m_Artikel = new MiroRo.Artikel.AI_Artikel();
							strArtikelGroesse = MiroRo.BackOffice.Misc.getArtikelGroesse(ref m_Artikel, strIArtNr, iGroessenindex, strArtikelNr, strGroesse, m_bSalamander, strMandant, m_iLenArtikelNr);
							// ArtikelDatenFuerGrid overwrites the article variables through ref,
							// so the grid shows its results rather than the raw values read from
							// WE.
							ArtikelDatenFuerGrid(strArtikelGroesse, ref strIArtNr, ref iGroessenindex, ref strArtikelNr, ref strGroesse, ref strQuelle, ref strLiefName);
							if (bDataSource == true)
							{
								UltraDataRow udrWE = udsWE.Rows.Add();
								udrWE["ID"] = WE.getID();
								udrWE["Filiale"] = WE.getFilialNr();
								udrWE["Nummer"] = WE.getNummer();
								udrWE["Kasse"] = WE.getKasse();
								strDatumZeit = WE.getDatum();
								// Turns an 8-character yyyyMMdd value into dd.MM.yyyy, and below a
								// 6-character HHmmss value into HH:mm:ss. Shorter strings make
								// Substring throw.
								udrWE["Datum"] = String.Format("{0}.{1}.{2}", strDatumZeit.Substring(6, 2), strDatumZeit.Substring(4, 2), strDatumZeit.Substring(0, 4));
								strDatumZeit = WE.getZeit();
								udrWE["Zeit"] = String.Format("{0}:{1}:{2}", strDatumZeit.Substring(0, 2), strDatumZeit.Substring(2, 2), strDatumZeit.Substring(4, 2));
								udrWE["IArtNr"] = strIArtNr;
								udrWE["Groessenindex"] = iGroessenindex;
								udrWE["ArtikelNr"] = strArtikelNr;
								udrWE["Groesse"] = strGroesse;
								udrWE["Menge"] = WE.getMenge();
								udrWE["FehlerNr"] = WE.getFehlerNr();
								// The error text is set only for unbooked records, so new rows for
								// booked records leave FehlerText unset.
								if (WE.getGebucht() == false)
									udrWE["FehlerText"] = WE.FehlerCodeToString("");
								udrWE["AnzahlBuchungen"] = WE.getAnzahlBuchungen();
								udrWE["Gebucht"] = WE.getGebucht();
								udrWE["PersNr"] = strPersNr;
								udrWE["PersName"] = strPersName;
								udrWE["LiefName"] = strLiefName;
							}
						}

					}
					// Advances to the next record on every path that does not break. Without this
					// step the loop would read the same record again.
					dbDatei.HISSkip();
				}
			}
			// Reached after all branches, and also after a cancel, because a cancel only ends the
			// current while loop and the for loop continues.
			dbDatei.close();
			dbDatei.Dispose();
			WE.Dispose();

			if (bDataSource == true)
				udsWE.ResumeBindingNotifications();
		}

		/// <summary>
		/// Books every grid row, with protocol entries before and after. It also runs as the
		/// booking step after an import.
		/// </summary>
		private void btnBucheWE_Alle_Click(object sender, System.EventArgs e)
		{
			if (checkBlock() == false)
			{
				schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WE (Alle) - Start");
				bucheWE(true);
				schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WE (Alle) - Ende");
			}
		}

		/// <summary>
		/// Books only the selected grid rows, with its own protocol entries.
		/// </summary>
		private void btnBucheWE_Auswahl_Click(object sender, System.EventArgs e)
		{
			if (checkBlock() == false)
			{
				schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WE (Auswahl) - Start");
				bucheWE(false);
				schreibeProtokollMDE(m_strFiliale, DateTime.Now, "Buchung WE (Auswahl) - Ende");
			}
		}

		/// <summary>
		/// Books the records whose IDs are taken from the "ID" column of ugWE as a comma-separated
		/// string, either from all rows or from the selected ones. If no rows are returned (the
		/// helper returns false), nothing is booked or refreshed.
		/// </summary>
		private void bucheWE(Boolean bAlle)
		{
			String strZeilen;
			Boolean bFunktionOK;
			// Start time for the protocol search at the end, which runs only in Salamander mode.
			DateTime dtVon = System.DateTime.Now;
			if (bAlle == true)
				bFunktionOK = ZeilenAlle(ugWE, "ID", ",", out strZeilen);
			else
				bFunktionOK = ZeilenWaehlen(ugWE, "ID", ",", out strZeilen);
			if (bFunktionOK == true)
			{
				this.Enabled = false;
				try
				{
					// Paired with SQLBlockOFF in finally, so the block is released even when
					// booking throws.
					if (m_bSQLBlock == true)
						MiroRo.BackOffice.Misc.SQLBlockON(ref m_fsSQLBlock, m_strArbeitsplatzNr);
					if (m_bSalamander == true)
					{
						List<String> listIDs = strZeilen.Split(',').ToList();

						// In Salamander mode the IDs are booked directly, with no options dialog.
						MiroRo.BackOffice.Misc.bucheWEIMPKAS(false, listIDs, DBCode.GetUSER() + m_strIniDatei, null, null);
					}
					else
					{
						// Otherwise the user picks booking options first. Cancelling the dialog
						// books nothing, but the finally block still refreshes the rows.
						frmVerbuchungOptionenWE frm = new frmVerbuchungOptionenWE(DBCode.GetUSER() + "HISXChangeMaster.ini", false);
						if (frm.ShowDialog() == DialogResult.OK)
						{
							// Each option becomes a 1/0 flag, and BUCHUNGSANZAHLHOCHSETZEN is
							// always 0. With every option checked except TageBeachten, the string
							// is " TAGEUEBERSCHREITUNGLTBEACHTEN=1 MONATSABSCHLUSSBEACHTEN=1
							// BUCHUNGSGRENZEBEACHTEN=1 TAGEBEACHTEN=0 BUCHUNGSANZAHLHOCHSETZEN=0".
							String strTagesuebergang = "";
							if (frm.TageUeberschreitungLTBeachten)
								strTagesuebergang += " TAGEUEBERSCHREITUNGLTBEACHTEN=1";
							else
								strTagesuebergang += " TAGEUEBERSCHREITUNGLTBEACHTEN=0";
							if (frm.MonatsabschlussBeachten)
								strTagesuebergang += " MONATSABSCHLUSSBEACHTEN=1";
							else
								strTagesuebergang += " MONATSABSCHLUSSBEACHTEN=0";
							if (frm.BuchungsgrenzeBeachten)
								strTagesuebergang += " BUCHUNGSGRENZEBEACHTEN=1";
							else
								strTagesuebergang += " BUCHUNGSGRENZEBEACHTEN=0";
							if (frm.TageBeachten)
								strTagesuebergang += " TAGEBEACHTEN=1";
							else
								strTagesuebergang += " TAGEBEACHTEN=0";
							strTagesuebergang += " BUCHUNGSANZAHLHOCHSETZEN=0";

							// The command line is "/BUCHEWEFEHLER INI=<ini path> <flags>
							// IDS=<comma list>", so the IDs reach the batch run exactly as they
							// were read from the grid.
							frmBatchModus frm2 = new frmBatchModus(true, new String[] { String.Format("/BUCHEWEFEHLER INI={0} {1} IDS={2}", DBCode.GetUSER() + "HISXChangeMaster.ini", strTagesuebergang, strZeilen) });
							frm2.setzeWarteSekundenEnde(2);
							frm2.ShowDialog();
						}
					}
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.ToString());
				}
				finally
				{
					// Runs after a success, an exception or a cancelled dialog. The affected rows
					// are refreshed in place first, then ladeDaten reloads using the current
					// filter.
					if (m_bSQLBlock == true)
						MiroRo.BackOffice.Misc.SQLBlockOFF(ref m_fsSQLBlock, m_strArbeitsplatzNr);
					HISForm.Tools.AI_WaitForm wait = new HISForm.Tools.AI_WaitForm("", 100, 1);
					wait.Show();
					aktualisiereWareneingang(ref wait, strZeilen.Split(',').ToList(), ref m_udsWE);
					wait.Close();
					wait.Dispose();

					ladeDaten(m_BackOfficeFilter, false, false, false, false, m_bTabProtokolle);
					this.Enabled = true;
					this.BringToFront();

					if (m_bSalamander == true)
						sucheProtokoll(dtVon, MiroRo.BackOffice.Misc.BackOfficeProtokollTyp.VerbuchungKasseWE);
				}
			}

		}
		/// <summary>
		/// Deletes the selected records, but only those that load and are not yet booked. An ID is
		/// kept for grid removal only when loesche returns true, so rows that failed to delete stay
		/// visible.
		/// </summary>
		private void btnLoescheWE_Auswahl_Click(object sender, System.EventArgs e)
		{
			List<String> listZeilen, listIDs = new List<string>();
			if (ZeilenWaehlen(ugWE, "ID", out listZeilen))
			{
				this.Enabled = false;
				try
				{
					using (MiroRo.BackOffice.AI_KasseWE WE = new MiroRo.BackOffice.AI_KasseWE())
					{
						foreach (String strLoeID in listZeilen)
						{
							if ((WE.load(strLoeID) == true) && (WE.getGebucht() == false))
							{
								// Only in Salamander mode is each deletion written to the
								// protocol, with branch, number and run number.
								if (m_bSalamander == true)
									DBCode.Write_Prot(String.Format("HISBackOfficeTool: loesche ungebuchten WE: Filiale: {0} KontrollNr: {1} LaufNr: {2}", WE.getFilialNr(), WE.getNummer(), WE.getLaufNummer()));
								if (WE.loesche()==true)
									listIDs.Add(strLoeID);
							}
						}
					}
					//Zeilen aus Datasource-Rows löschen
					if (listIDs.Count > 0)
					{
						m_udsWE.SuspendBindingNotifications();
						// Walks backwards so that RemoveAt does not shift the indexes of rows not
						// yet visited.
						for (Int32 iIndex= m_udsWE.Rows.Count-1; iIndex >=0; iIndex--)
						{
							UltraDataRow udrWE = m_udsWE.Rows[iIndex];
							if (listIDs.Contains(udrWE["ID"] as String))
								m_udsWE.Rows.RemoveAt(iIndex);
						}
						m_udsWE.ResumeBindingNotifications();
					}
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.ToString());
				}
				finally
				{
					// Rebuilt even after an exception. With 12 rows left the caption reads
					// "<label> (12)"; with none it is the plain label.
					TabControl1.TabPages["tabWareneingang"].Text = DBCode.DBGetText(117, 7, 3);
					if (m_udsWE.Rows.Count > 0)
						TabControl1.TabPages["tabWareneingang"].Text += String.Format(" ({0})", m_udsWE.Rows.Count);
					this.Enabled = true;
					this.BringToFront();
				}
			}
		}
		private void btnBearbeiteWE_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Reloads, in place, the rows of udsWE whose ID is in listIDs and leaves the others
		/// untouched. The progress bar counts all rows, because every row is visited to test its
		/// ID.
		/// </summary>
		private void aktualisiereWareneingang(ref HISForm.Tools.AI_WaitForm wait, List<String> listIDs, ref UltraDataSource udsWE)
		{
			String strID, strIArtNr, strArtikelNr, strGroesse, strArtikelGroesse, strDatumZeit, strPersNr, strPersName, strLiefName, strQuelle;
			Int32 iGroessenindex;
			MiroRo.BackOffice.AI_KasseWE WE = new MiroRo.BackOffice.AI_KasseWE();

			if (wait != null)
			{
				wait.reset();
				wait.MeldText = DBCode.DBGetText(117, 7, 15);
				wait.setRange(1, udsWE.Rows.Count+1, 1);
				wait.m_ProgressBar.Value = 1;
			}
			udsWE.SuspendBindingNotifications();
			foreach (UltraDataRow udrWE in udsWE.Rows)
			{
				if (wait != null)
				{
					wait.stepIt();
					wait.BringToFront();
				}
				strID = udrWE["ID"].ToString();

				if ((listIDs.Contains(strID)) && (WE.load(strID) == true))
				{
					// Unlike the loader, which reads the branch from the table, this takes the
					// branch from the loaded record and looks up its company for each row.
					String strFilNr = WE.getFilialNr();
					String strMd = String.Empty;
					using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(strFilNr))
					{
						strMd = Filiale.getMandant();
					}
					strIArtNr = WE.getIArtNr();
					iGroessenindex = WE.getGroessenindex();
					strArtikelNr = WE.getArtikelNr();
					strGroesse = WE.getGroessentext();
					strLiefName = String.Empty;
					strQuelle = String.Empty;
					strPersNr = WE.getPersonalNr();
					strPersName = holePersonalName(strPersNr);
					if (m_Artikel == null)
						m_Artikel = new MiroRo.Artikel.AI_Artikel();
					strArtikelGroesse = MiroRo.BackOffice.Misc.getArtikelGroesse(ref m_Artikel, strIArtNr, iGroessenindex, strArtikelNr, strGroesse, m_bSalamander, strMd, m_iLenArtikelNr);
					ArtikelDatenFuerGrid(strArtikelGroesse, ref strIArtNr, ref iGroessenindex, ref strArtikelNr, ref strGroesse, ref strQuelle, ref strLiefName);

					udrWE["ID"] = WE.getID();
					udrWE["Filiale"] = WE.getFilialNr();
					udrWE["Nummer"] = WE.getNummer();
					udrWE["Kasse"] = WE.getKasse();
					strDatumZeit = WE.getDatum();
					udrWE["Datum"] = String.Format("{0}.{1}.{2}", strDatumZeit.Substring(6, 2), strDatumZeit.Substring(4, 2), strDatumZeit.Substring(0, 4));
					strDatumZeit = WE.getZeit();
					udrWE["Zeit"] = String.Format("{0}:{1}:{2}", strDatumZeit.Substring(0, 2), strDatumZeit.Substring(2, 2), strDatumZeit.Substring(4, 2));
					udrWE["IArtNr"] = strIArtNr;
					udrWE["Groessenindex"] = iGroessenindex;
					udrWE["ArtikelNr"] = strArtikelNr;
					udrWE["Groesse"] = strGroesse;
					udrWE["Menge"] = WE.getMenge();
					udrWE["FehlerNr"] = WE.getFehlerNr();
					// The else branch clears the error text of a row that has just been booked;
					// without it the old error text would stay on the row.
					if (WE.getGebucht() == false)
						udrWE["FehlerText"] = WE.FehlerCodeToString("");
					else
						udrWE["FehlerText"] = "";
					udrWE["AnzahlBuchungen"] = WE.getAnzahlBuchungen();
					udrWE["Gebucht"] = WE.getGebucht();
					udrWE["PersNr"] = strPersNr;
					udrWE["PersName"] = strPersName;
					udrWE["LiefName"] = strLiefName;

				}
			}

			WE.Dispose();

			udsWE.ResumeBindingNotifications();
		}

		/// <summary>
		/// Passes the IArtNr of the active ugWE row to starteQUABETRA. Nothing happens if no row is
		/// active.
		/// </summary>
		private void btnArtikelWE_Click(object sender, System.EventArgs e)
		{
			String strIArtNr;
			if (AktiveZeileWaehlen(ugWE, "IArtNr", out strIArtNr))
			{
				starteQUABETRA(strIArtNr);
			}
		}

		/// <summary>
		/// Same as the ID-only wrapper above, for the WVIMPKAS table.
		/// </summary>
		private void ladeWarenverschiebung(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, out List<String> listIDs)
		{
			UltraDataSource uds = new UltraDataSource();

			ladeWarenverschiebung(ref wait, BackOfficeFilter, true, out listIDs, false, ref uds);

			uds.Dispose();
		}

		/// <summary>
		/// Fills udsWV from WVIMPKAS, with no ID list.
		/// </summary>
		private void ladeWarenverschiebung(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, ref UltraDataSource udsWV)
		{
			List<String> listIDs;

			ladeWarenverschiebung(ref wait, BackOfficeFilter, false, out listIDs, true, ref udsWV);
		}

		/// <summary>
		/// Mirrors the WEIMPKAS loader. It uses the WVIMPKAS/WVIMPKBU indexes and its own progress
		/// text, adds an ART filter, and writes the columns Art, VonFiliale and AnFiliale instead
		/// of Filiale.
		/// </summary>
		private void ladeWarenverschiebung(ref HISForm.Tools.AI_WaitForm wait, MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, Boolean bIDListe, out List<String> listIDs, Boolean bDataSource, ref UltraDataSource udsWV)
		{
			Boolean bOK, bGebucht = false;
			if (bIDListe == true)
				listIDs = new List<string>();
			else
				listIDs = null;

			String strArt;
			Int32 iFilialen;
			Int32 iEinFila;
			String strFilialNr, strMandant;
			Int32 iGroessenindex;
			String strIArtNr, strArtikelNr, strGroesse, strArtikelGroesse, strDatumZeit, strBuchungDatumZeit, strPersNr, strPersName, strLiefName, strQuelle;
			String strBuchungDatumZeitVon, strBuchungDatumZeitBis, strVorgangDatumZeitVon, strVorgangDatumZeitBis, strImportDatumZeitVon, strImportDatumZeitBis;

			// If the table is invalid, the method returns before udsWV is cleared, as in the
			// loader above.
			DBDatei dbDatei = new DBDatei("WVIMPKAS");

			MiroRo.BackOffice.AI_KasseWV WV = new MiroRo.BackOffice.AI_KasseWV();
			if (dbDatei.isValid() == false)
				return;

			if (BackOfficeFilter.m_bBuchungDatum == true)
			{
				dbDatei.select("WVIMPKBU");
				strBuchungDatumZeitVon = BackOfficeFilter.m_dtBuchungDatumZeitVon.ToString("yyyyMMddHHmmss");
				strBuchungDatumZeitBis = BackOfficeFilter.m_dtBuchungDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				if (BackOfficeFilter.m_bStatusGebucht == false)
				{
					dbDatei.select("WVIMPKBU");
					// Same blank-bound scan for unbooked records as in the WEIMPKAS loader: a
					// sought branch ends at the first record whose booking date and time sorts
					// outside the blanks.
					strBuchungDatumZeitVon = new String(' ', 14);
					strBuchungDatumZeitBis = new String(' ', 14);
				}
				else
				{
					dbDatei.select("WVIMPKAS");
					strBuchungDatumZeitVon = String.Empty;
					strBuchungDatumZeitBis = String.Empty;
				}

			}
			if (BackOfficeFilter.m_bVorgangDatum == true)
			{
				strVorgangDatumZeitVon = BackOfficeFilter.m_dtVorgangDatumZeitVon.ToString("yyyyMMddHHmmss");
				strVorgangDatumZeitBis = BackOfficeFilter.m_dtVorgangDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				strVorgangDatumZeitVon = String.Empty;
				strVorgangDatumZeitBis = String.Empty;
			}
			if (BackOfficeFilter.m_bImportDatum == true)
			{
				strImportDatumZeitVon = BackOfficeFilter.m_dtImportDatumZeitVon.ToString("yyyyMMddHHmmss");
				strImportDatumZeitBis = BackOfficeFilter.m_dtImportDatumZeitBis.ToString("yyyyMMddHHmmss");
			}
			else
			{
				strImportDatumZeitVon = String.Empty;
				strImportDatumZeitBis = String.Empty;
			}

			if (wait != null)
			{
				wait.reset();
				wait.MeldText = DBCode.DBGetText(117, 7, 16);
				wait.setRange(1, dbDatei.recCount()+1, 1);
				wait.m_ProgressBar.Value = 1;
			}
			if (bDataSource == true)
			{
				udsWV.Rows.Clear();
				udsWV.SuspendBindingNotifications();
			}
			if (BackOfficeFilter.m_bFilialauswahl == true)
				iFilialen = Math.Max(BackOfficeFilter.m_listFilialen.Count(), 1);
			else
				iFilialen = 1;
			for (iEinFila = 1; iEinFila <= iFilialen; iEinFila++)
			{
				if ((BackOfficeFilter.m_bFilialauswahl == true) && (iEinFila <= BackOfficeFilter.m_listFilialen.Count()))
				{
					strFilialNr = BackOfficeFilter.m_listFilialen[iEinFila - 1];
					strMandant = string.Empty;
					// As above, the seek key is the branch followed by the lower booking bound,
					// and the loop below ends at the first record outside that branch or range.
					dbDatei.HISSeek(strFilialNr + strBuchungDatumZeitVon);
				}
				else
				{
					strFilialNr = String.Empty;
					strMandant = string.Empty;
					dbDatei.HISTop();
				}
				while (dbDatei.eof() == false)
				{
					if ((wait != null) && (wait.Cancelled == true))
						break;
					if (strFilialNr != string.Empty)
					{
						if (strFilialNr != dbDatei.GetStr("FILIALE"))
							break;
						if (strBuchungDatumZeitVon != string.Empty)
							if (String.Compare(dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT"), strBuchungDatumZeitVon) < 0)
								break;
						if (strBuchungDatumZeitBis != string.Empty)
							if (String.Compare(dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT"), strBuchungDatumZeitBis) > 0)
								break;
					}
					if (wait != null)
					{
						wait.stepIt();
						wait.BringToFront();
					}
					bOK = true;
					// Gebucht-Prüfungen
					if (bOK == true)
					{
						if ((BackOfficeFilter.m_bStatusGebucht != true) || (BackOfficeFilter.m_bStatusUngebucht != true))
						{
							bGebucht = dbDatei.GetBool("GEBUCHT");
							if ((bGebucht == true) && (BackOfficeFilter.m_bStatusGebucht == false))
								bOK = false;
							if ((bGebucht == false) && (BackOfficeFilter.m_bStatusUngebucht == false))
								bOK = false;
						}
					}
					if (bOK == true)
					{
						// Filters by ART only when one of the two direction flags is off. Records
						// whose ART is neither "AU" nor "EI" are never rejected by this step.
						if ((BackOfficeFilter.m_bWV_Ausgang != true) || (BackOfficeFilter.m_bWV_Eingang != true))
						{
							strArt = dbDatei.GetStr("ART");
							if ((strArt == "AU") && (BackOfficeFilter.m_bWV_Ausgang == false))
								bOK = false;
							if ((strArt == "EI") && (BackOfficeFilter.m_bWV_Eingang == false))
								bOK = false;
						}
					}
					// Datum-Prüfungen
					if (bOK == true)
					{
						if ((BackOfficeFilter.m_bBuchungDatum == true) && (strFilialNr == string.Empty))
						{
							strBuchungDatumZeit = dbDatei.GetStr("BUCHDAT") + dbDatei.GetStr("BUCHZEIT");
							if ((String.Compare(strBuchungDatumZeit, strBuchungDatumZeitVon) < 0) || (String.Compare(strBuchungDatumZeit, strBuchungDatumZeitBis) > 0))
								bOK = false;
						}
						if (bOK == true)
						{
							if (BackOfficeFilter.m_bVorgangDatum == true)
							{
								strDatumZeit = dbDatei.GetStr("DATUM") + dbDatei.GetStr("ZEIT");
								if ((String.Compare(strDatumZeit, strVorgangDatumZeitVon) < 0) || (String.Compare(strDatumZeit, strVorgangDatumZeitBis) > 0))
									bOK = false;
							}
						}
						if (bOK == true)
						{
							if (BackOfficeFilter.m_bImportDatum == true)
							{
								strDatumZeit = dbDatei.GetStr("ERFDAT") + dbDatei.GetStr("ERFZEIT");
								if ((String.Compare(strDatumZeit, strImportDatumZeitVon) < 0) || (String.Compare(strDatumZeit, strImportDatumZeitBis) > 0))
									bOK = false;
							}
						}
					}
					if (bOK == true)
					{
						if ((strFilialNr == string.Empty) || (strMandant == string.Empty))
						{
							String strFilialNrSuche;
							if (strFilialNr != string.Empty)
								strFilialNrSuche = strFilialNr;
							else
							{
								strFilialNrSuche = dbDatei.GetStr("FILIALE");
								strMandant = string.Empty;
							}
							using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(strFilialNrSuche))
							{
								strMandant = Filiale.getMandant();
							}
						}
					}
					
					if (bOK == true)
					{
						String strID = dbDatei.GetStr("ID");
						if (bIDListe == true)
							listIDs.Add(strID);
						// As in the WEIMPKAS loader, the ID is already in the list when the load
						// fails, so no grid row is added for it.
						if ((bDataSource == true) && (WV.load(strID) == true))
						{
							strIArtNr = WV.getIArtNr();
							iGroessenindex = WV.getGroessenindex();
							strArtikelNr = WV.getArtikelNr();
							strGroesse = WV.getGroessentext();
							strLiefName = String.Empty;
							strQuelle = String.Empty;
							strPersNr = WV.getPersonalNr();
							strPersName = holePersonalName(strPersNr);
							if (m_Artikel == null)
								m_Artikel = new MiroRo.Artikel.AI_Artikel();
							strArtikelGroesse = MiroRo.BackOffice.Misc.getArtikelGroesse(ref m_Artikel, strIArtNr, iGroessenindex, strArtikelNr, strGroesse, m_bSalamander, strMandant, m_iLenArtikelNr);
							ArtikelDatenFuerGrid(strArtikelGroesse, ref strIArtNr, ref iGroessenindex, ref strArtikelNr, ref strGroesse, ref strQuelle, ref strLiefName);
							if (bDataSource == true)
							{
								UltraDataRow udrWV = udsWV.Rows.Add();
								udrWV["ID"] = WV.getID();
								udrWV["Art"] = WV.getArt();
								udrWV["VonFiliale"] = WV.getVonFilialNr();
								udrWV["AnFiliale"] = WV.getAnFilialNr();
								udrWV["Nummer"] = WV.getNummer();
								udrWV["Kasse"] = WV.getKasse();
								strDatumZeit = WV.getDatum();
								udrWV["Datum"] = String.Format("{0}.{1}.{2}", strDatumZeit.Substring(6, 2), strDatumZeit.Substring(4, 2), strDatumZeit.Substring(0, 4));
								strDatumZeit = WV.getZeit();
								udrWV["Zeit"] = String.Format("{0}:{1}:{2}", strDatumZeit.Substring(0, 2), strDatumZeit.Substring(2, 2), strDatumZeit.Substring(4, 2));
								udrWV["IArtNr"] = strIArtNr;
								udrWV["Groessenindex"] = iGroessenindex;
								udrWV["ArtikelNr"] = strArtikelNr;
								udrWV["Groesse"] = strGroesse;
								udrWV["Menge"] = WV.getMenge();
								udrWV["FehlerNr"] = WV.getFehlerNr();
								// Error text only for unbooked records, as for the WEIMPKAS rows.
								if (WV.getGebucht() == false)
									udrWV["FehlerText"] = WV.FehlerCodeToString("");
								udrWV["AnzahlBuchungen"] = WV.getAnzahlBuchungen();
								udrWV["Gebucht"] = WV.getGebucht();
								udrWV["PersNr"] = strPersNr;
								udrWV["PersName"] = strPersName;
								udrWV["LiefName"] = strLiefName;
							}
						}
					}
					dbDatei.HISSkip();
				}
			}
			// Closed after every branch pass, including after a cancel. Binding notifications are
			// then resumed if rows were added.
			dbDatei.close();
			dbDatei.Dispose();
			WV.Dispose();

			if (bDataSource == true)
				udsWV.ResumeBindingNotifications();
		}
	}
}
