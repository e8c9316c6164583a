/*
 * Finds articles changed since the last Shopware update, writes per-GLN Sabu CSV files with stock
 * and prices, uploads files by FTP, and writes the Shopware update article list. All four methods
 * read the settings held in m_Einstellungen, so LeseEinstellungen must have filled it first;
 * erzeugeUpdateListeShopware does this itself before it starts. SchreibeSabuCSV names its files
 * with m_strTimeStampStart_yyyyMMddHHmm, so that member must already be set. The change check
 * compares each row's GetAZ value with the stored update stamp and stops at the first source that
 * is newer.
 */
using System;
using System.Xml.Serialization;
using System.Globalization;
using System.Linq;

namespace VelnoVan
{
    public partial class AI_IShopExport : MiroRo.AI_Modell
	{
		/// <summary>
		/// Walks every ARTIKEL record and adds an IARTNR to UpdateArtikelListe as soon as one of
		/// its related tables has a row whose GetAZ value exceeds the stored update stamp. It
		/// returns the list's count, or 0 if any table cannot be opened, so a failed open looks the
		/// same as finding no changes.
		/// </summary>
		public int pruefeAufGeaenderteArtikelFuerSchuheDe(string IShopNr, ref System.Collections.Generic.List<string> UpdateArtikelListe, ref int iAnzahlShopArtikel, ref HISForm.Tools.AI_WaitForm wait)
		{
			// Stock rows whose FILIALE equals this location are skipped in the stock check below.
			string strSumStandort = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();
			// The caller's list is emptied first, so entries from an earlier call never carry over
			// into this result.
			UpdateArtikelListe.Clear();
			string strIArtNr = "";
			// Every GetAZ comparison below tests against this one threshold, read from the
			// configured strUpdateTimeStamp.
			uint uiLastUpdateShopware = 0;
			string strSelFiliale = "";
			string strMandant = "";

			// Datum des letzten Updates für Shopware holen
			uiLastUpdateShopware = GlobaleFunktionen.GetAZWert(m_Einstellungen.strUpdateTimeStamp);
			
			// Shop number leads to branch, and branch leads to Mandant. Convert.ToInt32 throws on
			// a non-numeric IShopNr or branch number, and that exception is not caught here.
			strSelFiliale = MiroRo.DrareFen.AI_DrareFen.getObject(System.Convert.ToInt32(IShopNr)).getFiliale();
			strMandant = MiroRo.Basisdaten.AI_Filiale.getObject(System.Convert.ToInt32(strSelFiliale)).getMandant();

			// These flags decide which of the optional stock tables are consulted in the
			// bUpdateBestaende block.
			bool bVSPBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
			bool bVSPAnforderungenBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersandAnforderung;
			bool bReservierungenBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
			bool bOnlineVerkaufSchuhDEBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineVerkauf;
			bool bWEBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWE;
			bool bWVBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWV;
			bool bAnforderungBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandAnforderungen;
			bool bBlockadeBestaende = MiroRo.Misc.AI_Einstellungen.VirtuellBestandManuell;

			// All lookup tables are opened even when their flag is off. The flags only skip the
			// seeks.
			TaldeVik.DBDatei dbArtikel = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbArtikelText = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbArtikelPreis = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbArtikelBestand = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbArtikelPreisFiliale = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbVKPTemp = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbWEPTemp = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbWVPTemp = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbVSPWVArtikel = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbReservierungenArtikel = new TaldeVik.DBDatei();
			TaldeVik.DBDatei dbAnfResArtikel = new TaldeVik.DBDatei();
			// These two stay null unless their setting is on, so every later use must be guarded
			// by the same condition.
			TaldeVik.DBDatei dbManuellBestellt = null;
			TaldeVik.DBDatei dbLager2BestandArtikelDaten = null;

			// Each open-and-select pair must succeed, otherwise the method returns 0 at once.
			// Tables opened earlier are not closed on that path.
			if (dbArtikel.OpenDatei("ARTIKEL") != TaldeVik.DBCode.__r4success || dbArtikel.select("IARTNR") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbArtikelText.OpenDatei("ART_TXT2") != TaldeVik.DBCode.__r4success || dbArtikelText.select("ART_TXT2") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbArtikelPreis.OpenDatei("MANPRGR") != TaldeVik.DBCode.__r4success || dbArtikelPreis.select("MANPRGR") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbArtikelBestand.OpenDatei("ARTDAT") != TaldeVik.DBCode.__r4success || dbArtikelBestand.select("ARTDAT") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbArtikelPreisFiliale.OpenDatei("FIL_PREI") != TaldeVik.DBCode.__r4success || dbArtikelPreisFiliale.select("FIL_PREI") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbVKPTemp.OpenDatei("VERKTEMP") != TaldeVik.DBCode.__r4success || dbVKPTemp.select("VERKTART") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbWEPTemp.OpenDatei("WE_TEMP") != TaldeVik.DBCode.__r4success || dbWEPTemp.select("WE_TIART") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbWVPTemp.OpenDatei("WV_TEMP") != TaldeVik.DBCode.__r4success || dbWVPTemp.select("WV_TIART") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbVSPWVArtikel.OpenDatei("WV_POS") != TaldeVik.DBCode.__r4success || dbVSPWVArtikel.select("WV_POS") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbReservierungenArtikel.OpenDatei("LAUFDET") != TaldeVik.DBCode.__r4success || dbReservierungenArtikel.select("LAUFDINT") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			if (dbAnfResArtikel.OpenDatei("VSP_BEST") != TaldeVik.DBCode.__r4success || dbAnfResArtikel.select("VSP_BAID") != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			// BLOCKBST is opened only when manual blockade stock is enabled, matching the guard on
			// its seek further down.
			if (bBlockadeBestaende)
			{
				dbManuellBestellt = new TaldeVik.DBDatei();
				if (dbManuellBestellt.OpenDatei("BLOCKBST") != TaldeVik.DBCode.__r4success || dbManuellBestellt.select("BLOCKBST") != TaldeVik.DBCode.__r4success)
				{
					return 0;
				}
			}
			// ART_LAGR is needed only when the export location setting is 2.
			if (m_Einstellungen.iExportLagerort == 2)
			{
				dbLager2BestandArtikelDaten = new TaldeVik.DBDatei();
				if (dbLager2BestandArtikelDaten.OpenDatei("ART_LAGR") != TaldeVik.DBCode.__r4success || dbLager2BestandArtikelDaten.select("ART_LAGR") != TaldeVik.DBCode.__r4success)
				{
					return 0;
				}
			}

			// ARTIKEL is read sequentially from the top, while the other tables are used by
			// HISSeek on the article number.
			dbArtikel.HISTop();
			dbArtikelBestand.HISTop();
			dbArtikelPreis.HISTop();
			dbArtikelPreisFiliale.HISTop();
			dbVKPTemp.HISTop();

			bool bWait = false;
			int step = 1;
			int stepIt = 0;

			// Progress is shown only when a wait form was passed. Math.Max keeps the range at
			// least 1 for an empty table.
			if (wait != null)
			{
				bWait = true;
				step = GlobaleFunktionen.getWaitStep(dbArtikel.recCount());
				wait.setRange(0, System.Math.Max(dbArtikel.recCount(), 1), step);
				wait.Value = wait.Minimum;
			}
			while (!dbArtikel.eof())
			{
				if (bWait)
				{
					GlobaleFunktionen.WaitStepIt(ref wait, step, ref stepIt);
				}
				// Counts every record read, including deleted ones that are skipped next.
				iAnzahlShopArtikel++;
				if (dbArtikel.deleted())
				{
					dbArtikel.HISSkip();
					continue;
				}
				strIArtNr = dbArtikel.GetStr("IARTNR");

				// 31.10.2017: AZ aus Artikelstamm
				if (dbArtikel.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
				{
					// A newer stamp on the master record alone is enough, so no further tables are
					// checked for this article.
					UpdateArtikelListe.Add(strIArtNr);

					dbArtikel.HISSkip();
					continue;
				}

				// Übersetzungen
				if (!UpdateArtikelListe.Contains(strIArtNr))
				{
					// HISSeek positions on the first row with this key, and the loop walks forward
					// while IARTNR still matches. The same seek-then-scan pattern repeats for
					// every source below.
					if (dbArtikelText.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{

						while (!dbArtikelText.eof() && dbArtikelText.GetStr("IARTNR") == strIArtNr)
						{
							if (dbArtikelText.deleted())
							{
								dbArtikelText.HISSkip();
								continue;
							}
							// The first live text row with a newer stamp marks the article, and
							// break stops scanning its remaining rows.
							if (dbArtikelText.GetAZ() > uiLastUpdateShopware)
							{
								UpdateArtikelListe.Add(strIArtNr);
								break;
							}
							dbArtikelText.HISSkip();
						}
					}

					// The marked article moves on to the next ARTIKEL record, because the rest of
					// the checks could only add it again.
					if (UpdateArtikelListe.Contains(strIArtNr))
					{
						dbArtikel.HISSkip();
						continue;
					}
				}

				// Lagerort 2-Bestände
				if (!UpdateArtikelListe.Contains(strIArtNr) && m_Einstellungen.iExportLagerort == 2
					&& dbLager2BestandArtikelDaten.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
				{
					// The seek in the condition above runs only when iExportLagerort is 2, because
					// && short-circuits. This is the only case in which
					// dbLager2BestandArtikelDaten is not null.
					while (!dbLager2BestandArtikelDaten.eof() && dbLager2BestandArtikelDaten.GetStr("IARTNR") == strIArtNr)
					{
						if (dbLager2BestandArtikelDaten.deleted())
						{
							dbLager2BestandArtikelDaten.HISSkip();
							continue;
						}
						if (dbLager2BestandArtikelDaten.GetAZ() > uiLastUpdateShopware)
						{
							UpdateArtikelListe.Add(strIArtNr);
							break;
						}
						dbLager2BestandArtikelDaten.HISSkip();
					}

					if (UpdateArtikelListe.Contains(strIArtNr))
					{
						dbArtikel.HISSkip();
						continue;
					}
				}

				// Price changes count only when price updates are enabled. The branch price table
				// is checked before the Mandant price table.
				if (m_Einstellungen.bUpdatePreise)
				{
					// Filial-Preise
					if (dbArtikelPreisFiliale.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						bool bExportArtikel = false;

						while (!dbArtikelPreisFiliale.eof() && dbArtikelPreisFiliale.GetStr("IARTNR") == strIArtNr)
						{
							if (dbArtikelPreisFiliale.deleted())
							{
								dbArtikelPreisFiliale.HISSkip();
								continue;
							}
							// Only price rows for the shop's own branch are considered. Rows for
							// other branches are passed over without looking at their stamp.
							if (dbArtikelPreisFiliale.GetTrim("FILIALE") == strSelFiliale)
							{
								if (dbArtikelPreisFiliale.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
								{
									UpdateArtikelListe.Add(strIArtNr);
									bExportArtikel = true;

									break;
								}
							}
							dbArtikelPreisFiliale.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// MANPRGR is keyed on Mandant followed by article number. The loop therefore
					// stops as soon as either field no longer matches, for example when the next
					// Mandant begins.
					if (dbArtikelPreis.HISSeek(strMandant + strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						bool bExportArtikel = false;
						while (!dbArtikelPreis.eof() && dbArtikelPreis.GetStr("MANDANT") == strMandant && dbArtikelPreis.GetStr("IARTNR") == strIArtNr)
						{
							if (dbArtikelPreis.deleted())
							{
								dbArtikelPreis.HISSkip();
								continue;
							}
							if (dbArtikelPreis.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbArtikelPreis.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}
				}

				// Each stock source below is checked only when stock updates are enabled, and each
				// one is further gated by its own flag.
				if (m_Einstellungen.bUpdateBestaende)
				{
					// Artikelbestand
					if (dbArtikelBestand.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						bool bExportArtikel = false;
						while (!dbArtikelBestand.eof() && dbArtikelBestand.GetStr("IARTNR") == strIArtNr)
						{
							if (dbArtikelBestand.deleted())
							{
								dbArtikelBestand.HISSkip();
								continue;
							}
							// Rows for the summary location from SumZeiFIL never mark an article,
							// whatever their stamp.
							if (dbArtikelBestand.GetTrim("FILIALE") == strSumStandort)
							{
								dbArtikelBestand.HISSkip();
								continue;
							}
							// Any other branch's stock row with a newer stamp marks the article.
							if (dbArtikelBestand.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbArtikelBestand.HISSkip();
						}
						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// Onlineverkauf der Schuhe.de - Bestand virtuell?
					if (bOnlineVerkaufSchuhDEBestaende && dbVKPTemp.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// VERKTEMP rows are consulted only with bOnlineVerkaufSchuhDEBestaende.
						// The scan pattern is identical to the other sources.
						bool bExportArtikel = false;
						while (!dbVKPTemp.eof() && dbVKPTemp.GetStr("IARTNR") == strIArtNr)
						{
							if (dbVKPTemp.deleted())
							{
								dbVKPTemp.HISSkip();
								continue;
							}
							if (dbVKPTemp.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbVKPTemp.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// VSP Anforderung 
					if ((bVSPAnforderungenBestaende || bAnforderungBestaende) && dbVSPWVArtikel.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// WV_POS is checked when either of two settings is on, VSP requests or
						// general requests.
						bool bExportArtikel = false;
						while (!dbVSPWVArtikel.eof() && dbVSPWVArtikel.GetStr("IARTNR") == strIArtNr)
						{
							if (dbVSPWVArtikel.deleted())
							{
								dbVSPWVArtikel.HISSkip();
								continue;
							}
							if (dbVSPWVArtikel.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbVSPWVArtikel.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// VSP Anforderung bestellt?
					if (bVSPBestaende && dbAnfResArtikel.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// VSP_BEST is gated by bVSPBestaende, not by the request flag used for
						// WV_POS above.
						bool bExportArtikel = false;
						while (!dbAnfResArtikel.eof() && dbAnfResArtikel.GetStr("IARTNR") == strIArtNr)
						{
							if (dbAnfResArtikel.deleted())
							{
								dbAnfResArtikel.HISSkip();
								continue;
							}
							if (dbAnfResArtikel.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbAnfResArtikel.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// Neue Anfrage / Reservierung / Wunschliste
					if (bReservierungenBestaende && dbReservierungenArtikel.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// LAUFDET rows are checked only when reservations count toward virtual
						// stock.
						bool bExportArtikel = false;
						while (!dbReservierungenArtikel.eof() && dbReservierungenArtikel.GetStr("IARTNR") == strIArtNr)
						{
							if (dbReservierungenArtikel.deleted())
							{
								dbReservierungenArtikel.HISSkip();
								continue;
							}
							if (dbReservierungenArtikel.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbReservierungenArtikel.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// Manuelle Bestellung
					if (bBlockadeBestaende && dbManuellBestellt.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// The seek above is guarded by bBlockadeBestaende, the same flag under
						// which dbManuellBestellt was created, so it is never null when reached.
						bool bExportArtikel = false;
						while (!dbManuellBestellt.eof() && dbManuellBestellt.GetStr("IARTNR") == strIArtNr)
						{
							if (dbManuellBestellt.deleted())
							{
								dbManuellBestellt.HISSkip();
								continue;
							}
							if (dbManuellBestellt.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbManuellBestellt.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// WEPTEMP/WETEMP
					if (bWEBestaende && dbWEPTemp.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// WE_TEMP rows are checked only when bWEBestaende is set.
						bool bExportArtikel = false;
						while (!dbWEPTemp.eof() && dbWEPTemp.GetStr("IARTNR") == strIArtNr)
						{
							if (dbWEPTemp.deleted())
							{
								dbWEPTemp.HISSkip();
								continue;
							}
							if (dbWEPTemp.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbWEPTemp.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}

					// WVPTEMP/WVTEMP
					if (bWVBestaende && dbWVPTemp.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
					{
						// WV_TEMP rows are checked only when bWVBestaende is set. This is the last
						// source, so an article not marked here is unchanged.
						bool bExportArtikel = false;
						while (!dbWVPTemp.eof() && dbWVPTemp.GetStr("IARTNR") == strIArtNr)
						{
							if (dbWVPTemp.deleted())
							{
								dbWVPTemp.HISSkip();
								continue;
							}
							if (dbWVPTemp.GetAZ() > uiLastUpdateShopware && !UpdateArtikelListe.Contains(strIArtNr))
							{
								UpdateArtikelListe.Add(strIArtNr);
								bExportArtikel = true;

								break;
							}
							dbWVPTemp.HISSkip();
						}

						if (bExportArtikel)
						{
							dbArtikel.HISSkip();
							continue;
						}
					}
				}
				// This is reached only when no enabled source showed a newer stamp.
				dbArtikel.HISSkip();
			}

			// Datenbanken schließen
			dbArtikel.close();
			// The always-opened tables are closed unconditionally. The two optional ones are
			// closed below only if they were created.
			dbArtikelText.close();
			dbArtikelPreis.close();
			dbArtikelBestand.close();
			dbArtikelPreisFiliale.close();
			dbVKPTemp.close();
			dbWEPTemp.close();
			dbWVPTemp.close();
			dbVSPWVArtikel.close();
			dbReservierungenArtikel.close();
			dbAnfResArtikel.close();

			// The null and isValid checks make this close harmless if the table was never opened.
			if (bBlockadeBestaende && dbManuellBestellt != null && dbManuellBestellt.isValid())
			{
				dbManuellBestellt.close();
			}
			if (m_Einstellungen.iExportLagerort == 2 && dbLager2BestandArtikelDaten != null && dbLager2BestandArtikelDaten.isValid())
			{
				dbLager2BestandArtikelDaten.close();
			}

			// Each IARTNR is added at most once, so the count equals the number of distinct
			// changed articles.
			return UpdateArtikelListe.Count;
		}

		/// <summary>
		/// Erstellt die Exportdateien im Exportformat CSV für die Artikelanlage bei Sabu
		/// </summary>
		/// <param name="strIShopNr">ShopNr für die Konfiguration (verknüpft den ILN)</param>
		/// <param name="Export">Exportdatensatz mit Artikeln und Beständen</param>
		/// <param name="bUpdate">Update-Schalter für weniger Werte in der Datei</param>
		/// <param name="strDebugDatei">Protokolldatei</param>
		/// <param name="strIniDatei">Ini-Datei</param>
		/// <returns>Ergebnis der Ausführung<br />-1 = Export konnte nicht durchgeführt werden</returns>
        public int SchreibeSabuCSV(string strIShopNr, ref AI_IShopDataExport Export, bool bUpdate, string strDebugDatei, string strIniDatei)
        {
			// The result is 1 unless the shop table cannot be opened (-1) or writing throws (-1).
			int iErgebnis = 1;
			#region Standards
			Double dPreis = 0.0;
			#endregion

			// Datenbankdateien
			if (strDebugDatei == string.Empty)
			{
				// With no log file given, one is derived from the shop number.
				strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
			}

			strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

			string exportDatei = "";

			System.Collections.Generic.List<string> vslFilialen = new System.Collections.Generic.List<string>();
			// Collects every FILIALE linked to the shop. The seek finds the first ISHOPF2S row for
			// the shop, and the loop reads rows while the trimmed ISHOPNR still matches.
			using (TaldeVik.DBDatei _DBDatei = new TaldeVik.DBDatei("ISHOPF2S"))
			{
				if (!_DBDatei.isValid() || _DBDatei.select("ISHOPF2S") != TaldeVik.DBDatei.SUCCESS)
                {
					if (_DBDatei.isValid())
						_DBDatei.close();
					// Without the shop-branch table nothing is written and -1 is returned.
					return -1;
                }

				if (_DBDatei.HISSeek(strIShopNr) == TaldeVik.DBDatei.SUCCESS)
                {
					while (!_DBDatei.eof() && _DBDatei.GetTrim("ISHOPNR") == strIShopNr)
					{
						vslFilialen.Add(_DBDatei.GetStr("FILIALE"));

						_DBDatei.HISSkip();
					}
				}

				if (_DBDatei.isValid())
					_DBDatei.close();
			}

			// The minute-precision start stamp becomes part of every file name.
			string strTimestamp = m_strTimeStampStart_yyyyMMddHHmm;
			string strExportTyp = "";
			if (bUpdate)
			{
				strExportTyp = "delta";
			}
			else
			{
				strExportTyp = "full";
			}

			// Maps each distinct GLN to a writer index. Indexes are handed out 0, 1, 2 in the
			// order branches are first seen, and duplicate GLNs reuse the first index.
			System.Collections.Generic.SortedList<string, int> FilialenILN = new System.Collections.Generic.SortedList<string, int>();

			int zaehler = 0;
			foreach (string strFilNr in vslFilialen)
			{
				MiroRo.Basisdaten.AI_Filiale _filiale = MiroRo.Basisdaten.AI_Filiale.getObject(strFilNr);
				// Branches that cannot be resolved, or whose trimmed GLN is not exactly 13
				// characters long, get no output file.
				if (_filiale != null && _filiale.getILN().Trim().Length == 13)
				{
					if (!FilialenILN.ContainsKey(_filiale.getILN()))
					{
						FilialenILN.Add(_filiale.getILN(), zaehler);
						zaehler++;
					}
				}
			}

			try
			{
				// Old exports in the working directory are removed. The pattern has 13 wildcards
				// for the GLN and 12 for the yyyyMMddHHmm stamp, and deletion errors are ignored.
				foreach (string fileName in System.IO.Directory.GetFiles(System.IO.Directory.GetCurrentDirectory(), "full_?????????????_????????????.csv"))
				{
					System.IO.File.Delete(fileName);
				}

				foreach (string fileName in System.IO.Directory.GetFiles(System.IO.Directory.GetCurrentDirectory(), "delta_?????????????_????????????.csv"))
				{
					System.IO.File.Delete(fileName);
				}
			}
			catch (Exception) { }

			// Records every created file name so each one can be passed to BackupXML at the end.
			System.Collections.Generic.List<string> vslFilename = new System.Collections.Generic.List<string>();

			// Export

			try
			{
				// Streams nach ILNs aufbauen
				System.IO.FileStream[] fsStreams = new System.IO.FileStream[FilialenILN.Count];

				// Writer nach ILNs aufbauen
				System.IO.StreamWriter[] swStreamWriter = new System.IO.StreamWriter[FilialenILN.Count];
				// One file per GLN is created in the working directory, named type, GLN and stamp,
				// for example "delta_" + 13-char GLN + "_" + 12-digit stamp + ".csv".
				// FileMode.Create overwrites an existing file.
				foreach (System.Collections.Generic.KeyValuePair<string, int> IIL in FilialenILN)
				{
					exportDatei = strExportTyp + "_" + IIL.Key + "_" + strTimestamp + ".csv";
					vslFilename.Add(exportDatei);

					fsStreams[IIL.Value] = new System.IO.FileStream(exportDatei, System.IO.FileMode.Create);
					swStreamWriter[IIL.Value] = new System.IO.StreamWriter(fsStreams[IIL.Value], System.Text.Encoding.Default);
				}

				// One line is written per article, EAN and branch stock entry. The EAN's position
				// selects the matching Bestand and VKPreis entries.
				foreach (AI_IShopArtikel artikel in Export.Artikeldaten.Artikel)
				{
					int zaehlerEAN = 0;
					foreach (AI_IShopArtikelEAN ean in artikel.EANCodes.EAN)
					{
						foreach (AI_IShopArtikelBestandFiliale bestandFiliale in artikel.BestaendeFilialen.BestandFiliale)
						{
							// The writer index for this branch's GLN comes from FilialenILN.
							int stream = 0;

							// Stock for branches whose GLN has no file is not exported.
							if (FilialenILN.TryGetValue(bestandFiliale.GLN, out stream))
							{
								// Only EANs with 12 or 13 characters after trimming are exported.
								if (ean.EAN.Trim().Length == 12 || ean.EAN.Trim().Length == 13)
								{
									// A full export writes only quantities of 1 or more. A delta
									// export writes every quantity, including 0.
									if (bUpdate || bestandFiliale.Bestand[zaehlerEAN].Menge >= 1)
                                    {
                                        // The price sent is VK2 when bSabuVK2Bezug is set,
                                        // otherwise VK1, taken from the VKPreis entry at the EAN's
                                        // position.
                                        if (m_Einstellungen.bSabuVK2Bezug)
                                        {
											dPreis = System.Convert.ToDouble(artikel.VKPreise.VKPreis[zaehlerEAN].VK2);
										}
										else
										{
											dPreis = System.Convert.ToDouble(artikel.VKPreise.VKPreis[zaehlerEAN].VK1);

										}

										// The VKPreis value is written as a second price only when
										// it differs from the chosen price. Otherwise that field
										// stays empty.
										if (dPreis != System.Convert.ToDouble(artikel.VKPreise.VKPreis[zaehlerEAN].VKPreis))
                                        {
											// For example, quantity 3, EAN 1234567890123, price
											// 59.95 and VKPreis 79.95 give
											// ";;;;;;;3;;;;;;;;;1234567890123;;;;59.95;79.95;".
											// Invariant culture forces the dot as decimal
											// separator.
											swStreamWriter[stream].WriteLine(string.Format(CultureInfo.InvariantCulture.NumberFormat
												, ";;;;;;;{0};;;;;;;;;{1};;;;{2:0.00};{3:0.00};"
												, bestandFiliale.Bestand[zaehlerEAN].Menge
												, ean.EAN.Trim()
												, dPreis
												, System.Convert.ToDouble(artikel.VKPreise.VKPreis[zaehlerEAN].VKPreis)));
										}
										else
                                        {
											swStreamWriter[stream].WriteLine(string.Format(CultureInfo.InvariantCulture.NumberFormat
												, ";;;;;;;{0};;;;;;;;;{1};;;;{2:0.00};;"
												, bestandFiliale.Bestand[zaehlerEAN].Menge
												, ean.EAN.Trim()
												, dPreis));
										}
									}
								}
							}
						}
						// The index advances for every EAN, including skipped ones, so it stays
						// aligned with the Bestand and VKPreis lists.
						zaehlerEAN += 1;
					}
				}

                foreach (System.Collections.Generic.KeyValuePair<string, int> IIL in FilialenILN)
                {
					// Closing each writer flushes its buffered text and also closes the underlying
					// FileStream.
					swStreamWriter[IIL.Value].Close();
				}

				// Leere Dateien entfernen
				System.IO.DirectoryInfo dir = new System.IO.DirectoryInfo(System.IO.Directory.GetCurrentDirectory());
				// Files that received no lines are deleted, using a pattern limited to this run's
				// type and timestamp.
				foreach (System.IO.FileInfo file in dir.GetFiles(strExportTyp + "_?????????????_" + strTimestamp + "*.csv"))
				{
					if (file.Length == 0)
					{
						file.Delete();
					}
				}

			}
			catch (Exception f)
			{
				// Any exception, such as a Bestand or VKPreis index past the end of its list, is
				// logged and turns the result into -1.
				TaldeVik.DBCode.Write_Prot(f.ToString(), strDebugDatei, true);
				iErgebnis = -1;
			}

			foreach (string strFilename in vslFilename)
			{
				// BackupXML is called for every name created above, whether the export succeeded
				// or not.
				this.BackupXML(strIShopNr, strFilename, strDebugDatei, strIniDatei);
			}

			return iErgebnis;
		}

		/// <summary>
		/// Upload auf den Server für Sabu
		/// </summary>
		/// <param name="iIndexFTP">Index für FTP in Tabelle ISHOPFTP</param>
		/// <param name="astrDateien">Dateinamen (kompletter Pfad) der hochzuladenden Dateien</param>
		/// <param name="bUpdate">Update-Schalter für den Titel der Warteanzeige</param>
		/// <returns>Ergebnis der Ausführung: 0 = FTP fehlgeschlagen</returns>
		private int SchreibeSabuFTP(int iIndexFTP, System.String[] astrDateien, bool bUpdate)
		{
			// Uploads the same set of files twice, to the configured FTP directory and to the data
			// directory. It returns 1 only when both uploads report success and 0 otherwise.
			HISForm.Tools.AI_Waiter waitdlg = new HISForm.Tools.AI_Waiter();
			// The title text depends on bUpdate, choosing between two DBGetText entries.
			waitdlg.TitelText = string.Format("Upload Sabu CSV / {0}", bUpdate ? TaldeVik.DBCode.DBGetText(114, 1, 3) : TaldeVik.DBCode.DBGetText(114, 1, 4));
			string strWaitingText = TaldeVik.DBCode.DBGetText(114, 1, 5, "???", System.DateTime.Now.ToLongDateString(), System.DateTime.Now.ToLongTimeString());
			// A SCHUH path starting with a double backslash is a UNC path and is appended as a
			// second line of the info text.
			if (TaldeVik.DBCode.GetSCHUH().StartsWith(@"\\"))
			{
				strWaitingText = string.Format("{0}\r\n{1}", strWaitingText, TaldeVik.DBCode.GetSCHUH());
			}
			waitdlg.InfoText = strWaitingText;


			int iRetVal = -1;
			int iRetVal2 = -1;

			try
			{

				// These are parallel arrays: the local path at index i is uploaded under its bare
				// file name at the same index.
				string[] FtpFilePath = new string[astrDateien.Length];
				string[] FilnameOnFtpServer = new string[astrDateien.Length];

				int zaehler = 0;
				foreach (string sfile in astrDateien)
				{
					FtpFilePath[zaehler] = sfile;
					FilnameOnFtpServer[zaehler] = System.IO.Path.GetFileName(sfile);

					zaehler++;
				}

				// iIndexFTP must be a valid index into voEinstellungenFTP, otherwise the access
				// throws before any upload starts.
				string directory = m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPVerzeichnis;
				string dataDirectory = m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPDatenVerzeichnis;
				string[] result;

				waitdlg.BeginWait();
				// The stored iFTPArt integer is cast to the FTP type enum, which supplies both the
				// protocol and the secure mode.
				MiroRo.AI_FTP.AI_FTPArt protocol = (MiroRo.AI_FTP.AI_FTPArt)m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPArt;
				// Error messages from the FTP helper are shown only when the export is not running
				// in auto mode.
				MiroRo.AI_FTP.setShowErrorMsg(!m_bAutoModus);
				// The boolean result of the first upload, to strFTPVerzeichnis, becomes 1 or 0.
				iRetVal = (MiroRo.AI_FTP.SendFilesOnFTPServer(ref FtpFilePath, ref FilnameOnFtpServer, out result,
					m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort,
					directory, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv, false,
					MiroRo.AI_FTP.getProtokoll(protocol), MiroRo.AI_FTP.getFtpSecure(protocol),
					m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint,
					false, "") ? 1 : 0
					);
				// The second upload, to strFTPDatenVerzeichnis, runs even if the first one failed,
				// and it overwrites result.
				iRetVal2 = (MiroRo.AI_FTP.SendFilesOnFTPServer(ref FtpFilePath, ref FilnameOnFtpServer, out result,
					m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPServer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPBenutzer, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPPasswort,
					dataDirectory, m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPPort, m_Einstellungen.voEinstellungenFTP[iIndexFTP].bFTPPassiv, false,
					MiroRo.AI_FTP.getProtokoll(protocol), MiroRo.AI_FTP.getFtpSecure(protocol),
					m_Einstellungen.voEinstellungenFTP[iIndexFTP].iFTPTimeout, m_Einstellungen.voEinstellungenFTP[iIndexFTP].strFTPFingerprint,
					false, "") ? 1 : 0
				);
			}
			finally
			{
				// The wait dialog is ended even when an upload throws. That exception is not
				// caught and propagates to the caller.
				try
				{
					waitdlg.EndWait();
					#region Debug
					if (AI_IShopExport.m_bDebug_AI_Waiter)
						TaldeVik.DBCode.Write_Prot(string.Format(@"EndWait AI_Waiter in ""SchreibeSabuFTP"""));
					#endregion
				}
				catch { }
			}

			// Both targets must succeed. One failed upload is enough to return 0.
			if (iRetVal != 1 || iRetVal2 != 1)
			{
				return 0;
			}
			else
			{
				return 1;
			}
		}

		/// <summary>
		/// Erstellt die Update-Artikelliste für Shopware
		/// </summary>
		/// <param name="strIShopNr">ShopNr für die Konfiguration (verknüpft den ILN)</param>
		/// <param name="strFilename">Dateiname (kompletter Pfad) der Update-Artikelliste</param>
		/// <param name="strDebugDatei">Protokolldatei</param>
		/// <param name="strIniDatei">Ini-Datei</param>
		/// <returns>Ergebnis der Ausführung<br />-1 = Einstellungen fehlen, -2 = Verzeichnis fehlt</returns>
		public int erzeugeUpdateListeShopware(string strIShopNr, ref int iArtikelZaehler, string strFilename, string strDebugDatei, string strIniDatei)
		{
			// This stays 0 on the normal path and also after a caught exception. Only the two
			// early exits return -1 or -2.
			int iErgebnis = 0;

			if (strDebugDatei == string.Empty)
			{
				strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
			}

			strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);
			
			TaldeVik.DBCode.Write_Prot(string.Format("Erzeugung Update-Artikelliste für Shopware ShopNr {0} - START", strIShopNr), strDebugDatei, true);
			
			// A new settings object replaces any earlier one, so LeseEinstellungen fills it fresh
			// for this shop.
			m_Einstellungen = new AI_IShopEinstellungen();

			// If the settings cannot be read, the end of the run is logged and -1 is returned
			// before any file work starts.
			if (LeseEinstellungen(strIShopNr, strDebugDatei, strIniDatei) < 1)
			{
				TaldeVik.DBCode.Write_Prot(string.Format("Einstellungen konnten nicht ermittelt werden."), strDebugDatei, true);
				TaldeVik.DBCode.Write_Prot(string.Format("Erzeugung Update-Artikelliste für Shopware ShopNr {0} - ENDE", strIShopNr), strDebugDatei, true);

				return -1;
			}

			// Only the target directory must exist. The file itself is created or overwritten
			// later.
			if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strFilename)))
            {
				TaldeVik.DBCode.Write_Prot(string.Format("Verzeichnis {0} für existiert nicht.", System.IO.Path.GetDirectoryName(strFilename)), strDebugDatei, true);
				TaldeVik.DBCode.Write_Prot(string.Format("Erzeugung Update-Artikelliste für Shopware ShopNr {0} - ENDE", strIShopNr), strDebugDatei, true);

                return -2;
            }

			HISForm.Tools.AI_Waiter waitdlg = null;
			try
			{
				// The wait dialog is created inside the try so that the finally block can end it.
				// If construction fails, waitdlg stays null and the empty catch absorbs the failed
				// EndWait.
				waitdlg = new HISForm.Tools.AI_Waiter(true, false, false);
				waitdlg.TitelText = string.Format("iShop-Export / {0}", TaldeVik.DBCode.DBGetText(114, 1, 3));
				string strWaitingText = TaldeVik.DBCode.DBGetText(114, 1, 5, strIShopNr, System.DateTime.Now.ToLongDateString(), System.DateTime.Now.ToLongTimeString());
				if (TaldeVik.DBCode.GetSCHUH().StartsWith(@"\\"))
				{
					strWaitingText = string.Format("{0}\r\n{1}", strWaitingText, TaldeVik.DBCode.GetSCHUH());
				}
				waitdlg.InfoText = strWaitingText;
				waitdlg.BeginWait();


				// Zeitstempel holen
				m_dtTimeStampStart = System.DateTime.Now;
				// The same start time is stored at three precisions: 14, 12 and 8 digits. The
				// 12-digit form is what SchreibeSabuCSV uses in file names.
				m_strTimeStampStart_yyyyMMddHHmmss = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day, m_dtTimeStampStart.Hour, m_dtTimeStampStart.Minute, m_dtTimeStampStart.Second);
				m_strTimeStampStart_yyyyMMddHHmm = String.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day, m_dtTimeStampStart.Hour, m_dtTimeStampStart.Minute);
				m_strTimeStampStart_yyyyMMdd = String.Format("{0:D04}{1:D02}{2:D02}", m_dtTimeStampStart.Year, m_dtTimeStampStart.Month, m_dtTimeStampStart.Day);


				System.Collections.Generic.List<string> UpdateArtikel = new System.Collections.Generic.List<string>();
				System.Collections.Generic.List<string> listeOhneNutzung1 = null;
				System.Collections.Generic.List<string> listeOhneNutzung2 = null;
				System.Collections.Generic.List<string> listeOhneNutzung3 = null;
				HISForm.Tools.AI_WaitForm waitForm = null;
				int iAnzahlGeprueft = 0;


				// Mode 1 of the general change check fills UpdateArtikel through the ref
				// parameter. The other lists, the wait form and the trailing arguments are passed
				// empty.
				pruefeAufGeaenderteArtikel(strIShopNr, 1, ref UpdateArtikel, ref iAnzahlGeprueft, ref listeOhneNutzung1, ref listeOhneNutzung2, ref listeOhneNutzung3, ref waitForm, 0, 0, 0, null);

				System.Collections.Generic.SortedList<string, string> UpdateArtikel2 = new System.Collections.Generic.SortedList<string, string>();
				// Adds up to iUpdateShopwareAnzahlAlt further articles whose last check is older
				// than one day. A setting of 0 or less turns this off.
				if (m_Einstellungen.iUpdateShopwareAnzahlAlt > 0)
				{
					using (TaldeVik.DBDatei hisiShopArt = new TaldeVik.DBDatei("ISHOPART"))
					{
						if (hisiShopArt.isValid() && hisiShopArt.select("ISHOPART") == TaldeVik.DBCode.__r4success)
						{
							DateTime now = DateTime.Now;
							now = now.AddDays(-1);
							// The cutoff uses the same 14-digit format as LASTEXPCHK, so an
							// ordinal string compare orders the two stamps correctly.
							string yesterday = now.ToString("yyyyMMddHHmmss");
							string key;
							string value;
							System.String value2;
							hisiShopArt.HISTop();
							while (!(hisiShopArt.eof()))
							{
								// All ISHOPART rows are scanned, and only those for this shop are
								// used.
								if (hisiShopArt.GetStr("ISHOPNR") == strIShopNr)
								{
									value2 = hisiShopArt.GetStr("IARTNR");
									// Blank article numbers are skipped, as are articles already
									// listed as changed, so no article appears twice in the file.
									if (value2.Trim() != string.Empty && !UpdateArtikel.Contains(value2))
									{
										value = hisiShopArt.GetStr("LASTEXPCHK");
										// An article qualifies when it was never checked, meaning
										// LASTEXPCHK is blank, or was checked before the cutoff.
										if (value.Trim() == string.Empty || string.Compare(value, yesterday) < 0)
										{
											// The stamp comes first in the key, so the SortedList
											// orders candidates by last check. Adding an identical
											// key throws, and that exception is logged by the
											// catch below.
											key = value + "_" + value2;
											UpdateArtikel2.Add(key, value2);
											// When the list grows past the limit N, the entry at
											// index N is removed. That entry sorts last, so the
											// list keeps the N entries with the oldest stamps. For
											// example, with N = 2 and keys k1 < k2 < k3, adding
											// any of them last still removes k3.
											if (UpdateArtikel2.Count > m_Einstellungen.iUpdateShopwareAnzahlAlt)
											{
												UpdateArtikel2.RemoveAt(m_Einstellungen.iUpdateShopwareAnzahlAlt);
											}
										}
									}
								}
								hisiShopArt.HISSkip();
							}
						}
						if (hisiShopArt.isValid())
						{
							hisiShopArt.close();
						}
					}
				}

				// No file is written when both lists are empty.
				if (UpdateArtikel.Count > 0 || UpdateArtikel2.Count > 0)
				{
					// Datei schreiben
					strFilename = strFilename.Replace("{datum_zeit}", DateTime.Now.ToString("yyyyMMdd_HHmmss"));
					using (System.IO.StreamWriter swriter = new System.IO.StreamWriter(strFilename, false))
					{
						// Changed articles are written first, one IARTNR per line, followed by the
						// old-check articles in key order.
						if (UpdateArtikel.Count > 0)
						{
							TaldeVik.DBCode.Write_Prot(string.Format("Export von {0} IArtNr (Update wegen Änderung) in Datei in Datei {1}", UpdateArtikel.Count, strFilename), strDebugDatei, true);

							foreach (string strIArtNr in UpdateArtikel)
							{
								swriter.WriteLine(strIArtNr);
							}
						}
						if (UpdateArtikel2.Count > 0)
						{
							TaldeVik.DBCode.Write_Prot(string.Format("Export von {0} IArtNr (Update wegen altem Datum letzter Check) in Datei in Datei {1}", UpdateArtikel2.Count, strFilename), strDebugDatei, true);

							foreach (string strIArtNr in UpdateArtikel2.Values)
							{
								swriter.WriteLine(strIArtNr);
							}
						}

						swriter.Close();
						swriter.Dispose();
					}
				}


				// The start time taken before the scan is saved as the new update stamp. This
				// happens only when no exception occurred earlier in the try.
				schreibeINI_UpdateTimeStamp(strIShopNr, m_dtTimeStampStart, strDebugDatei, strIniDatei, 1);
			}
			catch (System.Exception er)
			{
				// The error is only logged. The method still returns 0, and the stamp is not
				// written.
				TaldeVik.DBCode.Write_Prot(string.Format("Es ist ein Fehler aufgetreten: {0}", er), strDebugDatei, true);
			}
			finally
			{
				try
				{
					// EndWait runs even after an exception, and any failure there is ignored.
					waitdlg.EndWait();
					
					#region Debug
					if (AI_IShopExport.m_bDebug_AI_Waiter)
						TaldeVik.DBCode.Write_Prot(string.Format(@"EndWait AI_Waiter in ""erzeugeUpdateListeShopware"""));
					#endregion
				}
				catch { }
			}
			
			TaldeVik.DBCode.Write_Prot(string.Format("Erzeugung Update-Artikelliste für Shopware ShopNr {0} - ENDE", strIShopNr), strDebugDatei, true);

			// A successful run and a run that ended in a logged exception both return 0.
			return iErgebnis;
		}
	}
}
