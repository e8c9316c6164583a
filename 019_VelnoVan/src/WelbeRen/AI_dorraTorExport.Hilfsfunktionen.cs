/*
 * Helper routines for the dorraTor import and export that work on the program's database tables,
 * INI settings and files. sendeHinweis_HaendlerVK runs two passes over the dealer price table. The
 * first pass purges old rows and counts, per article, the rows whose dealer VK1 exceeds the
 * article's own VK1. The second pass writes a semicolon CSV of those differences and mails it.
 * BackupXML zips an export file into a backup folder and prunes old zips unless that was already
 * done today. The other helpers build protocol names and wait texts, expand goods-group lists,
 * write stock through schreibeARTDAT, copy and mail import protocols, and sort branches into
 * lookup lists.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using TaldeVik;
using VelnoVan;

namespace WelbeRen
{
	public partial class AI_dorraTorExport : MiroRo.AI_Modell
	{
		/// <summary>
		/// Writes a CSV of dealer prices that lie at least dMinDiffEuro above the article's own VK1
		/// for that size, and mails it when a recipient is configured. The per-article counts that
		/// gate the export are filled only in the cleanup pass. With
		/// DORRATOR_HINWEIS_HAENDLERVK_TAGE_LOESCHEN at zero or below, the file therefore gets just
		/// the header.
		/// </summary>
		public void sendeHinweis_HaendlerVK()
		{
			string							strIArtNr, strGroesse, strFirma;
			int								iGroesse, iSaison;
			// Number of qualifying dealer price rows per IARTNR, filled in the cleanup pass and
			// compared with iMinHaendlerArtikelProWGr in the export pass.
			SortedList<string,int>			slistArtikelRekordsWG = new SortedList<string,int>();
			// Number of OR_ARTIK rows per IARTNR, counted once per article and written as ANZ
			// HAENDLER.
			SortedList<string,int>			slistArtikelHaendlerRekordsWG = new SortedList<string,int>();
			// Own VK1 cache keyed by IARTNR, then by size string, shared by both passes so each
			// price group is read once.
			SortedList<string,SortedList<string,double>>    slistArtikelVK1_B2B = new SortedList<string,SortedList<string,double>>();
			SortedList<string,string>		slistHaendlerName = new SortedList<string,string>();
			// Size texts keyed by the article's size group, then by the size string from the price
			// row.
			SortedList<int,SortedList<string,string>>	slistGroeszen = new SortedList<int,SortedList<string,string>>();
			SortedList<string,SortedList<string,string>>slistArtikel_GTIN = new SortedList<string,SortedList<string,string>>();
			SortedList<int,string>			slistSaisons = new SortedList<int,string>();
			
			// Season numbers 0, -1 and -2 are pre-seeded, so they are never looked up through
			// AI_Saison.
			slistSaisons.Add(0, "Standard F / S");
			slistSaisons.Add(-1,"Standard H/W");
			slistSaisons.Add(-2,"Standard o.B.");

			string strIniDatei_HisImport = GlobaleFunktionen.getIniDatei_HisImport("", "");
			string strDateiname				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_EXPORTDATEI", "", strIniDatei_HisImport);
			string strEMailTo				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_MAILTO", "", strIniDatei_HisImport);
			string strEMailCc				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_MAILTO_CC", "", strIniDatei_HisImport);
			string strEMailBcc				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_MAILTO_BCC", "", strIniDatei_HisImport);
			int iMinTageExport				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_TAGE_EXPORT", 7, strIniDatei_HisImport);
			int iMinTageLoeschen			= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_TAGE_LOESCHEN", 30, strIniDatei_HisImport);
			double dMinDiffEuro				= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_MINDIFFEUR", 1.0, strIniDatei_HisImport);
			int iMinHaendlerArtikelProWGr	= MiroRoNET.GetIni("DORRATOR", "DORRATOR_HINWEIS_HAENDLERVK_MINANZHAENDLER_OR_ARTPR", 2, strIniDatei_HisImport);
			string strCondDate,strCondLoeschDate;

			// Both cutoffs are 14-digit yyyyMMddHHmmss strings compared lexically with IMPORT_DAT.
			// With the defaults, the export keeps rows from midnight seven days back onward, while
			// deletion uses the end of the day 31 days back (30 plus one).
			strCondDate = DateTime.Now.AddDays(-1*iMinTageExport).ToString("yyyyMMdd000000");
			strCondLoeschDate = DateTime.Now.AddDays(-1*iMinTageLoeschen-1).ToString("yyyyMMdd235959");

			// The placeholder {exportdatumzeit} in the configured name becomes the current
			// yyyyMMdd_HHmmss, so each run writes a new file.
			strDateiname			= strDateiname.Replace("{exportdatumzeit}", DateTime.Now.ToString("yyyyMMdd_HHmmss"));

			using ( DBDatei dbARTPR_HAENDLERVK = new DBDatei("OR_ARTPR") )
			using ( DBDatei dbARTIK = new DBDatei("OR_ARTIK") )
			using ( DBDatei dbEAN = new DBDatei("EAN_CODE") )
			using ( AI_Artikel art = new AI_Artikel() )
			using ( StreamWriter ex = new StreamWriter(strDateiname, false, System.Text.Encoding.Default) )
			{ 
				// The CSV already exists at this point, so on any failed open or index selection
				// the tables are closed, the empty file is deleted and nothing is mailed.
				if ( !dbARTPR_HAENDLERVK.isValid()
					|| dbARTPR_HAENDLERVK.select("OR_ARTPR") != DBCode.__r4success
					|| !dbARTIK.isValid()
					|| dbARTIK.select("OR_ARTIK") != DBCode.__r4success
					|| !dbEAN.isValid()
					|| dbEAN.select("EAN_IART") != DBCode.__r4success ) 
				{ 
					if ( dbARTPR_HAENDLERVK.isValid() )
						dbARTPR_HAENDLERVK.close();
					if ( dbARTIK.isValid() )
						dbARTIK.close();
					if ( dbEAN.isValid() )
						dbEAN.close();
					ex.Close();
					try { File.Delete(strDateiname); }
					catch { }
					return;
				} 

				ex.WriteLine("IARTNR;ARTIKELNR;GROESSE;GTIN;SAISONNR;SAISONNAME;VK1 HIS;VK1 HAENDLER;VK DIFF;FIRMA;NAME;ANZ HAENDLER");
				
				HISForm.Tools.AI_WaitForm wait = new HISForm.Tools.AI_WaitForm();

				wait.Text = "cyvimex / Hinweis Händler VK";
				wait.NoEscape = true;
				// Both passes step through the same range; it is reset to its minimum before the
				// second pass.
				wait.setRange(1, dbARTPR_HAENDLERVK.recCount()+1, 1);
				wait.Show();

				//simuliere Welle, damit Vordergrund
				if ( wait != null )
					wait.BringToFront();

				// Cleanup pass: deletes old rows and counts, per article, the rows whose price
				// difference reaches the threshold.
				if ( iMinTageLoeschen > 0 )
				{
					wait.m_LbText.Text = "Daten werden bereinigt ...";
					dbARTPR_HAENDLERVK.select();
					dbARTPR_HAENDLERVK.HISTop();
					while ( !dbARTPR_HAENDLERVK.eof() )
					{

						wait.stepIt();

						// A row is deleted only when the lock succeeds; a row that cannot be
						// locked stays and is skipped.
						if ( string.Compare(dbARTPR_HAENDLERVK.GetStr("IMPORT_DAT"), strCondLoeschDate) < 0 )
						{
							if ( dbARTPR_HAENDLERVK.HISLock() )
							{
								dbARTPR_HAENDLERVK.LoeschSatz();
								dbARTPR_HAENDLERVK.unlock();
							}
							dbARTPR_HAENDLERVK.HISSkip();
							continue;
						}

						strIArtNr	= dbARTPR_HAENDLERVK.GetStr("IARTNR");
						strGroesse	= dbARTPR_HAENDLERVK.GetStr("GROESSE");

						// Rows whose article cannot be loaded are neither cached nor counted.
						if ( !art.loadWithIArtNr(strIArtNr) )
						{
							dbARTPR_HAENDLERVK.HISSkip();
							continue;
						}

						if ( !slistArtikelVK1_B2B.ContainsKey(strIArtNr) )
							slistArtikelVK1_B2B.Add(strIArtNr, new SortedList<string, double>());
						if ( !slistArtikelVK1_B2B[strIArtNr].ContainsKey(strGroesse) )
						{
							// GROESSE must hold an integer, or Convert.ToInt32 throws a
							// FormatException.
							using ( AI_PreisGrp artPreisGrp = art.getPreisGrpGroe(Convert.ToInt32(strGroesse)) )
								slistArtikelVK1_B2B[strIArtNr].Add(strGroesse, artPreisGrp.getVK1());
						}

						// The difference is dealer VK1 minus own VK1, rounded to cents. Against an
						// own price of 49.95, a dealer price of 59.95 gives 10.00 and counts with
						// the default 1.0, while 50.40 gives 0.45 and is dropped. With a positive
						// threshold, a lower dealer price is dropped too.
						if ( Math.Round(dbARTPR_HAENDLERVK.GetDouble("VK1")-slistArtikelVK1_B2B[strIArtNr][strGroesse], 2) < dMinDiffEuro )
						{
							//zu klein
							dbARTPR_HAENDLERVK.HISSkip();
							continue;
						}

						if ( slistArtikelRekordsWG.ContainsKey(strIArtNr) )
							slistArtikelRekordsWG[strIArtNr] += 1;
						else
							slistArtikelRekordsWG.Add(strIArtNr, 1);

						dbARTPR_HAENDLERVK.HISSkip();
					}
				}

				wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
				wait.m_LbText.Text = "Daten werden erzeugt ...";

				// Export pass: reselects the OR_ARTPR index and walks every remaining row again;
				// rows older than the export cutoff are skipped.
				dbARTPR_HAENDLERVK.select("OR_ARTPR");

				dbARTPR_HAENDLERVK.HISTop();
				while ( !dbARTPR_HAENDLERVK.eof() )
				{
					wait.stepIt();

					if ( string.Compare(dbARTPR_HAENDLERVK.GetStr("IMPORT_DAT"), strCondDate) < 0 )
					{
						dbARTPR_HAENDLERVK.HISSkip();
						continue;
					}

					strIArtNr	= dbARTPR_HAENDLERVK.GetStr("IARTNR");
					strGroesse	= dbARTPR_HAENDLERVK.GetStr("GROESSE");

					if ( !art.loadWithIArtNr(strIArtNr) )
					{
						dbARTPR_HAENDLERVK.HISSkip();
						continue;
					}

					if ( !slistArtikelVK1_B2B.ContainsKey(strIArtNr) )
						slistArtikelVK1_B2B.Add(strIArtNr, new SortedList<string, double>());
					if ( !slistArtikelVK1_B2B[strIArtNr].ContainsKey(strGroesse) )
					{
						using ( AI_PreisGrp artPreisGrp = art.getPreisGrpGroe(Convert.ToInt32(strGroesse)) )
							slistArtikelVK1_B2B[strIArtNr].Add(strGroesse, artPreisGrp.getVK1());
					}

					// A row is written only if its article had at least iMinHaendlerArtikelProWGr
					// qualifying rows in the cleanup pass (default 2) and the row itself reaches
					// the price threshold.
					if ( !slistArtikelRekordsWG.ContainsKey(strIArtNr)
						|| slistArtikelRekordsWG[strIArtNr] < iMinHaendlerArtikelProWGr
						|| Math.Round(dbARTPR_HAENDLERVK.GetDouble("VK1")-slistArtikelVK1_B2B[strIArtNr][strGroesse], 2) < dMinDiffEuro
						)
					{
						dbARTPR_HAENDLERVK.HISSkip();
						continue;
					}

					if ( !slistArtikelHaendlerRekordsWG.ContainsKey(strIArtNr) )
					{
						int iRek = 0;
						
						// Counts the consecutive OR_ARTIK rows from the seek position with this
						// IARTNR; the loop stops at the first row that does not match.
						dbARTIK.HISSeek(strIArtNr);

						while ( dbARTIK.GetStr("IARTNR") == strIArtNr )
						{
							iRek++;
							dbARTIK.HISSkip();
						}

						slistArtikelHaendlerRekordsWG.Add(strIArtNr, iRek);
					}

					strFirma = dbARTPR_HAENDLERVK.GetStr("FIRMA");

					// Dealer names are cached per FIRMA; a company that is not valid is cached as
					// UNBEKANNT.
					if ( !slistHaendlerName.ContainsKey(strFirma) )
					{
						using ( AI_Firma firma = AI_Firma.getObject(strFirma) )
						{

							if ( firma.isValid() )
								slistHaendlerName.Add(strFirma, firma.getName1().Trim());
							else
								slistHaendlerName.Add(strFirma, "UNBEKANNT");
						}
					}

					// The size group comes from the loaded article, while the size itself comes
					// from the price row.
					iGroesse = art.getGroess();

					if ( !slistGroeszen.ContainsKey(iGroesse) )
						slistGroeszen.Add(iGroesse, new SortedList<string, string>());

					if ( !slistGroeszen[iGroesse].ContainsKey(strGroesse) )
					{
						using ( AI_Groessen grpGroes = AI_Groessen.getObject(iGroesse) )
							slistGroeszen[iGroesse].Add(strGroesse, grpGroes.getGroesse(Convert.ToInt32(strGroesse)).Trim());
					}

					iSaison = art.getSaison();
					if ( !slistSaisons.ContainsKey(iSaison) )
					{
						using ( AI_Saison augpSaison = AI_Saison.getObject(iSaison) )
							slistSaisons.Add(iSaison, augpSaison.getText().Trim());
					}

					if ( !slistArtikel_GTIN.ContainsKey(strIArtNr) )
						slistArtikel_GTIN.Add(strIArtNr, new SortedList<string, string>());

					if ( !slistArtikel_GTIN[strIArtNr].ContainsKey(strGroesse) )
					{
						// EAN_IART is searched with the article number directly followed by the
						// size string. A miss caches an empty GTIN, so it is not searched again.
						if ( dbEAN.HISSeek(strIArtNr+strGroesse) == DBCode.__r4success )
							slistArtikel_GTIN[strIArtNr].Add(strGroesse, dbEAN.GetTrim("CODE"));
						else
							slistArtikel_GTIN[strIArtNr].Add(strGroesse, "");
					}
					// Columns follow the header: own VK1, dealer VK1 and their difference use two
					// decimals, and the GTIN is written between single quotes.
					ex.WriteLine(
						string.Format("{0};{1};{2};'{3}';{4};{5};{6};{7};{8};{9};{10};{11}"
							, strIArtNr
							, MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(art.getArtikel_Nr())
							, slistGroeszen[iGroesse][strGroesse]
							, slistArtikel_GTIN[strIArtNr][strGroesse]
							, iSaison
							, slistSaisons[iSaison]
							, string.Format("{0:0.00}", slistArtikelVK1_B2B[strIArtNr][strGroesse])
							, string.Format("{0:0.00}", dbARTPR_HAENDLERVK.GetDouble("VK1"))
							, string.Format("{0:0.00}", dbARTPR_HAENDLERVK.GetDouble("VK1")-slistArtikelVK1_B2B[strIArtNr][strGroesse])
							, dbARTPR_HAENDLERVK.GetStr("FIRMA")
							, slistHaendlerName[strFirma]
							, slistArtikelHaendlerRekordsWG[strIArtNr]
							)
						);
					// Flushing after every line leaves the file complete up to the last written
					// row if a later step throws.
					ex.Flush();
					dbARTPR_HAENDLERVK.HISSkip();
				}

				wait.Close();
				wait.Dispose();

				if ( dbARTPR_HAENDLERVK.isValid() )
					dbARTPR_HAENDLERVK.close();
				if ( dbARTIK.isValid() )
					dbARTIK.close();
				if ( dbEAN.isValid() )
					dbEAN.close();
				ex.Close();
			}

			// The mail goes out after the using block has closed the file, with the file attached.
			if ( strEMailTo != String.Empty )
			{
				string strSubject = string.Format("dorraTor Hinweis Händler-VK vom {0} {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
				GlobaleFunktionen.sendEmail(strEMailTo, strEMailCc, strEMailBcc, strSubject, "siehe Anhang", strDateiname, "");
			}
		}


		/// <summary>
		/// Zips an export file into the backup directory when m_Einstellungen.bBackupXML is set,
		/// then removes old zips by the timestamp at the start of their names.
		/// </summary>
		private void BackupXML(string strIShopNr, string strDateiname, string strDebugDatei, string strIniDatei)
		{
			if ( !m_Einstellungen.bBackupXML )
				return;
			
			if ( strDebugDatei == String.Empty )
				strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

			strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

			// An empty setting falls back to a BackupIShopExport folder under DBCode.GetSCHUH(),
			// created on demand. A configured folder that is missing ends the backup with a log
			// entry instead.
			string strPath = m_Einstellungen.strBackupXML_Verzeichnis;
			if ( strPath == String.Empty )
			{
				strPath = DBCode.GetSCHUH()+"BackupIShopExport";
				if ( !Directory.Exists(strPath) )
				{
					Directory.CreateDirectory(strPath);
				}
			}
			else if ( !Directory.Exists(strPath) )
			{
				DBCode.Write_Prot(string.Format("Verzeichnis {0} für Backup iShop-Export existiert nicht. Datei kann nicht gesichert werden.", strPath), strDebugDatei, true);
				return;
			}

			if ( !strPath.EndsWith("\\") )
				strPath = strPath + "\\";

			string strTs, strZipDatei, strMinTimeStamp, strAnalyseTimestamp;

			strTs = DateTime.Now.ToString("yyyyMMdd_HHmmss");

			// The zip name is the directory, the current yyyyMMdd_HHmmss, an underscore and the
			// export file name without extension. This is the layout the cleanup loop below
			// parses.
			strZipDatei = string.Format("{0}{1}_{2}{3}", strPath, strTs, Path.GetFileNameWithoutExtension(strDateiname), ".zip");
			DBCode.Write_Prot(string.Format("Erstelle Backup des Exports nach Zip-Datei {0}{1}", strPath, strZipDatei), strDebugDatei, true);
			if ( MidaVik.MidaVik.createZip(strZipDatei, new string[]{strDateiname}, true, true) )
				DBCode.Write_Prot(string.Format("Zip-Datei {0} wurde erstellt.", strZipDatei), strDebugDatei, true);
			else
				DBCode.Write_Prot(string.Format("Zip-Datei {0} konnte nicht erstellt werden.", strZipDatei), strDebugDatei, true);

			// An iBackupXML_Tage of zero keeps all zips.
			if ( m_Einstellungen.iBackupXML_Tage == 0 )
				return;

			strTs = DateTime.Now.ToString("yyyyMMddHHmmss");
			// Pruning is skipped when the first eight characters of the stored cleanup timestamp
			// equal today's date. The stored value needs at least eight characters, or Substring
			// throws.
			if ( m_Einstellungen.strBackupXML_BereiniungTimeStamp.Substring(0,8) == strTs.Substring(0,8) )
				return;

			// With iBackupXML_Tage at 14, the cutoff is 23:59:59 of the day 14 days back, written
			// as yyyyMMdd_235959.
			strMinTimeStamp = DateTime.Now.AddDays(m_Einstellungen.iBackupXML_Tage*-1).ToString("yyyyMMdd") + "_235959";

			foreach ( string vstr in Directory.GetFiles(strPath, "*.zip") )
			{
				strAnalyseTimestamp = Path.GetFileName(vstr);
				// Only names shaped like yyyyMMdd_HHmmss_ are considered: longer than 16
				// characters, with underscores at positions 8 and 15. Their first 15 characters
				// are compared with the cutoff.
				if ( strAnalyseTimestamp.Length > 16 && strAnalyseTimestamp.Substring(8,1) == "_" && strAnalyseTimestamp.Substring(15,1) == "_" )
				{
					if ( string.Compare(strAnalyseTimestamp.Substring(0,15), strMinTimeStamp) < 0 )
					{
						try
						{
							File.Delete(vstr);
						}
						catch ( Exception ex )
						{
							// A failed delete is logged, and the loop continues with the next
							// file.
							DBCode.Write_Prot(string.Format("Fehler beim Löschen von Backup-Zip-Datei {0}:\r\n{1}", vstr, ex.ToString()), strDebugDatei, true);
						}
					}
				}
			}

			// Stores the yyyyMMddHHmmss time of this run; its date part is what the check above
			// compares.
			schreibeINI_BackupXML_BereiniungTimeStamp(strIShopNr, strTs, strDebugDatei, strIniDatei);
		}

		public static string getWaitMeldText_ImportXML(int iZaehlerDatei, int iAnzDateien, string strDatei, int iSchrittAkt, int iSchritteMax, string strText)
		{
			// iZaehlerDatei is zero-based and shown one-based, so 0 of 5 reads Datei 1/5.
			return string.Format("Datei {0}/{1}: {2}\r\n{3}", iZaehlerDatei+1, iAnzDateien, strDatei, strText);
		}

		/// <summary>
		/// Expands a comma-separated list such as "3, 5-7" into group keys 3, 5, 6 and 7, each
		/// formatted with m_strFormatStringISWargrp. Returns null rather than an empty list when
		/// nothing parses.
		/// </summary>
		private List<string> getListeWG(string strWarengruppen)
		{
			List<string> vListWG = new List<string>();

			int vInt, iVon, iBis;

			foreach ( string vstrGrpTeil in strWarengruppen.Split(new char[] { ',' }) )
			{
				// A part with a dash is handled only as a range. Both ends must parse, be above
				// zero and ascend, so "7-5", "0-3" and a lone "-3" add nothing.
				if ( vstrGrpTeil.Contains("-") )
				{
					iVon = 0;
					iBis = 0;
					if ( Int32.TryParse(vstrGrpTeil.Substring(0, vstrGrpTeil.IndexOf("-")).Trim(), out iVon)
						&& Int32.TryParse(vstrGrpTeil.Substring(vstrGrpTeil.IndexOf("-")+1).Trim(), out iBis)
						&& iVon > 0
						&& iBis > 0
						&& iVon <= iBis )
					{
						for ( int vi=iVon; vi<=iBis; vi++ )
							vListWG.Add(string.Format(m_strFormatStringISWargrp, vi));
					}
					continue;
				}

				vInt = 0;
				// Single values get no range check and duplicates are kept, so "3,2-4" yields 3
				// twice.
				if ( Int32.TryParse(vstrGrpTeil.Trim(), out vInt) )
					vListWG.Add(string.Format(m_strFormatStringISWargrp, vInt));
			}

			if ( vListWG.Count() == 0 )
				return null;

			return vListWG;
		}

		/// <summary>
		/// Writes each entry's per-branch stock through schreibeARTDAT on one shared ARTDAT handle
		/// and logs the totals to the protocol. Nothing is logged when the table cannot be opened.
		/// </summary>
		public static void setzeUpdateBestand(List<AI_dorraTorUpdateBestand> listUpdateBestand, string strORProtokoll, ref HISForm.Tools.AI_WaitForm wait)
		{
			bool					bbestpos = false;

			int						iAnzErfolg = 0, iAnzMitBestand = 0;

			DBDatei dbARTDAT = new DBDatei("ARTDAT");

			if ( dbARTDAT.isValid() && dbARTDAT.select("ARTDAT") == DBCode.__r4success )
			{
				int wZeigZaehl = 0, iStep = 0;
				int                       vtotalcount = listUpdateBestand.Count();

				iStep = GlobaleFunktionen.getWaitStep(vtotalcount);

				// Math.Max keeps the range valid for an empty list.
				wait.setRange(0, Math.Max(vtotalcount, 1), iStep);
				wait.Value = wait.Minimum;

				foreach ( AI_dorraTorUpdateBestand vub in listUpdateBestand )
				{
					// Reset before each call so the flag reflects only the current article.
					bbestpos = false;
					GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref wZeigZaehl);

					// A result above zero counts as success; only successful articles can count as
					// having stock.
					if ( schreibeARTDAT(vub.m_strIArtNr, ref dbARTDAT, vub.m_slistFilialBestand, ref bbestpos) > 0 )
					{
						iAnzErfolg++;

						if ( bbestpos )
							iAnzMitBestand++;
					}
				}

				DBCode.Write_Prot(string.Format("   Anzahl Artikel Gesamt: {0}  Erfolgreich: {1}  Mit Bestand {2}", listUpdateBestand.Count, iAnzErfolg, iAnzMitBestand), strORProtokoll, true);
			}

			// The handle is closed and disposed whether or not opening succeeded.
			if ( dbARTDAT != null )
			{
				if ( dbARTDAT.isValid() )
					dbARTDAT.close();
				dbARTDAT.Dispose();
				dbARTDAT = null;
			}
		}

		public static string getORProtokollName(DateTime dtDateTime, string strUebergabeFirma)
		{
			// Builds a relative protocol path with zero-padded date and time parts, so 9:05:03
			// becomes _09_05_03, followed by the company key.
			return string.Format("Debug\\DorraTor\\OR_Import_{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}_Firma_{6}.TXT",
				dtDateTime.Year, dtDateTime.Month, dtDateTime.Day, dtDateTime.Hour, dtDateTime.Minute, dtDateTime.Second, strUebergabeFirma);
		}

		public static string getDateinameSicherungPrefix(DateTime dtDateTime)
		{
			// Uses the same zero-padded YYYY_MM_DD_HH_MM_SS layout as getORProtokollName, without
			// prefix or suffix.
			return string.Format("{0:D04}_{1:D02}_{2:D02}_{3:D02}_{4:D02}_{5:D02}", dtDateTime.Year, dtDateTime.Month, dtDateTime.Day, dtDateTime.Hour, dtDateTime.Minute, dtDateTime.Second);

		}


		public static void Copy_EMail_Protokoll(string strORProtokoll, string strUebergabeFirma, bool bCopy, string strVerzeichnisProtokolle, bool bEMail, string strEMailBetreffZusatz, string strEMailTextZusatz )
		{
			string strIniDatei_HisImport;
			// Nothing happens unless the protocol file exists; then it is optionally copied into a
			// protocol folder and mailed.
			if ( File.Exists(strORProtokoll) )
			{
				strIniDatei_HisImport = GlobaleFunktionen.getIniDatei_HisImport("", "");
				string strUFiKey = getUbergabeFirma_INI(strUebergabeFirma);

				if ( bCopy )
				{
					// Without a given folder, the target is derived from the company's import
					// directory: two levels up plus Protokolle, so R\A\B gives R\Protokolle. A
					// trailing backslash on the setting gives R\A\Protokolle instead.
					if ( strVerzeichnisProtokolle == String.Empty )
					{
						string strPathWork = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTVERZEICHNIS_FIRMA_{0}", strUFiKey), "", strIniDatei_HisImport);

						strVerzeichnisProtokolle = strPathWork == String.Empty ? String.Empty : Path.GetDirectoryName(Path.GetDirectoryName(strPathWork))+"\\Protokolle";

						// The protocol folder is created only when the import directory itself
						// exists.
						if ( strPathWork != String.Empty && Directory.Exists(strPathWork) )
						{
							if ( !Directory.Exists(strVerzeichnisProtokolle) )
								Directory.CreateDirectory(strVerzeichnisProtokolle);
						}

						if ( strVerzeichnisProtokolle != String.Empty )
							strVerzeichnisProtokolle = strVerzeichnisProtokolle + "\\";

					}

					if ( strVerzeichnisProtokolle != String.Empty && Directory.Exists(strVerzeichnisProtokolle) )
					{
						try
						{
							// File.Copy without overwrite throws when the target file is already
							// there; that and any other copy error are ignored.
							File.Copy(strORProtokoll, strVerzeichnisProtokolle+Path.GetFileName(strORProtokoll));
						}
						catch { }
					}
				}

				if ( bEMail )
				{
					string strEMail		= MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_MAILTO_FIRMA_{0}", strUFiKey), "", strIniDatei_HisImport);
					string strEMailCC	= MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_MAILTO_CC_FIRMA_{0}", strUFiKey), "", strIniDatei_HisImport);
					string strEMailBCC	= MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_MAILTO_BCC_FIRMA_{0}", strUFiKey), "", strIniDatei_HisImport);
					// Company-specific recipients win; the general DORRATOR_MAILTO keys are used
					// only when all three are empty.
					if ( strEMail == String.Empty && strEMailCC == String.Empty && strEMailBCC == String.Empty )
					{ // gleich default
						strEMail	= MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAILTO", "", strIniDatei_HisImport);
						strEMailCC	= MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAILTO_CC", "", strIniDatei_HisImport);
						strEMailBCC = MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAILTO_BCC", "", strIniDatei_HisImport);
					}
					
					if ( strEMail != String.Empty || strEMailCC != String.Empty || strEMailBCC != String.Empty )
					{
						// Builds a format like {0:D03} from the company number length, so company
						// 7 with length 3 appears as 007. strUebergabeFirma must be numeric for
						// Convert.ToInt32.
						string strCatFirmNr = string.Format("{{0:D0{0}}}", MiroRo.Basisdaten.AI_Firma.getLenNummer());
						string strEmailBetreff	= string.Format("dorraTor Import für Mandant "+strCatFirmNr, Convert.ToInt32(strUebergabeFirma) );
						using ( MiroRo.Basisdaten.AI_Firma firma = MiroRo.Basisdaten.AI_Firma.getObject(strUebergabeFirma))
						{
							if ( firma.isValid())
								strEmailBetreff	+= " " + firma.getName1().Trim();
						}
						
						if ( strEMailBetreffZusatz != string.Empty )
							strEmailBetreff += " / "+strEMailBetreffZusatz;
						string strEmailText		= "Guten Tag,\n\nBitte kontrollieren Sie den Anhang auf mögliche Fehler!\n\nViele Grüße aus dem Rechenzentrum der Syvono Informatik GmbH\r\n\r\n";
						// The summary block is appended only when extra text is given; the
						// protocol file is sent as the attachment.
						if ( strEMailTextZusatz != string.Empty )
							strEmailText += "Zusammenfassung: \r\n"+strEMailTextZusatz+"\r\n\r\n";
						GlobaleFunktionen.sendEmail(strEMail, strEMailCC, strEMailBCC, strEmailBetreff, strEmailText, strORProtokoll, "");
					}
				}
			}

		}

		public static char[] getArtikelNrTrennzeichen()
		{
			// Returns the static array itself, so a caller that changes its elements changes them
			// for every later caller.
			return m_vcArtikelNrTrennzeichen;
		}

		/// <summary>
		/// Refills the three ref lists, creating any that are null. Own-company branches map branch
		/// number to OR dealer branch and back; shop-company branches map branch number to dealer
		/// branch.
		/// </summary>
		private void ImportXML_getFiliallisten(string strOR_Firma, string strShopFirma, ref SortedList<string,string> slistFilialListe, ref SortedList<string,string> slistOrHaendlerFilialListe, ref SortedList<string, string> slistShopFilialListe)
		{
			if ( slistFilialListe == null )
				slistFilialListe = new SortedList<string,string>();
			else
				slistFilialListe.Clear();

			if ( slistOrHaendlerFilialListe == null )
				slistOrHaendlerFilialListe = new SortedList<string,string>();
			else
				slistOrHaendlerFilialListe.Clear();

			if ( slistShopFilialListe == null )
				slistShopFilialListe = new SortedList<string,string>();
			else
				slistShopFilialListe.Clear();


			foreach (MiroRo.Basisdaten.AI_Filiale vFiliale in MiroRo.Basisdaten.AI_Filiale.getObjList())
			{
				// On duplicate keys the first branch seen is kept. Because of the else, a shop
				// company equal to strOR_Firma leaves the shop list empty.
				if ( vFiliale.getFirma() == strOR_Firma )
				{
					if ( !slistFilialListe.ContainsKey(vFiliale.getNummer()) )
						slistFilialListe.Add(vFiliale.getNummer(), vFiliale.getOrHaendlerFiliale());

					if ( !slistOrHaendlerFilialListe.ContainsKey(vFiliale.getOrHaendlerFiliale()) )
						slistOrHaendlerFilialListe.Add(vFiliale.getOrHaendlerFiliale(), vFiliale.getNummer());
				}
				else if ( vFiliale.getFirma() == strShopFirma )
				{
					if ( !slistShopFilialListe.ContainsKey(vFiliale.getNummer()) )
						slistShopFilialListe.Add(vFiliale.getNummer(), vFiliale.getOrHaendlerFiliale());
				}
			}
		}
	}
}
