/*
 * Builds a per-position XML record for a return or a cancellation of a mail-order position and
 * drops it into a per-company directory. It also loads external PDF documents by FTP, looks up
 * special foreign VAT rates, and recomputes absolute discounts after positions are cancelled or
 * returned. The export reads the order position, resolves the invoice number, credit note number
 * and branch, writes customer, quantity and barcode into a temp file, moves it with
 * VelnoVanMove2Dir, and appends a row to the log table. istXMLExportFil gates the export by the
 * setting of the branch's company. korrigiereNachlass groups positions by invoice, spreads the
 * discounts over the still delivered positions, cancels their sales and books them again at the
 * original time.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Xml;
using MiroRo.Basisdaten;
using MiroRo.Kunden;
using MiroRo.Misc;
using MiroRo.Verkauf;
using TaldeVik;
using HisUsr;

namespace MiroRo.DrareFen
{
	public partial class AI_VersandBestellungCS : AI_VersandBestellung
	{
		#region XML-Export nach HIS 2 Wawi
		/// <summary>
		/// Exportiert XML-Datei für 
		///		Schnittstelle HIS 2 Wawi 
		/// Im Fall eines Teilversand wird in der XML-Datei die Anzahl angegeben
		/// </summary>
		/// <param name="bRetoure">true => Retoure, false => Storno</param>
		/// <param name="strRetFil">
		/// Filiale die retourniert
		/// - wird die Filiale nicht mitgegeben, dann wird die am Kaufbeleg erfasste Filiale als Retourfiliale genommen
		/// </param>
		/// <param name="strBestNr">Bestellnummer</param>
		/// <param name="strRechNr">Rechnungsnummer</param>
		/// <param name="strGutsNr">Gutschriftnummer</param>
		/// <param name="strPos">Position</param>
		/// <param name="iAnz">Retourierte Anzahl</param>
		/// <param name="bMitVorPruefung">XML-Datei nur exportieren, wenn die entsprechende Filiale eingetragen ist</param>
		/// <returns>true falls der XML-Export erfolgreich war</returns>
		private static bool HISExportXMLRetoure(bool bRetoure, string strRetFil,
			string strBestNr, string strRechNr, string strGutsNr, string strPos,
			int iAnz = int.MaxValue, bool bMitVorPruefung = true)
		{
			// The start entry here and the end entry in the finally block bracket every run,
			// including early returns and rethrown exceptions.
			DBCode.Write_Prot(bRetoure ?
				string.Format("Start XML Export: Retoure. Bestellung {0} Position {1}", strBestNr == null ? string.Empty : strBestNr, strPos) :
				string.Format("Start XML Export: Storno. Rechnung {0} Position {1}", strRechNr == null ? string.Empty : strRechNr, strPos));
			// Declared outside the try so the finally block can dispose whichever tables were
			// opened before an early return or an exception.
			DBDatei BestDBFKopf = null;
			DBDatei BestDBFPos = null;
			DBDatei ORArtDBF = null;
			DBDatei EANDBF = null;
			try
			{
				// Bestellnr, Rechnr, Gutschriftnr, Pos sowie Anzahl aus den Daten ermitteln.
				if (strRechNr == null || strRechNr == string.Empty)
				{
					// At least one of invoice number and order number must be given; with both
					// missing nothing is exported and false is returned.
					if (strBestNr == null || strBestNr == string.Empty)
					{
						return false;
					}
				}
				// Positions are sought by order number followed by position number, e.g. order
				// "12345" and position "002" give the key "12345002".
				BestDBFPos = new DBDatei("VSP_BEST");
				BestDBFPos.select("VSP_BNP");
				if (BestDBFPos.HISSeek(strBestNr + strPos) != DBCode.__r4success)
				{
					return false;
				}
				// A missing invoice number is taken from the position; if the position has none
				// either, the export stops with false.
				if (strRechNr == null || strRechNr == string.Empty)
				{
					strRechNr = BestDBFPos.GetTrim("RECHNR");
				}
				if (strRechNr.Length == 0)
				{
					return false;
				}
				// Only returns read the credit note number from the position; cancellations keep
				// an empty one, which is what ends up in the log row.
				if (strGutsNr == null || strGutsNr == string.Empty)
				{
					strGutsNr = bRetoure ? BestDBFPos.GetTrim("GUTSNR") : string.Empty;
				}
				if (strRechNr.Length == 0)
				{
					return false;
				}
				// Export-Filiale ermitteln
				string strFil = string.Empty;
				// Returns use the given returning branch, else the branch stored at the position;
				// cancellations take the branch from the invoice header instead.
				if (bRetoure)
				{
					if (strRetFil == null || strRetFil == string.Empty)
					{
						strFil = BestDBFPos.GetTrim("FILIALE");
					}
					else
					{
						strFil = strRetFil;
					}
				}
				else
				{
					// Bei Storno die Filiale aus den Rechnungsdaten
					using (DBDatei RechDBFKopf = new DBDatei("VSK_RECH"))
					{
						RechDBFKopf.select("VSK_RN");
						// If the invoice header is not found, strFil stays empty and the check
						// below ends the export with false.
						if (RechDBFKopf.HISSeek(strRechNr) == DBCode.__r4success)
						{
							if (RechDBFKopf.GetInt("STATUS") == STATUS_RECH_STORNIERT)
							{
								strFil = RechDBFKopf.GetTrim("NACHLIEREF");
							}
							else
							{
								// Rechnung ist wieder am Leben
								strFil = BestDBFPos.GetTrim("FILIALE");
							}
						}
					}
				}
				if (strFil.Length == 0)
				{
					return false;
				}
				// With the pre-check, the branch's company must have XML export switched on,
				// meaning istXMLExportFil gives non-zero; callers pass false to skip this.
				if (bMitVorPruefung && istXMLExportFil(strFil) == 0)
				{
					return false;
				}
				// Copied because the quantity may be replaced by the stored return quantity and is
				// later written to the log row.
				int anz = iAnz;
				// XML-Datei erstellen

				#region XML-Datei erstellen

				string strXML = ((USR_User)USR_HisMandant.Exemplar()).getTmpFile();
				// Tab-indented output; the using block closes the writer before the file is moved,
				// so the move sees a complete document.
				XmlWriterSettings settings = new XmlWriterSettings();
				settings.Indent = true;
				settings.IndentChars = "\t";
				using (XmlWriter xml = XmlWriter.Create(strXML, settings))
				{
					// Restliche benötigte Daten sammeln
					BestDBFKopf = new DBDatei("VSK_BEST");
					// A missing order header throws; the outer catch logs and rethrows it.
					BestDBFKopf.select("VSK_BN");

					if (BestDBFKopf.HISSeek(strBestNr) != DBCode.__r4success)
					{
						DBCode.Write_Prot("XML Export - Bestellung nicht gefunden.");
						throw new ApplicationException("XML Export - Bestellung nicht gefunden.");
					}

					// The root element carries the ISHOP attribute only when the order header has
					// a shop number.
					xml.WriteComment("IShopnummer aus HIS");
					xml.WriteStartElement("Versandimport");
					string strIShop = BestDBFKopf.GetTrim("ISHOPNR");
					if (strIShop.Length > 0)
					{
						xml.WriteAttributeString("ISHOP", strIShop);
					}

					// Bestellung und angegebenen Position exportieren

					#region Bestellung und angegebenen Position exportieren

					xml.WriteStartElement("Bestellung");
					// The Update attribute of the order element is fixed to "1".
					xml.WriteAttributeString("ID", strBestNr);
					xml.WriteAttributeString("Rechnr", strRechNr);
					xml.WriteAttributeString("Update", "1");

					// Kunde exportieren
					#region Kunde exportieren

					string strKundNr = BestDBFKopf.GetTrim("KUND_NR");
					// The customer is loaded by the number from the order header and disposed once
					// the Kunde element is closed.
					using (AI_Kunde Kunde = new AI_Kunde(strKundNr))
					{
						xml.WriteStartElement("Kunde");
						xml.WriteAttributeString("Nummer", strKundNr);
						xml.WriteElementString("Firma", Kunde.getFirma().Trim());
						xml.WriteElementString("Vorname", Kunde.getName1().Trim());
						xml.WriteElementString("Nachname", Kunde.getName2().Trim());
						xml.WriteElementString("Zusatz", Kunde.getZusatz().Trim());
						xml.WriteElementString("Strasse", Kunde.getStrasse().Trim());
						xml.WriteElementString("PLZ", Kunde.getPLZ().Trim());
						xml.WriteElementString("Ort", Kunde.getOrt().Trim());
						string strISO2, strSNRID;
						// The country is mapped to ISO 3166 alpha-2; if the mapping fails, "DE" is
						// written instead, and the delivery country below is handled the same way.
						if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLand().Trim(), out strISO2, out strSNRID))
						{
							xml.WriteElementString("ISO3166", strISO2);
						}
						else
						{
							xml.WriteElementString("ISO3166", "DE");
						}
						// Gender is cut to one upper-case letter when its first character is W, M
						// or D in either case, e.g. "weiblich" becomes "W" and "Herr" becomes
						// empty.
						string strG = Kunde.getGeschlecht().Trim();
						if (strG.Length > 0)
						{
							if (strG[0] != 'W' && strG[0] != 'w' && strG[0] != 'M' && strG[0] != 'm' && strG[0] != 'D' && strG[0] != 'd')
							{
								strG = string.Empty;
							}
							else
							{
								strG = strG.Substring(0, 1).ToUpper();
							}
						}
						xml.WriteElementString("Geschlecht", strG);
						xml.WriteElementString("eMail", "händler@shop.example");		// wg. Abholungen als Standard eine Dummy-Adresse verwenden
						xml.WriteElementString("USt-IdNr", Kunde.getUSTID().Trim());

						// The flag only marks whether the delivery address applies; the delivery
						// fields are written either way.
						xml.WriteElementString("LAdresseAktiv", BestDBFKopf.GetBool("LIEFERADR") ? "1" : "0");
						xml.WriteElementString("LFirma", Kunde.getFirmaL().Trim());
						xml.WriteElementString("LVorname", Kunde.getName1L().Trim());
						xml.WriteElementString("LNachname", Kunde.getName2L().Trim());
						xml.WriteElementString("LZusatz", Kunde.getZusatzL().Trim());
						xml.WriteElementString("LStrasse", Kunde.getStrasseL().Trim());
						xml.WriteElementString("LPLZ", Kunde.getPLZL().Trim());
						xml.WriteElementString("LOrt", Kunde.getOrtL().Trim());
						strISO2 = null;
						strSNRID = null;
						if (AI_Einstellungen.ErmittleLandISO_Alpha2(Kunde.getLandL().Trim(), out strISO2, out strSNRID))
						{
							xml.WriteElementString("LISO3166", strISO2);
						}
						else
						{
							xml.WriteElementString("LISO3166", "DE");
						}

						xml.WriteEndElement();
					}
					#endregion

					// If this branch is not valid, the Filiale attribute stays empty and the
					// OR_ARTGR barcode lookup is skipped.
					var pFiliale = AI_Filiale.getObject(strFil);

					xml.WriteComment("Positions ID Wawi");
					xml.WriteComment("Update: R -> Ruecknahme, S -> Storno");
					xml.WriteStartElement("Pos");
					xml.WriteAttributeString("ID", BestDBFPos.GetTrim("POS"));
					string strHFil = string.Empty;
					if (pFiliale.istGueltig())
						strHFil = pFiliale.getOrHaendlerFiliale().Trim();
					// Retouren sollen von der OR-Filiale, die den Artikel versendet hat, zurückgenommen werden
					xml.WriteAttributeString("Filiale", strHFil); 
					// R marks a return and S a cancellation.
					xml.WriteAttributeString("Update", bRetoure ? "R" : "S");
					xml.WriteComment("Anzahl");
					// Zero and the default int.MaxValue both mean "not given", so the return
					// quantity stored at the position is used, e.g. a call without iAnz exports
					// RETOURANZ.
					if (anz == 0 || anz == int.MaxValue)
					{
						anz = BestDBFPos.GetInt("RETOURANZ");
					}
					xml.WriteElementString("Menge", anz.ToString());

					// Barcode ermitteln

					#region Barcode ermitteln

					string strBarcode = string.Empty;
					// Opened here with its index; the finally block disposes it.
					if (ORArtDBF == null)
					{
						ORArtDBF = new DBDatei("OR_ARTGR");
						ORArtDBF.select("OR_ARTGR");
					}
					if (pFiliale.istGueltig())
					{
						try
						{
							// The seek key is zero-padded to the table's field lengths, e.g.
							// lengths 6, 3 and 2 give "{0:D06}{1:D03}{2:D02}", so article 4711,
							// size 5 and company 1 give "00471100501".
							string strGetFmt = string.Format("{{0:D0{0}}}{{1:D0{1}}}{{2:D0{2}}}",
								ORArtDBF.GetFeldLen("IARTNR"), ORArtDBF.GetFeldLen("GROESSE"), ORArtDBF.GetFeldLen("FIRMA"));
							// The company text must convert to an integer; if this or the seek
							// throws, the barcode stays empty and the EAN table is tried.
							if (ORArtDBF.HISSeek(string.Format(strGetFmt,
									BestDBFPos.GetInt("IARTNR"), BestDBFPos.GetInt("GROEPOS"),
									Convert.ToInt32(pFiliale.getFirma()))) ==
								DBCode.__r4success)
							{
								strBarcode = ORArtDBF.GetTrim("H_EAN");
							}
						}
						catch (Exception)
						{
							strBarcode = string.Empty;
						}
					}
					// Fallback lookup by article number and size only, padded the same way; if it
					// also finds nothing, GTIN is written empty.
					if (strBarcode.Length == 0)
					{
						if (EANDBF == null)
						{
							EANDBF = new DBDatei("EAN_CODE");
							EANDBF.select("EAN_IART");
						}
						string strGetFmt = string.Format("{{0:D0{0}}}{{1:D0{1}}}",
								EANDBF.GetFeldLen("IARTNR"), EANDBF.GetFeldLen("GROESSE"));
						if (EANDBF.HISSeek(string.Format(strGetFmt, 
								BestDBFPos.GetInt("IARTNR"), BestDBFPos.GetInt("GROEPOS"))) ==
							DBCode.__r4success)
						{
							strBarcode = EANDBF.GetTrim("CODE");
						}
					}
					xml.WriteElementString("GTIN", strBarcode);

					#endregion

					// Closes Pos; the next two calls close Bestellung and Versandimport in that
					// order.
					xml.WriteEndElement();

					#endregion

					xml.WriteEndElement();
					xml.WriteEndElement();
					xml.Flush();
					xml.Close();
				}
				#endregion

				// Datei ins Zielverzeichnis verschieben
				List<string> dateiteile = new List<string>();
				// The file name is invoice, position and timestamp, e.g.
				// "R100_002__yy-MM-dd-HH-mm-ss-ms", with two underscores before the timestamp and
				// milliseconds unpadded.
				dateiteile.Add(strRechNr); dateiteile.Add("_"); dateiteile.Add(strPos); dateiteile.Add("_");
				DateTime now = DateTime.Now;
				dateiteile.Add(string.Format("_{0:yy}-{0:MM}-{0:dd}-{0:HH}-{0:mm}-{0:ss}-{1}", now, now.Millisecond));
				// The ".xml" extension is added by VelnoVanMove2Dir; a missing target directory
				// makes it throw.
				VelnoVanMove2Dir(strFil, strXML, string.Concat(dateiteile));

				// Erfolg in Protokolltabelle einstellen
				using (DBDatei RetourProt = new DBDatei("VSP_RXML"))
				{
					RetourProt.SetAutoAZ(false);
					RetourProt.select("VSP_RXML");
					DateTime dNow = DateTime.Now;
					string strTime = string.Format("{0:HH}{0:mm}{0:ss}", dNow);
					// A log row is written only if the append succeeds; the method still reports
					// true otherwise.
					if (RetourProt.NeuAppend() == DBCode.__r4success)
					{
						RetourProt.Put("BESTNR", strBestNr);
						RetourProt.Put("RECHNR", strRechNr);
						RetourProt.Put("GUTSNR", strGutsNr);
						RetourProt.Put("POS", strPos);
						RetourProt.Put("MENGE", anz);
						if (!bRetoure)
						{
							// The STORNO field is set only for cancellations; the time is stored
							// as HHmmss text.
							RetourProt.Put("STORNO", true);
						}
						RetourProt.PutDatum("LASTEXDATE", dNow);
						RetourProt.Put("LASTEXTIME", strTime);
						RetourProt.SchreibeAZ();
						RetourProt.unlock();
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				// Errors are logged and rethrown, so callers see failures as exceptions and
				// missing data as false.
				DBCode.Write_Prot("Fehler in  Export XML Fehler: " + ex.Message);
				throw;
			}
			finally
			{
				// Tables opened in any branch above are released here, before the end entry is
				// logged.
				if (BestDBFKopf != null) BestDBFKopf.Dispose();
				if (BestDBFPos != null) BestDBFPos.Dispose();
				if (ORArtDBF != null) ORArtDBF.Dispose();
				if (EANDBF != null) EANDBF.Dispose();
				DBCode.Write_Prot(bRetoure ?
					string.Format("Ende XML Export: Retoure. Bestellung {0} Position {1}", strBestNr == null ? string.Empty : strBestNr, strPos) :
					string.Format("Ende XML Export: Storno. Rechnung {0} Position {1}", strRechNr == null ? string.Empty : strRechNr, strPos));
			}
		}

		/// <summary>
		/// Finds the target directory in section DORRATOR of HisImport.ini in the user directory
		/// and moves the temp XML there under strName plus ".xml". XMLEXPORT keys are tried per
		/// company number: plain, two-digit (only below 10), then padded to the company number
		/// length, e.g. company 3 with length 4 tries FIRMA_3, FIRMA_03 and FIRMA_0003. UMSAETZE
		/// keys are tried the same way, with the subdirectory EXPORTXML appended.
		/// </summary>
		private static void VelnoVanMove2Dir(string strUmlFil, string strTempXML, string strName)
		{
			string strDVZ = string.Empty;
			string strFirma = string.Empty;
			AI_Filiale oFil = AI_Filiale.getObject(strUmlFil);
			if (oFil.istGueltig())
			{
				strFirma = oFil.getFirma().Trim();
				int iFirma = 0;
				try
				{
					// Non-numeric company text leaves iFirma at 0, so no key is tried and the
					// method throws below.
					iFirma = Convert.ToInt32(strFirma);
				}
				catch (Exception) { }
				if (iFirma > 0)
				{
					string strFmt = string.Format("DORRATOR_ZIELVERZEICHNIS_XMLEXPORT_FIRMA_{0}", iFirma);
					strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
					if (strDVZ == string.Empty && iFirma < 10)
					{
						strFmt = string.Format("DORRATOR_ZIELVERZEICHNIS_XMLEXPORT_FIRMA_{0:D02}", iFirma);
						strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
					}
					if (strDVZ == string.Empty)
					{
						string strGetFmt = string.Format("{{0:D0{0}}}", AI_Firma.getLenNummer());
						strFmt = "DORRATOR_ZIELVERZEICHNIS_XMLEXPORT_FIRMA_" + string.Format(strGetFmt, iFirma);
						strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
					}
					if (strDVZ == string.Empty)
					{
						// Da ist nur das Staging-Verzeichnis eingetragen
						// Bei XML-Export muss das entspr. Verzeichnis benutzt werden
						strFmt = string.Format("DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_{0}", iFirma);
						strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
						if (strDVZ == string.Empty)
						{
							strFmt = string.Format("DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_{0:D02}", iFirma);
							strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
						}
						if (strDVZ == string.Empty)
						{
							string strGetFmt = string.Format("{{0:D0{0}}}", AI_Firma.getLenNummer());
							strFmt = "DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_" + string.Format(strGetFmt, iFirma);
							strDVZ = MiroRo.MiroRoNET.GetIni("DORRATOR", strFmt, string.Empty, Path.Combine(DBCode.GetUSER(), "HisImport.ini"));
						}
						if (strDVZ.Length > 0)
							strDVZ = Path.Combine(strDVZ, "EXPORTXML");
					}
				}
			}
			if (strDVZ.Length == 0)
			{
				DBCode.Write_Prot("XML Export - Zielverzeichnis unbekannt.");
				throw new ApplicationException("XML Export - Zielverzeichnis unbekannt.");
			}
			string strTrans = Path.Combine(strDVZ, strName + ".xml");

			try
			{
				// The directory is created on demand before the move.
				if (!Directory.Exists(strDVZ))
				{
					Directory.CreateDirectory(strDVZ);
				}
				File.Move(strTempXML, strTrans);
			}
			catch (Exception)
			{
				// If the target already exists, e.g. the same name within one millisecond, it is
				// deleted and the move tried again; a second failure propagates.
				if (File.Exists(strTrans))
				{
					File.Delete(strTrans);
					File.Move(strTempXML, strTrans);
				}
				else
				{
					DBCode.Write_Prot("XML Export - Datei konnte nicht erstellt werden.");
					throw new ApplicationException("XML Export - Datei konnte nicht erstellt werden.");
				}
			}
		}

		/// <summary>
		/// Methode prüft ob ein XML zur eingetragenen Filiale erstellt werden soll
		/// </summary> 
		/// <param name="strFil">Filiale</param>
		/// <returns>gibt 0 zurück wenn nicht exportiert werden soll</returns>
		public static int istXMLExportFil(string strFil)
		{
			// Returns the XML export setting of the branch's company, or 0 when the branch or its
			// company is not valid.
			AI_Filiale oFilRet = AI_Filiale.getObject(strFil);
			if (oFilRet.istGueltig())
			{
				AI_Firma oFirmRet = AI_Firma.getObject(oFilRet.getFirma().Trim());
				if (oFirmRet.istGueltig())
				{
					return oFirmRet.getVersandXMLExport();
				}
			}
			return 0;
		}
		#endregion

		#region Fremdpapiere

		/// <summary>
		/// Versucht (abhängig von Typ) für eine Bestellung nicht vorhandene Papiere nachzuladen
		/// </summary>
		public virtual bool ladeFremdPapiere(string strFtp)
		{
			try
			{
				// The shop ID must convert to an integer; a failure here or in the lookup gives
				// false.
				using (AI_DrareFen ISSp = AI_DrareFen.getObject(Convert.ToInt32(base.getIShopID().Trim())))
				{
					return ladeFremdPapiere(strFtp, ISSp.getVSTypFremdPapiere());
				}
			}
			catch (Exception) { return false; }
		}
		public virtual bool ladeFremdPapiere(string strFtp, AI_DrareFen.TypFremdPapiere typ_fp)
		{
			// Only the IDStdFTP type is handled; an empty external ID also gives false.
			if (typ_fp != AI_DrareFen.TypFremdPapiere.IDStdFTP) return false;
			string idExtPap = base.getFremdId().Trim();

			if (idExtPap.Length == 0) return false;
			try
			{
				// strFtp is the first argument of every INI lookup below, so it selects which
				// settings apply.
				string strIni = strFtp;
				// FTP Servername
				string server = MiroRoNET.GetIniApp(strIni, "Server", "").Trim();
				// -1 means no port configured; the FTP call then uses 21.
				int port = MiroRoNET.GetIniApp(strIni, "Port", -1);
				string user = MiroRoNET.GetIniApp(strIni, "User", "").Trim();
				string pwd = MiroRoNET.GetIniApp(strIni, "Pwd", "").Trim();
				bool passiv = MiroRoNET.GetIniApp(strIni, "Passiv", 1) == 1;

				string LieferVerzeichnis = MiroRoNET.GetIniApp(strIni, "FremdDVZ", "").Trim();

				int use_secure = MiroRoNET.GetIniApp(strIni, "UseSecure", 0);
				string certFP = MiroRoNET.GetIniApp(strIni, "Fingerprint", string.Empty);

				string dvz = null;
				// arbeitsplatzbezogenen Wert bevorzugen
				dvz = MiroRoNET.GetIniArbApp(strIni, "DVZ", "").Trim();
				if (dvz.Length == 0)
				{
					// kein arbeitsplatzbezogener Wert in der ini? dann aber den normalen Wert ber f. diese Instanz der Anwendung
					dvz = MiroRoNET.GetIniApp(strIni, "DVZ", "").Trim();
				}
				AI_FTP.Protocol prot = AI_FTP.Protocol.Ftp;
				AI_FTP.FtpSecure secure = AI_FTP.FtpSecure.None;
				// UseSecure 1 selects SFTP, 2 explicit FTPS, 3 implicit FTPS; any other value
				// gives plain FTP.
				switch (use_secure)
				{
					case 1:
						prot = AI_FTP.Protocol.SFTP;
						secure = AI_FTP.FtpSecure.None;
						break;
					case 2:
						prot = AI_FTP.Protocol.Ftp;
						secure = AI_FTP.FtpSecure.Explicit;
						break;
					case 3:
						prot = AI_FTP.Protocol.Ftp;
						secure = AI_FTP.FtpSecure.Implicit;
						break;
					default:
						prot = AI_FTP.Protocol.Ftp;
						secure = AI_FTP.FtpSecure.None;
						break;
				}
				// Dies muss hier gesetzt werden
				AI_FTP.setShowErrorMsg(false);
				List<string> lstLoaded = null;
				// The filter is the external ID, "*" and "pdf", e.g. "A123*pdf"; if the call
				// returns 1 and loads nothing, it is repeated with "A123*PDF".
				string strFilter = string.Concat(idExtPap, "*", "pdf");
				if (AI_FTP.GetFilesFromFTPServer(out lstLoaded, strFilter, dvz, server, user, pwd, LieferVerzeichnis.Length > 0 ? LieferVerzeichnis : "/",
					true, port >= 0 ? port : 21, passiv, prot, secure, 60000, certFP, true, "") == 1
					&& lstLoaded.Count == 0)
				{
					AI_FTP.GetFilesFromFTPServer(out lstLoaded, strFilter.ToUpper(), dvz, server, user, pwd,
						LieferVerzeichnis.Length > 0 ? LieferVerzeichnis : "/",
					true, port >= 0 ? port : 21, passiv, prot, secure, 60000, certFP, true, "");
				}
			}
			catch (Exception) { }
			// Past the checks above, true is returned whether files were loaded or not, since
			// exceptions are swallowed.
			return true;
		}

		public static List<string> getFremdpapiere(AI_DrareFen.TypFremdPapiere typ,
			string strRechNr, bool bValidiere)
		{
			List<string> lick = new List<string>();
			if (bValidiere)
			{
				return null;
			}
			return lick;
		}

		#endregion
		#region Mwst für Auslandslieferungen
		/// <summary>
		/// gibt Mwst für Ausland zurück, falls keine Mwst Sonderregelung besteht wird false zurückgegeben
		/// </summary> 
		/// <param name="strFirma">Firma</param>
		/// <param name="strLKZ">Kuntenlaendkuerzel</param>
		/// <param name="iSatzNr">Mwstsatznummer</param>
		/// <returns>false wenn keine Sonderregelung gefunden </returns>
		public static bool getMwStAusland(string strFirma, string strLKZ, int iSatzNr, ref double dMwSt)
		{
			// Without the foreign VAT setting, or for a customer in the system's own country,
			// there is no special rate and false is returned.
			if (!AI_Einstellungen.VersandMwStAusland) return false;

			// Sollte der Kunde im Inland sitzen, dann gibt es keine abweichende Mwst
			if (AI_Einstellungen.Systemland == strLKZ.Trim()) return false;

			String strIsoAlpha2, strSNRID;
			// A country code that cannot be mapped to ISO alpha-2 gives false.
			if (!AI_Einstellungen.ErmittleLandISO_Alpha2(strLKZ, out strIsoAlpha2, out strSNRID)) return false;
			try
			{
				using (DBDatei DBSatzzuordnung = new DBDatei("LAENMWST"))
				{
					DBSatzzuordnung.select("LAENMWST");
					// The key is company, ISO code and rate number unpadded, e.g. "01", "AT" and 2
					// give "01AT2"; only on a hit is dMwSt changed.
					if (DBSatzzuordnung.HISSeek(strFirma + strIsoAlpha2 + iSatzNr.ToString()) == DBCode.__r4success)
					{
						dMwSt = DBSatzzuordnung.GetDouble("PROZENT");
						return true;
					}
				}
			}
			catch (Exception) { }
			return false;
		}

		#endregion

		#region Nachlassneuberechnung

		/// <summary>
		/// Methode korrigiert Nachlass, wenn Positionen mit umgewichteten Preisen storniert werden.<br />
		/// Nachlass wird für alle noch gelieferten Positionen die mit umgewichteten Preisen gebucht wurden anteilig aufgrund des Verkaufswertes neu berechnet <br />
		/// </summary>
		/// <param name="strBestNr">Bestnr</param>
		/// <param name="strPos">POsitionsnummer</param>
		/// <returns></returns>
		public static bool korrigiereNachlass(string strBestNr, string strPos)
		{
			// Wraps the single position in a list for the list overload.
			List<string> lPos = new List<string>();
			lPos.Add(strPos);
			return korrigiereNachlass(strBestNr, lPos);
		}

		/// <summary>
		/// Methode korrigiert Nachlass, wenn Positionen storniert werden.<br />
		/// Nachlass wird für alle in der liste überngebenen positionen aufgrund des Verkaufswertes neu berechnet <br />
		/// </summary>
		/// <param name="strBestNr">Bestnr</param>
		/// <param name="listPos">Summarische Positionsliste</param>
		/// <returns></returns>
		public static bool korrigiereNachlass(string strBestNr, List<string> listPos)
		{
			// Runs only when the extended discount setting is on; without it false is returned.
			if (!AI_Einstellungen.VersandErwRab) return false;
			bool b = false;
			// Datenbankdateien
			DBDatei BestDBFPos = null;
			DBDatei BestDBFRabKopf = null;
			DBDatei RechDBFPos = null;
			DBDatei BestDBFVKArt = null;
			// Bestellobjekt
			AI_VersandBestellungCS oBest = null;
			// Rechnüngen holen und Aufschlüsseln nach Rechungsnummer um den ursprünglichen Verkauf zu erhalten
			SortedList<string, List<string>> lRechPos = new SortedList<string, List<string>>();
			// There is no catch: exceptions propagate after the finally block has released the
			// tables and the order object.
			try
			{
				// Datenbank öffnen 
				#region Datenbank öffnen

				BestDBFRabKopf = new DBDatei("VSP_BRAB");
				if (!BestDBFRabKopf.isValid())
				{
					throw new ApplicationException("Fehler bei Neuberechnung Nachlass.\nDatenbankfehler.");
				}
				BestDBFRabKopf.select("VSP_BRBL");
				#endregion
				// Nachlass holen
				if (BestDBFRabKopf.HISSeek(strBestNr) != DBCode.__r4success) return false;
				bool bAbsolut = false;
				List<Nachlass> lstNachlass = new List<Nachlass>();
				do
				{
					Nachlass rab = new Nachlass();
					rab.m_bReduzierVk = BestDBFRabKopf.GetBool("REDUZIERVK");
					rab.m_dWert = BestDBFRabKopf.GetDouble("WERT");
					rab.m_bAufschlag = BestDBFRabKopf.GetBool("AUFSCHLAG");
					rab.m_bProzent = BestDBFRabKopf.GetBool("PROZENT");
					rab.m_strRechNr = BestDBFRabKopf.GetTrim("RECHNR");
					if (rab.m_bReduzierVk)
					{
						lstNachlass.Add(rab);
						if (!rab.m_bProzent)
						{
							bAbsolut = true;
						}
					}
					BestDBFRabKopf.HISSkip();
				} while (!BestDBFRabKopf.eof() && BestDBFRabKopf.GetStr("BESTNR") == strBestNr);
				if (!bAbsolut) return false;	// Nur berechnen, wenn absolute Nachlaesse vorhanden sind

				#region vorhandene Positionen holen

				BestDBFPos = new DBDatei("VSP_BEST");
				if (!BestDBFPos.isValid())
				{
					throw new ApplicationException("Fehler bei Neuberechnung Nachlass.\nDatenbankfehler.");
				}
				BestDBFPos.select("VSP_BNP");
				// Every given position must exist, else an exception is thrown; only positions
				// with an invoice and a status of returned, partly returned, or cancelled with a
				// sale date are grouped.
				foreach (string strP in listPos)
				{
					if (BestDBFPos.HISSeek(strBestNr + strP) != DBCode.__r4success)
					{
						throw new ApplicationException(string.Format("Fehler bei Neuberechnung Nachlass.\nBestellnr {0} oder Position {1} nicht gefunden.",
							strBestNr, strP));
					}
					string strRech = BestDBFPos.GetTrim("RECHNR");
					if (strRech.Length != 0)
					{
						int iStatus = BestDBFPos.GetInt("STATUS");
						// Nur Positionen mit Verkäufen berücksichtigen
						if (iStatus == STATUS_BESTPOS_RETOURNIERT ||
							iStatus == STATUS_BESTPOS_TEILWEISE_RETOURNIERT ||
							(iStatus == STATUS_BESTPOS_STORNIERT &&
								BestDBFPos.GetDatum("VKDATUM") != DateTime.MaxValue))
						{
							// For position "001" the next record must belong to the same order;
							// otherwise the whole recomputation ends with false.
							if (strP == "001")
							{
								BestDBFPos.HISSkip();
								if (BestDBFPos.eof() || strBestNr != BestDBFPos.GetStr("BESTNR"))
								{
									return false;
								}
							}
							if (lRechPos.ContainsKey(strRech))
							{
								lRechPos[strRech].Add(strP);
							}
							else
							{
								List<string> lRechPosP = new List<string>();
								lRechPosP.Add(strP);
								lRechPos.Add(strRech, lRechPosP);
							}
						}
					}
				}
				#endregion

				// An invoice is recomputed only if it has an absolute discount of its own.
				foreach (string strRech in lRechPos.Keys)
				{
					bool bNachlVorhanden = false;
					for (int i = 0; !bNachlVorhanden && i < lstNachlass.Count; i++)
					{
						if (lstNachlass[i].m_strRechNr == strRech && !lstNachlass[i].m_bProzent)
						{
							bNachlVorhanden = true;
						}
					}
					if (bNachlVorhanden)
					{
						#region Rechnung holen
						// Opened once and reused for every invoice.
						if (RechDBFPos == null)
						{
							RechDBFPos = new DBDatei("VSP_RECH");
						}
						if (!RechDBFPos.isValid())
						{
							throw new ApplicationException("Fehler bei Neuberechnung Nachlass.\nDatenbankfehler.");
						}
						RechDBFPos.select("VSP_RNP");
						if (RechDBFPos.HISSeek(strRech) != DBCode.__r4success)
						{
							throw new ApplicationException("Fehler bei Neuberechnung Nachlass.\nDatenbankfehler.");
						}
						double dNettoSumme = 0;
						SortedList<string, int> rechPosPos = new SortedList<string, int>();
						SortedList<string, double> verkWert = new SortedList<string, double>();
						SortedList<string, int> anzBest = new SortedList<string, int>();
						#region Positionen
						// Counts deliverable invoice positions whose order position is shipped or
						// partly returned, e.g. price 20 with 3 ordered and 1 returned adds 2
						// units and 40 to dNettoSumme.
						do
						{
							string strPos = RechDBFPos.GetStr("POS");
							if (RechDBFPos.GetInt("STATUS") == STATUS_RECHPOS_LIEFERBAR &&
								BestDBFPos.HISSeek(strBestNr + strPos) == DBCode.__r4success)
							{
								int iStatusBP = BestDBFPos.GetInt("STATUS");
								if (iStatusBP == STATUS_BESTPOS_VERSANDT || iStatusBP == STATUS_BESTPOS_TEILWEISE_RETOURNIERT)
								{
									// The record number is kept because later seeks move
									// BestDBFPos; the update loop returns to it with go().
									rechPosPos.Add(strPos, BestDBFPos.recNo());
									double dWert = BestDBFPos.GetDouble("RED_PREIS");
									verkWert.Add(strPos, dWert);
									int iAnz = BestDBFPos.GetInt("BEST_MENGE") - BestDBFPos.GetInt("RETOUR_ANZ");
									anzBest.Add(strPos, iAnz);
									dNettoSumme += AI_GlobalFnkt.AIRoundFrac(dWert * iAnz);
								}
							}
							RechDBFPos.HISSkip();
						} while (!RechDBFPos.eof() && RechDBFPos.GetStr("RECHNR") == strRech);
						#endregion
						#endregion
						// Without qualifying positions this invoice is left unchanged.
						if (rechPosPos.Count > 0)
						{
							#region Nachlass auf die Positionen berechnen

							// Ergebnisarray initialisieren
							SortedList<string, double> nachlPos = new SortedList<string, double>();
							foreach (KeyValuePair<string, int> val in rechPosPos)
							{
								nachlPos.Add(val.Key, 0);
							}
							// Nachlass zuordnen
							foreach (Nachlass rab in lstNachlass)
							{
								// A percentage discount adds price times percent per unit, e.g.
								// 10% on 20 adds 2.
								if (rab.m_strRechNr == strRech && rab.m_bReduzierVk)
								{
									if (rab.m_bProzent)
									{
										// Prozentualer Nachlass
										for (int i = 0; i < nachlPos.Keys.Count; i++)
										{
											string key = nachlPos.Keys[i];
											double dV = AI_GlobalFnkt.AIRoundFrac(verkWert[key] * rab.m_dWert / 100d);
											nachlPos[key] = nachlPos[key] + dV;
										}
									}
									else
									{
										// Absoluter Nachlass 
										double dProz = AI_GlobalFnkt.AIRoundFrac(rab.m_dWert / dNettoSumme * 100d);
										double dRestNachl = rab.m_dWert;
										for (int i = 0; i < nachlPos.Keys.Count; i++)
										{
											string key = nachlPos.Keys[i];
											double dV = verkWert[key];
											double dNachl = 0;
											int iAnz = anzBest[key];
											if (i == nachlPos.Keys.Count - 1)
											{
												dNachl = AI_GlobalFnkt.AIRoundFrac(dRestNachl / iAnz);
											}
											else
											{
												dNachl = AI_GlobalFnkt.AIRoundFrac(dV * dProz / 100d);
												dRestNachl -= AI_GlobalFnkt.AIRoundFrac(dNachl * iAnz);
											}
											nachlPos[key] = nachlPos[key] + dNachl;
										}
									}
								}
							}
							#endregion
							#region VK-Art holen
							// Opened once and reused for every invoice.
							if (BestDBFVKArt == null)
							{
								BestDBFVKArt = new DBDatei("VSP_BVKA");
							}
							if (!BestDBFVKArt.isValid())
							{
								throw new ApplicationException("Fehler bei Neuberechnung Nachlass.\nDatenbankfehler.");
							}
							BestDBFVKArt.select("VSP_BVKA");
							#endregion
							// Nachlass aktualisiieren (ggf. Verkauf neu schreiben)
							foreach (KeyValuePair<string, double> kvNachla in nachlPos)
							{
								double dVerkNach = kvNachla.Value;
								if (BestDBFPos.go(rechPosPos[kvNachla.Key]) == DBCode.__r4success &&
									BestDBFVKArt.HISSeek(strBestNr + kvNachla.Key) == DBCode.__r4success)
								{
									bool bVerkaufVorhanden = false;
									DateTime dtNachBucht = DateTime.MinValue;
									int iAnzahl = anzBest[kvNachla.Key];
									do
									{
										long lVkId = BestDBFVKArt.GetInt64("VERKID");
										if (lVkId > 0)
										{
											// Wenn die Verkaufsid gibt, dann den Vekauf stornieren 
											using (AI_Verkauf oVk = new AI_Verkauf(lVkId))
											{
												if (oVk.istGueltig() && !oVk.IstUmgetauscht())
												{
													dtNachBucht = oVk.getDatumZeit();
													if (oVk.stornieren())
													{
														// Hier kommen wir hin wenn der Vk erfolgreich storniert wurde
														iAnzahl--;
														bVerkaufVorhanden = true;
														int iAnz = BestDBFPos.GetInt("GEBUCHTANZ");
														// The booked count is lowered only if it is positive
														// and the record can be locked; the new per-unit
														// discount is stored with it.
														if (iAnz > 0 && BestDBFPos.HISLock())
														{
															BestDBFPos.PutZero("GEBUCHTANZ", iAnz - 1);
															// im Feld GESNACHLASS wird der letzte Nachlass zur Verkaufsposition vermerkt
															BestDBFPos.Put("GESNACHLAS", dVerkNach);
															BestDBFPos.unlock();
														}
													}
												}
											}


										}
										BestDBFVKArt.HISSkip();
									} while (iAnzahl > 0 && !BestDBFVKArt.eof() && BestDBFVKArt.GetStr("BESTNR") == strBestNr && BestDBFVKArt.GetStr("POS") == kvNachla.Key);
									if (bVerkaufVorhanden)
									{
										// Changes are flushed before the order object books again.
										BestDBFPos.flush();
										if (oBest == null)
										{
											// Created once and reused for all positions; disposed
											// in the finally block.
											oBest = new AI_VersandBestellungCS(strBestNr);
										}
										// Neu buchen mit Originalzeitpunkt
										if (dtNachBucht == DateTime.MinValue || dtNachBucht == DateTime.MaxValue)
											dtNachBucht = BestDBFPos.GetDatum("VKDATUM");

										// Buche Verkauf
										if (oBest.bucheVerkaeufe(kvNachla.Key, dtNachBucht))
										{
											// The result is true once at least one rebooking has
											// succeeded.
											b = true;
										}
									}
								}
							}
						}
					}
				}
			}
			finally
			{
				// Pending position changes are flushed before the table is disposed.
				if (BestDBFPos != null)
				{
					BestDBFPos.flush();
					BestDBFPos.Dispose();
				}
				if (BestDBFRabKopf != null) BestDBFRabKopf.Dispose();
				if (RechDBFPos != null) RechDBFPos.Dispose();
				if (BestDBFVKArt != null) BestDBFVKArt.Dispose();
				if (oBest != null) oBest.Dispose();
			}

			return b;
		}
		#endregion
	}
}
