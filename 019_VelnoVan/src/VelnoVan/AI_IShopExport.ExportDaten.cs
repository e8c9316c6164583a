/*
 * Assembles one shop's complete export object in memory from the shop tables, the article master
 * and the current settings, while a progress window shows each stage. GetExportData first reads
 * the shop header, its languages and branches and the per-shop price caches, then determines the
 * shop's articles and, in update runs, the changed ones. A single loop walks ISHOPART in full runs
 * or ISHOPAR2 in update runs and builds one AI_IShopArtikel per exported article: either
 * stock-only data, or full data with prices, texts, categories, stock, dispositions, codes,
 * cross-selling, properties and sales. After the loop it adds deleted articles and update counts,
 * then the master data: manufacturers, size runs, languages, product groups, colors, materials,
 * categories and picture categories. The ref parameters iArtikelzaehler, listBilderListe and
 * iFStatus carry results and progress back to the caller, and the fields m_Einstellungen,
 * m_bDorraTor and m_dtTimeStampStart steer the run.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Diagnostics;
using HISForm.Tools;
using TaldeVik;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.CustPropertyNet;
using MiroRo.Disposition;
using MiroRo.Misc;

namespace VelnoVan
{
	// Klasse für den Export der notwendigen Daten an den Shop!
	public partial class AI_IShopExport : AI_Modell
	{
		/// <summary>
		/// Builds the complete export object for one shop in memory. It returns 1 on success, 0
		/// when an exception reaches the outer catch, and -1 when a required table cannot be opened
		/// or selected, or when the shop number is not in ISHOP. iFStatus tracks progress for error
		/// reports. Small values mark setup stages. Inside the article loop the value is stage *
		/// 1000000 + numeric IArtNr, so the catch block can recover the article number from it.
		/// </summary>
		private int GetExportData(
			string			strIShopNr,
			ref AI_IShopDataExport		Export,
			ref List<string>		listBilderListe,
			ref int			iArtikelzaehler,
			ref int			iAnzahlShopArtikelGesamt,
			ref int			iFStatus,
			int			iUpdateModus,
			string			strDebugDatei,
			bool			bUpdateLimit)
		{
			// Identifies the stock branch used for old prices and for sales totals.
			string strBestand = AI_Einstellungen.SumZeiFIL();
			// Result code returned at the very end. Only the outer catch changes it, to 0. The -1
			// cases leave through early returns instead, and the finally block still closes the
			// progress window on each of those paths.
			int iRet = 1;
			// Counts the articles that got past the shop, update-list, LASTEXPORT and
			// inactive-article skips. Its only use is the iDebugExport_MaxAnzahl limit, so with
			// that setting at 0 the counter has no effect on the output.
			int iSourceCount = 0;
			// An empty debug file name is replaced with the per-shop name from getDebugDatei.
			// Every Write_Prot call in this method writes there, including the error logs of both
			// catch blocks.
			if (strDebugDatei == string.Empty)
			{
				strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
			}
			// Stays null until the window is built inside the try. The finally block tests for
			// null, so an exception thrown while the window is being constructed does not cause a
			// second exception on close.
			AI_WaitForm Fenster = null;
			// Step width of the progress bar, set from the article count through getWaitStep
			// before the loop. WaitStepIt receives it together with the running counter iWaitCount
			// for every article that reaches the progress call.
			int iWaitStep = 1;
			int iWaitCount = 0;
			// iWaitMeldCount is the total shown in the step messages. iWaitMeldAktuellerSchritt is
			// raised by one before each getWaitMeldText call, so each message shows its own
			// position in the sequence.
			int iWaitMeldCount = 2;
			int iWaitMeldAktuellerSchritt = 0;
			// Number of the article being processed. It is declared outside the loop because the
			// inactive-article path and the main path both set it before any article data is
			// loaded.
			string strIArtNr = "";
			try
			{
				// HelpFenster aufbauen !
				Fenster = new AI_WaitForm((Form)null, true, false);
				Fenster.StatusControlBox = true;
				// Continuous style suits the setRange call made once the article count is known.
				// Until then the bar keeps its default range.
				Fenster.m_ProgressBar.Style = ProgressBarStyle.Continuous;
				Fenster.Show();
				// Only the window title depends on the mode here. The first three modes take their
				// text from DBGetText, the stock-only complete export uses a fixed German text,
				// and an unknown mode still runs with a placeholder title.
				switch (iUpdateModus)
				{
					case AI_UPDATEMODUS_ARTIKELEXPORT:
						Fenster.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 4));		// Artikel exportieren
						break;
					case AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE:
						Fenster.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 3));		// Artikel aktualisieren
						break;
					case AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE:
						Fenster.TitelText = string.Format("iShop-Export / {0}", DBCode.DBGetText(114, 1, 11));		// Bestände aktualisieren
						break;
					case AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND:
						Fenster.TitelText = string.Format("iShop-Export / {0}", "Komplett-Export (nur Bestand)");	// Komplett-Export (nur Bestand)
						break;
					default:
						Fenster.TitelText = string.Format("iShop-Export / {0}", "Export-Modus UNBEKANNT");
						break;
				}	//switch(iUpdateModus)
				// The info line formats a database text with the shop number as the caller passed
				// it, not the padded form, plus the current long date and time.
				string strInfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());	//Export für Topshop \"%s\" am %s - %s
				// When the database path is a network share, the path is shown in the window too.
				if (DBCode.GetSCHUH().StartsWith(@"\\"))
				{
					strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
				}
				Fenster.InfoText = strInfoText;
				// Receives the IArtNrs that pruefeAufGeaenderteArtikel finds in update runs. The
				// article loop removes entries as it meets them. In full runs the list stays empty
				// and is never consulted.
				List <string> listUpdateIArtNrs = new List<string>();
				// The three typed change lists stay null unless an update run has a TradeX ID.
				// Every use tests them for null, so without them no article gets a Produktupdate,
				// Preisupdate or Bestandsupdate mark.
				List<string> listUpdateIArtNrs_Produktupdate = null;
				List<string> listUpdateIArtNrs_Preisupdate = null;
				List<string> listUpdateIArtNrs_Bestandsupdate = null;
				// Created only in full runs with a TradeX ID. All writes go through
				// merkeGeloeschtenArtikel and are guarded by bListeGeloeschteArtikel, which is set
				// in the same place.
				List <AI_IShopDelArtikel> listGeloeschteArtikel = null;

				// Fallback currency. Price lookups return a currency code through their out
				// parameter, and whenever that code is empty this value is written in its place.
				string strAktWaehrung = AI_Mandant.HauptMandantObj.getWaehrung();
				// Shop numbers in the key fields are compared as three-digit strings, for example
				// "7" becomes "007". Every seek and key comparison below uses this padded form.
				string strAktIShopNr = string.Format("{0:D03}", Convert.ToInt32(strIShopNr));
				
				// Date and time come from m_dtTimeStampStart, the start stamp of the run, not from
				// the clock at this point. Both use culture-dependent standard formats: "d" for
				// the short date and "T" for the long time.
				Export.Datum = string.Format("{0:d}", m_dtTimeStampStart);
				Export.Zeit = string.Format("{0:T}", m_dtTimeStampStart);
				// Fixed interface version, written into every export regardless of mode or
				// settings.
				Export.Schnittstelle = "5.4";
				// The mode constant is written as its plain number, so the receiver sees the same
				// value that the mode checks in this method compare against.
				Export.Update = iUpdateModus.ToString();

				// Empty until the shop record is read. It then holds the client of the shop's own
				// branch and is passed to every stock calculation and to the old-price lookup for
				// the shop's own prices.
				string strLieferant = "";
				// Number of size slots. Every per-size array below has this length and is indexed
				// by size minus 1, so size 1 sits in slot 0 and size iMaxGroesse in the last slot.
				int iMaxGroesse = AI_Einstellungen.MaxGroesse;
				// bHTMLText lets an HTML file replace the long text. bEigenrieden and bKlauser are
				// not read here; they are passed unchanged to getExportData_Bestand_Dispo for
				// every article.
				bool bHTMLText = AI_Einstellungen.HTMLShopText;
				bool bEigenrieden = AI_Einstellungen.RundSEigenrieden;
				bool bKlauser = AI_Einstellungen.Klauser;
				// Flag from SYSTEM.MEM. When it is set and no storage location mode is configured,
				// mode 1 is used.
				bool bPettrup = DBMem.GetMemBool(@"SYSTEM.MEM", "P_MEYER");

				// Local copy of the storage location mode, so the SYSTEM.MEM flag can change it
				// for this run without touching m_Einstellungen.
				int iExportLagerort = m_Einstellungen.iExportLagerort;
				if (iExportLagerort == 0 && bPettrup)
				{
					iExportLagerort = 1;
				}

				// Shop number, as stored in ISHOP.ISHOPNR, mapped to the branch whose prices that
				// shop gets. An empty list means no ShopPreise section is built for any article.
				SortedList<string, string> slistMainFiliale4FilialeCache = new SortedList<string, string>();
				// Shop number mapped to the raw KATEGORIE key from ISHOPK2S. Each article's
				// ISHOPAKA seek appends this key, so the cached value must keep its stored form
				// without trimming or zero stripping.
				SortedList<string, string> slistVKProtokoll_Kategorie4ShopCache = new SortedList<string, string>();
				// Branch mapped to its client. The old-price lookup for another shop's branch
				// needs this client. A branch that has no entry here makes that lookup fall back
				// to the current price.
				SortedList<string, string> slistVKProtokoll_Mandant4FilialeCache = new SortedList<string, string>();
				// Branches assigned to this shop in ISHOPF2S. They become the stock branches of
				// any article that has no ISHOPFIL entries of its own.
				List<string> listShopFilialen = new List<string>();
				// Every ISHOPSPR row of the shop, including language "00", in file order. It feeds
				// the shop's language details and drives the text loop of each article.
				List<AI_IShopSprache> listShopSprachenDetail = new List<AI_IShopSprache>();
				// Unlike the detail list, strShopSprachen and listShopSprachen hold only the
				// distinct languages other than "00", and both end up null when there are none.
				string[] strShopSprachen = null;
				List<string> listShopSprachen = null;

				// Passed to getExportData_BlockFilialbestand. Which list is filled depends on the
				// booking mode; a mode value other than the two constants leaves both null.
				List<string> listBlockFilialbestand_Filialen = null;
				List<string> listBlockFilialbestand_DispoFilialen = null;
				// Only one of the two branch lists is filled, depending on whether blocking uses
				// normal or disposition bookings. The other stays null.
				if (m_Einstellungen.iBlockFilialbestand > 0)
				{
					switch (m_Einstellungen.iBlockFilialbestand_ModusFilialen)
					{
						case AI_MODUS_BLOCKFILIALBESTAND_FILIALEN_NORMALBUCHUNG:
							// Split on commas with empty parts dropped, so "1,,2," yields "1" and
							// "2". Parts are not trimmed, so a blank after a comma stays part of
							// the branch number.
							listBlockFilialbestand_Filialen = new List<string>(m_Einstellungen.strBlockFilialbestand_Filialen.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
							break;
						case AI_MODUS_BLOCKFILIALBESTAND_FILIALEN_DISPOBUCHUNG:
							listBlockFilialbestand_DispoFilialen = new List<string>(m_Einstellungen.strBlockFilialbestand_Filialen.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
							break;
					}	//switch (m_Einstellungen.iBlockFilialbestand_ModusFilialen)
				}
				// Handed to holeVKWerte together with the booking mode, which decides which of the
				// two lists it reads.
				List<string> listVKWerte_Filialen = null;
				List<string> listVKWerte_DispoFilialen = null;
				// Same pattern for the sales figures: normal or disposition bookings decide which
				// list is filled.
				if (m_Einstellungen.iExportVerkauf > 0)
				{
					switch (m_Einstellungen.iExportVerkauf_ModusFilialen)
					{
						case AI_MODUS_VKWERTE_FILIALEN_NORMALBUCHUNG:
							listVKWerte_Filialen = new List<string>(m_Einstellungen.strExportVerkauf_Filialen.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
							break;
						case AI_MODUS_VKWERTE_FILIALEN_DISPOBUCHUNG:
							listVKWerte_DispoFilialen = new List<string>(m_Einstellungen.strExportVerkauf_Filialen.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
							break;
					}	//switch (m_Einstellungen.iExportVerkauf_ModusFilialen)
				}
				//*** allgemeine Bestandsarrays erstellen *************************/
				int[] iBestand = new int[iMaxGroesse];
				// Branch mapped to a per-size stock array, filled by the same call. It is the only
				// source of the BestaendeFilialen section.
				SortedList<string, int[]> slistBestand = new SortedList<string, int[]>();
				int[] iDispo = new int[iMaxGroesse];
				// Per-date dispositions and the first and last disposition date, also written by
				// getExportData_Bestand_Dispo for the current article.
				List<MiroRo.Disposition.DIS_Disposition.SDIS_Disposition> listDIS_Disposition = new List<MiroRo.Disposition.DIS_Disposition.SDIS_Disposition>();
				string dtDispoDatumMin = "";
				string dtDispoDatumMax = "";
				// The three header tables are opened together. Every exit from this block,
				// including both -1 returns, closes the valid handles explicitly before leaving.
				using (DBDatei dbDatei_ISHOP = new DBDatei("ISHOP"))
				{
				using (DBDatei dbDatei_ISHOPSPR = new DBDatei("ISHOPSPR"))
				{
				using (DBDatei dbDatei_ISHOPF2S = new DBDatei("ISHOPF2S"))
				{
					// Status 1 marks the opening of the shop header tables. Until the article
					// loop, iFStatus holds small stage numbers that carry no article number.
					iFStatus = 1;
					// The || chain stops at the first failure, so select is called only on handles
					// that were already found valid.
					if (!dbDatei_ISHOP.isValid() ||
						dbDatei_ISHOP.select("ISHOP") != DBDatei.SUCCESS ||
						!dbDatei_ISHOPSPR.isValid() ||
						dbDatei_ISHOPSPR.select("ISHOPSPR") != DBDatei.SUCCESS ||
						!dbDatei_ISHOPF2S.isValid() ||
						dbDatei_ISHOPF2S.select("ISHOPF2S") != DBDatei.SUCCESS)
					{
						if (dbDatei_ISHOPF2S.isValid())
						{
							dbDatei_ISHOPF2S.close();
						}
						if (dbDatei_ISHOPSPR.isValid())
						{
							dbDatei_ISHOPSPR.close();
						}
						if (dbDatei_ISHOP.isValid())
						{
							dbDatei_ISHOP.close();
						}
						return -1;
					}
					// ISHOP is placed at its first record. The seeks in the following block move
					// it, and the shop's own record is sought again afterwards.
					dbDatei_ISHOP.HISTop();
					{
						// Maps each shop that gets separate sale prices to its branch. A shop
						// number listed twice makes Add throw, which ends the export with 0.
						if (m_Einstellungen.strAusgabeVKPreiseFuerShop.Length > 0)
						{
							string[] strShopNrsFuerVKPreise = m_Einstellungen.strAusgabeVKPreiseFuerShop.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
							foreach (string itShopNr in strShopNrsFuerVKPreise)
							{
								// Shop numbers from the setting are sought as written, without the
								// three-digit padding used elsewhere. A number not found in ISHOP
								// is skipped without any message.
								if (dbDatei_ISHOP.HISSeek(itShopNr) == DBDatei.SUCCESS)
								{
									string strFiliale = dbDatei_ISHOP.GetTrim("FILIALE");
									// The key is the trimmed ISHOPNR of the record found.
									// ShopPreise later writes this key as the shop number, and the
									// category match below appends it to the prefix.
									slistMainFiliale4FilialeCache.Add(dbDatei_ISHOP.GetTrim("ISHOPNR"), strFiliale);
									// The client of that branch is looked up once per branch, and
									// only when old prices are exported. A branch whose object is
									// not valid gets no entry.
									if (m_Einstellungen.bAltPreisPAngVExport && !slistVKProtokoll_Mandant4FilialeCache.ContainsKey(strFiliale))
									{
										using (AI_Filiale tmpMainFiliale = AI_Filiale.getObject(strFiliale))
										{
											if (tmpMainFiliale.istGueltig())
											{
												slistVKProtokoll_Mandant4FilialeCache.Add(strFiliale, tmpMainFiliale.getMandant());
											}
										}	//using (AI_Filiale tmpMainFiliale = AI_Filiale.getObject(strFiliale))
									}
								}
							}	//foreach (string itShopNr in strShopNrsFuerVKPreise)
							// Category matching runs only when at least one price shop was
							// resolved and the restriction setting is above 0.
							if(slistMainFiliale4FilialeCache.Count > 0 && m_Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie > 0)
							{
								using (DBDatei dbDatei_ISHOPK2S = new DBDatei("ISHOPK2S"))
								{
								using (DBDatei dbDatei_ISHOPKAT = new DBDatei("ISHOPKAT"))
								{
									// If either table cannot be opened or selected, no category is
									// cached. With the restriction on, every shop then fails the
									// later ContainsKey test and gets no price block for any
									// article.
									if(dbDatei_ISHOPK2S.isValid() &&
										dbDatei_ISHOPK2S.select("ISHOPK2S") == DBCode.__r4success &&
										dbDatei_ISHOPKAT.isValid() &&
										dbDatei_ISHOPKAT.select("ISHOPKAT") == DBCode.__r4success)
									{
										// In mode 1 the expected category key is the prefix plus
										// the shop number, left-padded with zeros to the width of
										// ISHOPKAT.NUMMER. For example, prefix "VK" and shop "005"
										// with width 6 give "0VK005". In mode 2 the category text
										// is compared instead, without padding.
										int iISHOPKAT_NUMMER_Len = dbDatei_ISHOPKAT.GetStr("NUMMER").Length;
										// The seek result is not checked. The loop condition
										// compares ISHOPNR with the padded shop number, so the
										// first record of another shop ends the loop.
										dbDatei_ISHOPK2S.HISSeek(strAktIShopNr);
										while(dbDatei_ISHOPK2S.GetStr("ISHOPNR") == strAktIShopNr)
										{
											string strISHOPK2S_KATEGORIE = "";
											if(m_Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie == 2)
											{
												// In mode 2 the ISHOPK2S key is looked up in
												// ISHOPKAT and its trimmed TEXT is compared. A key
												// that is not found leaves the text empty, and the
												// row is then ignored.
												if (dbDatei_ISHOPKAT.HISSeek(dbDatei_ISHOPK2S.GetStr("KATEGORIE")) == DBCode.__r4success)
												{
													strISHOPK2S_KATEGORIE = dbDatei_ISHOPKAT.GetTrim("TEXT");
												}
											}
											else
											{
												strISHOPK2S_KATEGORIE = dbDatei_ISHOPK2S.GetStr("KATEGORIE");
											}
											if(strISHOPK2S_KATEGORIE != string.Empty)
											{
												// Each ISHOPK2S row is assigned to at most one shop,
												// the first match in key order. A shop that matches
												// a second row makes Add throw, and the outer catch
												// ends the export with 0.
												foreach(string strShopNrFuerVKPreisAusgabe in slistMainFiliale4FilialeCache.Keys)
												{
													string strISHOPK2S_KATEGORIE_Soll = m_Einstellungen.strAusgabeVKPreiseFuerShopNurMitKategoriePrefix + strShopNrFuerVKPreisAusgabe;
													if(m_Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie == 1)
													{
														strISHOPK2S_KATEGORIE_Soll = strISHOPK2S_KATEGORIE_Soll.PadLeft(iISHOPKAT_NUMMER_Len, '0');
													}
													if(strISHOPK2S_KATEGORIE == strISHOPK2S_KATEGORIE_Soll)
													{
														// The stored form of KATEGORIE is cached, not the
														// category text, because it later becomes part of
														// the ISHOPAKA seek key.
														slistVKProtokoll_Kategorie4ShopCache.Add(strShopNrFuerVKPreisAusgabe, dbDatei_ISHOPK2S.GetStr("KATEGORIE"));
														break;
													}
												}
											}
											dbDatei_ISHOPK2S.HISSkip();
										}
									}
									if (dbDatei_ISHOPK2S.isValid())
									{
										dbDatei_ISHOPK2S.close();
									}
									if (dbDatei_ISHOPKAT.isValid())
									{
										dbDatei_ISHOPKAT.close();
									}
								}	//using (DBDatei dbDatei_ISHOPKAT = new DBDatei("ISHOPKAT"))
								}	//using (DBDatei dbDatei_ISHOPK2S = new DBDatei("ISHOPK2S"))
							}
						}
					}
					// Shop-Menü anlegen ***********************************************/
					iFStatus = 2;
					// The shop itself must exist in ISHOP. When the padded number is not found,
					// the three handles are closed and the method returns -1 before any shop data
					// is set.
					if (dbDatei_ISHOP.HISSeek(strAktIShopNr) != DBDatei.SUCCESS)
					{
						if (dbDatei_ISHOPF2S.isValid())
						{
							dbDatei_ISHOPF2S.close();
						}
						if (dbDatei_ISHOPSPR.isValid())
						{
							dbDatei_ISHOPSPR.close();
						}
						if (dbDatei_ISHOP.isValid())
						{
							dbDatei_ISHOP.close();
						}
						return -1;
					}
					iFStatus = 3;
					// StammDaten anlegen **********************************************/
					Export.ShopDaten = new AI_IShopDaten();
					Export.ShopDaten.ShopNr = strAktIShopNr;
					Export.ShopDaten.FilialNr = dbDatei_ISHOP.GetTrim("FILIALE");
					Export.ShopDaten.Name1 = dbDatei_ISHOP.GetTrim("NAME1");
					Export.ShopDaten.Name2 = dbDatei_ISHOP.GetTrim("NAME2");
					Export.ShopDaten.Kurztext = dbDatei_ISHOP.GetTrim("KURZ");

					// The supplier of the shop's own branch is used for stock and old price
					// lookups. It is cached for the sales-log lookups.
					strLieferant = AI_Filiale.getObject(Export.ShopDaten.FilialNr).getMandant();
					if (!slistVKProtokoll_Mandant4FilialeCache.ContainsKey(Export.ShopDaten.FilialNr))
					{
						slistVKProtokoll_Mandant4FilialeCache.Add(Export.ShopDaten.FilialNr, strLieferant);
					}

					iFStatus = 4;
					// Sprachen lesen **************************************************/
					listShopSprachen = new List<string>();
					// Languages are read from the shop's ISHOPSPR rows. Index counts every row
					// from 1, including "00", so the indices stay consecutive in the details even
					// though "00" is left out of the text languages.
					if (dbDatei_ISHOPSPR.HISSeek(strAktIShopNr) == DBDatei.SUCCESS)
					{
						int iIndex = 1;
						while (!dbDatei_ISHOPSPR.eof() && dbDatei_ISHOPSPR.GetTrim("ISHOPNR") == strAktIShopNr)
						{
							AI_IShopSprache Sprache = new AI_IShopSprache();
							Sprache.Index = Convert.ToString(iIndex++);
							Sprache.SprachNr = dbDatei_ISHOPSPR.GetStr("SPRACHE");
							// Language "00" appears in the shop's language details but is not
							// passed on as a text language.
							if (Sprache.SprachNr != "00" && !listShopSprachen.Contains(Sprache.SprachNr))
							{
								listShopSprachen.Add(Sprache.SprachNr);
							}
							listShopSprachenDetail.Add(Sprache);
							dbDatei_ISHOPSPR.HISSkip();
						}
					}
					if (listShopSprachen.Count > 0)
					{
						// The array form is what getMapping4Export and the property language loops
						// receive.
						strShopSprachen = listShopSprachen.ToArray();
					}
					else
					{
						// Null, not empty, when the shop has no languages. Later calls receive
						// this null.
						listShopSprachen = null;
					}
					iFStatus = 5;
					Export.ShopDaten.Sprachen = new AI_IShopSprachen();
					// The details are copied in file order. A shop without ISHOPSPR rows gets an
					// empty array rather than null.
					Export.ShopDaten.Sprachen.Sprache = new AI_IShopSprache[listShopSprachenDetail.Count];
					for (int i = 0; i < listShopSprachenDetail.Count; i++)
					{
						Export.ShopDaten.Sprachen.Sprache[i] = listShopSprachenDetail[i];
					}

					iFStatus = 6;
					// Filialen lesen **************************************************/
					if (dbDatei_ISHOPF2S.HISSeek(strAktIShopNr) == DBDatei.SUCCESS)
					{
						while (!dbDatei_ISHOPF2S.eof() && dbDatei_ISHOPF2S.GetTrim("ISHOPNR") == strAktIShopNr)
						{

							listShopFilialen.Add(dbDatei_ISHOPF2S.GetStr("FILIALE"));
							dbDatei_ISHOPF2S.HISSkip();
						}
					}

					iFStatus = 7;
					// The handles are closed explicitly once shop, language and branch data are
					// read, before the using blocks end.
					if (dbDatei_ISHOPF2S.isValid())
					{
						dbDatei_ISHOPF2S.close();
					}
					if (dbDatei_ISHOPSPR.isValid())
					{
						dbDatei_ISHOPSPR.close();
					}
					if (dbDatei_ISHOP.isValid())
					{
						dbDatei_ISHOP.close();
					}

				}	//using (DBDatei dbDatei_ISHOPF2S = new DBDatei("ISHOPF2S"))
				}	//using (DBDatei dbDatei_ISHOPSPR = new DBDatei("ISHOPSPR"))
				}	//using (DBDatei dbDatei_ISHOP = new DBDatei("ISHOP"))

				// ermittle geänderte Datensätze
				bool bListeGeloeschteArtikel = false;
				// Set only in update runs with a TradeX ID. It switches on the per-article update
				// marks and the summed update counts after the loop.
				bool bListeGeaenderteArtikel = false;
				// Reset before counting. As a ref parameter, the caller sees the new total even if
				// a later step fails.
				iAnzahlShopArtikelGesamt = 0;

				//* Checken welche Artikel für den Shop angelegt sind
				DBCode.Write_Prot(@"Ermittle Anzahl Shop-Artikel - Start", strDebugDatei, true);
				iWaitMeldAktuellerSchritt = iWaitMeldAktuellerSchritt + 1;
				Fenster.MeldText = GlobaleFunktionen.getWaitMeldText(iWaitMeldAktuellerSchritt, iWaitMeldCount, @"Ermittle Anzahl Shop-Artikel");
				SortedList<string, int> slistIShopART_listKey = null;
				// The key list is only collected for limited update runs. It is passed on as null
				// otherwise.
				if ((iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE || iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE) && bUpdateLimit == true)
				{
					// Created only for limited update runs. pruefeShopArtikel receives it by ref,
					// and the same list is then passed on to pruefeAufGeaenderteArtikel.
					slistIShopART_listKey = new SortedList<string, int>();
				}
				// The count returned here sizes the progress bar in full runs and is passed to
				// pruefeAufGeaenderteArtikel in update runs. The call also receives the progress
				// window by ref.
				iAnzahlShopArtikelGesamt = GlobaleFunktionen.pruefeShopArtikel(strIShopNr, false, ref Fenster, ref slistIShopART_listKey);

				DBCode.Write_Prot(string.Format(@"Ermittle Anzahl Shop-Artikel - Ende / {0} Artikel", iAnzahlShopArtikelGesamt), strDebugDatei, true);
				if (iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE || iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE)
				{
					// Both limits stay 0 unless the update run is limited. The log and window
					// texts mention a limit only when its value is above 0.
					int iMaxArtikelProDurchlauf = 0;
					int iMaxArtikelSucheMinuten = 0;
					if(bUpdateLimit == true)
					{
						if (iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE)
						{
							iMaxArtikelProDurchlauf = m_Einstellungen.iUpdateExport_MaxAnzahlArtikel;
							iMaxArtikelSucheMinuten = m_Einstellungen.iUpdateExport_MaxMinutenSuche;
						}
						else if (iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE)
						{
							iMaxArtikelProDurchlauf = m_Einstellungen.iUpdateBestandExport_MaxAnzahlArtikel;
							iMaxArtikelSucheMinuten = m_Einstellungen.iUpdateBestandExport_MaxMinutenSuche;
						}
					}
					// A TradeX ID makes update runs collect separate change lists for product,
					// price and stock.
					if (m_Einstellungen.strTradeX_ID != string.Empty)
					{
						// These lists are passed to pruefeAufGeaenderteArtikel instead of null,
						// and the flag makes every exported article carry the three update marks.
						bListeGeaenderteArtikel = true;
						listUpdateIArtNrs_Produktupdate = new List<string>();
						listUpdateIArtNrs_Preisupdate = new List<string>();
						listUpdateIArtNrs_Bestandsupdate = new List<string>();
					}
					DBCode.Write_Prot(@"Ermittle geänderte Artikel - Start" + (iMaxArtikelProDurchlauf > 0 ? string.Format(" / max {0} Artikel", iMaxArtikelProDurchlauf) : "") + (iMaxArtikelSucheMinuten > 0 ? string.Format(" / max {0} Minuten", iMaxArtikelSucheMinuten) : ""), strDebugDatei, true);
					iWaitMeldAktuellerSchritt = iWaitMeldAktuellerSchritt + 1;
					Fenster.MeldText = GlobaleFunktionen.getWaitMeldText(iWaitMeldAktuellerSchritt, iWaitMeldCount, "Ermittle geänderte Artikel" + (iMaxArtikelProDurchlauf > 0 ? string.Format(" (max {0} Artikel)", iMaxArtikelProDurchlauf) : "") + (iMaxArtikelSucheMinuten > 0 ? string.Format(" / max {0} Minuten", iMaxArtikelSucheMinuten) : ""));
					int iIShopART_SearchCount = 0;
					// Fills listUpdateIArtNrs with the changed articles, and the three typed lists
					// when they exist. The returned count sizes the progress bar;
					// iIShopART_SearchCount reports how many shop articles were checked.
					int iAnzahlArtikel = pruefeAufGeaenderteArtikel(strIShopNr, iUpdateModus, ref listUpdateIArtNrs, ref iIShopART_SearchCount, ref listUpdateIArtNrs_Produktupdate, ref listUpdateIArtNrs_Preisupdate, ref listUpdateIArtNrs_Bestandsupdate, ref Fenster, iAnzahlShopArtikelGesamt, iMaxArtikelProDurchlauf, iMaxArtikelSucheMinuten, slistIShopART_listKey);
					DBCode.Write_Prot(string.Format("Ermittle geänderte Artikel - Ende / {0} Artikel gefunden / {1} Artikel geprüft", iAnzahlArtikel, iIShopART_SearchCount), strDebugDatei, true);
					DBCode.Write_Prot(@"Ermittle Artikeldaten für Export - Start", strDebugDatei, true);
					iWaitMeldAktuellerSchritt = iWaitMeldAktuellerSchritt + 1;
					Fenster.MeldText = GlobaleFunktionen.getWaitMeldText(iWaitMeldAktuellerSchritt, iWaitMeldCount, string.Format(@"Ermittle Artikeldaten für Export ({0} Artikel)", iAnzahlArtikel));
					iWaitStep = GlobaleFunktionen.getWaitStep(iAnzahlArtikel);
					// Math.Max keeps the progress range non-empty when no article is found.
					Fenster.setRange(0, Math.Max(iAnzahlArtikel, 1), iWaitStep);
					// The bar starts at its minimum; WaitStepIt moves it during the loop.
					Fenster.Value = Fenster.Minimum;
				}
				else
				{
					// Full runs skip the change search: every shop article is visited in the loop.
					DBCode.Write_Prot("Ermittle Artikeldaten für Export - Start", strDebugDatei, true);
					iWaitMeldAktuellerSchritt = iWaitMeldAktuellerSchritt + 1;
					Fenster.MeldText = GlobaleFunktionen.getWaitMeldText(iWaitMeldAktuellerSchritt, iWaitMeldCount, string.Format(@"Ermittle Artikeldaten für Export ({0} Artikel)", iAnzahlShopArtikelGesamt));
					// In full runs the bar is sized from the total number of shop articles, since
					// every one of them is visited.
					iWaitStep = GlobaleFunktionen.getWaitStep(iAnzahlShopArtikelGesamt);
					Fenster.setRange(0, Math.Max(iAnzahlShopArtikelGesamt, 1), iWaitStep);
					Fenster.Value = Fenster.Minimum;
					// A TradeX ID makes full runs collect a deleted-article list.
					if (m_Einstellungen.strTradeX_ID != string.Empty)
					{
						// The deleted-article list is filled for inactive articles, for articles
						// dropped for lack of stock data and for articles excluded by the ISHOPSPE
						// supplier list, each only if already exported.
						bListeGeloeschteArtikel = true;
						listGeloeschteArtikel = new List<AI_IShopDelArtikel>();
					}
				}
				// Collects the exported articles in the order they are read. The array in Export
				// is built from it after the loop.
				List<AI_IShopArtikel> listAI_IShopARTIKEL = new List<AI_IShopArtikel>();
				// Branch mapped to its trimmed ILN, written as GLN. Branch stock and sales share
				// it across all articles, so each branch is loaded at most once; a branch that
				// fails to load is stored with an empty GLN.
				SortedList<string, string> slistAI_Filiale_BezugNr = new SortedList<string, string>();

				iFStatus = 8;
				// Datenbank-Dateien öffnen ****************************************/
				DBDatei DbDateiIShopArt = new DBDatei("ISHOPART");
				// Both modes create the handle on ISHOPART; only the name passed to select
				// changes.
				string strDBDatei_ISHOPART = "ISHOPART";
				// Update runs read ISHOPAR2, which holds only the records to send. Full runs read
				// ISHOPART.
				if (iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE || iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE)
				{
					strDBDatei_ISHOPART = "ISHOPAR2";
				}
				DBDatei DbDateiIShopAka = new DBDatei("ISHOPAKA");
				DBDatei DbDateiIShopAtx = new DBDatei("ISHOPATX");
				DBDatei DBDateiIShopFil = new DBDatei("ISHOPFIL");
				DBDatei DBDateiIShopCS = new DBDatei("ISHOPCS");
				DBDatei DBDateiIShopCS2 = new DBDatei("ISHOPCS2");
				DBDatei DBDateiIShopCS3 = new DBDatei("ISHOPCS3");
				DBDatei DbDateiIShopArtikel = new DBDatei("ISHOPART");
				DBDatei DbDateiIShopSpe = new DBDatei("ISHOPSPE");
				DBDatei DbDateiArtikel = new DBDatei("ARTIKEL");
				DBDatei DbDateiORArtikel = null;
				// The ORArtikel handle exists only when m_bDorraTor is set. Every use checks
				// the same flag.
				if (m_bDorraTor)
				{
					// OR_ARTIK is opened only with m_bDorraTor, and every later access tests the
					// same flag first.
					DbDateiORArtikel = new DBDatei("OR_ARTIK");
				}
				DBDatei DbDateiVK = null;
				DBDatei DbDateiRabattVK = null;
				if (m_Einstellungen.iExportVerkauf > 0)
				{
					// Sales and returns are opened only when sales export is on. They are selected
					// by VERKIDAT and RCKIDAT and passed by ref to holeVKWerte for each article.
					DbDateiVK = new DBDatei("VERKAUF");
					DbDateiRabattVK = new DBDatei("RCKNAHME");
				}
				DBDatei DbDateiVKProtokollOrg = null;
				DBDatei DbDateiVKProtokoll = null;
				if (m_Einstellungen.bAltPreisPAngVExport)
				{
					// Two handles on VKPROT are passed together to every getAltPreisPAngV call.
					DbDateiVKProtokollOrg = new DBDatei("VKPROT");
					DbDateiVKProtokoll = new DBDatei("VKPROT");
				}
				DBDatei DbDateiEinkauf = null;
				// Purchase data is opened only for blocking modes 3 and 4.
				if (m_Einstellungen.iBlockFilialbestand == 3 || m_Einstellungen.iBlockFilialbestand == 4)
				{
					DbDateiEinkauf = new DBDatei("ART_EING");
				}

				iFStatus = 9;
				// If any of these eight handles is not valid, the method returns -1 at once.
				if (!DbDateiIShopArt.isValid() ||
					!DbDateiIShopAka.isValid() ||
					!DbDateiIShopAtx.isValid() ||
					!DBDateiIShopFil.isValid() ||
					!DBDateiIShopCS.isValid() ||
					!DbDateiArtikel.isValid() ||
					!DBDateiIShopCS2.isValid() ||
					!DBDateiIShopCS3.isValid())
				{
					return -1;
				}
				iFStatus = 10;
				// ARTIKEL is selected by IARTNR, so the cross-selling checks can seek it directly
				// with a partner's IArtNr.
				if (DbDateiIShopArt.select(strDBDatei_ISHOPART) != DBDatei.SUCCESS ||
					DbDateiIShopAka.select("ISHOPAKA") != DBDatei.SUCCESS ||
					DbDateiIShopAtx.select("ISHOPATX") != DBDatei.SUCCESS ||
					DBDateiIShopFil.select("ISHOPFIL") != DBDatei.SUCCESS ||
					DBDateiIShopCS.select("ISHOPCS") != DBDatei.SUCCESS ||
					DbDateiIShopArtikel.select("ISHOPART") != DBDatei.SUCCESS ||
					DBDateiIShopCS2.select("ISHOPCS2") != DBDatei.SUCCESS ||
					DBDateiIShopCS3.select("ISHOPCS3") != DBDatei.SUCCESS ||
					DbDateiIShopSpe.select("ISHOPSPE") != DBDatei.SUCCESS ||
					DbDateiArtikel.select("IARTNR") != DBDatei.SUCCESS)
				{
					return -1;
				}
				if (m_bDorraTor && (DbDateiORArtikel.select("OR_ARTIK") != DBDatei.SUCCESS))
				{
					return -1;
				}
				if (m_Einstellungen.iExportVerkauf > 0)
				{
					if (DbDateiVK.select("VERKIDAT") != DBDatei.SUCCESS ||
						DbDateiRabattVK.select("RCKIDAT") != DBDatei.SUCCESS)
					{
						return -1;
					}
				}
				if (m_Einstellungen.bAltPreisPAngVExport)
				{
					if (DbDateiVKProtokollOrg.select("VKPROT") != DBDatei.SUCCESS)
					{
						return -1;
					}
					if (DbDateiVKProtokoll.select("VKPROT") != DBDatei.SUCCESS)
					{
						return -1;
					}
				}
				if (m_Einstellungen.iBlockFilialbestand == 3 || m_Einstellungen.iBlockFilialbestand == 4)
				{
					if (DbDateiEinkauf.select("ART_EING") != DBCode.__r4success)
					{
						return -1;
					}
				}
				iFStatus = 11;
				// Debug settings can set a start article for full runs, and a maximum count and
				// end article for all runs.
				if (strDBDatei_ISHOPART == "ISHOPAR2")
				{
					// The seek result is not checked. The first test in the loop stops as soon as
					// the current record belongs to another shop.
					DbDateiIShopArt.HISSeek(strAktIShopNr);
				}
				else
				{
					// Full runs start at the first record of ISHOPART and pass over the records of
					// other shops one by one.
					DbDateiIShopArt.HISTop();
					if (m_Einstellungen.strDebugExport_IArtNrStart != string.Empty)
					{
						DBCode.Write_Prot($"DebugExport_IArtNrStart={m_Einstellungen.strDebugExport_IArtNrStart}", strDebugDatei, true);
						DbDateiIShopArt.HISSeek(m_Einstellungen.strDebugExport_IArtNrStart);
					}
				}
				// Unit texts, read by unit number minus 1 in the extended export.
				string[] strEinheiten = AI_Einstellungen.getEinheiten();
				iFStatus = 12;
				// Holds the numeric IArtNr of the current article. The stage codes inside the loop
				// add it to a multiple of 1000000.
				int iRunError = 0;
				// HauptFiliale **************************************************/
				AI_Filiale HauptFilialeObj = new AI_Filiale();
				// Filialen mit Bank Lieferanten *********************************/
				SortedList<string, string> slistLieferantenBank = new SortedList<string, string>();
				// ISHOPSPE lists supplier numbers for this shop. An article whose supplier, source
				// or brand number is in this list is not exported.
				if (DbDateiIShopSpe.HISSeek(strAktIShopNr) == DBCode.__r4success)
				{
					while (!DbDateiIShopSpe.eof() && DbDateiIShopSpe.GetTrim("ISHOPNR") == strAktIShopNr)
					{
						// Suppliers are stored without leading zeros, the same way the article
						// values are normalized below, so "0042" is stored as "42". Duplicates are
						// ignored.
						if (!slistLieferantenBank.ContainsKey(string.Format("{0}", Convert.ToInt32(DbDateiIShopSpe.GetTrim("LIEFERANT")))))
						{
							// Convert.ToInt32 in the test above and here throws on an empty or
							// non-numeric LIEFERANT. That happens before the loop, so the outer
							// catch ends the whole export with 0.
							slistLieferantenBank.Add(string.Format("{0}", Convert.ToInt32(DbDateiIShopSpe.GetTrim("LIEFERANT"))), strAktIShopNr);
						}
						DbDateiIShopSpe.HISSkip();
					}
				}
				//Für das Hauptmenü von DorraTor benötigte CustPropIDs zusammenstellen				
				if (m_bDorraTor && (m_listDorraTorCustPropIDs == null))
				{
					// Loaded on the first run that needs it and kept in the field for later calls.
					m_listDorraTorCustPropIDs = GlobaleFunktionen.getListeDorraTorCustPropIDs();
				}
				SortedList<string, AI_CustPropertyDefinitionNet> slistAI_CustPropertyDefinition = AI_CustPropertyDefinitionNet.holeCustPropertyDefinitionSortedList(true, true, true);
				// Product group mapped to this shop's category keys. It is the fallback when an
				// article has no ISHOPAKA rows.
				SortedList<string, List<string>> slistISHOPWG2_ISHOPKATKEYS = GlobaleFunktionen.leseIShopWG2IShopKategorie(strAktIShopNr);
				// Handed to getAllPropertyPropertiesForIShopExport for every article. Modes other
				// than 2 and 4 leave it false.
				bool bPushCustPropsToTradeXCategories = false;
				// In mode 2, properties go to categories when no definitions exist. In mode 4 they
				// go there only when none of the configured IDs is defined.
				if(m_Einstellungen.iCustPropExport == 2)
				{
					bPushCustPropsToTradeXCategories = (slistAI_CustPropertyDefinition == null || slistAI_CustPropertyDefinition.Count == 0);
				}
				else if(m_Einstellungen.iCustPropExport == 4)
				{
					bPushCustPropsToTradeXCategories = true;
					foreach (string itStrCustProperty in m_listCustPropExportIDs)
					{
						if (slistAI_CustPropertyDefinition.ContainsKey(itStrCustProperty))
						{
							bPushCustPropsToTradeXCategories = false;
							break;
						}
					}
				}
				// Branch mapped to its company, used for the m_bDorraTor check that a branch's
				// company carries the article. The first object with a given branch number wins.
				SortedList<string, string> slistFiliale_Firma = new SortedList<string, string>();
				if(m_bDorraTor)
				{
					foreach (AI_Filiale itAI_Filiale in AI_Filiale.getObjList())
					{
						if (!slistFiliale_Firma.ContainsKey(itAI_Filiale.getNummer()))
						{
							slistFiliale_Firma.Add(itAI_Filiale.getNummer(), itAI_Filiale.getFirma());
						}
					}	//for (AI_Filiale itAI_Filiale in AI_Filiale.getObjList())
				}

				// Artikelkopf *****************************************************/
				using (AI_Artikel Artikel = new AI_Artikel())
				{
				// Artikelschleife *************************************************/
				while (!DbDateiIShopArt.eof())
				{
					// Everything for one article runs inside this try. An exception is logged with
					// the stage code and the loop moves on, so one failing article does not stop
					// the run.
					try
					{
						// The stored shop number is compared with the padded strAktIShopNr.
						if (DbDateiIShopArt.GetStr("ISHOPNR") != strAktIShopNr)
						{
							// In update mode ISHOPAR2 is positioned by a seek on the shop number,
							// so the first record of another shop ends the loop. The full run
							// starts at the top of ISHOPART and must skip foreign records one by
							// one.
							if(strDBDatei_ISHOPART == "ISHOPAR2")
							{
								//wird nicht mehr gefunden = raus aus allen Schleifen
								break;
							}
							else
							{
								DbDateiIShopArt.HISSkip();
								continue;
							}
						}
						// In update runs, listUpdateIArtNrs is consumed as the matching articles
						// are met. Records not in the list are skipped. Once the list is empty, no
						// further article can match and the loop stops early.
						if (iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT_UPDATE || iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE)
						{
							// Only the first matching entry is removed, so an IArtNr listed twice
							// would match once more.
							if(listUpdateIArtNrs.Contains(DbDateiIShopArt.GetStr("IARTNR")))
							{
								listUpdateIArtNrs.Remove(DbDateiIShopArt.GetStr("IARTNR"));
							}
							else
							{
								// With entries left, the current record is skipped. An empty list
								// means every changed article has already been handled.
								if(listUpdateIArtNrs.Count > 0)
								{
									DbDateiIShopArt.HISSkip();
									continue;
								}
								else
								{
									break;
								}
							}
						}
						//ProgressBar bedienen
						GlobaleFunktionen.WaitStepIt(ref Fenster, iWaitStep, ref iWaitCount);
						// A stock-only complete export includes only articles that have been
						// exported before (LASTEXPORT filled), unless m_bDorraTor is set.
						if (iUpdateModus == AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND && !m_bDorraTor)
						{
							if (DbDateiIShopArt.GetTrim("LASTEXPORT") == String.Empty)
							{
								DbDateiIShopArt.HISSkip();
								continue;
							}
						}
						// Inactive articles are left out of a full article export. If a
						// deleted-article list is kept and both export flags are set, the article
						// is recorded there, so the receiver can remove it.
						if (m_Einstellungen.bNurAktiveArtikel && iUpdateModus == AI_UPDATEMODUS_ARTIKELEXPORT  && !DbDateiIShopArt.GetBool("Aktiv"))
						{
							// The article is recorded as deleted only if both flags GESEXPORT and
							// GESEXPOEXP are set on the shop record. It is loaded just to obtain
							// its masked article number, size run and size range.
							if (bListeGeloeschteArtikel && DbDateiIShopArt.GetBool("GESEXPORT") && DbDateiIShopArt.GetBool("GESEXPOEXP"))
							{
								strIArtNr = DbDateiIShopArt.GetStr("IARTNR");
								// Convert.ToInt32 runs before the load, so a non-numeric IArtNr
								// throws here and the per-article catch handles it.
								iRunError = Convert.ToInt32(strIArtNr);
								// strFehlerStatus is a field; it is set before each load to name
								// the article being loaded.
								strFehlerStatus = string.Format("Der Artikel \"{0}\" soll geladen werden!", strIArtNr);
								Artikel.loadWithIArtNr(strIArtNr);
								if(Artikel.istGueltig())
								{
									merkeGeloeschtenArtikel(ref listGeloeschteArtikel, getArtikelNrMitMaske4Export(Artikel.getArtikel_Nr()), string.Format("{0:D}", Artikel.getGroess()), Artikel.getGrVon(), Artikel.getGrBis());
								}
							}
							DbDateiIShopArt.HISSkip();
							continue;
						}
						// Artikelzähler um 1 erhöhen *********************************/
						iSourceCount += 1;
						// The count includes only articles that passed the earlier skips.
						if (m_Einstellungen.iDebugExport_MaxAnzahl > 0 && iSourceCount > m_Einstellungen.iDebugExport_MaxAnzahl)
						{
							// For example, with a maximum of 50 the 51st counted article ends the
							// loop.
							DBCode.Write_Prot($"DebugExport_MaxAnzahl={m_Einstellungen.iDebugExport_MaxAnzahl.ToString()}", strDebugDatei, true);
							break;
						}
						// Read again here because the inactive-article path above sets it only for
						// articles it records.
						strIArtNr = DbDateiIShopArt.GetStr("IARTNR");
						if (m_Einstellungen.iDebugExport_ProtIArtNr > 0)
						{
							// Logs each IArtNr when article logging is switched on, before any
							// other check can end the loop.
							DBCode.Write_Prot(strIArtNr, strDebugDatei, true);
						}
						// Plain string comparison, so numbers of equal length compare in numeric
						// order.
						if (m_Einstellungen.strDebugExport_IArtNrEnde != string.Empty && string.Compare(strIArtNr, m_Einstellungen.strDebugExport_IArtNrEnde) > 0)
						{
							DBCode.Write_Prot($"DebugExport_IArtNrEnde={m_Einstellungen.strDebugExport_IArtNrEnde}", strDebugDatei, true);
							break;
						}
						// The numeric IArtNr is the low part of every per-article status code.
						// Convert.ToInt32 throws on a non-numeric number; the per-article catch
						// handles that and the article is skipped.
						iRunError = Convert.ToInt32(strIArtNr);
						strFehlerStatus = string.Format("Der Artikel \"{0}\" soll geladen werden!", strIArtNr);
						// An article that does not load leaves istGueltig false. Nothing is added
						// and the loop continues with the HISSkip at the end of the body.
						Artikel.loadWithIArtNr(strIArtNr);
						AI_IShopArtikel AI_IShopArtikel = new AI_IShopArtikel();
						// Update flags are written only when change lists exist, that is, in
						// update runs with a TradeX ID.
						AI_IShopArtikel.ProduktupdateSpecified = bListeGeaenderteArtikel;
						// An article counts as a product update only if its IArtNr is in the
						// product change list; the price mark below works the same way.
						if(AI_IShopArtikel.ProduktupdateSpecified && listUpdateIArtNrs_Produktupdate != null && listUpdateIArtNrs_Produktupdate.Contains(strIArtNr))
						{
							AI_IShopArtikel.Produktupdate = 1;
						}
						AI_IShopArtikel.PreisupdateSpecified = bListeGeaenderteArtikel;
						if(AI_IShopArtikel.PreisupdateSpecified && listUpdateIArtNrs_Preisupdate != null && listUpdateIArtNrs_Preisupdate.Contains(strIArtNr))
						{
							AI_IShopArtikel.Preisupdate = 1;
						}
						AI_IShopArtikel.BestandsupdateSpecified = bListeGeaenderteArtikel;
						if(AI_IShopArtikel.BestandsupdateSpecified)
						{
							if((listUpdateIArtNrs_Bestandsupdate != null && listUpdateIArtNrs_Bestandsupdate.Contains(strIArtNr)) || !DbDateiIShopArt.GetBool("Aktiv"))
							{
								// Inactive articles are always flagged for a stock update, so the
								// shop can clear their stock.
								AI_IShopArtikel.Bestandsupdate = 1;
							}
						}
						// Stage 13 covers the supplier check; the low six digits name the article.
						iFStatus = 13000000 + iRunError;
						// jetzt die Lieferantennummer pruefen
						// wenn die Lieferantennummer nicht passt soll auch der Artikel nicht exportiert werden
						if (Artikel.istGueltig())
						{
							bool bLieferantGueltig = false;
							// Unlike the two fallbacks below, the supplier number is converted
							// without a length test, so an empty or non-numeric value throws into
							// the per-article catch.
							string strArtikelLieferant = string.Format("{0}", Convert.ToInt32(Artikel.getLieferant()));
							bLieferantGueltig = slistLieferantenBank.ContainsKey(strArtikelLieferant);
							if (!bLieferantGueltig)
							{
								// Second try: the trimmed source number, normalized the same way.
								strArtikelLieferant = Artikel.getBezugNr().Trim();
								// Empty values are not converted, because Convert.ToInt32 would
								// throw on them. An empty key never matches the list.
								if(strArtikelLieferant.Length >= 1)
								{
									strArtikelLieferant = string.Format("{0}", Convert.ToInt32(strArtikelLieferant));
								}
								bLieferantGueltig = slistLieferantenBank.ContainsKey(strArtikelLieferant);
							}
							if (!bLieferantGueltig)
							{
								// Third try: the brand number, normalized the same way.
								strArtikelLieferant = Artikel.getMarke().Trim().Trim();
								if(strArtikelLieferant.Length >= 1)
								{
									strArtikelLieferant = string.Format("{0}", Convert.ToInt32(strArtikelLieferant));
								}
								bLieferantGueltig = slistLieferantenBank.ContainsKey(strArtikelLieferant);
							}
							// A match excludes the article. In a full run with a deleted-article
							// list, an article already exported, with both export flags set, is
							// recorded as deleted so the receiver can remove it.
							if (bLieferantGueltig)
							{
								if (bListeGeloeschteArtikel && DbDateiIShopArt.GetBool("GESEXPORT") && DbDateiIShopArt.GetBool("GESEXPOEXP"))
								{
									merkeGeloeschtenArtikel(ref listGeloeschteArtikel, getArtikelNrMitMaske4Export(Artikel.getArtikel_Nr()), string.Format("{0:D}", Artikel.getGroess()), Artikel.getGrVon(), Artikel.getGrBis());
								}
								DbDateiIShopArt.HISSkip();
								continue;
							}

							// Writes the IArtNr to the .NET trace listeners, separately from the
							// debug file.
							System.Diagnostics.Trace.WriteLine(strIArtNr);
							// The article number passes through getArtikelNrMitMaske4Export, and
							// the size run number is written as a plain integer.
							AI_IShopArtikel.ArtikelNr = getArtikelNrMitMaske4Export(Artikel.getArtikel_Nr());
							AI_IShopArtikel.GroessengangNr = string.Format("{0:D}", Artikel.getGroess());
							AI_IShopArtikel.FabrikArtikelNr = Artikel.getLiefNr().TrimEnd();
							string strAktivPreisKurzBezeichnung;
							List<AI_IShopArtikelPreisgruppe> AI_IShopArtikelPreisgruppen;
							int iPreisGrpAnz;
							AI_Groessen AI_Groessen;
							SortedList<int, double> slistVK4GroessenCache_AktivPreis;
							SortedList<int, double> slistVK4GroessenCache_AltPreisPAngV;
							SortedList<int, int> slistVK4GroessenCache_PreisgruppenMinSize;
							SortedList<int, string> slistVK4GroessenCache_Preisgruppe;
							// Stock-only branch. It exports stock per size, optional stock per
							// branch, EAN codes and optionally supplier numbers. All other
							// sections are flagged as not specified, so they are left out of the
							// output.
							if (iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE ||
								iUpdateModus == AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
							{
								// Active flag as 0 or 1.
								AI_IShopArtikel.iAktiv = Convert.ToInt32(DbDateiIShopArt.GetBool("AKTIV"));
								// The description loses trailing blanks. With m_bDorraTor,
								// characters are then replaced using the Fabrikbezeichnung
								// replacement table.
								AI_IShopArtikel.Fabrikbezeichnung = Artikel.getBezeich().TrimEnd();
								if (m_bDorraTor)
								{
									AI_IShopArtikel.Fabrikbezeichnung = getExportData_ersetzeSondezeichen(AI_IShopArtikel.Fabrikbezeichnung, m_Einstellungen.slistReplaceHTMLChars_Fabrikbezeichnung);
								}
								// BildNr is the IArtNr, the same value added to listBilderListe
								// when the article is exported.
								AI_IShopArtikel.BildNr = DbDateiIShopArt.GetStr("IARTNR");

								// Size range of the article. All stock, EAN and branch arrays in
								// this branch have GrBis - GrVon + 1 entries.
								uint uiMinGroesse = Artikel.getGrVon();
								uint uiMaxGroesse = Artikel.getGrBis();
								List<string> listStrBestandFil = new List<string>();
								// ISHOPFIL rows for this article and shop name the branches whose
								// stock counts; repeated branches are added once.
								if(DBDateiIShopFil.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									while(!DBDateiIShopFil.eof() && DBDateiIShopFil.GetStr("IARTNR") == strIArtNr && DBDateiIShopFil.GetTrim("ISHOPNR") == strAktIShopNr)
									{
										if(!listStrBestandFil.Contains(DBDateiIShopFil.GetTrim("BESTANDFIL")))
										{
											listStrBestandFil.Add(DBDateiIShopFil.GetTrim("BESTANDFIL"));
										}
										DBDateiIShopFil.HISSkip();
									}	//while(!DBDateiIShopFil.eof() &&	...)
								}
								List<string> slistFirmen = null;
								if(m_bDorraTor)
								{
									slistFirmen = new List<string>();
									// The seek result is not checked; the loop runs only while
									// IARTNR matches.
									DbDateiORArtikel.HISSeek(strIArtNr);
									while(DbDateiORArtikel.GetStr("IARTNR") == strIArtNr && !DbDateiORArtikel.eof())
									{
										if(!slistFirmen.Contains(DbDateiORArtikel.GetStr("FIRMA")) && DbDateiORArtikel.GetTrim("DEAKTIV") == string.Empty)
										{
											slistFirmen.Add(DbDateiORArtikel.GetStr("FIRMA"));
										}
										DbDateiORArtikel.HISSkip();
									}		//while(DbDateiORArtikel.GetStr("IARTNR") == strIArtNr && !DbDateiORArtikel.eof())
								}
								// The keys are the branches whose stock will be summed; the values
								// are always true.
								SortedList<string, bool> slistBestandFil = new SortedList<string, bool>();
								if (listStrBestandFil.Count > 0)
								{
									foreach (string itStrBestandsFiliale in listStrBestandFil)
									{
										// With m_bDorraTor set, a branch counts only if its
										// company carries the article. In the stock-only branch
										// that also requires the ORArtikel entry to be active.
										if(!m_bDorraTor || (slistFiliale_Firma.ContainsKey(itStrBestandsFiliale) && slistFirmen.Contains(slistFiliale_Firma[itStrBestandsFiliale])))
										{
											slistBestandFil.Add(itStrBestandsFiliale, true);
										}
									}
								}
								//merk: wenn für diesen Artikel keine Bestände da sind, müssen auch die BestandsInfos des Hauptshops im Update
								//übermittelt werden, wir unterstellen hier Bestände seien nicht geblockt!
								else
								{
									// With no ISHOPFIL entries, all branches of the shop count.
									// Blocked stock is assumed not to apply here.
									foreach (string itStrFilialeID in listShopFilialen)
									{
										if (!m_bDorraTor || (slistFiliale_Firma.ContainsKey(itStrFilialeID) && slistFirmen.Contains(slistFiliale_Firma[itStrFilialeID])))
										{
											slistBestandFil.Add(itStrFilialeID, true);
										}
									}
								}
								// Stage 20 covers stock and dispositions.
								iFStatus = 20000000 + iRunError;
								// es werden immer alle Laeden in die Berechnung einbezogen, auch wenn nur Teile im Shop angezeigt werden
								AI_IShopArtikel.Bestaende = new AI_IShopArtikelBestaende();
								AI_IShopArtikel.BestaendeFilialen = new AI_IShopArtikelBestaendeFilialen();
								AI_IShopArtikel.Dispositionen = new AI_IShopArtikelDispositionen();
								AI_IShopArtikel.DispositionenTermin = new AI_IShopArtikelDispositionenTermin();
								// The article is added only when the stock/disposition calculation
								// reports data, or in an update stock run. In an update stock run,
								// sizes with zero stock must also be sent so the shop overwrites
								// old values.
								if(getExportData_Bestand_Dispo(slistBestandFil, Artikel, uiMinGroesse, uiMaxGroesse, iMaxGroesse, bEigenrieden, bKlauser, strLieferant, ref iBestand, ref slistBestand, ref iDispo, ref listDIS_Disposition, ref dtDispoDatumMin, ref dtDispoDatumMax) ||
									iUpdateModus == AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE)
								{
									// Sizes are 1-based while the stock array is 0-based. For
									// example, GrVon 3 and GrBis 7 give 5 entries with GrIndex
									// 3..7, read from iBestand[2..6]. Negative stock is clamped to
									// 0 before the cast to uint.
									AI_IShopArtikel.Bestaende.Bestand = new AI_IShopArtikelBestand[uiMaxGroesse - uiMinGroesse + 1];
									for(uint ui = uiMinGroesse; ui <= uiMaxGroesse; ui++)
									{
										AI_IShopArtikel.Bestaende.Bestand[ui - uiMinGroesse] = new AI_IShopArtikelBestand();
										AI_IShopArtikel.Bestaende.Bestand[ui - uiMinGroesse].GrIndex = ui.ToString();
										if (iBestand[ui - 1] < 0)
										{
											iBestand[ui - 1] = 0;
										}
										AI_IShopArtikel.Bestaende.Bestand[ui - uiMinGroesse].Menge = (uint)iBestand[ui - 1];
									}	//for(uint ui = uiMinGroesse; ui <= uiMaxGroesse; ui++)
									// Branch stock is written only when the setting is on and the
									// calculation returned at least one branch.
									if (m_Einstellungen.bFilialBestaende && slistBestand.Count > 0)
									{
										AI_IShopArtikel.BestaendeFilialen.BestandFiliale = new AI_IShopArtikelBestandFiliale[slistBestand.Count];
										int iCountBestandFiliale = 0;
										foreach (KeyValuePair<string, int[]> itSlistBestand in slistBestand)
										{
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale] = new AI_IShopArtikelBestandFiliale();
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Filiale = itSlistBestand.Key;
											if (!slistAI_Filiale_BezugNr.ContainsKey(itSlistBestand.Key))
											{
												// The GLN of a branch is loaded once and then reused
												// for later articles and for the sales section.
												if (HauptFilialeObj.load(itSlistBestand.Key))
												{
													slistAI_Filiale_BezugNr.Add(itSlistBestand.Key, HauptFilialeObj.getILN().Trim());
												}
												else
												{
													slistAI_Filiale_BezugNr.Add(itSlistBestand.Key, "");
												}
											}
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].GLN = slistAI_Filiale_BezugNr[itSlistBestand.Key];
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand = new AI_IShopArtikelBestand[uiMaxGroesse - uiMinGroesse + 1];
											for (uint ui = uiMinGroesse; ui <= uiMaxGroesse; ui++)
											{
												AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiMinGroesse] = new AI_IShopArtikelBestand();
												AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiMinGroesse].GrIndex = ui.ToString();
												// Negative branch stock is written as 0, because the
												// export field is unsigned.
												if (itSlistBestand.Value[ui - 1] < 0)
												{
													AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiMinGroesse].Menge = 0;
												}
												else
												{
													AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiMinGroesse].Menge = (uint)itSlistBestand.Value[ui - 1];
												}
											}	//foreach (KeyValuePair<string, int[]> itSlistBestand in slistBestand)
											iCountBestandFiliale++;
										}
									}
									// In stock-only runs the supplier numbers are sent only with
									// m_bDorraTor or the bUpdateBestand_ExportHersteller setting.
									// Otherwise the three fields are flagged as not specified.
									if (m_bDorraTor || m_Einstellungen.bUpdateBestand_ExportHersteller)
									{
										// This uses the m_Einstellungen.bPettrup setting, not the
										// local bPettrup read from SYSTEM.MEM. Signal2 "100"
										// forces HerstellerNr "1000"; otherwise the supplier
										// number is taken untrimmed.
										if (m_Einstellungen.bPettrup)
										{
											if (Artikel.getSignal2().Trim() == "100")
											{
												AI_IShopArtikel.HerstellerNr = "1000";
											}
											else
											{
												AI_IShopArtikel.HerstellerNr = Artikel.getLieferant();
											}
										}
										else
										{
											AI_IShopArtikel.HerstellerNr = Artikel.getLieferant().TrimEnd();
										}
										AI_IShopArtikel.LieferantenNr = Artikel.getBezugNr().TrimEnd();
										AI_IShopArtikel.MarkenNr = Artikel.getMarke().TrimEnd();
									}
									else
									{
										AI_IShopArtikel.HerstellerNrSpecified = false;
										AI_IShopArtikel.LieferantenNrSpecified = false;
										AI_IShopArtikel.MarkenNrSpecified = false;
									}
									AI_IShopArtikel.WarengruppenNrSpecified = false;
									AI_IShopArtikel.FarbNrSpecified = false;
									AI_IShopArtikel.MaterialNrSpecified = false;
									AI_IShopArtikel.MehrwertsteuersatzSpecified = false;
									AI_IShopArtikel.PreisgruppenSpecified = false;
									AI_IShopArtikel.VKPreiseSpecified = false;
									AI_IShopArtikel.ShopPreiseSpecified = false;
									AI_IShopArtikel.KurzbeschreibungenSpecified = false;
									AI_IShopArtikel.BeschreibungenSpecified = false;
									AI_IShopArtikel.KategorienSpecified = false;
									AI_IShopArtikel.ModelleSpecified = false;
									AI_IShopArtikel.ReichweitenSpecified = false;
									AI_IShopArtikel.DispositionenSpecified = false;
									AI_IShopArtikel.DispositionenTerminSpecified = false;
									AI_IShopArtikel.CrossSellingSpecified = false;
									AI_IShopArtikel.CrossSelling2Specified = false;
									AI_IShopArtikel.CrossSelling3Specified = false;
									AI_IShopArtikel.BilderSpecified = false;
									AI_IShopArtikel.ErfassungsdatumSpecified = false;
									AI_IShopArtikel.Wareneingang_firstSpecified = false;
									AI_IShopArtikel.Wareneingang_lastSpecified = false;
									AI_IShopArtikel.CustpropertiesSpecified = false;
									AI_IShopArtikel.EANCodes = new AI_IShopArtikelEANCodes();
									// Code i is paired with size GrVon + i, so the first code
									// belongs to GrVon.
									string[] strEANs = Artikel.getEAN_Codes();
									bool bItEANs = false;
									// EAN codes are taken only when exactly one exists per size in
									// the range. Otherwise every EAN entry is written as an empty
									// string, so codes cannot shift to the wrong size.
									if(strEANs.Length == uiMaxGroesse - uiMinGroesse + 1)
									{
										bItEANs = true;
									}
									AI_IShopArtikel.EANCodes.EAN = new AI_IShopArtikelEAN[uiMaxGroesse - uiMinGroesse + 1];
									int iCountEAN = 0;
									// The loop runs over all size slots but fills only the
									// article's range. For GrVon 3 and GrBis 5, sizes 3, 4 and 5
									// get entries 0, 1 and 2.
									for(int iGroessen = 1; iGroessen <= iMaxGroesse; iGroessen++)
									{
										if(iGroessen >= uiMinGroesse && iGroessen <= uiMaxGroesse)
										{
											AI_IShopArtikel.EANCodes.EAN[iCountEAN] = new AI_IShopArtikelEAN();
											AI_IShopArtikel.EANCodes.EAN[iCountEAN].GrIndex = iGroessen.ToString();
											if(bItEANs && iGroessen >= uiMinGroesse && iGroessen <= uiMaxGroesse)
											{
												AI_IShopArtikel.EANCodes.EAN[iCountEAN].EAN = strEANs[iCountEAN].TrimEnd();
											}
											else
											{
												AI_IShopArtikel.EANCodes.EAN[iCountEAN].EAN = "";
											}
											iCountEAN++;
										}	//if(tmpI >= uiMinGroesse && tmpI <= uiMaxGroesse)
									}	//for(int tmpI = 1; tmpI <= iMaxGroesse; tmpI++)
									// ASIN codes are not sent in stock-only runs.
									AI_IShopArtikel.ASINCodesSpecified = false;
									// Counted only when the article is actually added. An article
									// dropped for lack of stock data is neither counted nor listed
									// for pictures.
									iArtikelzaehler = iArtikelzaehler + 1;
									listBilderListe.Add(strIArtNr);
									listAI_IShopARTIKEL.Add(AI_IShopArtikel);
								}
								// Both outcomes move on here, because continue jumps past the
								// HISSkip at the end of the loop body.
								DbDateiIShopArt.HISSkip();
								continue;
							}
							//######################################################/
							//* Komplettdaten****************************************/
							//######################################################/
							else
							{
								//* Lagerort **********************************************/
								switch (iExportLagerort)
								{
									// This mode writes the plain trimmed storage location. A mode
									// other than the two constants writes no storage data.
									case AI_EXPORTLAGERORT_HAUSNR:
										AI_IShopArtikel.Lagerort = Artikel.getLagerort().Trim();
										break;
									case AI_EXPORTLAGERORT_AUSDEFFILG:
										string tmpStrETage = "";
										string tmpStrEGang = "";
										string tmpStrERegal = "";
										string tmpStrEFach = "";
										string strLagerort_Filiale = "";
										// Detailed storage location. It is written only when the
										// article has one.
										if(Artikel.getLagerort(out strLagerort_Filiale, out tmpStrETage, out tmpStrEGang, out tmpStrERegal, out tmpStrEFach))
										{
											AI_IShopArtikel.LagerorteDetails = new AI_IShopArtikelLagerorteDetails();
											AI_IShopArtikel.LagerorteDetailsSpecified = true;
											AI_IShopArtikel.LagerorteDetails.LagerortDetail = new AI_IShopArtikelLagerortDetail[1];
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0] = new AI_IShopArtikelLagerortDetail();
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0].Filiale = strLagerort_Filiale;
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0].Etage = tmpStrETage;
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0].Gang = tmpStrEGang;
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0].Regal = tmpStrERegal;
											AI_IShopArtikel.LagerorteDetails.LagerortDetail[0].Fach = tmpStrEFach;
										}
										break;
								}   //switch(iExportLagerort)

								AI_IShopArtikel.Fabrikbezeichnung = Artikel.getBezeich().TrimEnd();
								if (m_bDorraTor)
								{
									AI_IShopArtikel.Fabrikbezeichnung = getExportData_ersetzeSondezeichen(AI_IShopArtikel.Fabrikbezeichnung, m_Einstellungen.slistReplaceHTMLChars_Fabrikbezeichnung);
								}
							
								// Stage 14 covers the supplier numbers and the product group,
								// color and material fields.
								iFStatus = 14000000 + iRunError;
								// Same Signal2 rule as in the stock-only branch.
								if (m_Einstellungen.bPettrup)
								{
									if (Artikel.getSignal2().Trim() == "100")
									{
										AI_IShopArtikel.HerstellerNr = "1000";
									}
									else
									{
										AI_IShopArtikel.HerstellerNr = Artikel.getLieferant();
									}
								}
								else
								{
									AI_IShopArtikel.HerstellerNr = Artikel.getLieferant().TrimEnd();
								}
								AI_IShopArtikel.LieferantenNr = Artikel.getBezugNr().TrimEnd();
								AI_IShopArtikel.MarkenNr = Artikel.getMarke().TrimEnd();
								// Inactive articles reach this point in every mode other than the
								// full article export, and in that mode too when bNurAktiveArtikel
								// is off.
								AI_IShopArtikel.iAktiv = Convert.ToInt32(DbDateiIShopArt.GetBool("AKTIV"));
								AI_IShopArtikel.BildNr = DbDateiIShopArt.GetStr("IARTNR");
								// The shop product group number is also the key for the category
								// fallback further down.
								AI_IShopArtikel.WarengruppenNr = getISWarengruppenNr4Export(DbDateiIShopArt.GetTrim("WARGRP"));
								// The format string is built at run time. With ISFarbeLen 3 the
								// pattern is "{0:D03}", so 7 becomes "007". A non-numeric field
								// makes Convert.ToInt32 throw.
								AI_IShopArtikel.FarbNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISFarbeLen), Convert.ToInt32(DbDateiIShopArt.GetStr("FARBE")));
								// The material number is padded the same way, to ISMaterialLen
								// digits.
								AI_IShopArtikel.MaterialNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISMaterialLen), Convert.ToInt32(DbDateiIShopArt.GetStr("MATERIAL")));
								// Stage 15 covers the price groups.
								iFStatus = 15000000 + iRunError;
								// Preisgruppen holen
								AI_IShopArtikel.Preisgruppen = new AI_IShopArtikelPreisgruppen();
								AI_IShopArtikelPreisgruppen = new List<AI_IShopArtikelPreisgruppe>();
								// Number of price groups; each one is read by index through
								// getPreisGrp.
								iPreisGrpAnz = Artikel.getAnzPreisGrp();
								// Size run of the article, used for size texts of price groups and
								// sale prices.
								AI_Groessen = AI_Groessen.getObject(Artikel.getGroess());
								// The four per-size caches are rebuilt for every article. They map
								// a size to its group's price, old price, start size and group
								// key, so the size loops below need no second lookup for those
								// values.
								slistVK4GroessenCache_AktivPreis = new SortedList<int, double>();
								slistVK4GroessenCache_AltPreisPAngV = new SortedList<int, double>();
								slistVK4GroessenCache_PreisgruppenMinSize = new SortedList<int, int>();
								slistVK4GroessenCache_Preisgruppe = new SortedList<int, string>();
								// Each price group object is disposed in the finally block,
								// whether or not filling its entry throws.
								for (int i = 0; i < iPreisGrpAnz; i++)
								{
									AI_PreisGrp objPreisGrp = new AI_PreisGrp();
									try
									{
										AI_IShopArtikelPreisgruppe AI_IShopArtikelPreisgruppe = new AI_IShopArtikelPreisgruppe();
										objPreisGrp = Artikel.getPreisGrp(i);
										// The VAT rate is taken from the first price group only.
										// It is formatted with "#.00", so 19 becomes "19.00".
										if (i == 0)
										{
											AI_IShopArtikel.Mehrwertsteuersatz = string.Format("{0:#.00}", objPreisGrp.getMwStProz());
										}
										// Group bounds are size indices; GruppenNr is the 1-based
										// position of the group.
										AI_IShopArtikelPreisgruppe.VonGrIndex = objPreisGrp.getGrVon().ToString();
										AI_IShopArtikelPreisgruppe.BisGrIndex = objPreisGrp.getGrBis().ToString();
										AI_IShopArtikelPreisgruppe.GruppenNr = (i + 1).ToString();
										// The active price is read for the shop's own branch at
										// the group's first size. The currency comes back through
										// the out parameter.
										double dblAktivPreis = Artikel.getAktivPreis(Export.ShopDaten.FilialNr, (int)objPreisGrp.getGrVon(), out strAktivPreisKurzBezeichnung);
										double dblAltPreisPAngV = 0;
										// If no old reference price is found in the sales log, the
										// current active price is used as the old price.
										if(m_Einstellungen.bAltPreisPAngVExport && !AI_VKProtokoll.getAltPreisPAngV(ref DbDateiVKProtokollOrg, ref DbDateiVKProtokoll, m_strTimeStampStart_yyyyMMdd, strIArtNr, strLieferant, Export.ShopDaten.FilialNr, strBestand, objPreisGrp.getGruppe(), dblAktivPreis, strAktivPreisKurzBezeichnung, ref dblAltPreisPAngV))
										{
											dblAltPreisPAngV = dblAktivPreis;
										}
										// Prices use the "0.00" format under the current culture,
										// so 12.5 becomes "12.50" or "12,50".
										AI_IShopArtikelPreisgruppe.VKPreis = string.Format("{0:0.00}", dblAktivPreis);
										// Per-size caches for price, old price, group start size
										// and group key. SortedList.Add throws if two price groups
										// cover the same size. The catch logs this, keeps the
										// first group's value and continues.
										for (int tmpI2 = objPreisGrp.getGrVon(); tmpI2 <= objPreisGrp.getGrBis(); tmpI2++)
										{
											try
											{
												slistVK4GroessenCache_AktivPreis.Add(tmpI2, dblAktivPreis);
												slistVK4GroessenCache_AltPreisPAngV.Add(tmpI2, dblAltPreisPAngV);
												slistVK4GroessenCache_PreisgruppenMinSize.Add(tmpI2, objPreisGrp.getGrVon());
												slistVK4GroessenCache_Preisgruppe.Add(tmpI2, objPreisGrp.getGruppe());
											}
											catch
											{
												DBCode.Write_Prot(string.Format("Preisgruppenfehler: IARTNR: {0}, Preisgruppe:{1}", Artikel.getIArtNr(), AI_IShopArtikelPreisgruppe.GruppenNr), strDebugDatei, true);
											}
										}
										// An empty currency from the lookup is replaced by the
										// main client's currency.
										if (strAktivPreisKurzBezeichnung == "")
										{
											strAktivPreisKurzBezeichnung = strAktWaehrung;
										}
										AI_IShopArtikelPreisgruppe.Waehrung = strAktivPreisKurzBezeichnung;
										// Size texts for the group bounds come from the article's
										// size run, with trailing blanks removed.
										AI_IShopArtikelPreisgruppe.VonGroesse = AI_Groessen.getGroesse(objPreisGrp.getGrVon()).TrimEnd();
										AI_IShopArtikelPreisgruppe.BisGroesse = AI_Groessen.getGroesse(objPreisGrp.getGrBis()).TrimEnd();
										// EK prices depend on the setting: the brutto and netto
										// modes add one value each, and the combined mode adds
										// both.
										if (m_Einstellungen.iExportEKPreis == AI_EXPORTEK_BRUTTO || m_Einstellungen.iExportEKPreis == AI_EXPORTEK_BRUTTO_NETTO)
										{
											AI_IShopArtikelPreisgruppe.EKBruttoSpecified = true;
											AI_IShopArtikelPreisgruppe.EKBrutto = string.Format("{0:0.00}", objPreisGrp.getEKPreis());
										}
										if (m_Einstellungen.iExportEKPreis == AI_EXPORTEK_NETTO || m_Einstellungen.iExportEKPreis == AI_EXPORTEK_BRUTTO_NETTO)
										{
											AI_IShopArtikelPreisgruppe.EKNettoSpecified = true;
											AI_IShopArtikelPreisgruppe.EKNetto = string.Format("{0:0.00}", objPreisGrp.getEKNetto());
										}
										AI_IShopArtikelPreisgruppen.Add(AI_IShopArtikelPreisgruppe);
									}	//try
									finally
									{
										objPreisGrp.Dispose();
									}
								}
								// The groups are copied into the output array in group order.
								AI_IShopArtikel.Preisgruppen.Preisgruppe = new AI_IShopArtikelPreisgruppe[AI_IShopArtikelPreisgruppen.Count];
								for (int i = 0; i < AI_IShopArtikelPreisgruppen.Count; i++)
								{
									AI_IShopArtikel.Preisgruppen.Preisgruppe[i] = AI_IShopArtikelPreisgruppen[i];
								}
								// Stage 16 covers sale prices and barcodes.
								iFStatus = 16000000 + iRunError;

								//* Preise holen********/
								AI_IShopArtikel.VKPreise = new AI_IShopArtikelVKPreise();
								List<AI_IShopArtikelVKPreis> AI_IShopArtikelVKPreise = new List<AI_IShopArtikelVKPreis>();
								List<AI_IShopArtikelBarcode> listBarcodes = null;
								// Barcode entries are built inside the same size loop as the sale
								// prices.
								if (m_Einstellungen.bBarcodeExport)
								{
									AI_IShopArtikel.BarcodesSpecified = true;
									AI_IShopArtikel.Barcodes = new AI_IShopArtikelBarcodes();
									listBarcodes = new List<AI_IShopArtikelBarcode>();
								}
								uint uiVon = Artikel.getGrVon();
								uint uiBis = Artikel.getGrBis();
								// Placeholder of three zeros. The first getVkPreise call replaces
								// it through its out parameter.
								double[] dblVKPreise = new double[3];
								// Starts with the main client's currency. An empty currency code
								// returned by a lookup is also replaced by this value.
								strAktivPreisKurzBezeichnung = strAktWaehrung;
								// Start size of the group whose prices dblVKPreise holds. Starting
								// at 0 forces a lookup at the first size, since sizes start at 1.
								// With groups 1-4 and 5-8, getVkPreise runs at sizes 1 and 5 only.
								int iVK4GroessenCachePreisgruppenMinSize = 0;
								for (uint i = uiVon; i <= uiBis; i++) // listBarcodes werden hier auch gefüllt 
								{
									AI_IShopArtikelVKPreis AI_IShopArtikelVKPreis = new AI_IShopArtikelVKPreis();
									int iTmp_PreisgruppenMinSize = 0;
									// Sizes in the same price group share one getVkPreise result.
									// A new lookup happens only when the group's start size
									// changes. Sizes outside every group are looked up one by one.
									if (slistVK4GroessenCache_PreisgruppenMinSize.TryGetValue((int)i, out iTmp_PreisgruppenMinSize))
									{
										if (iTmp_PreisgruppenMinSize != iVK4GroessenCachePreisgruppenMinSize)
										{
											Artikel.getVkPreise(Export.ShopDaten.FilialNr, (int)i, out strAktivPreisKurzBezeichnung, out dblVKPreise);
											iVK4GroessenCachePreisgruppenMinSize = iTmp_PreisgruppenMinSize;
										}
									}
									else
									{
										Artikel.getVkPreise(Export.ShopDaten.FilialNr, (int)i, out strAktivPreisKurzBezeichnung, out dblVKPreise);
									}
									// The price array can be shorter than three, so each VK field
									// is set only if present.
									if(dblVKPreise.Length >= 1)
									{
										AI_IShopArtikelVKPreis.VK1 = string.Format("{0:0.00}", dblVKPreise[0]);
									}
									if(dblVKPreise.Length >= 2)
									{
										AI_IShopArtikelVKPreis.VK2 = string.Format("{0:0.00}", dblVKPreise[1]);
									}
									if(dblVKPreise.Length >= 3)
									{
										AI_IShopArtikelVKPreis.VK3 = string.Format("{0:0.00}", dblVKPreise[2]);
									}

									double tmpDoubleB;
									// The active price comes from the per-size cache. A size
									// outside all groups is looked up directly, which also
									// replaces the currency.
									if (slistVK4GroessenCache_AktivPreis.TryGetValue((int)i, out tmpDoubleB))
									{
										AI_IShopArtikelVKPreis.VKPreis = string.Format("{0:0.00}", tmpDoubleB);
									}
									else
									{
										AI_IShopArtikelVKPreis.VKPreis = string.Format("{0:0.00}", Artikel.getAktivPreis(Export.ShopDaten.FilialNr, (int)i, out strAktivPreisKurzBezeichnung));
									}
									if(m_Einstellungen.bAltPreisPAngVExport)
									{
										double dblTmpAltPreisPAngV;
										if (slistVK4GroessenCache_AltPreisPAngV.TryGetValue((int)i, out dblTmpAltPreisPAngV))
										{
											AI_IShopArtikelVKPreis.AltPreisPAngV = string.Format("{0:0.00}", dblTmpAltPreisPAngV);
										}
										else
										{
											// A size without a cached old price reports its
											// current price as the old price.
											AI_IShopArtikelVKPreis.AltPreisPAngV = AI_IShopArtikelVKPreis.VKPreis;
										}
										AI_IShopArtikelVKPreis.AltPreisPAngVSpecified = true;
									}
									AI_IShopArtikelVKPreis.GrIndex = i.ToString();
									// The currency written is the one from the last lookup; an
									// empty one is replaced.
									if (strAktivPreisKurzBezeichnung == "")
									{
										strAktivPreisKurzBezeichnung = strAktWaehrung;
									}
									AI_IShopArtikelVKPreis.Waehrung = strAktivPreisKurzBezeichnung;
									// Size and print texts are written only when the size run
									// object exists.
									if (AI_Groessen != null)
									{
										AI_IShopArtikelVKPreis.Groesse = AI_Groessen.getGroesse((int)i).TrimEnd();
										AI_IShopArtikelVKPreis.GroesseDruck = AI_Groessen.getDruckText((int)i).TrimEnd();
									}
									AI_IShopArtikelVKPreise.Add(AI_IShopArtikelVKPreis);
									if (m_Einstellungen.bBarcodeExport)
									{
										AI_IShopArtikelBarcode AI_IShopArtikelBarcode = new AI_IShopArtikelBarcode();
										AI_IShopArtikelBarcode.GrIndex = i.ToString();
										// The barcode is the IArtNr plus the size as two digits
										// plus a two-digit check value computed over that base.
										// For example, IArtNr "123456" at size 5 gives the base
										// "12345605".
										String barcodeBasis = String.Format("{0}{1:D02}", strIArtNr, i);
										// The check value is written with two digits.
										// berechPruefSumme computes it from the base string.
										AI_IShopArtikelBarcode.Barcode = String.Format("{0}{1:D02}", barcodeBasis, GlobaleFunktionen.berechPruefSumme(barcodeBasis));
										listBarcodes.Add(AI_IShopArtikelBarcode);
									}
								}
								AI_IShopArtikel.VKPreise.VKPreis = new AI_IShopArtikelVKPreis[AI_IShopArtikelVKPreise.Count];
								for (int i = 0; i < AI_IShopArtikelVKPreise.Count; i++)
								{
									AI_IShopArtikel.VKPreise.VKPreis[i] = AI_IShopArtikelVKPreise[i];
								}
								if (m_Einstellungen.bBarcodeExport)
								{
									AI_IShopArtikel.Barcodes.Barcode = new AI_IShopArtikelBarcode[listBarcodes.Count];
									for (int i = 0; i < listBarcodes.Count; i++)
									{
										AI_IShopArtikel.Barcodes.Barcode[i] = listBarcodes[i];
									}
								}
								// Stage 17 covers the prices for other shops.
								iFStatus = 17000000 + iRunError;
								// ShopPreise wenn die Shopnummer besteht */
								if (slistMainFiliale4FilialeCache.Count > 0)
								{
									// The section is flagged as present as soon as price shops
									// exist, even if no shop passes the category test for this
									// article.
									AI_IShopArtikel.ShopPreiseSpecified = true;
									List<AI_IShopArtikelShopVKPreise> ShopPreisebuffer = new List<AI_IShopArtikelShopVKPreise>();
									foreach (KeyValuePair<string, string> itSlistMainFiliale4FilialeCache in slistMainFiliale4FilialeCache)
									{
										// When the category restriction is active, a shop's prices
										// are written only if the article is assigned to that
										// shop's price category in ISHOPAKA.
										if(m_Einstellungen.iAusgabeVKPreiseFuerShopNurMitKategorie <= 0 || (
											slistVKProtokoll_Kategorie4ShopCache.ContainsKey(itSlistMainFiliale4FilialeCache.Key) &&
											DbDateiIShopAka.HISSeek(strIArtNr + strAktIShopNr + slistVKProtokoll_Kategorie4ShopCache[itSlistMainFiliale4FilialeCache.Key]) == DBCode.__r4success))
										{
											// These values are reset for each shop so the first
											// size always triggers a fresh lookup for the new
											// branch.
											strAktivPreisKurzBezeichnung = strAktWaehrung;
											iVK4GroessenCachePreisgruppenMinSize = 0;
											double tmpDoubleVKPreis = 0;
											double tmpDoubleAltPreisPAngV = 0;
											List<AI_IShopArtikelShopVKPreis> ShopVKPreise = new List<AI_IShopArtikelShopVKPreis>();
											// Each price shop repeats the size loop with its own
											// branch in every lookup. Inside a group only the
											// first size looks up prices; the following sizes
											// reuse dblVKPreise, tmpDoubleVKPreis and
											// tmpDoubleAltPreisPAngV.
											for (int i = (int)uiVon; i <= (int)uiBis; i++)
											{
												AI_IShopArtikelShopVKPreis AI_IShopArtikelShopVKPreis = new AI_IShopArtikelShopVKPreis();
												int iTmp_PreisgruppenMinSize = 0;
												if (slistVK4GroessenCache_PreisgruppenMinSize.TryGetValue(i, out iTmp_PreisgruppenMinSize))
												{
													if (iTmp_PreisgruppenMinSize != iVK4GroessenCachePreisgruppenMinSize)
													{
														// getVkPreise and getAktivPreis both write the
														// currency, and the value from getAktivPreis is the
														// one kept.
														Artikel.getVkPreise(itSlistMainFiliale4FilialeCache.Value, i, out strAktivPreisKurzBezeichnung, out dblVKPreise);
														tmpDoubleVKPreis = Artikel.getAktivPreis(itSlistMainFiliale4FilialeCache.Value, i, out strAktivPreisKurzBezeichnung);
														if (m_Einstellungen.bAltPreisPAngVExport)
														{
															// The old price falls back to the current price when
															// the size has no price group, the branch has no
															// client cached, or the sales log gives no result.
															if (!slistVK4GroessenCache_Preisgruppe.ContainsKey(i) ||
																!slistVKProtokoll_Mandant4FilialeCache.ContainsKey(itSlistMainFiliale4FilialeCache.Value) ||
																!AI_VKProtokoll.getAltPreisPAngV(ref DbDateiVKProtokollOrg, ref DbDateiVKProtokoll, m_strTimeStampStart_yyyyMMdd, strIArtNr, slistVKProtokoll_Mandant4FilialeCache[itSlistMainFiliale4FilialeCache.Value], itSlistMainFiliale4FilialeCache.Value, strBestand, slistVK4GroessenCache_Preisgruppe[i], tmpDoubleVKPreis, strAktivPreisKurzBezeichnung, ref tmpDoubleAltPreisPAngV))
															{
																tmpDoubleAltPreisPAngV = tmpDoubleVKPreis;
															}
														}
														iVK4GroessenCachePreisgruppenMinSize = iTmp_PreisgruppenMinSize;
													}
												}
												else
												{
													Artikel.getVkPreise(itSlistMainFiliale4FilialeCache.Value, i, out strAktivPreisKurzBezeichnung, out dblVKPreise);
													tmpDoubleVKPreis = Artikel.getAktivPreis(itSlistMainFiliale4FilialeCache.Value, i, out strAktivPreisKurzBezeichnung);

													if (m_Einstellungen.bAltPreisPAngVExport)
													{
														if (!slistVK4GroessenCache_Preisgruppe.ContainsKey(i) ||
															!slistVKProtokoll_Mandant4FilialeCache.ContainsKey(itSlistMainFiliale4FilialeCache.Value) ||
															!AI_VKProtokoll.getAltPreisPAngV(ref DbDateiVKProtokollOrg, ref DbDateiVKProtokoll, m_strTimeStampStart_yyyyMMdd, strIArtNr, slistVKProtokoll_Mandant4FilialeCache[itSlistMainFiliale4FilialeCache.Value], itSlistMainFiliale4FilialeCache.Value, strBestand, slistVK4GroessenCache_Preisgruppe[i], tmpDoubleVKPreis, strAktivPreisKurzBezeichnung, ref tmpDoubleAltPreisPAngV))
														{
															tmpDoubleAltPreisPAngV = tmpDoubleVKPreis;
														}
													}
												}
												if(dblVKPreise.Length >= 1)
												{
													AI_IShopArtikelShopVKPreis.VK1 = string.Format("{0:0.00}", dblVKPreise[0]);
												}
												if(dblVKPreise.Length >= 2)
												{
													AI_IShopArtikelShopVKPreis.VK2 = string.Format("{0:0.00}", dblVKPreise[1]);
												}
												if(dblVKPreise.Length >= 3)
												{
													AI_IShopArtikelShopVKPreis.VK3 = string.Format("{0:0.00}", dblVKPreise[2]);
												}
												AI_IShopArtikelShopVKPreis.VKPreis = string.Format("{0:0.00}", tmpDoubleVKPreis);
												if (m_Einstellungen.bAltPreisPAngVExport)
												{
													AI_IShopArtikelShopVKPreis.AltPreisPAngV = string.Format("{0:0.00}", tmpDoubleAltPreisPAngV);
													AI_IShopArtikelShopVKPreis.AltPreisPAngVSpecified = true;
												}
												AI_IShopArtikelShopVKPreis.GrIndex = i.ToString();
												ShopVKPreise.Add(AI_IShopArtikelShopVKPreis);
											}	//for (int i = (int)uiVon; i <= (int)uiBis; i++)
											AI_IShopArtikelShopVKPreise tmpAI_IShopArtikelShopVKPreise = new AI_IShopArtikelShopVKPreise();
											// Shop is the key taken from ISHOP.ISHOPNR.
											tmpAI_IShopArtikelShopVKPreise.Shop = itSlistMainFiliale4FilialeCache.Key;
											// The block takes the currency of the last lookup made
											// for that shop.
											tmpAI_IShopArtikelShopVKPreise.Waehrung = strAktivPreisKurzBezeichnung;
											tmpAI_IShopArtikelShopVKPreise.ShopVKPreis = new AI_IShopArtikelShopVKPreis[ShopVKPreise.Count];
											for (int i = 0; i < ShopVKPreise.Count; i++)
											{
												tmpAI_IShopArtikelShopVKPreise.ShopVKPreis[i] = ShopVKPreise[i];
											}
											ShopPreisebuffer.Add(tmpAI_IShopArtikelShopVKPreise);
										}
									}
									// The ShopPreise container is created only when at least one
									// shop produced prices.
									if (ShopPreisebuffer.Count > 0)
									{
										AI_IShopArtikel.ShopPreise = new AI_IShopArtikelShopPreise();
										AI_IShopArtikel.ShopPreise.ShopVKPreise = new AI_IShopArtikelShopVKPreise[ShopPreisebuffer.Count];
										int i = 0;
										foreach (AI_IShopArtikelShopVKPreise ShopVKPreise in ShopPreisebuffer)
										{
											AI_IShopArtikel.ShopPreise.ShopVKPreise[i] = ShopVKPreise;
											i++;
										}
									}
								}

								/* Kategorien mit Index **********************/
								AI_IShopArtikel.Kategorien = new AI_IShopArtikelKategorien();
								List<AI_IShopArtikelKategorie> AI_IShopArtikelKategorien = new List<AI_IShopArtikelKategorie>();
								// Categories come from the article's own ISHOPAKA entries. Only
								// when none exist are the categories mapped to its product group
								// used. Category numbers lose leading zeros: "0012" becomes "12".
								if (DbDateiIShopAka.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									while (!DbDateiIShopAka.eof() && DbDateiIShopAka.GetStr("IARTNR") == strIArtNr && DbDateiIShopAka.GetStr("ISHOPNR") == strAktIShopNr)
									{
										AI_IShopArtikelKategorie AI_IShopArtikelKategorie = new AI_IShopArtikelKategorie();
										AI_IShopArtikelKategorie.Index = Convert.ToString(AI_IShopArtikelKategorien.Count + 1);
										// Convert.ToInt32 throws on an empty or non-numeric
										// KATEGORIE, which drops the article through the
										// per-article catch.
										AI_IShopArtikelKategorie.KategorieNr = String.Format("{0}", Convert.ToInt32(DbDateiIShopAka.GetStr("KATEGORIE")));
										AI_IShopArtikelKategorien.Add(AI_IShopArtikelKategorie);
										DbDateiIShopAka.HISSkip();
									}
								}
								else if(slistISHOPWG2_ISHOPKATKEYS.ContainsKey(AI_IShopArtikel.WarengruppenNr))
								{
									foreach(string strKategorie in slistISHOPWG2_ISHOPKATKEYS[AI_IShopArtikel.WarengruppenNr])
									{
										AI_IShopArtikelKategorie AI_IShopArtikelKategorie = new AI_IShopArtikelKategorie();
										// Index continues the count, so mapped categories are
										// numbered from 1 as well.
										AI_IShopArtikelKategorie.Index = Convert.ToString(AI_IShopArtikelKategorien.Count + 1);
										AI_IShopArtikelKategorie.KategorieNr = String.Format("{0}", Convert.ToInt32(strKategorie));
										AI_IShopArtikelKategorien.Add(AI_IShopArtikelKategorie);
									}
								}
								// With no categories found, Kategorien stays without an array.
								if(AI_IShopArtikelKategorien.Count > 0)
								{
									AI_IShopArtikel.Kategorien.Kategorie = new AI_IShopArtikelKategorie[AI_IShopArtikelKategorien.Count];
									for(int i = 0; i < AI_IShopArtikelKategorien.Count; i++)
									{
										AI_IShopArtikel.Kategorien.Kategorie[i] = AI_IShopArtikelKategorien[i];
									}
								}

								// Stage 18 covers short and long texts.
								iFStatus = 18000000 + iRunError;
										 // Kurzbeschreibungen
								AI_IShopArtikel.Kurzbeschreibungen = new AI_IShopArtikelKurzbeschreibungen();
								List<AI_IShopArtikelKurzbeschreibung> AI_IShopArtikelKurzbeschreibungen = new List<AI_IShopArtikelKurzbeschreibung>();
										 // Texte
								AI_IShopArtikel.Beschreibungen = new AI_IShopArtikelBeschreibungen();
								List<AI_IShopArtikelBeschreibung> AI_IShopArtikelBeschreibungen = new List<AI_IShopArtikelBeschreibung>();
								List<AI_IShopArtikelBeschreibungCDATA> AI_IShopArtikelBeschreibungCDATAs = new List<AI_IShopArtikelBeschreibungCDATA>();
								// Every language row of the shop is tried, including "00".
								for (int i = 0; i < listShopSprachenDetail.Count; i++)
								{
									string strSprachNr = listShopSprachenDetail[i].SprachNr;
									// A short text is added only when ISHOPATX has a row for this
									// article, shop and language.
									if (DbDateiIShopAtx.HISSeek(strIArtNr + strAktIShopNr + strSprachNr) == DBDatei.SUCCESS)
									{
										AI_IShopArtikelKurzbeschreibung AI_IShopArtikelKurzbeschreibung = new AI_IShopArtikelKurzbeschreibung();
										AI_IShopArtikelKurzbeschreibung.Sprache = DbDateiIShopAtx.GetStr("SPRACHE");
										AI_IShopArtikelKurzbeschreibung.Text = DbDateiIShopAtx.GetTrim("KURZTEXT");
										AI_IShopArtikelKurzbeschreibungen.Add(AI_IShopArtikelKurzbeschreibung);
									}
									// The HTML description path is DBF folder +
									// HTML\shop\language\first three characters of
									// IArtNr\IArtNr.htm. For example, IArtNr "000123" in shop
									// "007", language "01" gives ...\HTML\007\01\000\000123.htm.
									// An IArtNr shorter than 3 characters makes Substring throw,
									// which the per-article catch handles.
									string strFullHtmlPath = $"{DBCode.GetDBF()}HTML\\{strAktIShopNr}\\{strSprachNr}\\{strIArtNr.Substring(0, 3)}\\{strIArtNr}.htm";
									// An existing HTML file takes precedence over LANGTEXT. The
									// language number is read from the ISHOPATX record found by
									// the preceding seek.
									if (bHTMLText && File.Exists(strFullHtmlPath))
									{
										string strHTMLTmp = "";
										// The whole file is read at once, decoded with
										// Encoding.Default.
										using (StreamReader srHTML = new StreamReader(strFullHtmlPath, Encoding.Default))
										{
											strHTMLTmp = srHTML.ReadToEnd();
										}
										// In CDATA mode the HTML goes into the CDATA list,
										// otherwise into the plain description list.
										if (m_Einstellungen.iExportBeschreibungCDATA == 1)
										{
											AI_IShopArtikelBeschreibungCDATA aI_IShopArtikelBeschreibungCDATA = new AI_IShopArtikelBeschreibungCDATA();
											aI_IShopArtikelBeschreibungCDATA.Sprache = DbDateiIShopAtx.GetStr("SPRACHE");
											aI_IShopArtikelBeschreibungCDATA.strBeschreibung = strHTMLTmp;
											AI_IShopArtikelBeschreibungCDATAs.Add(aI_IShopArtikelBeschreibungCDATA);
										}
										else
										{
											AI_IShopArtikelBeschreibung AI_IShopArtikelBeschreibung = new AI_IShopArtikelBeschreibung();
											AI_IShopArtikelBeschreibung.Sprache = DbDateiIShopAtx.GetStr("SPRACHE");
											AI_IShopArtikelBeschreibung.Text = strHTMLTmp;
											AI_IShopArtikelBeschreibungen.Add(AI_IShopArtikelBeschreibung);
										}
									}
									else if (DbDateiIShopAtx.HISSeek(strIArtNr + strAktIShopNr + strSprachNr) == DBDatei.SUCCESS)
									{
										// Without an HTML file, LANGTEXT of the same ISHOPATX row
										// is used, sought again here. With m_bDorraTor, characters
										// are replaced using the description table.
										if (m_Einstellungen.iExportBeschreibungCDATA == 1)
										{
											AI_IShopArtikelBeschreibungCDATA aI_IShopArtikelBeschreibungCDATA = new AI_IShopArtikelBeschreibungCDATA();
											aI_IShopArtikelBeschreibungCDATA.Sprache = DbDateiIShopAtx.GetStr("SPRACHE");
											aI_IShopArtikelBeschreibungCDATA.strBeschreibung = DbDateiIShopAtx.GetTrim("LANGTEXT");
											if (m_bDorraTor)
											{
												aI_IShopArtikelBeschreibungCDATA.strBeschreibung = getExportData_ersetzeSondezeichen(aI_IShopArtikelBeschreibungCDATA.strBeschreibung, m_Einstellungen.slistReplaceHTMLChars_Beschreibung);
											}
											AI_IShopArtikelBeschreibungCDATAs.Add(aI_IShopArtikelBeschreibungCDATA);
										}
										else
										{
											AI_IShopArtikelBeschreibung AI_IShopArtikelBeschreibung = new AI_IShopArtikelBeschreibung();
											AI_IShopArtikelBeschreibung.Sprache = DbDateiIShopAtx.GetStr("SPRACHE");
											AI_IShopArtikelBeschreibung.Text = DbDateiIShopAtx.GetTrim("LANGTEXT");
											if (m_bDorraTor)
											{
												AI_IShopArtikelBeschreibung.Text = getExportData_ersetzeSondezeichen(AI_IShopArtikelBeschreibung.Text, m_Einstellungen.slistReplaceHTMLChars_Beschreibung);
											}
											AI_IShopArtikelBeschreibungen.Add(AI_IShopArtikelBeschreibung);
										}
									}
								}	//for(int i = 0; i < listShopSprachenDetail.Count; i++)
								//notwendig, da wir sonst nur > 0 prüfen
								AI_IShopArtikel.Kurzbeschreibungen.Kurzbeschreibung = new AI_IShopArtikelKurzbeschreibung[AI_IShopArtikelKurzbeschreibungen.Count];
								// The output arrays are sized by the short-text count, and the
								// loop below copies entry i of each list into slot i. The
								// description lists are therefore read at the same positions as
								// the short texts.
								if (m_Einstellungen.iExportBeschreibungCDATA == 1)
								{
									AI_IShopArtikel.Beschreibungen.BeschreibungSpecified = false;
									AI_IShopArtikel.Beschreibungen.BeschreibungCDATASpecified = true;
									// In CDATA mode only the CDATA form is emitted; the plain
									// description element is switched off.
									AI_IShopArtikel.Beschreibungen.BeschreibungCDATA = new AI_IShopArtikelBeschreibungCDATA[AI_IShopArtikelKurzbeschreibungen.Count];
								}
								else
								{
									AI_IShopArtikel.Beschreibungen.Beschreibung = new AI_IShopArtikelBeschreibung[AI_IShopArtikelKurzbeschreibungen.Count];
								}
								for (int i = 0; i < AI_IShopArtikelKurzbeschreibungen.Count; i++)
								{
									AI_IShopArtikel.Kurzbeschreibungen.Kurzbeschreibung[i] = AI_IShopArtikelKurzbeschreibungen[i];
									if (m_Einstellungen.iExportBeschreibungCDATA == 1)
									{
										AI_IShopArtikel.Beschreibungen.BeschreibungCDATA[i] = AI_IShopArtikelBeschreibungCDATAs[i];
									}
									else
									{
										AI_IShopArtikel.Beschreibungen.Beschreibung[i] = AI_IShopArtikelBeschreibungen[i];
									}
								}
								// Stage 19 covers the choice of stock branches.
								iFStatus = 19000000 + iRunError;
												  // Bestände/Größe
								List<string> listStrBestandFil = new List<string>();
								if (DBDateiIShopFil.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									while (!DBDateiIShopFil.eof() && DBDateiIShopFil.GetStr("IARTNR") == strIArtNr && DBDateiIShopFil.GetTrim("ISHOPNR") == strAktIShopNr)
									{
										if (!listStrBestandFil.Contains(DBDateiIShopFil.GetTrim("BESTANDFIL")))
										{
											listStrBestandFil.Add(DBDateiIShopFil.GetTrim("BESTANDFIL"));
										}
										DBDateiIShopFil.HISSkip();
									}   //while(!DBDateiIShopFil.eof() &&	...)
								}
								List<string> slistFirmen = null;
								if (m_bDorraTor)
								{
									slistFirmen = new List<string>();
									DbDateiORArtikel.HISSeek(strIArtNr);
									while (DbDateiORArtikel.GetStr("IARTNR") == strIArtNr && !DbDateiORArtikel.eof())
									{
										// Here all companies count, including those whose
										// ORArtikel entry is deactivated.
										if (!slistFirmen.Contains(DbDateiORArtikel.GetStr("FIRMA")))
										{
											slistFirmen.Add(DbDateiORArtikel.GetStr("FIRMA"));
										}
										DbDateiORArtikel.HISSkip();
									}   //while(DbDateiORArtikel.GetStr("IARTNR") == strIArtNr && !DbDateiORArtikel.eof())
								}
								SortedList<string, bool> slistBestandFil = new SortedList<string, bool>();
								if (listStrBestandFil.Count > 0)
								{
									foreach (string strBestandsFiliale in listStrBestandFil)
									{
										if (!m_bDorraTor || (slistFiliale_Firma.ContainsKey(strBestandsFiliale) && slistFirmen.Contains(slistFiliale_Firma[strBestandsFiliale])))
										{
											slistBestandFil.Add(strBestandsFiliale, true);
										}
									}
								}
								//merk: wenn für diesen Artikel keine Bestände da sind, müssen auch die BestandsInfos des Hauptshops im Update
								//übermittelt werden, wir unterstellen hier Bestände seien nicht geblockt!
								else
								{
									foreach (string itStrFilialeID in listShopFilialen)
									{
										if (!m_bDorraTor || (slistFiliale_Firma.ContainsKey(itStrFilialeID) && slistFirmen.Contains(slistFiliale_Firma[itStrFilialeID])))
										{
											slistBestandFil.Add(itStrFilialeID, true);
										}
									}
								}
								// Branch blocking may remove branches from slistBestandFil before
								// stock is summed. It must therefore run before
								// getExportData_Bestand_Dispo.
								if(m_Einstellungen.iBlockFilialbestand > 0)
								{
									// Blocking receives the purchase handle, which is null unless
									// blocking mode is 3 or 4, and whichever branch list the
									// booking mode filled.
									getExportData_BlockFilialbestand(Artikel, ref slistBestandFil, ref DbDateiEinkauf, listBlockFilialbestand_Filialen, listBlockFilialbestand_DispoFilialen);
								}
								// Stage 20 again covers stock and dispositions, now for a full
								// article.
								iFStatus = 20000000 + iRunError;
								// es werden immer alle Laeden in die Berechnung einbezogen, auch wenn nur Teile im Shop angezeigt werden
								AI_IShopArtikel.Bestaende = new AI_IShopArtikelBestaende();
								AI_IShopArtikel.BestaendeFilialen = new AI_IShopArtikelBestaendeFilialen();
								AI_IShopArtikel.Dispositionen = new AI_IShopArtikelDispositionen();
								AI_IShopArtikel.DispositionenTermin = new AI_IShopArtikelDispositionenTermin();
								// In a full article export, an article with no stock or
								// disposition data is dropped. This relies on the numeric order of
								// the mode constants: every mode above the full article export
								// constant always keeps the article.
								if(getExportData_Bestand_Dispo(slistBestandFil, Artikel, uiVon, uiBis, iMaxGroesse, bEigenrieden, bKlauser, strLieferant, ref iBestand, ref slistBestand, ref iDispo, ref listDIS_Disposition, ref dtDispoDatumMin, ref dtDispoDatumMax) ||
									iUpdateModus > AI_UPDATEMODUS_ARTIKELEXPORT)
								{
									// Total stock per size, with negatives clamped to 0 in the
									// shared buffer itself.
									AI_IShopArtikel.Bestaende.Bestand = new AI_IShopArtikelBestand[uiBis - uiVon + 1];
									for(uint ui = uiVon; ui <= uiBis; ui++)
									{
										AI_IShopArtikel.Bestaende.Bestand[ui - uiVon] = new AI_IShopArtikelBestand();
										AI_IShopArtikel.Bestaende.Bestand[ui - uiVon].GrIndex = ui.ToString();
										if (iBestand[ui - 1] < 0)
										{
											iBestand[ui - 1] = 0;
										}
										AI_IShopArtikel.Bestaende.Bestand[ui - uiVon].Menge = (uint)iBestand[ui - 1];
									}	//for(uint ui = uiVon; ui <= uiBis; ui++)
									if (m_Einstellungen.bFilialBestaende && slistBestand.Count > 0)
									{
										AI_IShopArtikel.BestaendeFilialen.BestandFiliale = new AI_IShopArtikelBestandFiliale[slistBestand.Count];
										int iCountBestandFiliale = 0;
										foreach (KeyValuePair<string, int[]> itSlistBestand in slistBestand)
										{
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale] = new AI_IShopArtikelBestandFiliale();
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Filiale = itSlistBestand.Key;
											if (!slistAI_Filiale_BezugNr.ContainsKey(itSlistBestand.Key))
											{
												if (HauptFilialeObj.load(itSlistBestand.Key))
												{
													slistAI_Filiale_BezugNr.Add(itSlistBestand.Key, HauptFilialeObj.getILN().Trim());
												}
												else
												{
													slistAI_Filiale_BezugNr.Add(itSlistBestand.Key, "");
												}
											}
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].GLN = slistAI_Filiale_BezugNr[itSlistBestand.Key];
											AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand = new AI_IShopArtikelBestand[uiBis - uiVon + 1];
											for (uint ui = uiVon; ui <= uiBis; ui++)
											{
												AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiVon] = new AI_IShopArtikelBestand();
												AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiVon].GrIndex = ui.ToString();
												if (itSlistBestand.Value[ui - 1] < 0)
												{
													AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiVon].Menge = 0;
												}
												else
												{
													AI_IShopArtikel.BestaendeFilialen.BestandFiliale[iCountBestandFiliale].Bestand[ui - uiVon].Menge = (uint)itSlistBestand.Value[ui - 1];
												}
											}	//foreach (KeyValuePair<string, int[]> itSlistBestand in slistBestand)
											iCountBestandFiliale++;
										}
									}
									// First and last disposition dates as returned by the stock
									// calculation.
									AI_IShopArtikel.Dispodatum_first = dtDispoDatumMin;
									AI_IShopArtikel.Dispodatum_last = dtDispoDatumMax;
									{
										bool bItDisposition = false;
										// The Dispositionen block is written only when at least
										// one size in the range has a positive quantity.
										for(uint i = uiVon; i <= uiBis; i++)
										{
											// Stops at the first size with a positive quantity;
											// only the range GrVon to GrBis is checked.
											bItDisposition = iDispo[i - 1] > 0;
											if(bItDisposition)
											{
												break;
											}
										}
										if (bItDisposition)
										{
											AI_IShopArtikel.Dispositionen.Disposition = new AI_IShopArtikelDisposition[uiBis - uiVon + 1];
											for (uint ui = uiVon; ui <= uiBis; ui++)
											{
												AI_IShopArtikel.Dispositionen.Disposition[ui - uiVon] = new AI_IShopArtikelDisposition();
												AI_IShopArtikel.Dispositionen.Disposition[ui - uiVon].GrIndex = ui.ToString();
												if (iDispo[ui - 1] < 0)
												{
													iDispo[ui - 1] = 0;
												}
												AI_IShopArtikel.Dispositionen.Disposition[ui - uiVon].Menge = (uint)iDispo[ui - 1];
											}
										}
										// Per-date dispositions are written only when the detail
										// setting is on and at least one disposition was found.
										if (m_Einstellungen.bDispoDetail && listDIS_Disposition.Count > 0)
										{
											AI_IShopArtikel.DispositionenTermin.DispositionTermin = new AI_IShopArtikelDispositionTermin[listDIS_Disposition.Count];
											for (int i = 0; i < listDIS_Disposition.Count; i++)
											{
												AI_IShopArtikel.DispositionenTermin.DispositionTermin[i] = new AI_IShopArtikelDispositionTermin();
												// Each dated disposition names its branch. Its date
												// is built from decade, month and year by
												// getExportData_Bestand_Dispo_DispoDatumYYYYMMDD.
												AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Filiale = listDIS_Disposition[i].strBestFil;
												AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Termin = getExportData_Bestand_Dispo_DispoDatumYYYYMMDD(listDIS_Disposition[i].strDekade, listDIS_Disposition[i].strMonat, listDIS_Disposition[i].strJahr);
												AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Disposition = new AI_IShopArtikelDisposition[uiBis - uiVon + 1];
												for (uint ui = uiVon; ui <= uiBis; ui++)
												{
													AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Disposition[ui - uiVon] = new AI_IShopArtikelDisposition();
													// vVerfuegBest is indexed from 0 at GrVon, unlike
													// iDispo, which is indexed by size minus 1. For
													// GrVon 3, size 5 reads vVerfuegBest[2] here but
													// iDispo[4] above.
													AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Disposition[ui - uiVon].GrIndex = ui.ToString();
													// A size beyond the length of the disposition's
													// quantity array, or one with a non-positive
													// quantity, gets 0.
													if ((ui - uiVon) < listDIS_Disposition[i].vVerfuegBest.Length &&
														 listDIS_Disposition[i].vVerfuegBest[ui - uiVon] > 0)
													{
														AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Disposition[ui - uiVon].Menge = (uint)listDIS_Disposition[i].vVerfuegBest[ui - uiVon];
													}
													else
													{
														AI_IShopArtikel.DispositionenTermin.DispositionTermin[i].Disposition[ui - uiVon].Menge = 0;
													}
												}	//for (uint ui = uiVon; ui <= uiBis; ui++)
											}	//for (int i = 0; i < listDIS_Disposition.Count; i++)
										}
									}
								}
								else
								{
									// The dropped article is recorded as deleted, provided it was
									// exported before and a deleted-article list is kept.
									if (bListeGeloeschteArtikel && DbDateiIShopArt.GetBool("GESEXPORT") && DbDateiIShopArt.GetBool("GESEXPOEXP"))
									{
										// Uses the article and size run numbers already set on the
										// entry, with the range from the article.
										merkeGeloeschtenArtikel(ref listGeloeschteArtikel, AI_IShopArtikel.ArtikelNr, AI_IShopArtikel.GroessengangNr, uiVon, uiBis);
									}
									DbDateiIShopArt.HISSkip();
									continue;
								}

								// Stage 21 covers EAN and ASIN codes.
								iFStatus = 21000000 + iRunError;
												  //EAN-Codes
								AI_IShopArtikel.EANCodes = new AI_IShopArtikelEANCodes();
								// As in the stock-only branch, code i belongs to size GrVon + i.
								string[] strEANs = Artikel.getEAN_Codes();
								bool bItEANs = false;
								// Same rule as the stock-only branch: EANs are used only when
								// their count equals the size range. For GrVon 3 and GrBis 7 that
								// means exactly 5 codes.
								if(strEANs.Length == uiBis - uiVon + 1)
								{
									bItEANs = true;
								}
								AI_IShopArtikel.EANCodes.EAN = new AI_IShopArtikelEAN[uiBis - uiVon + 1];
								int iCountEAN = 0;
								for(int iGroessen = 1; iGroessen <= iMaxGroesse; iGroessen++)
								{
									if(iGroessen >= uiVon && iGroessen <= uiBis)
									{
										AI_IShopArtikel.EANCodes.EAN[iCountEAN] = new AI_IShopArtikelEAN();
										AI_IShopArtikel.EANCodes.EAN[iCountEAN].GrIndex = iGroessen.ToString();
										if(bItEANs && iGroessen >= uiVon && iGroessen <= uiBis)
										{
											AI_IShopArtikel.EANCodes.EAN[iCountEAN].EAN = strEANs[iCountEAN].TrimEnd();
										}
										else
										{
											AI_IShopArtikel.EANCodes.EAN[iCountEAN].EAN = "";
										}
										iCountEAN++;
									}	//if(iGroessen >= uiVon && iGroessen <= uiBis)
								}	//for(int iGroessen = 1; iGroessen <= iMaxGroesse; iGroessen++)
								AI_IShopArtikel.ASINCodes = new AI_IShopArtikelASINCodes();
								string[] strASINs = Artikel.getASIN_Codes();
								bool bItASINs = false;
								// ASIN codes follow the same rule as EAN codes: all are taken or
								// all are written empty.
								if(strASINs.Length == uiBis - uiVon + 1)
								{
									bItASINs = true;
								}
								AI_IShopArtikel.ASINCodes.ASIN = new AI_IShopArtikelASIN[uiBis - uiVon + 1];
								int iCountASIN = 0;
								for(int iGroessen = 1; iGroessen <= iMaxGroesse; iGroessen++)
								{
									if(iGroessen >= uiVon && iGroessen <= uiBis)
									{
										AI_IShopArtikel.ASINCodes.ASIN[iCountASIN] = new AI_IShopArtikelASIN();
										AI_IShopArtikel.ASINCodes.ASIN[iCountASIN].GrIndex = iGroessen.ToString();
										if(bItASINs && iGroessen >= uiVon && iGroessen <= uiBis)
										{
											AI_IShopArtikel.ASINCodes.ASIN[iCountASIN].ASIN = strASINs[iCountASIN].TrimEnd();
										}
										else
										{
											AI_IShopArtikel.ASINCodes.ASIN[iCountASIN].ASIN = "";
										}
										iCountASIN++;
									}	//if(iGroessen >= uiVon && iGroessen <= uiBis)
								}	//for(int iGroessen = 1; iGroessen <= iMaxGroesse; iGroessen++)
								// Stage 22 covers the reach values.
								iFStatus = 22000000 + iRunError;
								// Reichweiten
								AI_IShopArtikel.Reichweiten = new AI_IShopArtikelReichweiten();
								// One value per size slot, indexed by size minus 1.
								int[] iGroeßenWertigkeiten = Artikel.getGroeLaengen();
								// nur übertragen, wenn mindestens ein Wert abweicht
								bool bEsGibtUebertragbareReichweiten = false;
								// Reach values are sent only when at least one size differs from
								// the default of 1. An article with all sizes at 1 gets an empty
								// Reichweiten element.
								for (int i = (int)uiVon; i <= (int)uiBis; i++)
								{
									if (iGroeßenWertigkeiten[i - 1] != 1)
									{
										bEsGibtUebertragbareReichweiten = true;
										break;
									}
								}
								if (bEsGibtUebertragbareReichweiten == true)
								{
									AI_IShopArtikel.Reichweiten.Reichweite = new AI_IShopArtikelReichweite[uiBis - uiVon + 1];
									// i walks all size slots while tmpI2 counts only those inside
									// the range.
									for (int i = 1, tmpI2 = 0; i <= iMaxGroesse; i++)
									{
										if (i >= (int)uiVon && i <= (int)uiBis)
										{
											AI_IShopArtikel.Reichweiten.Reichweite[tmpI2] = new AI_IShopArtikelReichweite();
											AI_IShopArtikel.Reichweiten.Reichweite[tmpI2].GrIndex = i.ToString();
											AI_IShopArtikel.Reichweiten.Reichweite[tmpI2].Reichweite = iGroeßenWertigkeiten[i - 1].ToString();
											tmpI2++;
										}
									}
								}
								// Stage 23 covers the model family.
								iFStatus = 23000000 + iRunError;
								// Modelle
								AI_IShopArtikel.Modelle = new AI_IShopArtikelModelle();
								// Model data is read only for articles with a base article set.
								if(Artikel.getGrundArt().TrimEnd().Length > 0)
								{
									// Model family lookups use their own ISHOPART handle, so these
									// seeks do not move the handle used for cross-selling checks.
									using(DBDatei DbDateiIShopArtikel2 = new DBDatei("ISHOPART"))
									{
										if (DbDateiIShopArtikel2.isValid() && DbDateiIShopArtikel2.select("ISHOPART") == DBDatei.SUCCESS)
										{
											ArrayList ModellFamilieArray = new ArrayList();
											// getModellFamilieBestand fills the list, and a result
											// of at least 1 is required before any model data is
											// written.
											if (Artikel.getModellFamilieBestand(ModellFamilieArray) >= 1)
											{
												// The model's HerstellerNr is the untrimmed supplier
												// number.
												AI_IShopArtikel.Modelle.HerstellerNr = Artikel.getLieferant();
												AI_IShopArtikel.Modelle.Modellname = Artikel.getGrundArt().TrimEnd();
												//nur prüfen, nicht zählen, da der Eintrag für den vorliegenden Artikel darin enthalten ist
												int iModellCount = 0;
												// The first pass only counts, to size the array. The
												// second pass fills it, so both conditions must stay
												// identical. The current article is excluded, and so
												// are family members that are not active in this
												// shop.
												for (int i = 0; i < ModellFamilieArray.Count; i++)
												{
													AI_Artikel.STRUCT_Modellfamilie tmpModellfamilie = (AI_Artikel.STRUCT_Modellfamilie)ModellFamilieArray[i];
													if (!(tmpModellfamilie.strIArtNr == Artikel.getIArtNr()) &&
														DbDateiIShopArtikel2.HISSeek(tmpModellfamilie.strIArtNr + strAktIShopNr) == DBDatei.SUCCESS &&
														DbDateiIShopArtikel2.GetBool("AKTIV"))
													{
														iModellCount++;
													}
												}
												AI_IShopArtikel.Modelle.Modell = new AI_IShopArtikelModell[iModellCount];
												iModellCount = 0;
												for (int i = 0; i < ModellFamilieArray.Count; i++)
												{
													AI_Artikel.STRUCT_Modellfamilie tmpModellfamilie = (AI_Artikel.STRUCT_Modellfamilie)ModellFamilieArray[i];
													if (!(tmpModellfamilie.strIArtNr == Artikel.getIArtNr()) &&
														DbDateiIShopArtikel2.HISSeek(tmpModellfamilie.strIArtNr + strAktIShopNr) == DBDatei.SUCCESS &&
														DbDateiIShopArtikel2.GetBool("AKTIV"))
													{
														AI_IShopArtikel.Modelle.Modell[iModellCount] = new AI_IShopArtikelModell();
														AI_IShopArtikel.Modelle.Modell[iModellCount].BildNr = tmpModellfamilie.strIArtNr;
														AI_IShopArtikel.Modelle.Modell[iModellCount].FabrikartikelNr = tmpModellfamilie.strFabArtNr.TrimEnd();
														AI_IShopArtikel.Modelle.Modell[iModellCount].ArtikelNr = getArtikelNrMitMaske4Export(tmpModellfamilie.strArtikelNr.Trim());
														iModellCount++;
													}
												}
											}
										}
										if (DbDateiIShopArtikel2.isValid())
										{
											DbDateiIShopArtikel2.close();
										}
									}	//using(DBDatei DbDateiIShopArtikel2 = new DBDatei("ISHOPART"))
								}
								// Stage 24, then 25 and 26, cover the three cross-selling lists.
								iFStatus = 24000000 + iRunError;
								// Cross Selling
								AI_IShopArtikel.CrossSelling = new AI_IShopArtikelCrossSelling();
								List<AI_IShopArtikelCrossSellingArtikel> listCrossSelling = new List<AI_IShopArtikelCrossSellingArtikel>();
								// These tests seek DbDateiIShopArtikel and DbDateiArtikel, the two
								// lookup handles, so the driving cursor stays where it is.
								if (DBDateiIShopCS.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									int iIndex = 1;
									while (!DBDateiIShopCS.eof() && DBDateiIShopCS.GetStr("IARTNR") == strIArtNr && DBDateiIShopCS.GetStr("ISHOPNR") == strAktIShopNr)
									{
										// A cross-selling partner is listed only if it is an
										// active article of this shop and exists in ARTIKEL. Index
										// numbers count only the partners that are listed.
										if (DbDateiIShopArtikel.HISSeek(DBDateiIShopCS.GetStr("CS_IARTNR") + strAktIShopNr) == DBDatei.SUCCESS &&
											DbDateiIShopArtikel.GetBool("Aktiv") &&
											DbDateiArtikel.HISSeek(DBDateiIShopCS.GetStr("CS_IARTNR")) == DBDatei.SUCCESS)
										{
											AI_IShopArtikelCrossSellingArtikel AI_IShopArtikelCrossSellingArtikel = new AI_IShopArtikelCrossSellingArtikel();
											AI_IShopArtikelCrossSellingArtikel.Index = Convert.ToString(iIndex++);
											AI_IShopArtikelCrossSellingArtikel.BildNr = DBDateiIShopCS.GetStr("CS_IARTNR");
											AI_IShopArtikelCrossSellingArtikel.ArtikelNr = getArtikelNrMitMaske4Export(DbDateiArtikel.GetTrim("ARTIKEL_NR"));
											AI_IShopArtikelCrossSellingArtikel.FabrikartikelNr = DbDateiArtikel.GetTrim("LIEF_NR");
											listCrossSelling.Add(AI_IShopArtikelCrossSellingArtikel);
										}
										DBDateiIShopCS.HISSkip();
									}	//while(!DBDateiIShopCS.eof() && ...)
									// The partner array exists only when the seek found rows;
									// otherwise CrossSelling is an empty container.
									AI_IShopArtikel.CrossSelling.CSArtikel = new AI_IShopArtikelCrossSellingArtikel[listCrossSelling.Count];
									for (int i = 0; i < listCrossSelling.Count; i++)
									{
										AI_IShopArtikel.CrossSelling.CSArtikel[i] = listCrossSelling[i];
									}
								}
								iFStatus = 25000000 + iRunError;
								// Cross Selling2
								AI_IShopArtikel.CrossSelling2 = new AI_IShopArtikelCrossSelling();
								List<AI_IShopArtikelCrossSellingArtikel> listCrossSelling2 = new List<AI_IShopArtikelCrossSellingArtikel>();
								if (DBDateiIShopCS2.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									// Numbering restarts at 1 for each cross-selling list.
									int iIndex = 1;
									while (!DBDateiIShopCS2.eof() && DBDateiIShopCS2.GetStr("IARTNR") == strIArtNr && DBDateiIShopCS2.GetStr("ISHOPNR") == strAktIShopNr)
									{
										if(DbDateiIShopArtikel.HISSeek(DBDateiIShopCS2.GetStr("CS_IARTNR") + strAktIShopNr) == DBDatei.SUCCESS &&
											DbDateiIShopArtikel.GetBool("Aktiv") &&
											DbDateiArtikel.HISSeek(DBDateiIShopCS2.GetStr("CS_IARTNR")) == DBDatei.SUCCESS)
										{
											AI_IShopArtikelCrossSellingArtikel AI_IShopArtikelCrossSellingArtikel = new AI_IShopArtikelCrossSellingArtikel();
											AI_IShopArtikelCrossSellingArtikel.Index = Convert.ToString(iIndex++);
											AI_IShopArtikelCrossSellingArtikel.BildNr = DBDateiIShopCS2.GetStr("CS_IARTNR");
											AI_IShopArtikelCrossSellingArtikel.ArtikelNr = getArtikelNrMitMaske4Export(DbDateiArtikel.GetTrim("ARTIKEL_NR"));
											AI_IShopArtikelCrossSellingArtikel.FabrikartikelNr = DbDateiArtikel.GetTrim("LIEF_NR");
											listCrossSelling2.Add(AI_IShopArtikelCrossSellingArtikel);
										}
										DBDateiIShopCS2.HISSkip();
									}	//while(!DBDateiIShopCS2.eof() && ...)
									AI_IShopArtikel.CrossSelling2.CSArtikel = new AI_IShopArtikelCrossSellingArtikel[listCrossSelling2.Count];
									for (int i = 0; i < listCrossSelling2.Count; i++)
									{
										AI_IShopArtikel.CrossSelling2.CSArtikel[i] = listCrossSelling2[i];
									}
								}
								iFStatus = 26000000 + iRunError;
								// Cross Selling3
								AI_IShopArtikel.CrossSelling3 = new AI_IShopArtikelCrossSelling();
								List<AI_IShopArtikelCrossSellingArtikel> listCrossSelling3 = new List<AI_IShopArtikelCrossSellingArtikel>();
								if (DBDateiIShopCS3.HISSeek(strIArtNr + strAktIShopNr) == DBDatei.SUCCESS)
								{
									int iIndex = 1;
									while (!DBDateiIShopCS3.eof() && DBDateiIShopCS3.GetStr("IARTNR") == strIArtNr &&  DBDateiIShopCS3.GetStr("ISHOPNR") == strAktIShopNr)
									{
										if (DbDateiIShopArtikel.HISSeek(DBDateiIShopCS3.GetStr("CS_IARTNR") + strAktIShopNr) == DBDatei.SUCCESS &&
											DbDateiIShopArtikel.GetBool("Aktiv") &&
											DbDateiArtikel.HISSeek(DBDateiIShopCS3.GetStr("CS_IARTNR")) == DBDatei.SUCCESS)
										{
											AI_IShopArtikelCrossSellingArtikel AI_IShopArtikelCrossSellingArtikel = new AI_IShopArtikelCrossSellingArtikel();
											AI_IShopArtikelCrossSellingArtikel.Index = Convert.ToString(iIndex++);
											AI_IShopArtikelCrossSellingArtikel.BildNr = DBDateiIShopCS3.GetStr("CS_IARTNR");
											AI_IShopArtikelCrossSellingArtikel.ArtikelNr = getArtikelNrMitMaske4Export(DbDateiArtikel.GetTrim("ARTIKEL_NR"));
											AI_IShopArtikelCrossSellingArtikel.FabrikartikelNr = DbDateiArtikel.GetTrim("LIEF_NR");
											listCrossSelling3.Add(AI_IShopArtikelCrossSellingArtikel);
										}
										DBDateiIShopCS3.HISSkip();
									}	//while(!DBDateiIShopCS3.eof() && ...)
									AI_IShopArtikel.CrossSelling3.CSArtikel = new AI_IShopArtikelCrossSellingArtikel[listCrossSelling3.Count];
									for (int i = 0; i < listCrossSelling3.Count; i++)
									{
										AI_IShopArtikel.CrossSelling3.CSArtikel[i] = listCrossSelling3[i];
									}
								}
								iFStatus = 27000000 + iRunError;
								// Stage 29 covers the extended article fields.
								iFStatus = 29000000 + iRunError;
								if (m_Einstellungen.bErweiterterArtikelexport)
								{
									// The extended fields use getWarengruppenNr4Export on the
									// article's own product group, while WarengruppenNr above came
									// from the shop product group through
									// getISWarengruppenNr4Export.
									AI_IShopArtikel.HisWarengruppenNr = getWarengruppenNr4Export(Artikel.getWarGrp().TrimEnd());
									AI_IShopArtikel.HisWarengruppenText = Artikel.getWarGrpBez().TrimEnd();
									AI_IShopArtikel.HisFarbNr = Artikel.getFarbe().ToString();
									AI_IShopArtikel.HisFarbText = Artikel.getFarbeBez().TrimEnd();
									AI_IShopArtikel.HisFarbTextErweitert = Artikel.getFarbTxt().TrimEnd();
									AI_IShopArtikel.HisMaterialNr = Artikel.getMaterial().ToString();
									AI_IShopArtikel.HisMaterialText = Artikel.getMaterialBez().TrimEnd();
									AI_IShopArtikel.HisMaterialTextErweitert = Artikel.getMaterialTxt().TrimEnd();
									AI_IShopArtikel.HisFormNr = Artikel.getForm().ToString();
									AI_IShopArtikel.HisFormText = Artikel.getFormBez().TrimEnd();
									AI_IShopArtikel.HisFormTextErweitert = Artikel.getFormTxt().TrimEnd();
									AI_IShopArtikel.HisSaisonNr = Artikel.getSaison().ToString();
									AI_IShopArtikel.HisSaisonText = Artikel.getSaisonBez().TrimEnd();
									AI_IShopArtikel.HisWeiteNr = Artikel.getWeite().ToString();
									AI_IShopArtikel.HisWeiteText = Artikel.getWeiteBez().TrimEnd();
									AI_IShopArtikel.HisWeiteTextErweitert = Artikel.getWeiteTxt().TrimEnd();
									AI_IShopArtikel.HisZielgruppenNr = Artikel.getZielGrp().TrimEnd();
									AI_IShopArtikel.HisZielgruppenText = Artikel.getZielGrpBez().TrimEnd();
									AI_IShopArtikel.HisBenutzerText1 = Artikel.getBenutzer1().TrimEnd();
									AI_IShopArtikel.HisBenutzerText2 = Artikel.getBenutzer2().TrimEnd();
									AI_IShopArtikel.HisBenutzerText3 = Artikel.getBenutzer3().TrimEnd();
									AI_IShopArtikel.HisBenutzerText4 = Artikel.getBenutzer4().TrimEnd();
									AI_IShopArtikel.HisBenutzerText5 = Artikel.getBenutzer5().TrimEnd();
									AI_IShopArtikel.HisBenutzerText6 = Artikel.getBenutzer6().TrimEnd();
									AI_IShopArtikel.HisBenutzerText7 = Artikel.getBenutzer7().TrimEnd();
									AI_IShopArtikel.HisBenutzerText8 = Artikel.getBenutzer8().TrimEnd();
									AI_IShopArtikel.HisBenutzerText9 = Artikel.getBenutzer9().TrimEnd();
									AI_IShopArtikel.HisBenutzerText10 = Artikel.getBenutzer10().TrimEnd();
									AI_IShopArtikel.HisBenutzerText11 = Artikel.getBenutzer11().TrimEnd();
									AI_IShopArtikel.HisBenutzerText12 = Artikel.getBenutzer12().TrimEnd();
									AI_IShopArtikel.HisBenutzerText13 = Artikel.getBenutzer13().TrimEnd();
									AI_IShopArtikel.HisBenutzerText14 = Artikel.getBenutzer14().TrimEnd();
									AI_IShopArtikel.HisBenutzerText15 = Artikel.getBenutzer15().TrimEnd();
									AI_IShopArtikel.HisSignal1 = Artikel.getKennNr().TrimEnd();
									AI_IShopArtikel.HisSignalText1 = Artikel.getKennNrBez().TrimEnd();
									AI_IShopArtikel.HisSignal2 = Artikel.getSignal1().TrimEnd();
									AI_IShopArtikel.HisSignalText2 = Artikel.getSignal1Bez().TrimEnd();
									AI_IShopArtikel.HisSignal3 = Artikel.getSignal2().TrimEnd();
									AI_IShopArtikel.HisSignalText3 = Artikel.getSignal2Bez().TrimEnd();
									AI_IShopArtikel.HisSignal4 = Artikel.getSignal3().TrimEnd();
									AI_IShopArtikel.HisSignalText4 = Artikel.getSignal3Bez().TrimEnd();
									// A unit number larger than the number of unit texts makes the
									// index throw, and the per-article catch drops the article.
									long itEinheit = Artikel.getEinheit();
									AI_IShopArtikel.HisEinheit = itEinheit.ToString();
									if (itEinheit > 0)
									{
										// The unit number is 1-based into strEinheiten: unit 1
										// reads strEinheiten[0]. Unit 0 gives an empty text.
										AI_IShopArtikel.HisEinheitText = strEinheiten[itEinheit - 1];
									}
									else
									{
										AI_IShopArtikel.HisEinheitText = "";
									}
									AI_IShopArtikel.HisKatalogNr = Artikel.getKatNr().TrimEnd();
									AI_IShopArtikel.HisZusatztext = Artikel.getZusText().Trim();
									// The surcharge is written as 0.00 unless bIstAufschlag is on.
									AI_IShopArtikel.HisIstAufschlag = string.Format("{0:0.00}", m_Einstellungen.bIstAufschlag ? Artikel.getIstAufschlag() : 0);
								}
								// Picture names come in order, and Index is 1-based.
								iFStatus = 30000000 + iRunError;
								// Bilder **********************************************/
								AI_IShopArtikel.Bilder = new AI_IShopArtikelBilder();
								// Picture entries are built only when bBildinfoInXML is on;
								// otherwise Bilder stays an empty container.
								if (m_Einstellungen.bBildinfoInXML)
								{
									List<string> listBildinfos = new List<string>();
									// GetBilderForXML fills the list by ref with the picture names
									// for this IArtNr.
									GetBilderForXML(strIArtNr, ref listBildinfos);
									AI_IShopArtikel.Bilder.Bild = new AI_IShopArtikelBild[listBildinfos.Count];
									for (int i = 1, i2 = 0; i <= listBildinfos.Count; i++)
									{
										AI_IShopArtikel.Bilder.Bild[i2] = new AI_IShopArtikelBild();
										AI_IShopArtikel.Bilder.Bild[i2].Index = i.ToString();
										AI_IShopArtikel.Bilder.Bild[i2].Name = listBildinfos[i2];
										i2++;
									}
								}
								// Stage 31 covers the dates and the origin, tariff, replacement
								// and weight fields.
								iFStatus = 31000000 + iRunError;
								// Erfassungsdatum
								try
								{
									// Any exception while reading or cutting the date leaves the
									// field empty instead of dropping the article.
									string strYYYYMMDD = "";
									DateTime dateTimeTmp = Artikel.getErfDatum();
									// With sorting "QUASAVIK", Benutzer1 in the form dd.mm.yyyy (10
									// characters) becomes yyyymmdd by taking positions 6-9, 3-4
									// and 0-1. Any other length falls back to the entry date.
									if (m_Einstellungen.strSortierung.ToUpper() == "QUASAVIK")
									{
										string strTmp = Artikel.getBenutzer1().TrimEnd();
										if (strTmp.Length == 10)
										{
											strYYYYMMDD = strTmp.Substring(6, 4) + strTmp.Substring(3, 2) + strTmp.Substring(0, 2);
										}
										else
										{
											strYYYYMMDD = string.Format("{0:D04}{1:D02}{2:D02}", dateTimeTmp.Year, dateTimeTmp.Month, dateTimeTmp.Day);
										}
									}
									else
									{
										strYYYYMMDD = string.Format("{0:D04}{1:D02}{2:D02}", dateTimeTmp.Year, dateTimeTmp.Month, dateTimeTmp.Day);
									}
									AI_IShopArtikel.Erfassungsdatum = strYYYYMMDD;
								}
								catch
								{
									AI_IShopArtikel.Erfassungsdatum = "";
								}
								try
								{
									// Dates are written as yyyymmdd with zero padding. A failing
									// getter gives an empty string.
									DateTime dateTimeTmp = Artikel.getErstEinsatzDatum();
									string strYYYYMMDD = string.Format("{0:D04}{1:D02}{2:D02}", dateTimeTmp.Year, dateTimeTmp.Month, dateTimeTmp.Day);
									AI_IShopArtikel.Wareneingang_first = strYYYYMMDD;
								}
								catch
								{
									AI_IShopArtikel.Wareneingang_first = "";
								}
								try
								{
									DateTime dateTimeTmp = Artikel.getEinsatzDatum();
									string strYYYYMMDD = string.Format("{0:D04}{1:D02}{2:D02}", dateTimeTmp.Year, dateTimeTmp.Month, dateTimeTmp.Day);
									AI_IShopArtikel.Wareneingang_last = strYYYYMMDD;
								}
								catch
								{
									AI_IShopArtikel.Wareneingang_last = "";
								}
								// The origin country is also always sent when m_bBrune is set.
								if (m_Einstellungen.bHerkunfslandExport || m_bBrune)
								{
									AI_IShopArtikel.HerkunftslandSpecified = true;
									//Das MDL-Artikel-Feld Herkunftsland kann zwar auch ISO_2-Länder enthalten, wir übermittlen aber immer ISO_3
									AI_IShopArtikel.Herkunftsland = Artikel.getHerkunftlandISO().TrimEnd();
								}
								if (m_Einstellungen.bZolltarifExport || m_bBrune)
								{
									AI_IShopArtikel.ZolltarifnummerSpecified = true;
									AI_IShopArtikel.Zolltarifnummer = Artikel.getZollTarif().TrimEnd();
								}
								// Replacement article and weight follow only their own settings.
								if (m_Einstellungen.bErsatzArtikelExport)
								{
									AI_IShopArtikel.ErsatzArtikelSpecified = true;
									AI_IShopArtikel.ErsatzArtikel = Artikel.getErsatzArt().TrimEnd();
								}
								if (m_Einstellungen.bGewichtExport)
								{
									AI_IShopArtikel.GewichtSpecified = true;
									// Weight uses the "0" format, so it is rounded to a whole
									// number.
									AI_IShopArtikel.Gewicht = string.Format("{0:0}", Artikel.getArtikelgewicht());
								}
								// NOS flag as "1" or "0".
								AI_IShopArtikel.NOS = Artikel.getNOS_Artikel() == true ? "1" : "0";
								// Stage 32 covers the custom properties.
								iFStatus = 32000000 + iRunError;
								AI_IShopArtikel.Custproperties = new AI_IShopArtikelCustProperties();
								// Filled from the ColorMap property and used only in the size
								// title of the TradeX section.
								string strAmazonProdukttyp = "";
								// Properties are keyed by ID, so they come out sorted by ID.
								SortedList<string, AI_IShopArtikelCustProperty> tmpslistAI_IShopArtikelCustDetailsCACHE = new SortedList<string, AI_IShopArtikelCustProperty>();
								AI_IShopArtikelCustProperty AI_IShopArtikelCustDetailsCACHE = null;
								// Properties are requested only when the property export mode is
								// above 0, and are processed only when at least one is returned.
								// The language list passed is null when the shop has no text
								// languages.
								if (m_Einstellungen.iCustPropExport > 0 && Artikel.getAllPropertyPropertiesForIShopExport(out List<AI_Artikel.STRUCT_HISCustExport> listAI_HISCustExport, m_listCustPropExportIDs, bPushCustPropsToTradeXCategories, listShopSprachen) >= 1)
								{
									foreach (AI_Artikel.STRUCT_HISCustExport itAI_HISCustExport in listAI_HISCustExport)
									{
										// The category is derived as soon as the
										// RecommendedBrowseNode ID matches, before and regardless
										// of the filters below.
										if (m_Einstellungen.slistTradeX_SpezialCustPropIDs.ContainsKey("RecommendedBrowseNode") &&
											m_Einstellungen.slistTradeX_SpezialCustPropIDs["RecommendedBrowseNode"] != string.Empty &&
											itAI_HISCustExport.ID == m_Einstellungen.slistTradeX_SpezialCustPropIDs["RecommendedBrowseNode"])
										{
											int iTmpRecommendedBrowseNode = 0;
											int.TryParse(itAI_HISCustExport.strValue1, out iTmpRecommendedBrowseNode);
											// Browse node 500-799 maps to "Clothing" and 800-6999
											// to "Sports". Anything else, including a value that
											// does not parse (which leaves 0), maps to "Shoes".
											if (iTmpRecommendedBrowseNode >= 500 && iTmpRecommendedBrowseNode <= 799)
											{
												AI_IShopArtikel.AmazonCategory = "Clothing";
											}
											else if (iTmpRecommendedBrowseNode >= 800 && iTmpRecommendedBrowseNode <= 6999)
											{
												AI_IShopArtikel.AmazonCategory = "Sports";
											}
											else
											{
												AI_IShopArtikel.AmazonCategory = "Shoes";
											}
											AI_IShopArtikel.AmazonCategorySpecified = true;
										}
										// A property is kept only if three checks pass. It must
										// not be reserved for the m_bDorraTor main menu
										// (unless the Cyvimex article number setting is on). If a
										// TradeX ID is set, it must be in that ID's property list.
										// In modes 3 and 4 it must be in the configured export
										// list.
										if (!m_bDorraTor ||
											m_Einstellungen.bArtikelnummerCyvimex ||
											!m_listDorraTorCustPropIDs.Contains(itAI_HISCustExport.ID))
										{
											if (m_Einstellungen.strTradeX_ID == string.Empty ||
												m_Einstellungen.listTradeX_CustPropIDs.Contains(itAI_HISCustExport.ID))
											{
												if ((m_Einstellungen.iCustPropExport != 3 && m_Einstellungen.iCustPropExport != 4) ||
													m_listCustPropExportIDs.Contains(itAI_HISCustExport.ID))
												{
													// The mapping results start empty and are filled
													// only by getMapping4Export.
													string strMapping_StringValue1 = "";
													string strMapping_StringValue2 = "";
													SortedList<string, string> slistMapping_StringValue2_Sprache2Wert = null;
													string strMapping_StringValueAmazonAttribute = "";
													// The definition's mapping from article attributes
													// is used only when the article itself has neither
													// value set for this property.
													if (itAI_HISCustExport.strValue1.Trim() == string.Empty &&
														itAI_HISCustExport.strValue2.Trim() == string.Empty &&
														slistAI_CustPropertyDefinition.ContainsKey(itAI_HISCustExport.ID))
													{
														slistAI_CustPropertyDefinition[itAI_HISCustExport.ID].getMapping4Export(ref strMapping_StringValue1,
																															   ref strMapping_StringValue2,
																															   ref slistMapping_StringValue2_Sprache2Wert,
																															   ref strMapping_StringValueAmazonAttribute,
																															   Artikel.getWarGrp(),
																															   Artikel.getArt(),
																															   Artikel.getFarbe(),
																															   Artikel.getKennNr(),
																															   Artikel.getSignal1(),
																															   Artikel.getSignal2(),
																															   Artikel.getSignal3(),
																															   Artikel.getForm(),
																															   Artikel.getMarke(),
																															   Artikel.getLieferant(),
																															   Artikel.getBezugNr(),
																															   Artikel.getMaterial(),
																															   Artikel.getPreisKlass(),
																															   Artikel.getSaison(),
																															   Artikel.getWeite(),
																															   Artikel.getZielGrp(),
																															   Artikel.getHerkunftlandISO().TrimEnd(),
																															   strShopSprachen);
													}
													// The product type used in the size title comes from
													// the ColorMap property: first its own second value,
													// otherwise the mapped second value.
													if (m_Einstellungen.slistTradeX_SpezialCustPropIDs.ContainsKey("ColorMap") &&
														m_Einstellungen.slistTradeX_SpezialCustPropIDs["ColorMap"] != string.Empty &&
														itAI_HISCustExport.ID == m_Einstellungen.slistTradeX_SpezialCustPropIDs["ColorMap"])
													{
														if (itAI_HISCustExport.strValue2.Trim() != string.Empty)
														{
															strAmazonProdukttyp = itAI_HISCustExport.strValue2.Trim();
														}
														else if (strMapping_StringValue2.Trim() != string.Empty)
														{
															strAmazonProdukttyp = strMapping_StringValue2.Trim();
														}
													}
													// In modes 2 and 4, properties with no own or mapped
													// value are left out. All other modes export empty
													// properties too.
													if ((m_Einstellungen.iCustPropExport != 2 && m_Einstellungen.iCustPropExport != 4) ||
														(itAI_HISCustExport.strValue1.Trim() != string.Empty ||
														itAI_HISCustExport.strValue2.Trim() != string.Empty ||
														strMapping_StringValue1.Trim() != string.Empty ||
														strMapping_StringValue2.Trim() != string.Empty))
													{
														AI_IShopArtikelCustDetailsCACHE = new AI_IShopArtikelCustProperty();
														AI_IShopArtikelCustDetailsCACHE.ID = itAI_HISCustExport.ID;
														AI_IShopArtikelCustDetailsCACHE.Kurztext = itAI_HISCustExport.strKurzname;
														AI_IShopArtikelCustDetailsCACHE.Text = itAI_HISCustExport.strName;
														// Datatype, Laenge, Dez and MitListe are written as
														// their ToString texts, so MitListe is "True" or
														// "False".
														AI_IShopArtikelCustDetailsCACHE.Datatyp = itAI_HISCustExport.datatype.ToString();
														AI_IShopArtikelCustDetailsCACHE.Laenge = itAI_HISCustExport.iLaenge.ToString();
														AI_IShopArtikelCustDetailsCACHE.Dez = itAI_HISCustExport.iDez.ToString();
														AI_IShopArtikelCustDetailsCACHE.MitListe = itAI_HISCustExport.bMitListe.ToString();
														AI_IShopArtikelCustDetailsCACHE.Value1 = itAI_HISCustExport.strValue1.TrimEnd();
														// An empty own value is filled from the mapping.
														if (AI_IShopArtikelCustDetailsCACHE.Value1.Trim() == string.Empty && strMapping_StringValue1 != string.Empty)
														{
															AI_IShopArtikelCustDetailsCACHE.Value1 = strMapping_StringValue1.TrimEnd();
														}
														// An own Value2 uses the property's language texts.
														// Only without one does a mapped Value2 with the
														// mapping's language texts take over.
														AI_IShopArtikelCustDetailsCACHE.Value2 = itAI_HISCustExport.strValue2.TrimEnd();
														List<AI_IShopArtikelCustPropertyValue2> AI_IShopArtikelCustPropertyValue2CACHE = null;
														if (AI_IShopArtikelCustDetailsCACHE.Value2 != string.Empty)
														{
															if (itAI_HISCustExport.slSpracheToValue2 != null && itAI_HISCustExport.slSpracheToValue2.Count > 0)
															{
																// Language texts are collected only for the shop's
																// languages. strShopSprachen is null when the shop
																// has none, so this loop depends on
																// slSpracheToValue2 being filled only then.
																foreach (string itStrShopSprachen in strShopSprachen)
																{
																	if (itAI_HISCustExport.slSpracheToValue2.ContainsKey(itStrShopSprachen) && itAI_HISCustExport.slSpracheToValue2[itStrShopSprachen].ToString() != string.Empty)
																	{
																		AI_IShopArtikelCustPropertyValue2 AI_IShopArtikelCustPropertyValue2 = new AI_IShopArtikelCustPropertyValue2();
																		AI_IShopArtikelCustPropertyValue2.Sprache = itStrShopSprachen;
																		AI_IShopArtikelCustPropertyValue2.Text = itAI_HISCustExport.slSpracheToValue2[itStrShopSprachen].ToString();
																		if (AI_IShopArtikelCustPropertyValue2CACHE == null)
																		{
																			AI_IShopArtikelCustPropertyValue2CACHE = new List<AI_IShopArtikelCustPropertyValue2>();
																		}
																		AI_IShopArtikelCustPropertyValue2CACHE.Add(AI_IShopArtikelCustPropertyValue2);
																	}
																}
															}
														}
														else if (strMapping_StringValue2 != string.Empty)
														{
															// The mapped Value2 and its language table are used
															// only when the property has no own Value2.
															AI_IShopArtikelCustDetailsCACHE.Value2 = strMapping_StringValue2.TrimEnd();
															if (AI_IShopArtikelCustDetailsCACHE.Value2 != string.Empty &&
																slistMapping_StringValue2_Sprache2Wert != null &&
																slistMapping_StringValue2_Sprache2Wert.Count > 0)
															{
																foreach (string itStrShopSprachen in strShopSprachen)
																{
																	if (slistMapping_StringValue2_Sprache2Wert.ContainsKey(itStrShopSprachen) &&
																		slistMapping_StringValue2_Sprache2Wert[itStrShopSprachen] != string.Empty)
																	{
																		AI_IShopArtikelCustPropertyValue2 AI_IShopArtikelCustPropertyValue2 = new AI_IShopArtikelCustPropertyValue2();
																		AI_IShopArtikelCustPropertyValue2.Sprache = itStrShopSprachen;
																		AI_IShopArtikelCustPropertyValue2.Text = slistMapping_StringValue2_Sprache2Wert[itStrShopSprachen];
																		if (AI_IShopArtikelCustPropertyValue2CACHE == null)
																		{
																			AI_IShopArtikelCustPropertyValue2CACHE = new List<AI_IShopArtikelCustPropertyValue2>();
																		}
																		AI_IShopArtikelCustPropertyValue2CACHE.Add(AI_IShopArtikelCustPropertyValue2);
																	}
																}
															}
														}

														// Values2 is written only when at least one language
														// text was found.
														if (AI_IShopArtikelCustPropertyValue2CACHE != null && AI_IShopArtikelCustPropertyValue2CACHE.Count > 0)
														{
															AI_IShopArtikelCustDetailsCACHE.Values2 = new AI_IShopArtikelCustPropertyValues2();
															AI_IShopArtikelCustDetailsCACHE.Values2.Value2 = AI_IShopArtikelCustPropertyValue2CACHE.ToArray();
															AI_IShopArtikelCustDetailsCACHE.Values2Specified = true;
														}
														if (m_bDorraTor)
														{
															// For list properties, characters are replaced in
															// the second value and its language texts. Other
															// properties have them replaced in the first value.
															if (AI_IShopArtikelCustDetailsCACHE.MitListe == "True")
															{
																AI_IShopArtikelCustDetailsCACHE.Value2 = getExportData_ersetzeSondezeichen(AI_IShopArtikelCustDetailsCACHE.Value2, m_Einstellungen.slistReplaceHTMLChars_CustProperty);
																if (AI_IShopArtikelCustDetailsCACHE.Values2 != null &&
																	AI_IShopArtikelCustDetailsCACHE.Values2.Value2 != null &&
																	AI_IShopArtikelCustDetailsCACHE.Values2.Value2.Length > 0)
																{
																	for (int i = 0; i < AI_IShopArtikelCustDetailsCACHE.Values2.Value2.Length; i++)
																	{
																		AI_IShopArtikelCustDetailsCACHE.Values2.Value2[i].Text = getExportData_ersetzeSondezeichen(AI_IShopArtikelCustDetailsCACHE.Values2.Value2[i].Text, m_Einstellungen.slistReplaceHTMLChars_CustProperty);
																	}
																}
															}
															else
															{
																AI_IShopArtikelCustDetailsCACHE.Value1 = getExportData_ersetzeSondezeichen(AI_IShopArtikelCustDetailsCACHE.Value1, m_Einstellungen.slistReplaceHTMLChars_CustProperty);
															}
														}
														// Keyed by property ID, so the output is sorted by
														// ID. A duplicate ID makes Add throw, and the whole
														// article falls into the per-article catch.
														tmpslistAI_IShopArtikelCustDetailsCACHE.Add(AI_IShopArtikelCustDetailsCACHE.ID, AI_IShopArtikelCustDetailsCACHE);
													}
												}
											}
										}
									}	//foreach (AI_Artikel.STRUCT_HISCustExport itAI_HISCustExport in listAI_HISCustExport)
								}
								// The sorted values are copied in ID order; without properties the
								// array is empty.
								AI_IShopArtikel.Custproperties.CustProperty = new List<AI_IShopArtikelCustProperty>(tmpslistAI_IShopArtikelCustDetailsCACHE.Values).ToArray();
								// Stage 33 covers the sales figures.
								iFStatus = 33000000 + iRunError;
								// Verkäufe **********************************/
								if(m_Einstellungen.iExportVerkauf > 0)
								{
									// The start date is the run start minus
									// iExportVerkauf_AnzahlTage days; with 0 or less,
									// DateTime.MinValue is passed. The result maps a branch key to
									// a size-keyed list of sales values.
									SortedList<string, SortedList<uint, GlobaleFunktionen.VKWerte>> slistVKWerte = GlobaleFunktionen.holeVKWerte(strIArtNr,
																m_Einstellungen.iExportVerkauf,
																ref DbDateiVK,
																ref DbDateiRabattVK,
																m_Einstellungen.iExportVerkauf_AnzahlTage > 0 ? m_dtTimeStampStart.AddDays(-1 * m_Einstellungen.iExportVerkauf_AnzahlTage) : DateTime.MinValue,
																m_Einstellungen.iExportVerkauf_ModusFilialen,
																listVKWerte_Filialen,
																listVKWerte_DispoFilialen);
									int iSlistVKWerte_Count = 0;
									switch (m_Einstellungen.iExportVerkauf)
									{
										// Total mode: one Verkauf entry with the totals of
										// strBestand.
										case GlobaleFunktionen.AI_EXPORTVERKAUF_FILIALE:
											AI_IShopArtikel.Verkauf = new AI_IShopArtikelVerkauf();
											AI_IShopArtikel.VerkaufSpecified = true;
											if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
											{
												AI_IShopArtikel.Ruecknahme = new AI_IShopArtikelRuecknahme();
												AI_IShopArtikel.RuecknahmeSpecified = true;
											}
											// Size key 0 holds the totals over all sizes, read
											// here for the stock branch strBestand.
											if (slistVKWerte.ContainsKey(strBestand) &&
												slistVKWerte[strBestand] != null &&
												slistVKWerte[strBestand].ContainsKey(0) &&
												slistVKWerte[strBestand][0] != null)
											{
												if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
												{
													AI_IShopArtikel.Verkauf.Menge = slistVKWerte[strBestand][0].m_iMengeGesamt_Verkauf;
													AI_IShopArtikel.Verkauf.VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][0].m_dVKist_Verkauf);
													AI_IShopArtikel.Ruecknahme.Menge = slistVKWerte[strBestand][0].m_iMengeGesamt_Ruecknahme;
													AI_IShopArtikel.Ruecknahme.VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][0].m_dVKist_Ruecknahme);
													AI_IShopArtikel.Ruecknahme.GrIndexSpecified = false;
													AI_IShopArtikel.Ruecknahme.GrTxtSpecified = false;
												}
												else
												{
													AI_IShopArtikel.Verkauf.Menge = slistVKWerte[strBestand][0].m_iMengeGesamt;
													AI_IShopArtikel.Verkauf.VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][0].m_dVKist);
												}
												AI_IShopArtikel.Verkauf.GrIndexSpecified = false;
												AI_IShopArtikel.Verkauf.GrTxtSpecified = false;
											}
											break;
										// Per-size mode: one entry per size of strBestand.
										case GlobaleFunktionen.AI_EXPORTVERKAUF_GROESSE:
											AI_IShopArtikel.Verkaeufe = new AI_IShopArtikelVerkaeufe();
											AI_IShopArtikel.VerkaeufeSpecified = true;
											if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
											{
												AI_IShopArtikel.Ruecknahmen = new AI_IShopArtikelRuecknahmen();
												AI_IShopArtikel.RuecknahmenSpecified = true;
											}
											if (slistVKWerte.ContainsKey(strBestand) &&
												slistVKWerte[strBestand] != null)
											{
												// One entry per size in the article's range, whether
												// or not sales exist.
												AI_IShopArtikel.Verkaeufe.Verkauf = new AI_IShopArtikelVerkauf[uiBis - uiVon + 1];
												if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
												{
													AI_IShopArtikel.Ruecknahmen.Ruecknahme = new AI_IShopArtikelRuecknahme[uiBis - uiVon + 1];
												}
												for (uint ui = uiVon; ui <= uiBis; ui++)
												{
													AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon] = new AI_IShopArtikelVerkauf();
													AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon].GrIndex = ui.ToString();

													if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
													{
														AI_IShopArtikel.Ruecknahmen.Ruecknahme[ui - uiVon] = new AI_IShopArtikelRuecknahme();
														AI_IShopArtikel.Ruecknahmen.Ruecknahme[ui - uiVon].GrIndex = ui.ToString();
													}
													// Sizes without sales keep an entry with only
													// GrIndex set.
													if (slistVKWerte[strBestand].ContainsKey(ui))
													{
														if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
														{
															AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon].Menge = slistVKWerte[strBestand][ui].m_iMengeGesamt_Verkauf;
															AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon].VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][ui].m_dVKist_Verkauf);
															AI_IShopArtikel.Ruecknahmen.Ruecknahme[ui - uiVon].Menge = slistVKWerte[strBestand][ui].m_iMengeGesamt_Ruecknahme;
															AI_IShopArtikel.Ruecknahmen.Ruecknahme[ui - uiVon].VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][ui].m_dVKist_Ruecknahme);
														}
														else
														{
															AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon].Menge = slistVKWerte[strBestand][ui].m_iMengeGesamt;
															AI_IShopArtikel.Verkaeufe.Verkauf[ui - uiVon].VKist = string.Format("{0:0.00}", slistVKWerte[strBestand][ui].m_dVKist);
														}
													}
												}	//for (uint ui = uiVon; ui <= uiBis; ui++)
											}	//if (slistVKWerte.ContainsKey(strBestand) && ...)
											break;
										// Branch and size mode: one block per branch found, each
										// listing every size.
										case GlobaleFunktionen.AI_EXPORTVERKAUF_FILIALE_GROESSE:
											AI_IShopArtikel.VerkaeufeFilialen = new AI_IShopArtikelVerkaeufeFilialen();
											// One entry per branch found in the sales figures,
											// each with all sizes of the range.
											AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale = new AI_IShopArtikelVerkaufFiliale[slistVKWerte.Count];
											AI_IShopArtikel.VerkaeufeFilialenSpecified = true;
											if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
											{
												AI_IShopArtikel.RuecknahmenFilialen = new AI_IShopArtikelRuecknahmenFilialen();
												AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale = new AI_IShopArtikelRuecknahmeFiliale[slistVKWerte.Count];
												AI_IShopArtikel.RuecknahmenFilialenSpecified = true;
											}
											foreach (KeyValuePair<string, SortedList<uint, GlobaleFunktionen.VKWerte>> itSlistVKWerte in slistVKWerte)
											{
												AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count] = new AI_IShopArtikelVerkaufFiliale();
												AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Filiale = itSlistVKWerte.Key;
												if (!slistAI_Filiale_BezugNr.ContainsKey(itSlistVKWerte.Key))
												{
													if (HauptFilialeObj.load(itSlistVKWerte.Key))
													{
														slistAI_Filiale_BezugNr.Add(itSlistVKWerte.Key, HauptFilialeObj.getILN().Trim());
													}
													else
													{
														slistAI_Filiale_BezugNr.Add(itSlistVKWerte.Key, "");
													}
												}
												AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].GLN = slistAI_Filiale_BezugNr[itSlistVKWerte.Key];
												AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf = new AI_IShopArtikelVerkauf[uiBis - uiVon + 1];
												if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
												{
													AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count] = new AI_IShopArtikelRuecknahmeFiliale();
													AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Filiale = itSlistVKWerte.Key;
													AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].GLN = slistAI_Filiale_BezugNr[itSlistVKWerte.Key];
													AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Ruecknahme = new AI_IShopArtikelRuecknahme[uiBis - uiVon + 1];
												}
												for (uint ui = uiVon; ui <= uiBis; ui++)
												{
													AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon] = new AI_IShopArtikelVerkauf();
													AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon].GrIndex = ui.ToString();
													if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
													{
														AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Ruecknahme[ui - uiVon] = new AI_IShopArtikelRuecknahme();
														AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Ruecknahme[ui - uiVon].GrIndex = ui.ToString();
													}

													if (itSlistVKWerte.Value.ContainsKey(ui))
													{
														if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
														{
															AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon].Menge = itSlistVKWerte.Value[ui].m_iMengeGesamt_Verkauf;
															AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[ui].m_dVKist_Verkauf);
															AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Ruecknahme[ui - uiVon].Menge = itSlistVKWerte.Value[ui].m_iMengeGesamt_Ruecknahme;
															AI_IShopArtikel.RuecknahmenFilialen.RuecknahmeFiliale[iSlistVKWerte_Count].Ruecknahme[ui - uiVon].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[ui].m_dVKist_Ruecknahme);
														}
														else
														{
															AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon].Menge = itSlistVKWerte.Value[ui].m_iMengeGesamt;
															AI_IShopArtikel.VerkaeufeFilialen.VerkaufFiliale[iSlistVKWerte_Count].Verkauf[ui - uiVon].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[ui].m_dVKist);
														}
													}
												}	//for (uint ui = uiVon; ui <= uiBis; ui++)
												iSlistVKWerte_Count++;
											}
											break;
										// Branch total mode: one entry per branch, marked with
										// branch and GLN.
										case GlobaleFunktionen.AI_EXPORTVERKAUF_FILIALE_GESAMT:
											AI_IShopArtikel.Verkaeufe = new AI_IShopArtikelVerkaeufe();
											// One entry per branch, carrying only the totals.
											AI_IShopArtikel.Verkaeufe.Verkauf = new AI_IShopArtikelVerkauf[slistVKWerte.Count];
											AI_IShopArtikel.VerkaeufeSpecified = true;
											if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
											{
												AI_IShopArtikel.Ruecknahmen = new AI_IShopArtikelRuecknahmen();
												AI_IShopArtikel.Ruecknahmen.Ruecknahme = new AI_IShopArtikelRuecknahme[slistVKWerte.Count];
												AI_IShopArtikel.RuecknahmenSpecified = true;
											}
											foreach (KeyValuePair<string, SortedList<uint, GlobaleFunktionen.VKWerte>> itSlistVKWerte in slistVKWerte)
											{
												AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count] = new AI_IShopArtikelVerkauf();
												AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].Filiale = itSlistVKWerte.Key;
												if (!slistAI_Filiale_BezugNr.ContainsKey(itSlistVKWerte.Key))
												{
													if (HauptFilialeObj.load(itSlistVKWerte.Key))
													{
														slistAI_Filiale_BezugNr.Add(itSlistVKWerte.Key, HauptFilialeObj.getILN().Trim());
													}
													else
													{
														slistAI_Filiale_BezugNr.Add(itSlistVKWerte.Key, "");
													}
												}
												AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].GLN = slistAI_Filiale_BezugNr[itSlistVKWerte.Key];
												AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].FilialeSpecified = true;
												AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].GLNSpecified = true;
												if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
												{
													AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count] = new AI_IShopArtikelRuecknahme();
													AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].Filiale = itSlistVKWerte.Key;
													AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].GLN = slistAI_Filiale_BezugNr[itSlistVKWerte.Key];
													AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].FilialeSpecified = true;
													AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].GLNSpecified = true;
												}
												// Each branch reports only its totals under size key
												// 0.
												if (itSlistVKWerte.Value.ContainsKey(0))
												{
													if (m_Einstellungen.bExportVerkauf_VerkaufRuecknahmeGetrennt)
													{
														AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].Menge = itSlistVKWerte.Value[0].m_iMengeGesamt_Verkauf;
														AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[0].m_dVKist_Verkauf);
														AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].Menge = itSlistVKWerte.Value[0].m_iMengeGesamt_Ruecknahme;
														AI_IShopArtikel.Ruecknahmen.Ruecknahme[iSlistVKWerte_Count].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[0].m_dVKist_Ruecknahme);
													}
													else
													{
														AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].Menge = itSlistVKWerte.Value[0].m_iMengeGesamt;
														AI_IShopArtikel.Verkaeufe.Verkauf[iSlistVKWerte_Count].VKist = string.Format("{0:0.00}", itSlistVKWerte.Value[0].m_dVKist);
													}
												}
												iSlistVKWerte_Count++;
											}
											break;
									}	//switch (m_Einstellungen.iExportVerkauf)
								}
								if (m_Einstellungen.strTradeX_ID != string.Empty)
								{
									// Brand name for titles. It tries the brand, then the
									// manufacturer, then the supplier; for each it takes Name3,
									// otherwise Name1.
									string strTradeX_Brand = "";
									// MarkenNr is compared with string.Empty, so only an empty
									// value skips the brand lookup.
									if (AI_IShopArtikel.MarkenNr != string.Empty)
									{
										using (AI_Lieferant Marke = AI_Lieferant.getObject(AI_IShopArtikel.MarkenNr))
										{
											if (Marke.istGueltig())
											{
												strTradeX_Brand = Marke.getName3().Trim();
												if(strTradeX_Brand == string.Empty)
												{
													strTradeX_Brand = Marke.getName1().Trim();
												}
											}
										}	//using(AI_Lieferant Marke = AI_Lieferant.getObject(AI_IShopArtikel.MarkenNr))
									}
									if (strTradeX_Brand == string.Empty && AI_IShopArtikel.HerstellerNr != string.Empty)
									{
										using (AI_Lieferant Hersteller = AI_Lieferant.getObject(AI_IShopArtikel.HerstellerNr))
										{
											if (Hersteller.istGueltig())
											{
												strTradeX_Brand = Hersteller.getName3().Trim();
												if(strTradeX_Brand == string.Empty)
												{
													strTradeX_Brand = Hersteller.getName1().Trim();
												}
											}
										}	//using(AI_Lieferant Hersteller = AI_Lieferant.getObject(AI_IShopArtikel.HerstellerNr))
									}
									if (strTradeX_Brand == string.Empty && AI_IShopArtikel.LieferantenNr != string.Empty)
									{
										using (AI_Lieferant Bezugsquelle = AI_Lieferant.getObject(AI_IShopArtikel.LieferantenNr))
										{
											if (Bezugsquelle.istGueltig())
											{
												strTradeX_Brand = Bezugsquelle.getName3().Trim();
												if(strTradeX_Brand == string.Empty)
												{
													strTradeX_Brand = Bezugsquelle.getName1().Trim();
												}
											}
										}	//using(AI_Lieferant Bezugsquelle = AI_Lieferant.getObject(AI_IShopArtikel.LieferantenNr))
									}
									// Color for the size title: the color text, otherwise the
									// color name.
									string strTradeX_Color = Artikel.getFarbTxt().Trim();
									if (strTradeX_Color == string.Empty)
									{
										strTradeX_Color = Artikel.getFarbeBez().Trim();
									}
									AI_IShopArtikel.TitelProduktListe = new AI_IShopArtikelTitelProduktListe();
									AI_IShopArtikel.TitelProduktListe.TitelProdukt = new AI_IShopArtikelTitelProdukt[1];
									AI_IShopArtikel.TitelProduktListe.TitelProdukt[0] = new AI_IShopArtikelTitelProdukt();
									AI_IShopArtikel.TitelProduktListe.TitelProdukt[0].Sprache = m_strStandardSprache;
									// For brand "X" and LiefNr "123" the product title is "X 123".
									// An empty brand leaves a leading blank.
									AI_IShopArtikel.TitelProduktListe.TitelProdukt[0].Text = string.Format("{0} {1}", strTradeX_Brand, Artikel.getLiefNr().Trim());
									AI_IShopArtikel.TitelProduktListeSpecified = true;
									AI_IShopArtikel.TitelGroesseListe = new AI_IShopArtikelTitelGroesseListe();
									AI_IShopArtikel.TitelGroesseListe.TitelGroesse = new AI_IShopArtikelTitelGroesse[1];
									AI_IShopArtikel.TitelGroesseListe.TitelGroesse[0] = new AI_IShopArtikelTitelGroesse();
									AI_IShopArtikel.TitelGroesseListe.TitelGroesse[0].Sprache = m_strStandardSprache;
									// The doubled braces produce a literal "{gr}" placeholder in
									// the title, not a format argument.
									AI_IShopArtikel.TitelGroesseListe.TitelGroesse[0].Text = string.Format("{0} {1} Größe {{gr}} {2} ({3})", strTradeX_Brand, Artikel.getLiefNr().Trim(), strAmazonProdukttyp, strTradeX_Color);
									AI_IShopArtikel.TitelGroesseListeSpecified = true;
								}
								// Counted only for articles that complete the full path.
								iArtikelzaehler = iArtikelzaehler + 1;
								listBilderListe.Add(strIArtNr);
								listAI_IShopARTIKEL.Add(AI_IShopArtikel);
							}	//else
						}	//if(Artikel.istGueltig())
					}
					catch (Exception eErr)
					{
						// The article number is built from the status code only when that code is
						// an article stage.
						string strIArtNrInErrorCase = "";
						// Only article-stage codes exceed 999999.
						if (iFStatus > 999999)
						{
							// Recovers the article number from the per-article status code. For
							// example, 13000123 % 1000000 = 123, which pads to "000123". Codes of
							// 999999 or below come from setup stages and carry no article number.
							strIArtNrInErrorCase = (iFStatus % 1000000).ToString().PadLeft(6, '0');
						}
						DBCode.Write_Prot(@"Fehler bei Export eines Artikels! FehlerCode: " + iFStatus.ToString() + (strIArtNrInErrorCase != string.Empty ? " IArtNr: " + strIArtNrInErrorCase : "") + "\r\n" + eErr.ToString(), strDebugDatei, true);
						// The status is reset so a later setup-stage failure is not reported with
						// this article's number. The loop then continues with the HISSkip below; a
						// failed article only loses its own entry.
						iFStatus = 0;
						// Fehler zur Protokolldatei hinzufügen
					}
					// Reached after a finished article and after a caught exception. Every
					// continue path calls HISSkip itself because continue jumps past this line;
					// break leaves without it.
					DbDateiIShopArt.HISSkip();
				}	//while(!DbDateiIShopArt.eof())
				// The deleted-article list exists only in full runs with a TradeX ID. An empty
				// list still produces an empty GeloeschteArtikel element.
				if (bListeGeloeschteArtikel)
				{
					Export.GeloeschteArtikelSpecified = true;
					Export.GeloeschteArtikel = new AI_IShopGeloeschteArtikel();
					if (listGeloeschteArtikel.Count > 0)
					{
						Export.GeloeschteArtikel.Artikel = new AI_IShopDelArtikel[listGeloeschteArtikel.Count];
						for (int i = 0; i < listGeloeschteArtikel.Count; i++)
						{
							Export.GeloeschteArtikel.Artikel[i] = listGeloeschteArtikel[i];
						}
					}
				}
				// The update counts are written only with a TradeX ID.
				if (m_Einstellungen.strTradeX_ID != string.Empty)
				{
					if(bListeGeaenderteArtikel)
					{
						foreach (AI_IShopArtikel itAI_IShopArtikel in listAI_IShopARTIKEL)
						{
							// Counts of articles flagged for each update type. Without the change
							// lists, every exported article counts for all three.
							Export.Update_Produktdaten += itAI_IShopArtikel.Produktupdate;
							Export.Update_Preise += itAI_IShopArtikel.Preisupdate;
							Export.Update_Bestand += itAI_IShopArtikel.Bestandsupdate;
						}
					}
					else
					{
						// iArtikelzaehler is a ref parameter that is only increased here, never
						// reset, so these counts include any value the caller passed in.
						Export.Update_Produktdaten = iArtikelzaehler;
						Export.Update_Preise = iArtikelzaehler;
						Export.Update_Bestand = iArtikelzaehler;
					}
				}
				}	//using (AI_Artikel Artikel = new AI_Artikel())
				// Reused for every branch GLN lookup and released once after the loop.
				HauptFilialeObj.Dispose();

				// StammDaten anlegen **********************************************/
				Export.Artikeldaten = new AI_IShopArtikeldaten();
				// The array keeps the order in which articles were read from the file.
				Export.Artikeldaten.Artikel = new AI_IShopArtikel[listAI_IShopARTIKEL.Count];
				for (int i = 0; i < listAI_IShopARTIKEL.Count; i++)
				{
					Export.Artikeldaten.Artikel[i] = listAI_IShopARTIKEL[i];
				}
				// Datenbank-Dateien schließen *************************************/
				if (DbDateiIShopArt.isValid())
				{
					// These closes run only when the loop ends without an exception reaching the
					// outer catch.
					DbDateiIShopArt.close();
				}
				if (DbDateiIShopAka.isValid())
				{
					DbDateiIShopAka.close();
				}
				if (DbDateiIShopAtx.isValid())
				{
					DbDateiIShopAtx.close();
				}
				if (DBDateiIShopFil.isValid())
				{
					DBDateiIShopFil.close();
				}
				if (DBDateiIShopCS.isValid())
				{
					DBDateiIShopCS.close();
				}
				if (DBDateiIShopCS2.isValid())
				{
					DBDateiIShopCS2.close();
				}
				if (DBDateiIShopCS3.isValid())
				{
					DBDateiIShopCS3.close();
				}
				if (DbDateiIShopArtikel.isValid())
				{
					DbDateiIShopArtikel.close();
				}
				if (DbDateiIShopSpe.isValid())
				{
					DbDateiIShopSpe.close();
				}
				if (DbDateiArtikel.isValid())
				{
					DbDateiArtikel.close();
				}
				if (m_bDorraTor)
				{
					// Optional handles are tested for null as well as for validity.
					if (DbDateiORArtikel != null && DbDateiORArtikel.isValid())
					{
						DbDateiORArtikel.close();
					}
				}
				if (m_Einstellungen.iExportVerkauf > 0)
				{
					if (DbDateiVK != null && DbDateiVK.isValid())
					{
						DbDateiVK.close();
					}
					if (DbDateiRabattVK != null && DbDateiRabattVK.isValid())
					{
						DbDateiRabattVK.close();
					}
				}
				if (m_Einstellungen.bAltPreisPAngVExport)
				{
					if (DbDateiVKProtokollOrg != null && DbDateiVKProtokollOrg.isValid())
					{
						DbDateiVKProtokollOrg.close();
					}
					if (DbDateiVKProtokoll != null && DbDateiVKProtokoll.isValid())
					{
						DbDateiVKProtokoll.close();
					}
				}
				if (m_Einstellungen.iBlockFilialbestand == 3 || m_Einstellungen.iBlockFilialbestand == 4)
				{
					if (DbDateiEinkauf != null && DbDateiEinkauf.isValid())
					{
						DbDateiEinkauf.close();
					}
				}

				// From here on the stage codes are small numbers again and mark master-data steps.
				iFStatus = 31;
				// Stammdaten
				Export.Stammdaten = new AI_IShopStammdaten();
				// Manufacturer master data is skipped in stock-only runs, unless m_bDorraTor
				// is set or supplier export for stock updates is enabled.
				if ((iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND) || m_bDorraTor || m_Einstellungen.bUpdateBestand_ExportHersteller)
				{
					iFStatus = 32;
					/* Hersteller */
					Export.Stammdaten.Hersteller = new AI_IShopStammdatenHersteller();
					// The manufacturer list includes every supplier object from getObjList, not
					// only those of exported articles.
					Export.Stammdaten.Hersteller.HerstellerItem = new List<AI_IShopStammdatenHerstellerItem>();
					if (m_Einstellungen.bHerstellerInfosExport)
					{
						Export.Stammdaten.HerstellerInfosSpecified = true;
						Export.Stammdaten.HerstellerInfos = new AI_IShopStammdatenHerstellerInfos();
						Export.Stammdaten.HerstellerInfos.HerstellerInfo = new List<AI_IShopStammdatenHerstellerInfo>();
					}
					foreach (AI_Lieferant itAI_Lieferant in AI_Lieferant.getObjList())
					{
						AI_IShopStammdatenHerstellerItem AI_IShopStammdatenHerstellerItem = new AI_IShopStammdatenHerstellerItem();
						// Name3 is preferred; when it is empty, Name1 is used.
						AI_IShopStammdatenHerstellerItem.Text = itAI_Lieferant.getName3().Trim();
						if (AI_IShopStammdatenHerstellerItem.Text.Length == 0)
						{
							AI_IShopStammdatenHerstellerItem.Text = itAI_Lieferant.getName1().TrimEnd();
						}
						AI_IShopStammdatenHerstellerItem.HerstellerNr = itAI_Lieferant.getNummer().TrimEnd();
						Export.Stammdaten.Hersteller.HerstellerItem.Add(AI_IShopStammdatenHerstellerItem);
						if (m_Einstellungen.bHerstellerInfosExport)
						{
							AI_IShopStammdatenHerstellerInfo slistCSVAllgemein_Lieferant_HSTItem = new AI_IShopStammdatenHerstellerInfo();
							slistCSVAllgemein_Lieferant_HSTItem.Nummer = itAI_Lieferant.getNummer().TrimEnd();
							slistCSVAllgemein_Lieferant_HSTItem.NameIShop = itAI_Lieferant.getName3().Trim();
							if(slistCSVAllgemein_Lieferant_HSTItem.NameIShop.Length == 0)
							{
								slistCSVAllgemein_Lieferant_HSTItem.NameIShop = itAI_Lieferant.getName1().Trim();
							}
							// Full name from Name1 and Name2; surrounding blanks are trimmed when
							// Name2 is empty.
							slistCSVAllgemein_Lieferant_HSTItem.Name = (itAI_Lieferant.getName1().Trim() + " " + itAI_Lieferant.getName2().Trim()).Trim();
							string strStrasse = itAI_Lieferant.getStrasse().Trim();
							string strPLZ = itAI_Lieferant.getPLZ().Trim();
							string strOrt = itAI_Lieferant.getOrt().Trim();
							string strLand = itAI_Lieferant.getLand().Trim();
							// An empty country with a five-digit postcode defaults to "D".
							if(strLand == string.Empty && strPLZ.Length == 5)
							{
								strLand = "D";
							}
							
							string strLandISO_Alpha2 = "";
							string strLandDE = "";
							// When the country is not recognized, neither address form nor the ISO
							// code is written.
							if (AI_Einstellungen.ErmittleLandISO_Alpha2(strLand, out strLandISO_Alpha2, out strLandDE))
							{
								// The one-line address is written only when street, postcode and
								// town are all present. The detailed address is written whenever
								// the country is recognized.
								if (strStrasse != string.Empty && strPLZ != string.Empty && strOrt != string.Empty)
								{
									slistCSVAllgemein_Lieferant_HSTItem.Anschrift = strStrasse + ", " + strPLZ + " " + strOrt + ", " + strLandDE;
								}
								slistCSVAllgemein_Lieferant_HSTItem.AnschriftDetail = new AI_AnschriftDetail();
								slistCSVAllgemein_Lieferant_HSTItem.AnschriftDetail.setAnschrift(strStrasse, strPLZ, strOrt, strLandDE, strLandISO_Alpha2);
								slistCSVAllgemein_Lieferant_HSTItem.Land_ISO3166_A2 = strLandISO_Alpha2;
							}
							slistCSVAllgemein_Lieferant_HSTItem.EMail1 = itAI_Lieferant.getEMail1().Trim();
							slistCSVAllgemein_Lieferant_HSTItem.EMailGPSR = itAI_Lieferant.getPSV_AbwHersteMail().Trim();
							// The economic operator block is written only when a PSV name is set.
							if(itAI_Lieferant.getPSV_Name().Trim() != string.Empty)
							{
								slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur = new AI_EUWirtschaftsakteur();
								slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur.Name = itAI_Lieferant.getPSV_Name().Trim();
								strStrasse = itAI_Lieferant.getPSV_Strasse().Trim();
								strPLZ = itAI_Lieferant.getPSV_Plz().Trim();
								strOrt = itAI_Lieferant.getPSV_Ort().Trim();
								strLand = itAI_Lieferant.getPSV_Land().Trim();
								strLandISO_Alpha2 = "";
								strLandDE = "";
								if(AI_Einstellungen.ErmittleLandISO_Alpha2(strLand, out strLandISO_Alpha2, out strLandDE))
								{
									if (strStrasse != string.Empty && strPLZ != string.Empty && strOrt != string.Empty)
									{
										slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur.Anschrift = strStrasse + ", " + strPLZ + " " + strOrt + ", " + strLandDE;
									}
									slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur.AnschriftDetail = new AI_AnschriftDetail();
									slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur.AnschriftDetail.setAnschrift(strStrasse, strPLZ, strOrt, strLandDE, strLandISO_Alpha2);
								}
								slistCSVAllgemein_Lieferant_HSTItem.EUWirtschaftsakteur.EMail = itAI_Lieferant.getPSV_EMail().Trim();
							}
							Export.Stammdaten.HerstellerInfos.HerstellerInfo.Add(slistCSVAllgemein_Lieferant_HSTItem);
						}	//if (m_Einstellungen.bHerstellerInfosExport)
					}	//foreach (AI_Lieferant itAI_Lieferant in AI_Lieferant.getObjList())
				}
				else
				{
					Export.Stammdaten.HerstellerSpecified = false;
				}

				iFStatus = 33;
				// In CSV mode 2 the field is replaced with a new list on every call, so it holds
				// only this shop's size texts.
				if (m_Einstellungen.iCSVExportAllgemein == 2)
				{
					m_slistCSVAllgemein_ShopGroessen = new SortedList<string, SortedList<string, string[]>>();
				}
				// Size run mapped to supplier mapped to the shop's size texts. Supplier 0 holds
				// the size run's default shop texts.
				SortedList<int, SortedList<int, string[]>> bWGMitKund = new SortedList<int, SortedList<int, string[]>>();
				if (m_Einstellungen.bShopGroessenExport || m_Einstellungen.strTradeX_ID != string.Empty)
				{
					//Größen holen
					using (DBDatei dbDatei_ISHOPGRO = new DBDatei("ISHOPGRO"))
					{
						if (dbDatei_ISHOPGRO.isValid() && dbDatei_ISHOPGRO.select("ISHOPGRO") == DBCode.__r4success)
						{
							// Reads the shop's size texts per size run and supplier. Supplier 0
							// holds the shop's default texts.
							dbDatei_ISHOPGRO.HISSeek(strAktIShopNr);
							while (dbDatei_ISHOPGRO.GetStr("ISHOPNR") == strAktIShopNr && !dbDatei_ISHOPGRO.eof())
							{
								// Records without a size run or supplier are skipped, because
								// Convert.ToInt32 would throw on the empty value.
								if (dbDatei_ISHOPGRO.GetTrim("GGNR") == string.Empty || dbDatei_ISHOPGRO.GetTrim("LIEFNR") == string.Empty)
								{
									dbDatei_ISHOPGRO.HISSkip();
									continue;
								}
								int itGGNR = Convert.ToInt32(dbDatei_ISHOPGRO.GetStr("GGNR"));
								int itLIEFNR = Convert.ToInt32(dbDatei_ISHOPGRO.GetStr("LIEFNR"));
								// Fields GR1 to GRn are read into slots 0 to n-1.
								string[] strShopText = new string[iMaxGroesse];
								for (int tmpI3 = 0; tmpI3 < iMaxGroesse; tmpI3++)
								{
									strShopText[tmpI3] = dbDatei_ISHOPGRO.GetTrim($"GR{tmpI3 + 1}");
								}
								// A record is kept only if at least one size text is filled. A
								// later record for the same size run and supplier replaces the
								// earlier one.
								for (int tmpI3 = 0; tmpI3 < iMaxGroesse; tmpI3++)
								{
									if (strShopText[tmpI3] != string.Empty)
									{
										if (!bWGMitKund.ContainsKey(itGGNR))
										{
											bWGMitKund.Add(itGGNR, new SortedList<int, string[]>());
										}
										if (!bWGMitKund[itGGNR].ContainsKey(itLIEFNR))
										{
											bWGMitKund[itGGNR].Add(itLIEFNR, null);
										}
										bWGMitKund[itGGNR][itLIEFNR] = strShopText;
										break;
									}
								}	//for (int tmpI3 = 0; tmpI3 < iMaxGroesse; tmpI3++)
								dbDatei_ISHOPGRO.HISSkip();
							}	//while(dbDatei_ISHOPGRO.GetStr("ISHOPNR") == strIShopNr && !dbDatei_ISHOPGRO.eof())
						}	//if(dbDatei_ISHOPGRO.isValid() && dbDatei_ISHOPGRO.select("ISHOPGRO") == DBCode.__r4success)
						if (dbDatei_ISHOPGRO.isValid())
						{
							dbDatei_ISHOPGRO.close();
						}
					}	//using(DBDatei dbDatei_ISHOPGRO = new DBDatei("ISHOPGRO"))
				}
				Export.Stammdaten.Groessengaenge = new AI_IShopStammdatenGrossengaenge();
				// Only size runs with a text are exported. Each gets all iMaxGroesse sizes, and
				// empty print and total texts fall back to the size text.
				AI_Groessen[] arrAI_Groessen = AI_Groessen.getObjList();
				List<AI_IShopStammdatenGroessengang> listGroessengaenge = new List<AI_IShopStammdatenGroessengang>();
				for (int i = 0; i < arrAI_Groessen.Length; i++)
				{
					if (arrAI_Groessen[i].getText().TrimEnd().Length >= 1)
					{
						AI_IShopStammdatenGroessengang Groessengang = new AI_IShopStammdatenGroessengang();
						// The size run number is the key into bWGMitKund and, as text, into the
						// CSV field.
						int iGroessengangNr = arrAI_Groessen[i].getNr();
						Groessengang.GroessengangNr = iGroessengangNr.ToString().TrimEnd();
						// CSV mode 2 keeps every shop size text per size run and supplier. Key ""
						// holds the default texts.
						if (m_Einstellungen.iCSVExportAllgemein == 2 && !m_slistCSVAllgemein_ShopGroessen.ContainsKey(Groessengang.GroessengangNr))
						{
							m_slistCSVAllgemein_ShopGroessen.Add(Groessengang.GroessengangNr, new SortedList<string, string[]>());
							m_slistCSVAllgemein_ShopGroessen[Groessengang.GroessengangNr].Add("", new string[iMaxGroesse]);
						}
						Groessengang.GroessengangTxt = arrAI_Groessen[i].getText().TrimEnd();
						Groessengang.Groessen = new AI_IShopStammdatenGroessen();
						Groessengang.Groessen.Groesse = new AI_IShopStammdatenGroesse[iMaxGroesse];
						for (int tmpI2 = 0; tmpI2 < iMaxGroesse; tmpI2++)
						{
							Groessengang.Groessen.Groesse[tmpI2] = new AI_IShopStammdatenGroesse();
							// Size, print and total texts are read with the 1-based size index.
							Groessengang.Groessen.Groesse[tmpI2].Text = arrAI_Groessen[i].getGroesse(tmpI2 + 1).TrimEnd();
							Groessengang.Groessen.Groesse[tmpI2].GrIndex = (tmpI2 + 1).ToString();
							if (arrAI_Groessen[i].getDruckText(tmpI2 + 1).TrimEnd().Length > 0)
							{
								Groessengang.Groessen.Groesse[tmpI2].Drucktext = arrAI_Groessen[i].getDruckText(tmpI2 + 1).TrimEnd();
							}
							else
							{
								Groessengang.Groessen.Groesse[tmpI2].Drucktext = Groessengang.Groessen.Groesse[tmpI2].Text;
							}
							string strGesamtGroessenText = arrAI_Groessen[i].getGesamtGroessenText(tmpI2 + 1).TrimEnd();
							if (strGesamtGroessenText.Length > 0)
							{
								Groessengang.Groessen.Groesse[tmpI2].GesamtGGText = strGesamtGroessenText;
							}
							else
							{
								Groessengang.Groessen.Groesse[tmpI2].GesamtGGText = Groessengang.Groessen.Groesse[tmpI2].Text;
							}
							if (m_Einstellungen.bShopGroessenExport || m_Einstellungen.strTradeX_ID != string.Empty)
							{
								// Shop-Größen
								if (bWGMitKund.ContainsKey(iGroessengangNr) && bWGMitKund[iGroessengangNr].ContainsKey(0) && bWGMitKund[iGroessengangNr][0][tmpI2] != string.Empty)
								{
									// The shop text is the supplier 0 text of this size, or the
									// size text when that is empty or missing.
									Groessengang.Groessen.Groesse[tmpI2].ShopText = bWGMitKund[iGroessengangNr][0][tmpI2];
								}
								else
								{
									Groessengang.Groessen.Groesse[tmpI2].ShopText = Groessengang.Groessen.Groesse[tmpI2].Text;
								}
								Groessengang.Groessen.Groesse[tmpI2].ShopTextSpecified = true;
								if (m_Einstellungen.iCSVExportAllgemein == 2)
								{
									m_slistCSVAllgemein_ShopGroessen[Groessengang.GroessengangNr][""][tmpI2] = Groessengang.Groessen.Groesse[tmpI2].ShopText;
								}
							}
						}	//for(int tmpI2 = 0; tmpI2 < iMaxGroesse; tmpI2++)
						if (m_Einstellungen.bShopGroessenExport || m_Einstellungen.strTradeX_ID != string.Empty)
						{
							//Alle leeren ShopTKunden löschen
							if (bWGMitKund.ContainsKey(iGroessengangNr) && bWGMitKund[iGroessengangNr].ContainsKey(0))
							{
								// Supplier 0 is removed after its texts were used, so ShopGroessen
								// lists only real suppliers.
								bWGMitKund[iGroessengangNr].Remove(0);
							}
							if (bWGMitKund.ContainsKey(iGroessengangNr) && bWGMitKund[iGroessengangNr].Count > 0)
							{
								SortedList<int, string[]> tmpIShopGRO = bWGMitKund[iGroessengangNr];
								Groessengang.ShopGroessen = new AI_IShopStammdatenShopGroessen[tmpIShopGRO.Count];
								int tmpI = 0;
								//* ShopGroessen*******************************/
								foreach (KeyValuePair<int, string[]> BGRObit in tmpIShopGRO)
								{
									AI_IShopStammdatenShopGroessen AI_IShopStammdatenShopGroessen = new AI_IShopStammdatenShopGroessen();
									// The supplier number is zero-padded to m_iLenLiefNr. For
									// example, length 5 turns 42 into "00042".
									AI_IShopStammdatenShopGroessen.HerstellerNr = string.Format(string.Format("{{0:D0{0}}}", m_iLenLiefNr), BGRObit.Key);
									if (m_Einstellungen.iCSVExportAllgemein == 2 && !m_slistCSVAllgemein_ShopGroessen[Groessengang.GroessengangNr].ContainsKey(AI_IShopStammdatenShopGroessen.HerstellerNr))
									{
										m_slistCSVAllgemein_ShopGroessen[Groessengang.GroessengangNr].Add(AI_IShopStammdatenShopGroessen.HerstellerNr, new string[iMaxGroesse]);
									}
									AI_IShopStammdatenShopGroessen.ShopGroesse = new AI_IShopStammdatenShopGroesse[iMaxGroesse];
									for (int tmpI2 = 0; tmpI2 < iMaxGroesse; tmpI2++)
									{
										AI_IShopStammdatenShopGroessen.ShopGroesse[tmpI2] = new AI_IShopStammdatenShopGroesse();
										AI_IShopStammdatenShopGroessen.ShopGroesse[tmpI2].GrIndex = (tmpI2 + 1).ToString();
										// An empty supplier text for a size falls back to the shop
										// text of the size run.
										if (BGRObit.Value[tmpI2] != string.Empty)
										{
											AI_IShopStammdatenShopGroessen.ShopGroesse[tmpI2].Text = BGRObit.Value[tmpI2];
										}
										else
										{
											AI_IShopStammdatenShopGroessen.ShopGroesse[tmpI2].Text = Groessengang.Groessen.Groesse[tmpI2].ShopText;
										}
										if (m_Einstellungen.iCSVExportAllgemein == 2)
										{
											m_slistCSVAllgemein_ShopGroessen[Groessengang.GroessengangNr][AI_IShopStammdatenShopGroessen.HerstellerNr][tmpI2] = AI_IShopStammdatenShopGroessen.ShopGroesse[tmpI2].Text;
										}
									}
									Groessengang.ShopGroessen[tmpI] = AI_IShopStammdatenShopGroessen;
									tmpI++;
								}
							}
						}
						listGroessengaenge.Add(Groessengang);
					}
				}
				Export.Stammdaten.Groessengaenge.Groessengang = new AI_IShopStammdatenGroessengang[listGroessengaenge.Count];
				for (int i = 0; i < listGroessengaenge.Count; i++)
				{
					Export.Stammdaten.Groessengaenge.Groessengang[i] = new AI_IShopStammdatenGroessengang();
					Export.Stammdaten.Groessengaenge.Groessengang[i] = listGroessengaenge[i];
				}

				//ISHOPSEA nicht in XML-Export

				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 34 covers the language master data, which stock-only runs leave out.
					iFStatus = 34;
					/* Sprachen holen */
					Export.Stammdaten.Sprachen = new AI_IShopStammdatenSprachen();
					List<AI_IShopStammdatenSprache> AI_IShopStammdatenSprachen = new List<AI_IShopStammdatenSprache>();
					using (DBDatei dbDatei_SPRACHEN = new DBDatei("SPRACHEN"))
					{
						// SPRACHEN is read in record order without a select call, and the
						// numbering relies on recNo.
						if (dbDatei_SPRACHEN.isValid())
						{
							dbDatei_SPRACHEN.HISTop();
							while (!dbDatei_SPRACHEN.eof())
							{
								if (dbDatei_SPRACHEN.GetTrim("TEXT").Length < 1)
								{
									dbDatei_SPRACHEN.HISSkip();
									continue;
								}
								AI_IShopStammdatenSprache AI_IShopStammdatenSprache = new AI_IShopStammdatenSprache();
								// The language number is the record number minus 1, so record 1
								// becomes "00". Records with empty text are skipped, but the
								// numbering still follows the record number.
								AI_IShopStammdatenSprache.SprachNr = string.Format("{0:D02}", dbDatei_SPRACHEN.recNo() - 1);
								AI_IShopStammdatenSprache.SprachTxt = dbDatei_SPRACHEN.GetTrim("TEXT");
								AI_IShopStammdatenSprache.Code = dbDatei_SPRACHEN.GetTrim("CODE");
								AI_IShopStammdatenSprachen.Add(AI_IShopStammdatenSprache);
								dbDatei_SPRACHEN.HISSkip();
							}
							dbDatei_SPRACHEN.close();
						}
					}	//using (DBDatei dbDatei_SPRACHEN = new DBDatei("SPRACHEN"))
					Export.Stammdaten.Sprachen.Sprache = new AI_IShopStammdatenSprache[AI_IShopStammdatenSprachen.Count];
					for (int i = 0; i < AI_IShopStammdatenSprachen.Count; i++)
					{
						Export.Stammdaten.Sprachen.Sprache[i] = new AI_IShopStammdatenSprache();
						Export.Stammdaten.Sprachen.Sprache[i] = AI_IShopStammdatenSprachen[i];
					}
				}
				else
				{
					Export.Stammdaten.SprachenSpecified = false;
				}

				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 35 covers the product groups.
					iFStatus = 35;
					// Warengruppen
					Export.Stammdaten.Warengruppen = new AI_IShopStammdatenWarengruppen();
					List<AI_IShopStammdatenWarengruppe> AI_IShopStammdatenWarengruppen = new List<AI_IShopStammdatenWarengruppe>();
					using (DBDatei dbDatei_ISHOPWRP = new DBDatei("ISHOPWRP"))
					{
						if (dbDatei_ISHOPWRP.isValid() && dbDatei_ISHOPWRP.select("ISHOPWRP") == DBDatei.SUCCESS)
						{
							dbDatei_ISHOPWRP.HISTop();
							while (!dbDatei_ISHOPWRP.eof())
							{
								List<AI_IShopStammdatenSprachTexte> AI_IShopStammdatenSprachTexte = new List<AI_IShopStammdatenSprachTexte>();
								AI_IShopStammdatenWarengruppe AI_IShopStammdatenWarengruppe = new AI_IShopStammdatenWarengruppe();
								// The raw NUMMER marks the end of the group, while the exported
								// number passes through getISWarengruppenNr4Export.
								string strISHOPWRP_NUMMER = dbDatei_ISHOPWRP.GetStr("NUMMER");
								AI_IShopStammdatenWarengruppe.WarengruppenNr = getISWarengruppenNr4Export(dbDatei_ISHOPWRP.GetStr("NUMMER"));
								// Records with the same NUMMER form one entry with one text per
								// language. The inner loop consumes the whole group, which
								// requires the selected order to keep each NUMMER together.
								while (!dbDatei_ISHOPWRP.eof() && dbDatei_ISHOPWRP.GetStr("NUMMER") == strISHOPWRP_NUMMER)
								{
									AI_IShopStammdatenSprachTexte AI_IShopStammdatenSprachTextsCACHE = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenSprachTextsCACHE.Sprache = dbDatei_ISHOPWRP.GetStr("SPRACHE").TrimEnd();
									AI_IShopStammdatenSprachTextsCACHE.Text = dbDatei_ISHOPWRP.GetStr("TEXT").TrimEnd();
									AI_IShopStammdatenSprachTexte.Add(AI_IShopStammdatenSprachTextsCACHE);
									dbDatei_ISHOPWRP.HISSkip();
								}
								AI_IShopStammdatenWarengruppe.Sprache = new AI_IShopStammdatenSprachTexte[AI_IShopStammdatenSprachTexte.Count];
								for (int i = 0; i < AI_IShopStammdatenSprachTexte.Count; i++)
								{
									AI_IShopStammdatenWarengruppe.Sprache[i] = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenWarengruppe.Sprache[i] = AI_IShopStammdatenSprachTexte[i];
								}
								AI_IShopStammdatenWarengruppen.Add(AI_IShopStammdatenWarengruppe);
							}	//while(!dbDatei_ISHOPWRP.eof())
							Export.Stammdaten.Warengruppen.Warengruppe = new AI_IShopStammdatenWarengruppe[AI_IShopStammdatenWarengruppen.Count];
							for (int i = 0; i < AI_IShopStammdatenWarengruppen.Count; i++)
							{
								Export.Stammdaten.Warengruppen.Warengruppe[i] = new AI_IShopStammdatenWarengruppe();
								Export.Stammdaten.Warengruppen.Warengruppe[i] = AI_IShopStammdatenWarengruppen[i];
							}
						}
						if (dbDatei_ISHOPWRP.isValid())
						{
							dbDatei_ISHOPWRP.close();
						}
					}	//using (DBDatei dbDatei_ISHOPWRP = new DBDatei("ISHOPWRP"))
				}
				else
				{
					Export.Stammdaten.WarengruppenSpecified = false;
				}

				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 36 covers the colors, grouped by NUMMER like the product groups.
					iFStatus = 36;
					// Farben
					Export.Stammdaten.Farben = new AI_IShopStammdatenFarben();
					List<AI_IShopStammdatenFarbe> AI_IShopStammdatenFarben = new List<AI_IShopStammdatenFarbe>();
					using (DBDatei dbDatei_ISHOPFAB = new DBDatei("ISHOPFAB"))
					{
						if (dbDatei_ISHOPFAB.isValid() && dbDatei_ISHOPFAB.select("ISHOPFAB") == DBDatei.SUCCESS)
						{
							dbDatei_ISHOPFAB.HISTop();
							while (!dbDatei_ISHOPFAB.eof())
							{
								List<AI_IShopStammdatenSprachTexte> AI_IShopStammdatenSprachTexte = new List<AI_IShopStammdatenSprachTexte>();
								AI_IShopStammdatenFarbe AI_IShopStammdatenFarbe = new AI_IShopStammdatenFarbe();
								string strISHOPFAB_NUMMER = dbDatei_ISHOPFAB.GetStr("NUMMER");
								// The color number is zero-padded to ISFarbeLen. For example,
								// length 3 turns "7" into "007".
								AI_IShopStammdatenFarbe.FarbNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISFarbeLen), Convert.ToInt32(dbDatei_ISHOPFAB.GetStr("NUMMER")));
								while (!dbDatei_ISHOPFAB.eof() && dbDatei_ISHOPFAB.GetStr("NUMMER") == strISHOPFAB_NUMMER)
								{
									AI_IShopStammdatenSprachTexte AI_IShopStammdatenSprachTextsCACHE = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenSprachTextsCACHE.Sprache = dbDatei_ISHOPFAB.GetStr("SPRACHE").TrimEnd();
									AI_IShopStammdatenSprachTextsCACHE.Text = dbDatei_ISHOPFAB.GetStr("TEXT").TrimEnd();
									AI_IShopStammdatenSprachTexte.Add(AI_IShopStammdatenSprachTextsCACHE);
									dbDatei_ISHOPFAB.HISSkip();
								}
								AI_IShopStammdatenFarbe.Sprache = new AI_IShopStammdatenSprachTexte[AI_IShopStammdatenSprachTexte.Count];
								for (int i = 0; i < AI_IShopStammdatenSprachTexte.Count; i++)
								{
									AI_IShopStammdatenFarbe.Sprache[i] = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenFarbe.Sprache[i] = AI_IShopStammdatenSprachTexte[i];
								}
								AI_IShopStammdatenFarben.Add(AI_IShopStammdatenFarbe);
							}
							Export.Stammdaten.Farben.Farbe = new AI_IShopStammdatenFarbe[AI_IShopStammdatenFarben.Count];
							for (int i = 0; i < AI_IShopStammdatenFarben.Count; i++)
							{
								Export.Stammdaten.Farben.Farbe[i] = new AI_IShopStammdatenFarbe();
								Export.Stammdaten.Farben.Farbe[i] = AI_IShopStammdatenFarben[i];
							}
						}
						if (dbDatei_ISHOPFAB.isValid())
						{
							dbDatei_ISHOPFAB.close();
						}
					}	//using (DBDatei dbDatei_ISHOPFAB = new DBDatei("ISHOPFAB"))
				}
				else
				{
					Export.Stammdaten.FarbenSpecified = false;
				}

				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 37 covers the materials, grouped by NUMMER.
					iFStatus = 37;
					// Materialien
					Export.Stammdaten.Materialien = new AI_IShopStammdatenMaterialien();
					List<AI_IShopStammdatenMaterial> AI_IShopStammdatenMaterialien = new List<AI_IShopStammdatenMaterial>();
					using (DBDatei dbDatei_ISHOPMAT = new DBDatei("ISHOPMAT"))
					{
						if (dbDatei_ISHOPMAT.isValid() && dbDatei_ISHOPMAT.select("ISHOPMAT") == DBDatei.SUCCESS)
						{
							dbDatei_ISHOPMAT.HISTop();
							while (!dbDatei_ISHOPMAT.eof())
							{
								List<AI_IShopStammdatenSprachTexte> AI_IShopStammdatenSprachTexte = new List<AI_IShopStammdatenSprachTexte>();
								AI_IShopStammdatenMaterial AI_IShopStammdatenMaterial = new AI_IShopStammdatenMaterial();
								string strISHOPMAT_NUMMER = dbDatei_ISHOPMAT.GetStr("NUMMER");
								// The material number is zero-padded to ISMaterialLen; a
								// non-numeric NUMMER throws and the outer catch ends the export
								// with 0.
								AI_IShopStammdatenMaterial.MaterialNr = string.Format(string.Format("{{0:D0{0}}}", AI_Einstellungen.ISMaterialLen), Convert.ToInt32(dbDatei_ISHOPMAT.GetStr("NUMMER")));
								while (!dbDatei_ISHOPMAT.eof() && dbDatei_ISHOPMAT.GetStr("NUMMER") == strISHOPMAT_NUMMER)
								{
									AI_IShopStammdatenSprachTexte AI_IShopStammdatenSprachTextsCACHE = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenSprachTextsCACHE.Sprache = dbDatei_ISHOPMAT.GetStr("SPRACHE").TrimEnd();
									AI_IShopStammdatenSprachTextsCACHE.Text = dbDatei_ISHOPMAT.GetStr("TEXT").TrimEnd();
									AI_IShopStammdatenSprachTexte.Add(AI_IShopStammdatenSprachTextsCACHE);
									dbDatei_ISHOPMAT.HISSkip();
								}
								AI_IShopStammdatenMaterial.Sprache = new AI_IShopStammdatenSprachTexte[AI_IShopStammdatenSprachTexte.Count];
								for (int i = 0; i < AI_IShopStammdatenSprachTexte.Count; i++)
								{
									AI_IShopStammdatenMaterial.Sprache[i] = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenMaterial.Sprache[i] = AI_IShopStammdatenSprachTexte[i];
								}
								AI_IShopStammdatenMaterialien.Add(AI_IShopStammdatenMaterial);
							}
							Export.Stammdaten.Materialien.Material = new AI_IShopStammdatenMaterial[AI_IShopStammdatenMaterialien.Count];
							for (int i = 0; i < AI_IShopStammdatenMaterialien.Count; i++)
							{
								Export.Stammdaten.Materialien.Material[i] = new AI_IShopStammdatenMaterial();
								Export.Stammdaten.Materialien.Material[i] = AI_IShopStammdatenMaterialien[i];
							}
						}
						if (dbDatei_ISHOPMAT.isValid())
						{
							dbDatei_ISHOPMAT.close();
						}
					}	//using (DBDatei dbDatei_ISHOPMAT = new DBDatei("ISHOPMAT"))
				}
				else
				{
					Export.Stammdaten.MaterialienSpecified = false;
				}
				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 38 covers the categories.
					iFStatus = 38;
					// Kategorien
					Export.Stammdaten.Kategorien = new AI_IShopStammdatenKategorien();
					List<AI_IShopStammdatenKategorie> AI_IShopStammdatenKategorien = new List<AI_IShopStammdatenKategorie>();
					using (DBDatei dbDatei_ISHOPKAT = new DBDatei("ISHOPKAT"))
					{
						if (dbDatei_ISHOPKAT.isValid() && dbDatei_ISHOPKAT.select("ISHOPKAT") == DBDatei.SUCCESS)
						{
							dbDatei_ISHOPKAT.HISTop();
							while (!dbDatei_ISHOPKAT.eof())
							{
								List<AI_IShopStammdatenSprachTexte> AI_IShopStammdatenSprachTexte = new List<AI_IShopStammdatenSprachTexte>();
								AI_IShopStammdatenKategorie AI_IShopStammdatenKategorie = new AI_IShopStammdatenKategorie();
								AI_IShopStammdatenKategorie.KategorieNr = dbDatei_ISHOPKAT.GetStr("NUMMER");
								// The number is converted before the group is read; a non-numeric
								// NUMMER throws and the outer catch ends the export with 0.
								string strAI_IShopStammdatenKategorie_KategorieNr = String.Format("{0}", Convert.ToInt32(AI_IShopStammdatenKategorie.KategorieNr));
								// An empty parent category is left unspecified. A filled one loses
								// its leading zeros.
								if (m_Einstellungen.bOberKatExport)
								{
									AI_IShopStammdatenKategorie.OberKatNr = dbDatei_ISHOPKAT.GetTrim("OBER_KATNR");
									string strAI_IShopStammdatenKategorie_OberKatNr = "";
									if (AI_IShopStammdatenKategorie.OberKatNr.Length > 0)
									{
										strAI_IShopStammdatenKategorie_OberKatNr = String.Format("{0}", Convert.ToInt32(AI_IShopStammdatenKategorie.OberKatNr));
										AI_IShopStammdatenKategorie.OberKatNrSpecified = true;
									}
									else
									{
										AI_IShopStammdatenKategorie.OberKatNrSpecified = false;
									}
									AI_IShopStammdatenKategorie.OberKatNr = strAI_IShopStammdatenKategorie_OberKatNr;
								}
								// The group is compared against the raw NUMMER. The zero-stripped
								// number is assigned only after the group has been read.
								while (!dbDatei_ISHOPKAT.eof() && dbDatei_ISHOPKAT.GetStr("NUMMER") == AI_IShopStammdatenKategorie.KategorieNr)
								{
									AI_IShopStammdatenSprachTexte AI_IShopStammdatenSprachTextsCACHE = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenSprachTextsCACHE.Sprache = dbDatei_ISHOPKAT.GetStr("SPRACHE").TrimEnd();
									AI_IShopStammdatenSprachTextsCACHE.Text = dbDatei_ISHOPKAT.GetStr("TEXT").TrimEnd();
									AI_IShopStammdatenSprachTexte.Add(AI_IShopStammdatenSprachTextsCACHE);
									dbDatei_ISHOPKAT.HISSkip();
								}
								// The numeric form also matches the category numbers written on
								// the articles.
								AI_IShopStammdatenKategorie.KategorieNr = strAI_IShopStammdatenKategorie_KategorieNr;
								AI_IShopStammdatenKategorie.Sprache = new AI_IShopStammdatenSprachTexte[AI_IShopStammdatenSprachTexte.Count];
								for (int i = 0; i < AI_IShopStammdatenSprachTexte.Count; i++)
								{
									AI_IShopStammdatenKategorie.Sprache[i] = new AI_IShopStammdatenSprachTexte();
									AI_IShopStammdatenKategorie.Sprache[i] = AI_IShopStammdatenSprachTexte[i];
								}
								AI_IShopStammdatenKategorien.Add(AI_IShopStammdatenKategorie);
							}	//while(!dbDatei_ISHOPKAT.eof())
							Export.Stammdaten.Kategorien.Kategorie = new AI_IShopStammdatenKategorie[AI_IShopStammdatenKategorien.Count];
							for (int i = 0; i < AI_IShopStammdatenKategorien.Count; i++)
							{
								Export.Stammdaten.Kategorien.Kategorie[i] = new AI_IShopStammdatenKategorie();
								Export.Stammdaten.Kategorien.Kategorie[i] = AI_IShopStammdatenKategorien[i];
							}
						}
						if (dbDatei_ISHOPKAT.isValid())
						{
							dbDatei_ISHOPKAT.close();
						}
					}	//using (DBDatei dbDatei_ISHOPKAT = new DBDatei("ISHOPKAT"))
				}
				else
				{
					Export.Stammdaten.KategorienSpecified = false;
				}

				// Bildkategorien
				if (iUpdateModus != AI_UPDATEMODUS_BESTANDSEXPORT_UPDATE && iUpdateModus != AI_UPDATEMODUS_KOMPLETTEXPORT_BESTAND)
				{
					// Stage 39 covers the picture categories.
					iFStatus = 39;
					Export.Stammdaten.Bildkategorien = new AI_IShopStammdatenBildkategorien();
					List<AI_IShopStammdatenBildkategorie> AI_IShopStammdatenBildkategorien = new List<AI_IShopStammdatenBildkategorie>();
					using (DBDatei dbDatei_BILDKAT = new DBDatei("BILDKAT"))
					{
						if (dbDatei_BILDKAT.isValid())
						{
							// Records with empty TEXT are skipped, but numbering still follows
							// recNo.
							dbDatei_BILDKAT.HISTop();
							while (!dbDatei_BILDKAT.eof())
							{
								if (dbDatei_BILDKAT.GetTrim("TEXT").Length < 1)
								{
									dbDatei_BILDKAT.HISSkip();
									continue;
								}
								AI_IShopStammdatenBildkategorie AI_IShopStammdatenBildkategorie = new AI_IShopStammdatenBildkategorie();
								// Unlike languages, picture categories use the record number
								// itself, so record 1 becomes "01".
								AI_IShopStammdatenBildkategorie.BildkategorieNr = string.Format("{0:D02}", dbDatei_BILDKAT.recNo());
								AI_IShopStammdatenBildkategorie.Text = dbDatei_BILDKAT.GetTrim("TEXT");
								AI_IShopStammdatenBildkategorien.Add(AI_IShopStammdatenBildkategorie);
								dbDatei_BILDKAT.HISSkip();
							}
							dbDatei_BILDKAT.close();
						}
					}	//using (DBDatei dbDatei_BILDKAT = new DBDatei("BILDKAT"))
					Export.Stammdaten.Bildkategorien.Bildkategorie = new AI_IShopStammdatenBildkategorie[AI_IShopStammdatenBildkategorien.Count];
					for (int i = 0; i < AI_IShopStammdatenBildkategorien.Count; i++)
					{
						Export.Stammdaten.Bildkategorien.Bildkategorie[i] = new AI_IShopStammdatenBildkategorie();
						Export.Stammdaten.Bildkategorien.Bildkategorie[i] = AI_IShopStammdatenBildkategorien[i];
					}
				}
				else
				{
					Export.Stammdaten.BildkategorienSpecified = false;
				}
				if (m_Einstellungen.strTradeX_ID != string.Empty)
				{
					// With a TradeX ID, master data moves to StammdatenMCDLL and the normal
					// Stammdaten element is left out.
					Export.StammdatenMCDLL = Export.Stammdaten;
					Export.StammdatenMCDLLSpecified = true;
					// Null together with the specified flag set to false leaves the element out.
					Export.Stammdaten = null;
					Export.StammdatenSpecified = false;
				}
			}
			catch (Exception eErr)
			{
				// Any exception outside the per-article catch ends up here. The Export object
				// keeps whatever was filled so far, and the result becomes 0.
				DBCode.Write_Prot(eErr.ToString(), strDebugDatei, true);
				iRet = 0;		// Abbruch!
			}
			finally
			{
				// Closing the progress window must not hide the real result, so errors while
				// closing are ignored.
				if(Fenster != null)
				{
					try
					{
						Fenster.Close();
						Fenster.Dispose();
					}
					catch {}
				}
			}
			// Returns 1 when every stage finished and 0 after an exception reached the outer
			// catch.
			return iRet;
		}	//GetExportData
	}	//AI_IShopExport
}
