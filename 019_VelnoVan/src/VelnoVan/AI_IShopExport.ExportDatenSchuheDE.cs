/*
 * Builds the in-memory data set for the shoe-shop XML export of one web shop. It holds a header
 * with date, time, interface name and update flag; the shop record with its languages and stock
 * branches; one entry per qualifying article; and master data for manufacturers and size ranges.
 * Tables are read in a fixed order: shop tables first, then the article table, then master data.
 * The branch list gathered at the start feeds every article's stock totals. In update mode a
 * helper first collects changed article numbers, and the loop exports only those. The ref
 * parameters return the article count, the picture article numbers and the last reached phase code
 * to the caller.
 */
using System;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Artikel;
using MiroRo.Misc;
using System.Diagnostics;
using MiroRo;
using System.Collections;
using System.Security.Cryptography;
using TorveRo;
using HISForm.Tools;
using System.ServiceModel;
using System.Windows.Forms;
namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {        
        /// <summary>
        /// needed eg. for http://www.schuhe.de
        /// only articles with changes since last export
        /// and update-flag are created
        /// </summary>
        /// <param name="strIShopNr">Number of IShop</param>
        /// <param name="Export">AI_IShopDataExport</param>
        /// <param name="listBilderListe">List of Pictures</param>
        /// <param name="iArtikelzaehler">number of Articles</param>
        /// <param name="iFStatus">Status</param>
        /// <param name="bUpdate">true if an update will be performed</param>
        /// <param name="bAuchOhneEAN">if true, articles without ean will also be exportet</param>
        /// <param name="strDebugDatei">Debugdatei</param>
        /// <returns>1 if successful, 0 on error, -1 if the shop data could not be read</returns>
        private int GetExportDataSchuheDE(string strIShopNr, ref AI_IShopDataExport Export, 
            ref List<string> listBilderListe, 
            ref int iArtikelzaehler, ref int iFStatus, bool bUpdate, bool bAuchOhneEAN, string strDebugDatei)
        {
            // Result handed back to the caller: stays 1 unless the outer catch sets it to 0; the
            // early returns of -1 leave the method without reaching the final return.
            int iStatus = 1;

			// prepare setup - start

			if (strDebugDatei == string.Empty)
			{
				// Without an explicit log file name, the name is looked up from the shop number,
				// and every Write_Prot call below writes to that file.
				strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
			}

			// Declared outside the try so the finally block can close and dispose the form even
			// when setup or the article loop throws.
			AI_WaitForm Waitform = null;

			// Number of articles per progress-bar step, recomputed once the article count is
			// known; iWaitTel is the running counter passed by ref to WaitStepIt together with it.
			int iWaitStep = 1;
			int iWaitTel = 0;

			// These two tables stay open across the whole article loop for the EAN checks, so they
			// are declared here and closed in the finally block instead of right after the header
			// is read like the other shop tables.
			DBDatei datArtCustC = null;
			DBDatei datEanCode = null;

			// prepare setup - end

			try
			{
				// The wait form is created and shown before any table is opened, so progress is
				// visible during the article scan and the article loop.
				Waitform = new AI_WaitForm(null, true, false);

				Waitform.StatusControlBox = true;
				Waitform.m_ProgressBar.Style = ProgressBarStyle.Continuous;

				Waitform.Show();

				// The title suffix is one of two text resources chosen by bUpdate, so an update
				// run can be told apart from a full run on screen.
				Waitform.TitelText = string.Format("schuhe.de-Export / {0}", bUpdate ? DBCode.DBGetText(114, 1, 3) : DBCode.DBGetText(114, 1, 4));
				// The info text resource is filled with the shop number and the current date and
				// time in the current culture's long date and long time patterns.
				string strInfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, System.DateTime.Now.ToLongDateString(), System.DateTime.Now.ToLongTimeString());

				// insert short_hint if used by a samba-share
				if (DBCode.GetSCHUH().StartsWith(@"\\"))
				{
					// The network path is appended on a second line of the info text, so the share
					// in use is shown alongside the shop and time.
					strInfoText = string.Format("{0}\r\n{1}", strInfoText, DBCode.GetSCHUH());
				}

				Waitform.InfoText = strInfoText;

				// The run announces two phases, determining the articles and then collecting their
				// data; iCurrentStep advances once per phase so MeldText is built for step 1 and
				// then step 2 out of 2.
				int iMaxStep = 2;
				int iCurrentStep = 0;

                // Filled only in update mode; the article loop then skips every article number not
                // contained in it. In a full run it stays empty and is not consulted.
                List<string> listArtNrUpdate = new List<string>();

				if (bUpdate)
				{
					// Each phase writes a start line and an end line to the debug log, the end
					// line carrying the article count.
					DBCode.Write_Prot("Ermittle geänderte Artikel - Start", strDebugDatei);

					iCurrentStep++;
					Waitform.MeldText = GlobaleFunktionen.getWaitMeldText(iCurrentStep, iMaxStep, "Ermittle geänderte Artikel");

					int iArtikelAnzahlUpdate = 0;
					// Fills listArtNrUpdate with the changed article numbers and returns the count
					// that is logged and used for the progress range.
					int iAnzAnzGes = pruefeAufGeaenderteArtikelFuerSchuheDe(strIShopNr, ref listArtNrUpdate, ref iArtikelAnzahlUpdate, ref Waitform);

					DBCode.Write_Prot(string.Format("Ermittle geänderte Artikel - Ende / {0} Artikel", iAnzAnzGes), strDebugDatei);

					DBCode.Write_Prot("Ermittle Artikeldaten für Export - Start", strDebugDatei);

					iCurrentStep++;
					Waitform.MeldText = GlobaleFunktionen.getWaitMeldText(iCurrentStep, iMaxStep, string.Format("Ermittle Artikeldaten für Export ({0} Artikel)", iAnzAnzGes));

					// The step size derived from the count lets WaitStepIt advance the bar in
					// chunks; Math.Max keeps the range at least 0..1, so a count of 0 still gives
					// a valid range.
					iWaitStep = GlobaleFunktionen.getWaitStep(iAnzAnzGes);
					Waitform.setRange(0, Math.Max(iAnzAnzGes, 1), iWaitStep);
					Waitform.Value = Waitform.Minimum;
				}
				else
				{
					DBCode.Write_Prot("Ermittle Anzahl Artikel - Start", strDebugDatei);

					iCurrentStep++;
					Waitform.MeldText = GlobaleFunktionen.getWaitMeldText(iCurrentStep, iMaxStep, "Ermittle Anzahl Artikel");

					// Full run: only the article count is needed up front to size the progress
					// range, since the loop below visits every article record.
					int iAnzAnzGes = pruefeShopArtikelSchuheDe();

					DBCode.Write_Prot(string.Format("Ermittle Anzahl Artikel - Ende / {0} Artikel", iAnzAnzGes), strDebugDatei);

					DBCode.Write_Prot("Ermittle Artikeldaten für Export - Start", strDebugDatei);

					iCurrentStep++;
					Waitform.MeldText = GlobaleFunktionen.getWaitMeldText(iCurrentStep, iMaxStep, string.Format("Ermittle Artikeldaten für Export ({0} Artikel)", iAnzAnzGes));

					iWaitStep = GlobaleFunktionen.getWaitStep(iAnzAnzGes);
					Waitform.setRange(0, Math.Max(iAnzAnzGes, 1), iWaitStep);
					Waitform.Value = Waitform.Minimum;
				}

				#region allgemeine Vorbereitungen

				// IShopNr as number and formated
				string strCurrency = AI_Mandant.HauptMandantObj.getWaehrung();

				// The shop number padded to three digits, e.g. "7" becomes "007"; this padded form
				// is the key for the shop table seeks and is compared with the stored ISHOPNR
				// values. A non-numeric shop number throws here, and the outer catch turns that
				// into a result of 0.
				string strShopNr = string.Format("{0:D03}", Convert.ToInt32(strIShopNr));
				// One timestamp feeds both header fields, so date and time belong to the same
				// instant; {0:d} and {0:T} use the current culture's short date and long time
				// patterns.
				System.DateTime d = DateTime.Now;
				string strDate = string.Format("{0:d}", d);
				string strTime = string.Format("{0:T}", d);

				Export.Datum = strDate;
				Export.Zeit = strTime;
				Export.Schnittstelle = "SCHUHE.DE 5.2";
				// The header flag is the string "1" for an update run and "0" for a full run.
				Export.Update = (bUpdate) ? "1" : "0";

				// maximum size
				int iMaxGr = AI_Einstellungen.MaxGroesse;

				// Set text for HTML-shops
				bool bHTMLText = AI_Einstellungen.HTMLShopText;

				// workaround RUNDS-Bestand
				bool bRunds = DBMem.GetMemBool("SYSTEM.MEM", "P_RUNDS");
				// When P_QUADATO is set and no export storage mode is configured (0), mode 1 is
				// forced. Mode 1 exports the plain storage location text.
				bool bQuadato = DBMem.GetMemBool("SYSTEM.MEM", "P_QUADATO");

				// Mode 2 writes the location split into its five parts, and any value other than 1
				// or 2 writes no location at all.
				int iExpLager = m_Einstellungen.iExportLagerort;
				// Example: iExportLagerort 0 with P_QUADATO set gives 1; iExportLagerort 2 stays 2
				// whether the flag is set or not.
				if (iExpLager == 0 & bQuadato)
				{
					iExpLager = 1;
				}

				// The shop header, shop language and shop-to-branch tables are needed only for the
				// header and are closed as soon as it is read.
				DBDatei datIShop = new DBDatei("ISHOP");
				DBDatei datIShopSpr = new DBDatei("ISHOPSPR");
				DBDatei datIShopF2S = new DBDatei("ISHOPF2S");
				datArtCustC = new DBDatei("ARTCUSTC");

				datEanCode = new DBDatei("EAN_CODE");
				// Cache from branch number to its trimmed ILN, shared by all articles so each
				// branch is loaded at most once per run; a branch that fails to load is cached
				// with an empty string and not tried again.
				SortedList<string, string> ht = new SortedList<string, string>();

				#endregion

				// --- export head of xml - start
				iFStatus = 1;
				// iFStatus 1 marks this check, so a -1 result with phase 1 means one of the five
				// tables could not be opened or given its index.
				if (datIShop.isValid() == false || datIShopSpr.isValid() == false || datIShopF2S.isValid() == false || datArtCustC.isValid() == false || datEanCode.isValid() == false)
				{
					return -1;
				}

				// Each table gets an index selected before seeking; EAN_CODE is switched to its
				// EAN_IART index so it can be sought by IARTNR inside the article loop.
				if (datIShop.select("ISHOP") != DBDatei.SUCCESS || datIShopSpr.select("ISHOPSPR") != DBDatei.SUCCESS || datIShopF2S.select("ISHOPF2S") != DBDatei.SUCCESS || datArtCustC.select("ARTCUSTC") != DBDatei.SUCCESS || datEanCode.select("EAN_IART") != DBDatei.SUCCESS)
				{
					return -1;
				}

				// Positions the shop table on its first record before the seek; iFStatus 2 tells
				// the caller that a -1 from here means the shop number itself was not found.
				datIShop.HISTop();
				iFStatus = 2;
				if (datIShop.HISSeek(strShopNr) != DBDatei.SUCCESS)
				{
					return -1;
				}

				iFStatus = 3;
				// Branch number, names and short text come trimmed from the found shop record;
				// FilialNr later selects the branch for every price lookup.
				Export.ShopDaten = new AI_IShopDaten();
				Export.ShopDaten.ShopNr = strShopNr;
				Export.ShopDaten.FilialNr = datIShop.GetTrim("FILIALE");
				Export.ShopDaten.Name1 = datIShop.GetTrim("NAME1");
				Export.ShopDaten.Name2 = datIShop.GetTrim("NAME2");
				Export.ShopDaten.Kurztext = datIShop.GetTrim("KURZ");

				string strMandant = AI_Filiale.getObject(Export.ShopDaten.FilialNr).getMandant();

				iFStatus = 4;
				List<AI_IShopSprache> listSprachen = new List<AI_IShopSprache>();
				// Reads consecutive language records from the seek position for as long as their
				// shop number still equals strShopNr; Index numbers them 1, 2, 3 in reading order.
				if (datIShopSpr.HISSeek(strShopNr) == DBDatei.SUCCESS)
				{
					int iCo = 1;
					while (datIShopSpr.eof() == false && datIShopSpr.GetTrim("ISHOPNR") == strShopNr)
					{
						AI_IShopSprache ishopspr = new AI_IShopSprache();

						ishopspr.Index = Convert.ToString(iCo++);
						ishopspr.SprachNr = datIShopSpr.GetStr("SPRACHE");
						listSprachen.Add(ishopspr);

						datIShopSpr.HISSkip();
					}
				}
				iFStatus = 5;
				// The collected languages are copied into a fixed-size array; with no language
				// records for the shop the array has length zero.
				Export.ShopDaten.Sprachen = new AI_IShopSprachen();
				Export.ShopDaten.Sprachen.Sprache = new AI_IShopSprache[listSprachen.Count];
				for (int i = 0; i < listSprachen.Count; i++)
				{
					Export.ShopDaten.Sprachen.Sprache[i] = listSprachen[i];
				}

				iFStatus = 6;
				List<string> listFilialanzeigen = new List<string>();
				// Collects the branch numbers assigned to this shop in the same way; this list
				// decides which branches' stock is summed and listed for every article.
				if (datIShopF2S.HISSeek(strShopNr) == DBDatei.SUCCESS)
				{
					while (datIShopF2S.eof() == false && datIShopF2S.GetTrim("ISHOPNR") == strShopNr)
					{
						listFilialanzeigen.Add((datIShopF2S.GetStr("FILIALE")));
						datIShopF2S.HISSkip();
					}
				}
				iFStatus = 7;
				// The three shop tables are not used again, so they are closed before the article
				// loop; ARTCUSTC and EAN_CODE stay open for it.
				datIShopF2S.close();
				datIShopSpr.close();
				datIShop.close();
				// --- export head of xml - end

				// --- export article data - start

				List<AI_IShopArtikel> listExportArtikel = new List<AI_IShopArtikel>();
				// Finished article entries are gathered in listExportArtikel and copied into the
				// export's array after the loop.
				iFStatus = 8;

                // begin read articles
                DBDatei datArtikel = new DBDatei();
                iFStatus = 9;
                iFStatus = 10;
                iFStatus = 11;
                // The article table is opened on its own and ordered by IARTNR; if either step
                // fails the method returns -1 with iFStatus 11.
                if (datArtikel.OpenDatei("ARTIKEL") != DBDatei.SUCCESS || datArtikel.select("IARTNR") != DBDatei.SUCCESS)
                {
                    return -1;
                }
                datArtikel.HISTop();
                // Unit names indexed from 0, while an article's unit number counts from 1; used
                // only by the extended field export.
                string[] arrExporteinheiten = AI_Einstellungen.getEinheiten();

                iFStatus = 12;
                // Current article number as an int; it is added to a phase base such as 13000000
                // to form iFStatus, so the error handler can recover the article from the code.
                int iIArtNr = 0;
                // One branch object is reused for every ILN lookup and disposed after the loop.
                AI_Filiale FiliObj = new AI_Filiale();
                // A single article object is reloaded for each record instead of creating one per
                // article, and is disposed when the loop ends.
                using (AI_Artikel objXP = new AI_Artikel())
                {
                    // Start value only; overwritten with IARTNR for every record that passes the
                    // update and deleted checks.
                    string strArtikel_Nr = "XXXXXX";
                    // Holds the digits-only EAN of the current article; it serves only the length
                    // check in the EAN requirement.
                    string strEAN = "";
                    // loop over all articles
                    while (datArtikel.eof() == false)
                    {
                        // Each article has its own try, so an exception in one article is logged
                        // and the loop carries on with the next record.
                        try
                        {
                            // Every skip path calls HISSkip itself because continue jumps past the
                            // HISSkip at the end of the loop; without it the same record would be
                            // read again endlessly.
                            if (bUpdate == true)
                            {
                                if (listArtNrUpdate.Contains(datArtikel.GetStr("IARTNR")) == false)
                                {
                                    datArtikel.HISSkip();
                                    continue;
                                }
                            }

                            // The bar advances for every article the update filter lets through,
                            // including deleted or later skipped ones, so it tracks records
                            // visited rather than articles exported.
                            GlobaleFunktionen.WaitStepIt(ref Waitform, iWaitStep, ref iWaitTel);

                            // Records marked deleted in the table are left out.
                            if (datArtikel.deleted())
                            {
                                datArtikel.HISSkip();
                                continue;
                            }

                            // check if has EAN
                            if (!bAuchOhneEAN)
                            {
                                // With the EAN requirement active, an article needs an EAN_CODE
                                // record, or else an ARTCUSTC record under its number followed by
                                // 8999; without either it is skipped.
                                strArtikel_Nr = datArtikel.GetStr("IARTNR");

                                if (datEanCode.HISSeek(strArtikel_Nr) != TaldeVik.DBCode.__r4success)
                                {
                                    // The key is the article number with the literal text 8999
                                    // appended, so for an article number A the lookup key is A
                                    // followed by 8999.
                                    if (datArtCustC.HISSeek(strArtikel_Nr + "8999") == TaldeVik.DBCode.__r4success)
                                    {
                                        // article is exported without EAN entry
                                    }
                                    else
                                    {
                                        datArtikel.HISSkip();
                                        continue;
                                    }
                                }
                                else
                                {
                                    // Only the digits of the stored code count, so spaces and
                                    // separators drop out: "4 012345 678901" yields 13 digits and
                                    // passes, while "12345" yields 5 and the article is skipped.
                                    // Only the first EAN_CODE record found for the article is
                                    // checked.
                                    strEAN = "";
                                    foreach (char c in datEanCode.GetTrim("CODE").ToCharArray())
                                    {
                                        if (Char.IsDigit(c))
                                        {
                                            strEAN += c;
                                        }
                                    }
                                    // workaround: valid EANs only if they have the length 12 or 13
                                    if (strEAN.Length < 12 || strEAN.Length > 13)
                                    {
                                        datArtikel.HISSkip();
                                        continue;
                                    }
                                }
                            }
                            else
                            {
                                // Without the EAN requirement every non-deleted article goes on to
                                // be loaded.
                                strArtikel_Nr = datArtikel.GetStr("IARTNR");
                            }

                            // Throws for a non-numeric article number; the per-article catch then
                            // logs the error and the record is dropped.
                            iIArtNr = Convert.ToInt32(strArtikel_Nr);

                            // Sets the class's error status text to name the article about to be
                            // loaded.
                            strFehlerStatus = string.Format("Der Artikel \"{0}\" soll geladen werden!", strArtikel_Nr);
                            objXP.loadWithIArtNr(strArtikel_Nr);
                            AI_IShopArtikel artikel_one = new AI_IShopArtikel();
                            // Phase code 13 plus the article number: article 123 gives 13000123,
                            // and later sections raise the leading part to 14, 15 and so on.
                            iFStatus = 13000000 + iIArtNr;
                            // Articles the object reports as not valid after loading are left out
                            // without a log entry and without being counted.
                            if (objXP.istGueltig())
                            {
                                Trace.WriteLine(strArtikel_Nr);
                                // The exported article number goes through the export mask helper;
                                // the picture number below takes the raw IARTNR field instead.
                                artikel_one.ArtikelNr = getArtikelNrMitMaske4Export(objXP.getArtikel_Nr());
                                // The size range number is written as plain decimal text without
                                // padding.
                                artikel_one.GroessengangNr = string.Format("{0:D}", objXP.getGroess());
                                artikel_one.FabrikArtikelNr = objXP.getLiefNr().TrimEnd();

                                // Location output follows iExpLager as adjusted before the loop.
                                switch (iExpLager)
                                {
                                    case 1:
                                        artikel_one.Lagerort = objXP.getLagerort().Trim();
                                        break;
                                    case 2:
                                        string strLagerFiliale;
                                        string strLagerortEtage;
                                        string strLagerortGang;
                                        string strLagerortRegal;
                                        string strLagerortFach;
                                        //  Der Lagerort wird fuer den Artikel so aufgesplittet, wie er im System hinterlegt ist...
                                        //  Achtung: Ist keine Aufsplittung konfiguriert, werden auch alle Nullteile zurueckgeliefert...

                                        if (objXP.getLagerort(out strLagerFiliale, out strLagerortEtage, out strLagerortGang, out strLagerortRegal, out strLagerortFach))
                                        {
                                            // Only when getLagerort returns true is a single
                                            // detail entry created and marked as specified; on
                                            // false the article carries no location.
                                            artikel_one.LagerorteDetails = new AI_IShopArtikelLagerorteDetails();
                                            artikel_one.LagerorteDetailsSpecified = true;
                                            artikel_one.LagerorteDetails.LagerortDetail = new AI_IShopArtikelLagerortDetail[1];
                                            artikel_one.LagerorteDetails.LagerortDetail[0] = new AI_IShopArtikelLagerortDetail();
                                            artikel_one.LagerorteDetails.LagerortDetail[0].Filiale = strLagerFiliale;
                                            artikel_one.LagerorteDetails.LagerortDetail[0].Etage = strLagerortEtage;
                                            artikel_one.LagerorteDetails.LagerortDetail[0].Gang = strLagerortGang;
                                            artikel_one.LagerorteDetails.LagerortDetail[0].Regal = strLagerortRegal;
                                            artikel_one.LagerorteDetails.LagerortDetail[0].Fach = strLagerortFach;
                                        }
                                        break;
                                    default:
                                        break;
                                }

                                artikel_one.Fabrikbezeichnung = objXP.getBezeich().TrimEnd();

                                // begin Marke usw. einstellen
                                iFStatus = 14000000 + iIArtNr;

                                // schuhe.de Besonderheit: Signal2 "100" ergibt Hersteller "1000"
                                if (m_Einstellungen.bDratafen)
                                {
                                    if (objXP.getSignal2().Trim() == "100")
                                    {
                                        artikel_one.HerstellerNr = "1000";
                                    }
                                    else
                                    {
                                        // Any other Signal2 keeps the supplier number, taken
                                        // untrimmed in this branch while it is trimmed when
                                        // bDratafen is off.
                                        artikel_one.HerstellerNr = objXP.getLieferant();
                                    }
                                }
                                else
                                {
                                    artikel_one.HerstellerNr = objXP.getLieferant().TrimEnd();
                                }
                                artikel_one.LieferantenNr = objXP.getBezugNr().TrimEnd();
                                artikel_one.MarkenNr = objXP.getMarke().TrimEnd();
                                // Every exported article is marked active.
                                artikel_one.iAktiv = 1;
                                // Picture number is the raw IARTNR field value, not the masked
                                // article number.
                                artikel_one.BildNr = datArtikel.GetStr("IARTNR");
                                artikel_one.WarengruppenNr = objXP.getWarGrp().TrimEnd();
                                // Colour and material numbers are cast to int and written as plain
                                // decimal text.
                                artikel_one.FarbNr = ((int)objXP.getFarbe()).ToString();
                                artikel_one.MaterialNr = ((int)objXP.getMaterial()).ToString();
                                // end Marke usw. einstellen

                                // begin preisgruppen einstellen
                                iFStatus = 15000000 + iIArtNr;
                                artikel_one.Preisgruppen = new AI_IShopArtikelPreisgruppen();
                                string strWaehrung;
                                List<AI_IShopArtikelPreisgruppe> listPreisgruppe = new List<AI_IShopArtikelPreisgruppe>();
                                // Group count from the article; the size object for its size range
                                // turns group boundary indexes into size texts.
                                int iCo2 = objXP.getAnzPreisGrp();
                                AI_Groessen GroObj = AI_Groessen.getObject(objXP.getGroess());
                                // One price group entry per group the article defines, numbered
                                // from 1 in GruppenNr.
                                for (int t = 0; t < iCo2; t++)
                                {
                                    AI_PreisGrp objEP = new AI_PreisGrp();
                                    try
                                    {
                                        AI_IShopArtikelPreisgruppe _IShopArtikelPreisgruppe = new AI_IShopArtikelPreisgruppe();
                                        objEP = objXP.getPreisGrp(t);

                                        if (t == 0)
                                        {
                                            // The VAT rate comes from the first group only; "#.00"
                                            // gives e.g. 19 as "19.00", using the current
                                            // culture's decimal separator.
                                            artikel_one.Mehrwertsteuersatz = string.Format("{0:#.00}", objEP.getMwStProz());
                                        }
                                        // Group bounds are size indexes; the shown price is the
                                        // active branch price at the group's first size, formatted
                                        // with two decimals.
                                        _IShopArtikelPreisgruppe.VonGrIndex = (objEP.getGrVon()).ToString();
                                        _IShopArtikelPreisgruppe.BisGrIndex = (objEP.getGrBis()).ToString();
                                        _IShopArtikelPreisgruppe.GruppenNr = (t + 1).ToString();
                                        _IShopArtikelPreisgruppe.VKPreis = string.Format("{0:0.00}", objXP.getAktivPreis(Export.ShopDaten.FilialNr, objEP.getGrVon(), out strWaehrung));
                                        if (strWaehrung == "")
                                        {
                                            // An empty currency from the price lookup falls back
                                            // to the main client's currency.
                                            strWaehrung = strCurrency;
                                        }
                                        _IShopArtikelPreisgruppe.Waehrung = strWaehrung;
                                        // Size texts for both bounds come from the article's size
                                        // range with trailing blanks removed.
                                        _IShopArtikelPreisgruppe.VonGroesse = GroObj.getGroesse(objEP.getGrVon()).TrimEnd();
                                        _IShopArtikelPreisgruppe.BisGroesse = GroObj.getGroesse(objEP.getGrBis()).TrimEnd();

                                        listPreisgruppe.Add(_IShopArtikelPreisgruppe);
                                    }
                                    finally
                                    {
                                        // Disposed in finally so each price group object is
                                        // released even when a lookup throws.
                                        objEP.Dispose();
                                    }
                                }
                                // The list is copied into a fixed array; an article without price
                                // groups gets an empty array.
                                artikel_one.Preisgruppen.Preisgruppe = new AI_IShopArtikelPreisgruppe[listPreisgruppe.Count];
                                for (int i = 0; i < listPreisgruppe.Count; i++)
                                {
                                    artikel_one.Preisgruppen.Preisgruppe[i] = listPreisgruppe[i];
                                }
                                // end preisgruppen einstellen

                                iFStatus = 16000000 + iIArtNr;

                                // Ersatz für Preisgruppen: Preise der einzelnen ArtNrn
                                artikel_one.VKPreise = new AI_IShopArtikelVKPreise();
                                List<AI_IShopArtikelVKPreis> listVKPreis = new List<AI_IShopArtikelVKPreis>();
                                // Sizes are indexed 1..iMaxGr, and only indexes inside the
                                // article's own range iVonGr..iBisGr produce entries; with iVonGr
                                // 3 and iBisGr 5 the loop yields entries for sizes 3, 4 and 5.
                                uint iVonGr = objXP.getGrVon();
                                uint iBisGr = objXP.getGrBis();

                                for (int i = 1; i <= iMaxGr; i++)
                                {
                                    AI_IShopArtikelVKPreis vk1_one = new AI_IShopArtikelVKPreis();
                                    if (i >= iVonGr && i <= iBisGr)
                                    {
                                        double[] aVKPr;
                                        // Returns the sale prices for one size; VK1 to VK3 are set
                                        // only for elements that exist, so a two-element result
                                        // leaves VK3 unset.
                                        objXP.getVkPreise(Export.ShopDaten.FilialNr, i, out strWaehrung, out aVKPr);
                                        if (aVKPr.Length >= 1)
                                        {
                                            vk1_one.VK1 = string.Format("{0:0.00}", aVKPr[0]);
                                        }
                                        if (aVKPr.Length >= 2)
                                        {
                                            vk1_one.VK2 = string.Format("{0:0.00}", aVKPr[1]);
                                        }
                                        if (aVKPr.Length >= 3)
                                        {
                                            vk1_one.VK3 = string.Format("{0:0.00}", aVKPr[2]);
                                        }
                                        // VKPreis is the active price for that size; its currency
                                        // replaces the one from getVkPreise and falls back to the
                                        // client currency when empty.
                                        vk1_one.VKPreis = string.Format("{0:0.00}", objXP.getAktivPreis(Export.ShopDaten.FilialNr, i, out strWaehrung));
                                        vk1_one.GrIndex = i.ToString();
                                        if (strWaehrung == "")
                                        {
                                            strWaehrung = strCurrency;
                                        }
                                        vk1_one.Waehrung = strWaehrung;
                                        listVKPreis.Add(vk1_one);
                                    }
                                }
                                artikel_one.VKPreise.VKPreis = new AI_IShopArtikelVKPreis[listVKPreis.Count];
                                for (int i = 0; i < listVKPreis.Count; i++)
                                {
                                    artikel_one.VKPreise.VKPreis[i] = listVKPreis[i];
                                }

                                // begin Kategorien einstellen (eigentlich nur für HTML-Shops)
                                iFStatus = 17000000 + iIArtNr;
                                // Categories, short descriptions and full descriptions get
                                // containers without entries.
                                artikel_one.Kategorien = new AI_IShopArtikelKategorien();
                                List<AI_IShopArtikelKategorie> listKategorie = new List<AI_IShopArtikelKategorie>();

                                // end Kategorien einstellen

                                iFStatus = 18000000 + iIArtNr;

                                // begin Kurz- und Vollbeschreibung einstellen (eigentlich nur für HTML-Shops)
                                artikel_one.Kurzbeschreibungen = new AI_IShopArtikelKurzbeschreibungen();

                                List<AI_IShopArtikelKurzbeschreibung> listKurzbeschreibung = new List<AI_IShopArtikelKurzbeschreibung>();

                                artikel_one.Beschreibungen = new AI_IShopArtikelBeschreibungen();

                                List<AI_IShopArtikelBeschreibung> listBeschreibung = new List<AI_IShopArtikelBeschreibung>();
                                // end Kurz- und Vollbeschreibung einstellen

                                iFStatus = 19000000 + iIArtNr;

                                // Bestandsfilialen kopieren
                                List<string> listBestaende = new List<string>();
                                // Every article starts from the same branch list read from the
                                // shop-to-branch table.
                                foreach (string strFili in listFilialanzeigen)
                                {
                                    listBestaende.Add(strFili);
                                }

                                iFStatus = 20000000 + iIArtNr;
                                // Both stock containers are always created; per-branch entries are
                                // allocated only when the branch-stock setting is on and the shop
                                // has branches.
                                artikel_one.Bestaende = new AI_IShopArtikelBestaende();
                                artikel_one.BestaendeFilialen = new AI_IShopArtikelBestaendeFilialen();
                                if (m_Einstellungen.bFilialBestaende == true)
                                {
                                    if (listBestaende.Count > 0)
                                    {
                                        artikel_one.BestaendeFilialen.BestandFiliale = new AI_IShopArtikelBestandFiliale[listBestaende.Count];
                                    }
                                }
                                // Per-size stock summed over all branches, with index 0 holding
                                // size 1, plus a grand total that drives the only-with-stock
                                // filter below.
                                int[] iBest = new int[iMaxGr];
                                int iBestTot = 0;
                                if (listBestaende.Count > 0)
                                {
                                    string[] arrFili = new string[listBestaende.Count];
                                    for (int i = 0; i < listBestaende.Count; i++)
                                    {
                                        arrFili[i] = listBestaende[i];
                                    }

                                    SortedList<string, int[]> arrBestCount = new SortedList<string, int[]>();
                                    // Stock per branch as an array by size index; a branch missing
                                    // from the result counts as zero for every size.
                                    arrBestCount = objXP.getVirtuellBestAll(arrFili, false, bRunds);
                                    int[] arrBest = new int[iMaxGr];
                                    for (int i = 0; i < listBestaende.Count; i++)
                                    {
                                        if (!arrBestCount.TryGetValue(listBestaende[i], out arrBest))
                                        {
                                            arrBest = new int[iMaxGr];
                                        }

                                        // Raw values including negatives are added, so +2 in one
                                        // branch and -2 in another give a total of 0.
                                        for (int ar = 0; ar < arrBest.Length; ar++)
                                        {
                                            iBest[ar] = iBest[ar] + arrBest[ar];
                                            iBestTot += arrBest[ar];
                                        }

                                        if (m_Einstellungen.bFilialBestaende == true)
                                        {
                                            artikel_one.BestaendeFilialen.BestandFiliale[i] = new AI_IShopArtikelBestandFiliale();
                                            artikel_one.BestaendeFilialen.BestandFiliale[i].Filiale = listBestaende[i];

                                            // Each branch's ILN is loaded once and then reused
                                            // from ht for later articles.
                                            if (!ht.ContainsKey(listBestaende[i]))
                                            {
                                                if (FiliObj.load(listBestaende[i]))
                                                {
                                                    ht.Add(listBestaende[i], FiliObj.getILN().Trim());
                                                }
                                                else
                                                {
                                                    ht.Add(listBestaende[i], "");
                                                }
                                            }

                                            artikel_one.BestaendeFilialen.BestandFiliale[i].GLN = ht[listBestaende[i]];

                                            // One entry per size in the article's range, e.g.
                                            // sizes 3..5 give an array of 3, filled in size order
                                            // with is2 as the array position.
                                            artikel_one.BestaendeFilialen.BestandFiliale[i].Bestand = new AI_IShopArtikelBestand[(iBisGr - iVonGr) + 1];

                                            iCo2 = 1;
                                            for (int is2 = 0; iCo2 <= iMaxGr; iCo2++)
                                            {
                                                if (iCo2 >= iVonGr && iCo2 <= iBisGr)
                                                {
                                                    artikel_one.BestaendeFilialen.BestandFiliale[i].Bestand[is2] = new AI_IShopArtikelBestand();
                                                    artikel_one.BestaendeFilialen.BestandFiliale[i].Bestand[is2].GrIndex = iCo2.ToString();
                                                    // Negative branch stock is exported as 0 because
                                                    // Menge is unsigned.
                                                    if (arrBest[iCo2 - 1] < 0)
                                                    {
                                                        artikel_one.BestaendeFilialen.BestandFiliale[i].Bestand[is2].Menge = 0;
                                                    }
                                                    else
                                                    {
                                                        artikel_one.BestaendeFilialen.BestandFiliale[i].Bestand[is2].Menge = (uint)(arrBest[iCo2 - 1]);
                                                    }
                                                    is2++;
                                                }
                                            }
                                        }
                                    }
                                }
                                // With the only-with-stock setting, an article whose summed stock
                                // is below 1 is skipped after all the work above. Negative stock
                                // lowers this total before any clamping, and a shop with no
                                // branches gives 0, so every article is skipped.
                                if (m_Einstellungen.bNurArtikelMitBestand && iBestTot < 1)
                                {
                                    datArtikel.HISSkip();
                                    continue;
                                }

                                // Total stock per size over all branches, same range and order as
                                // the branch entries; negative sums are stored back as 0 in iBest
                                // before the unsigned cast.
                                artikel_one.Bestaende.Bestand = new AI_IShopArtikelBestand[(iBisGr - iVonGr) + 1];
                                for (int is2 = 0, iCo = 1; iCo <= iMaxGr; iCo++)
                                {
                                    if (iCo >= iVonGr && iCo <= iBisGr)
                                    {
                                        artikel_one.Bestaende.Bestand[is2] = new AI_IShopArtikelBestand();
                                        artikel_one.Bestaende.Bestand[is2].GrIndex = iCo.ToString();
                                        if (iBest[iCo - 1] < 0)
                                        {
                                            iBest[iCo - 1] = 0;
                                        }
                                        artikel_one.Bestaende.Bestand[is2].Menge = (uint)iBest[iCo - 1];
                                        is2++;
                                    }
                                }
                                // end Bestand für die einzelnen Gr. einstellen

                                iFStatus = 21000000 + iIArtNr;

                                // begin EAN-Codes einstellen
                                artikel_one.EANCodes = new AI_IShopArtikelEANCodes();

                                // EAN codes of the article; any code not 12 or 13 characters long
                                // is blanked, here by length alone without the digit filtering of
                                // the selection check.
                                string[] arrEAN = objXP.getEAN_Codes();
                                for (int i = 0; i < arrEAN.GetLength(0); i++)
                                {
                                    if (arrEAN[i].Length < 12 || arrEAN[i].Length > 13)
                                    {
                                        arrEAN[i] = "";
                                    }
                                }
                                bool bArrToLong = false;
                                // Codes are mapped to sizes only when the array has exactly one
                                // element per size in the range, the first code going to iVonGr.
                                // Sizes 3..5 with three codes map one to one; any other count
                                // exports blank EANs for all sizes.
                                if (arrEAN.Length == iBisGr - iVonGr + 1)
                                {
                                    bArrToLong = true;
                                }

                                artikel_one.EANCodes.EAN = new AI_IShopArtikelEAN[(iBisGr - iVonGr) + 1];
                                for (int is4 = 0, iCo = 1; iCo <= iMaxGr; iCo++)
                                {
                                    if (iCo >= iVonGr && iCo <= iBisGr)
                                    {
                                        artikel_one.EANCodes.EAN[is4] = new AI_IShopArtikelEAN();
                                        artikel_one.EANCodes.EAN[is4].GrIndex = iCo.ToString();
                                        if (bArrToLong == true && (iCo >= iVonGr && iCo <= iBisGr))
                                        {
                                            // is4 counts up from 0 as sizes in range are visited,
                                            // so it is also the position in the EAN array.
                                            artikel_one.EANCodes.EAN[is4].EAN = arrEAN[is4].TrimEnd();
                                        }
                                        else
                                        {
                                            artikel_one.EANCodes.EAN[is4].EAN = "";
                                        }
                                        is4++;
                                    }
                                }
                                // end EAN-Codes einstellen

                                artikel_one.ASINCodes = new AI_IShopArtikelASINCodes();

                                iFStatus = 22000000 + iIArtNr;
                                // begin Reichweiten einstellen
                                artikel_one.Reichweiten = new AI_IShopArtikelReichweiten();
                                // Per-size values indexed from 0 for size 1; the section is filled
                                // only when some size in the range has a value other than 1.
                                // Values 1, 1, 2 fill all three sizes, while values 1, 1, 1 leave
                                // the section empty.
                                int[] arrGroLaengen = objXP.getGroeLaengen();
                                bool bUseReichweite = false;
                                for (int iCo = (int)iVonGr; iCo <= iBisGr; iCo++)
                                {
                                    if (arrGroLaengen[iCo - 1] != 1)
                                    {
                                        bUseReichweite = true;
                                        break;
                                    }
                                }
                                if (bUseReichweite)
                                {
                                    artikel_one.Reichweiten.Reichweite = new AI_IShopArtikelReichweite[(iBisGr - iVonGr) + 1];
                                    for (int is5 = 0, iCo = 1; iCo <= iMaxGr; iCo++)
                                    {
                                        if (iCo >= iVonGr && iCo <= iBisGr)
                                        {
                                            artikel_one.Reichweiten.Reichweite[is5] = new AI_IShopArtikelReichweite();
                                            artikel_one.Reichweiten.Reichweite[is5].GrIndex = iCo.ToString();
                                            artikel_one.Reichweiten.Reichweite[is5].Reichweite = arrGroLaengen[iCo - 1].ToString();
                                            is5++;
                                        }
                                    }
                                }
                                // end Reichweiten einstellen

                                iFStatus = 23000000 + iIArtNr;
                                // begin Modelle einstellen
                                artikel_one.Modelle = new AI_IShopArtikelModelle();
                                // end Modelle einstellen

                                iFStatus = 24000000 + iIArtNr;
                                // begin CrossSelling einstellen
                                artikel_one.CrossSelling = new AI_IShopArtikelCrossSelling();
                                // end CrossSelling einstellen

                                iFStatus = 25000000 + iIArtNr;
                                // begin CrossSelling einstellen
                                artikel_one.CrossSelling2 = new AI_IShopArtikelCrossSelling();
                                // end CrossSelling einstellen

                                iFStatus = 26000000 + iIArtNr;
                                // begin CrossSelling einstellen
                                artikel_one.CrossSelling3 = new AI_IShopArtikelCrossSelling();
                                // end CrossSelling einstellen

                                iFStatus = 27000000 + iIArtNr;
                                // begin Dispositionen einstellen
                                artikel_one.Dispositionen = new AI_IShopArtikelDispositionen();
                                // Models, the three cross-selling lists and both disposition
                                // sections are present on every article but have no entries.
                                artikel_one.DispositionenTermin = new AI_IShopArtikelDispositionenTermin();
                                // end Dispositionen einstellen

                                iFStatus = 29000000 + iIArtNr;

                                // begin zusätzliche HIS-Felder einstellen
                                if (m_Einstellungen.bErweiterterArtikelexport)
                                {
                                    // Filled only with the extended export setting; group, colour
                                    // and material numbers are repeated here together with their
                                    // texts and the other article attributes.
                                    artikel_one.HisWarengruppenNr = objXP.getWarGrp().TrimEnd();
                                    artikel_one.HisWarengruppenText = objXP.getWarGrpBez().TrimEnd();

                                    artikel_one.HisFarbNr = ((int)objXP.getFarbe()).ToString();
                                    artikel_one.HisFarbText = objXP.getFarbeBez().TrimEnd();
                                    artikel_one.HisFarbTextErweitert = objXP.getFarbTxt().TrimEnd();

                                    artikel_one.HisMaterialNr = ((int)objXP.getMaterial()).ToString();
                                    artikel_one.HisMaterialText = objXP.getMaterialBez().TrimEnd();
                                    artikel_one.HisMaterialTextErweitert = objXP.getMaterialTxt().TrimEnd();

                                    artikel_one.HisFormNr = ((int)objXP.getForm()).ToString();
                                    artikel_one.HisFormText = objXP.getFormBez().TrimEnd();
                                    artikel_one.HisFormTextErweitert = objXP.getFormTxt().TrimEnd();

                                    artikel_one.HisSaisonNr = ((int)objXP.getSaison()).ToString();
                                    artikel_one.HisSaisonText = objXP.getSaisonBez().TrimEnd();

                                    artikel_one.HisWeiteNr = ((int)objXP.getWeite()).ToString();
                                    artikel_one.HisWeiteText = objXP.getWeiteBez().TrimEnd();
                                    artikel_one.HisWeiteTextErweitert = objXP.getWeiteTxt().TrimEnd();

                                    artikel_one.HisZielgruppenNr = objXP.getZielGrp().TrimEnd();
                                    artikel_one.HisZielgruppenText = objXP.getZielGrpBez().TrimEnd();

                                    artikel_one.HisBenutzerText1 = objXP.getBenutzer1().TrimEnd();
                                    artikel_one.HisBenutzerText2 = objXP.getBenutzer2().TrimEnd();
                                    artikel_one.HisBenutzerText3 = objXP.getBenutzer3().TrimEnd();
                                    artikel_one.HisBenutzerText4 = objXP.getBenutzer4().TrimEnd();
                                    artikel_one.HisBenutzerText5 = objXP.getBenutzer5().TrimEnd();
                                    artikel_one.HisBenutzerText6 = objXP.getBenutzer6().TrimEnd();
                                    artikel_one.HisBenutzerText7 = objXP.getBenutzer7().TrimEnd();
                                    artikel_one.HisBenutzerText8 = objXP.getBenutzer8().TrimEnd();
                                    artikel_one.HisBenutzerText9 = objXP.getBenutzer9().TrimEnd();
                                    artikel_one.HisBenutzerText10 = objXP.getBenutzer10().TrimEnd();
                                    artikel_one.HisBenutzerText11 = objXP.getBenutzer11().TrimEnd();
                                    artikel_one.HisBenutzerText12 = objXP.getBenutzer12().TrimEnd();
                                    artikel_one.HisBenutzerText13 = objXP.getBenutzer13().TrimEnd();
                                    artikel_one.HisBenutzerText14 = objXP.getBenutzer14().TrimEnd();
                                    artikel_one.HisBenutzerText15 = objXP.getBenutzer15().TrimEnd();

                                    // Signal numbering shifts by one: HisSignal1 takes the KennNr
                                    // value, and HisSignal2 to HisSignal4 take Signal1 to Signal3.
                                    artikel_one.HisSignal1 = objXP.getKennNr().TrimEnd();
                                    artikel_one.HisSignalText1 = objXP.getKennNrBez().TrimEnd();
                                    artikel_one.HisSignal2 = objXP.getSignal1().TrimEnd();
                                    artikel_one.HisSignalText2 = objXP.getSignal1Bez().TrimEnd();
                                    artikel_one.HisSignal3 = objXP.getSignal2().TrimEnd();
                                    artikel_one.HisSignalText3 = objXP.getSignal2Bez().TrimEnd();
                                    artikel_one.HisSignal4 = objXP.getSignal3().TrimEnd();
                                    artikel_one.HisSignalText4 = objXP.getSignal3Bez().TrimEnd();

                                    long iEinheit = objXP.getEinheit();
                                    artikel_one.HisEinheit = iEinheit.ToString();
                                    // Unit numbers count from 1, so unit 2 gives
                                    // arrExporteinheiten[1]; 0 or a negative number gives an empty
                                    // text. A number beyond the table throws, and the per-article
                                    // catch drops the article.
                                    if (iEinheit > 0)
                                    {
                                        artikel_one.HisEinheitText = arrExporteinheiten[iEinheit - 1];
                                    }
                                    else
                                    {
                                        artikel_one.HisEinheitText = "";
                                    }

                                    artikel_one.HisKatalogNr = objXP.getKatNr().TrimEnd();
                                    artikel_one.HisZusatztext = objXP.getZusText().Trim();
                                    // The markup is written only when bIstAufschlag is on;
                                    // otherwise 0 is formatted, giving 0.00 in the culture's
                                    // decimal format.
                                    artikel_one.HisIstAufschlag = string.Format("{0:0.00}", (m_Einstellungen.bIstAufschlag) ? objXP.getIstAufschlag() : 0);
                                }
                                // end zusätzliche HIS-Felder einstellen

                                iFStatus = 30000000 + iIArtNr;
                                // begin Bilder einstellen
                                artikel_one.Bilder = new AI_IShopArtikelBilder();
                                // With picture info enabled, the names returned by GetBilderForXML
                                // are listed with 1-based indexes; otherwise Bilder stays without
                                // entries.
                                if (m_Einstellungen.bBildinfoInXML)
                                {
                                    List<string> listBilder = new List<string>();
                                    GetBilderForXML(strArtikel_Nr, ref listBilder);

                                    artikel_one.Bilder.Bild = new AI_IShopArtikelBild[listBilder.Count];
                                    for (int is2 = 0, iCo = 1; iCo <= listBilder.Count; iCo++)
                                    {
                                        artikel_one.Bilder.Bild[is2] = new AI_IShopArtikelBild();
                                        artikel_one.Bilder.Bild[is2].Index = iCo.ToString();
                                        artikel_one.Bilder.Bild[is2].Name = listBilder[is2];
                                        is2++;
                                    }
                                }
                                // end Bilder einstellen
                                // begin von HIS aus z.B. Neuheiten Info Artikel - einstellen

                                // Erfassungsdatum
                                try
                                {
                                    string sErfDatum = "";
                                    // If reading the date throws, the catch leaves Erfassungsdatum
                                    // empty rather than dropping the article.
                                    System.DateTime datErfDatum = objXP.getErfDatum();
                                    // With sort mode "QUASAVIK", the capture date comes from user
                                    // field 1 if it is exactly 10 characters long, e.g.
                                    // "25.03.2014" becomes "20140325". Any other length uses the
                                    // stored capture date.
                                    if (m_Einstellungen.strSortierung.ToUpper() == "QUASAVIK")
                                    {
                                        // Erfassungsdatum aus Benutzerfeld 1 (TT.MM.JJJJ), falls vorhanden
                                        string merkinfos = objXP.getBenutzer1().TrimEnd();

                                        // The check is on length only, so any 10-character text is
                                        // rearranged by position without checking its characters.
                                        if (merkinfos.Length == 10)
                                        {
                                            sErfDatum = merkinfos.Substring(6, 4) + merkinfos.Substring(3, 2) + merkinfos.Substring(0, 2); // YYYYMMDD
                                        }
                                        else
                                        {
                                            // Zero-padded YYYYMMDD, e.g. 5 March 2014 gives
                                            // "20140305".
                                            sErfDatum = string.Format("{0:D04}{1:D02}{2:D02}", datErfDatum.Year, datErfDatum.Month, datErfDatum.Day);
                                        }
                                    }
                                    else
                                    {
                                        sErfDatum = string.Format("{0:D04}{1:D02}{2:D02}", datErfDatum.Year, datErfDatum.Month, datErfDatum.Day);
                                    }
                                    artikel_one.Erfassungsdatum = sErfDatum;
                                }
                                catch (Exception)
                                {
                                    artikel_one.Erfassungsdatum = "";
                                }

                                // Ersteinsatz (Wareneingang_first)
                                try
                                {
                                    // First and last receipt dates use the same YYYYMMDD format;
                                    // each has its own try, so a failure blanks only that one
                                    // field.
                                    System.DateTime datErstEinsatz = objXP.getErstEinsatzDatum();
                                    string sWEFirst = string.Format("{0:D04}{1:D02}{2:D02}", datErstEinsatz.Year, datErstEinsatz.Month, datErstEinsatz.Day);
                                    artikel_one.Wareneingang_first = sWEFirst;
                                }
                                catch (Exception)
                                {
                                    artikel_one.Wareneingang_first = "";
                                }

                                // Letzteinsatz (Wareneingang_last)
                                try
                                {
                                    System.DateTime datErstEinsatz = objXP.getEinsatzDatum();
                                    string sWEFirst = string.Format("{0:D04}{1:D02}{2:D02}", datErstEinsatz.Year, datErstEinsatz.Month, datErstEinsatz.Day);
                                    artikel_one.Wareneingang_last = sWEFirst;
                                }
                                catch (Exception)
                                {
                                    artikel_one.Wareneingang_last = "";
                                }

                                //end von HIS aus z.B. Neuheiten Info Artikel - einstellen
                                // begin CustProperties einstellen
                                artikel_one.Custproperties = new AI_IShopArtikelCustProperties();
                                ArrayList arr = new ArrayList();
                                // The call fills arr with custom property entries; they are
                                // exported only when it returns 1 or more, with one array element
                                // per entry in arr.
                                if (objXP.getAllPropertyPropertiesForIShopExport(arr) >= 1)
                                {
                                    artikel_one.Custproperties.CustProperty = new AI_IShopArtikelCustProperty[arr.Count];
                                    for (int i = 0; i < arr.Count; i++)
                                    {
                                        AI_Artikel.STRUCT_HISCustExport struct1 = (AI_Artikel.STRUCT_HISCustExport)arr[i];

                                        artikel_one.Custproperties.CustProperty[i] = new AI_IShopArtikelCustProperty();
                                        artikel_one.Custproperties.CustProperty[i].ID = struct1.ID;
                                        artikel_one.Custproperties.CustProperty[i].Kurztext = struct1.strKurzname;
                                        artikel_one.Custproperties.CustProperty[i].Text = struct1.strName;
                                        // Data type, length, decimals and list flag are written
                                        // via ToString, so the flag appears as "True" or "False".
                                        artikel_one.Custproperties.CustProperty[i].Datatyp = struct1.datatype.ToString();
                                        artikel_one.Custproperties.CustProperty[i].Laenge = struct1.iLaenge.ToString();
                                        artikel_one.Custproperties.CustProperty[i].Dez = struct1.iDez.ToString();
                                        artikel_one.Custproperties.CustProperty[i].MitListe = struct1.bMitListe.ToString();
                                        artikel_one.Custproperties.CustProperty[i].Value1 = struct1.strValue1.TrimEnd();
                                        artikel_one.Custproperties.CustProperty[i].Value2 = struct1.strValue2.TrimEnd();
                                    }
                                }
                                // end CustProperties einstellen

                                iArtikelzaehler++;
                                // Only articles that reach this point are counted and listed for
                                // picture handling; skipped and failed articles are not.
                                listBilderListe.Add(strArtikel_Nr);

                                listExportArtikel.Add(artikel_one);
                            }
                        }
                        catch (Exception ex)
                        {
                            string sIARTNr_Extern = "";
                            // Article phase codes exceed 999999, so the remainder modulo 1000000
                            // is the article number padded to six digits: 15000123 gives "000123".
                            // Setup codes such as 11 are logged without an article number.
                            if (iFStatus > 999999)
                            {
                                sIARTNr_Extern = (iFStatus % 1000000).ToString().PadLeft(6, '0');
                            }

                            DBCode.Write_Prot("Fehler bei Export eines Artikels! FehlerCode: " + iFStatus.ToString() +
                                (sIARTNr_Extern != string.Empty ? " IArtNr: " + sIARTNr_Extern : "") + "\r\n" + ex.ToString(), strDebugDatei);
                            // Reset so the next article starts from a clean code; the failed
                            // article is not added to the export.
                            iFStatus = 0;
                        }
                        // Advances after a normal pass or a caught exception; the skip paths above
                        // have already advanced.
                        datArtikel.HISSkip();
                    } // loop over all IArtNr
                } // dispose object
                // Disposed only now because the ILN lookups shared it across all articles.
                FiliObj.Dispose();

                // The collected articles become the export's article array; a run with none gives
                // a zero-length array.
                Export.Artikeldaten = new AI_IShopArtikeldaten();
                Export.Artikeldaten.Artikel = new AI_IShopArtikel[listExportArtikel.Count];
                for (int i = 0; i < listExportArtikel.Count; i++)
                {
                    Export.Artikeldaten.Artikel[i] = listExportArtikel[i];
                }

                // Closed only if the handle is still valid.
                if (datArtikel.isValid())
                {
                    datArtikel.close();
                }
                // --- export article data - end

                // --- export base-data - start
                iFStatus = 31;
                // Master data follows the articles, with iFStatus 31 to 39 marking its sections.
                Export.Stammdaten = new AI_IShopStammdaten();

                // --- export manufacturer - start
                iFStatus = 32;
                Export.Stammdaten.Hersteller = new AI_IShopStammdatenHersteller();
                Export.Stammdaten.Hersteller.HerstellerItem = new List<AI_IShopStammdatenHerstellerItem>();

                // Every supplier becomes a manufacturer item: the trimmed third name line if not
                // empty, otherwise the first, together with the trimmed supplier number.
                foreach (AI_Lieferant lieferant_one in AI_Lieferant.getObjList())
                {
                    AI_IShopStammdatenHerstellerItem _itmHersteller = new AI_IShopStammdatenHerstellerItem();

                    _itmHersteller.Text = lieferant_one.getName3().Trim();
                    if (_itmHersteller.Text.Length == 0)
                    {
                        _itmHersteller.Text = lieferant_one.getName1().TrimEnd();
                    }
                    _itmHersteller.HerstellerNr = lieferant_one.getNummer().TrimEnd();
                    Export.Stammdaten.Hersteller.HerstellerItem.Add(_itmHersteller);
                }
                // --- export manufacturer - end

                // --- export gradings - start
                iFStatus = 33;
                Export.Stammdaten.Groessengaenge = new AI_IShopStammdatenGrossengaenge();
                AI_Groessen[] objGG = AI_Groessen.getObjList();
                List<AI_IShopStammdatenGroessengang> listGroessengang = new List<AI_IShopStammdatenGroessengang>();
                // iterate over all size ranges
                for (int i = 0; i < objGG.Length; i++)
                {
                    // Size ranges without a text are left out.
                    if ((objGG[i].getText()).TrimEnd().Length < 1)
                    {
                        continue;
                    }
                    AI_IShopStammdatenGroessengang _itmGrossengang = new AI_IShopStammdatenGroessengang();

                    _itmGrossengang.GroessengangNr = ((int)(objGG[i].getNr())).ToString().TrimEnd();
                    _itmGrossengang.GroessengangTxt = (objGG[i].getText()).TrimEnd();
                    _itmGrossengang.Groessen = new AI_IShopStammdatenGroessen();
                    // Every range emits all iMaxGr sizes with 1-based GrIndex, whichever sizes are
                    // in use.
                    _itmGrossengang.Groessen.Groesse = new AI_IShopStammdatenGroesse[iMaxGr];
                    for (int iCo = 0; iCo < iMaxGr; iCo++)
                    {
                        _itmGrossengang.Groessen.Groesse[iCo] = new AI_IShopStammdatenGroesse();
                        _itmGrossengang.Groessen.Groesse[iCo].Text = (objGG[i].getGroesse(iCo + 1)).TrimEnd();
                        _itmGrossengang.Groessen.Groesse[iCo].GrIndex = ((int)(iCo + 1)).ToString();
                        // Print text and overall size text each fall back to the plain size text
                        // when empty.
                        if (objGG[i].getDruckText(iCo + 1).TrimEnd().Length > 0)
                        {
                            _itmGrossengang.Groessen.Groesse[iCo].Drucktext = (objGG[i].getDruckText(iCo + 1)).TrimEnd();
                        }
                        else
                        {
                            _itmGrossengang.Groessen.Groesse[iCo].Drucktext = (objGG[i].getGroesse(iCo + 1)).TrimEnd();
                        }
                        string GGText = (objGG[i].getGesamtGroessenText(iCo + 1)).TrimEnd();
                        if (GGText.Length > 0)
                        {
                            _itmGrossengang.Groessen.Groesse[iCo].GesamtGGText = GGText;
                        }
                        else
                        {
                            _itmGrossengang.Groessen.Groesse[iCo].GesamtGGText = (objGG[i].getGroesse(iCo + 1)).TrimEnd();
                        }
                    }
                    listGroessengang.Add(_itmGrossengang);
                }
                Export.Stammdaten.Groessengaenge.Groessengang = new AI_IShopStammdatenGroessengang[listGroessengang.Count];
                for (int i = 0; i < listGroessengang.Count; i++)
                {
                    Export.Stammdaten.Groessengaenge.Groessengang[i] = new AI_IShopStammdatenGroessengang();
                    Export.Stammdaten.Groessengaenge.Groessengang[i] = listGroessengang[i];
                }
                // --- export gradings - end

                // --- export language - start
                iFStatus = 34;
                // No entries are added to listSprache, so this section ends up as a zero-length
                // array.
                Export.Stammdaten.Sprachen = new AI_IShopStammdatenSprachen();
                List<AI_IShopStammdatenSprache> listSprache = new List<AI_IShopStammdatenSprache>();
                Export.Stammdaten.Sprachen.Sprache = new AI_IShopStammdatenSprache[listSprache.Count];
                for (int i = 0; i < listSprache.Count; i++)
                {
                    Export.Stammdaten.Sprachen.Sprache[i] = new AI_IShopStammdatenSprache();
                    Export.Stammdaten.Sprachen.Sprache[i] = listSprache[i];
                }
                // --- export language - end

                // --- export warenguppen - start
                iFStatus = 35;
                // Warengruppen, Farben, Materialien, Kategorien and Bildkategorien are created
                // without entries.
                Export.Stammdaten.Warengruppen = new AI_IShopStammdatenWarengruppen();
                // --- export warenguppen - end

                // --- export colours - start
                iFStatus = 36;
                Export.Stammdaten.Farben = new AI_IShopStammdatenFarben();
                // --- export colours - end

                // --- export material - start
                iFStatus = 37;
                Export.Stammdaten.Materialien = new AI_IShopStammdatenMaterialien();
                // --- export material - end

                // --- export categories - start
                iFStatus = 38;
                Export.Stammdaten.Kategorien = new AI_IShopStammdatenKategorien();

                // --- export image-categories - start
                iFStatus = 39;
                Export.Stammdaten.Bildkategorien = new AI_IShopStammdatenBildkategorien();
                // --- export categories - end
                // --- export base-data - end
            }
            catch (Exception ex)
            {
                // Any exception outside the per-article handler is logged with its stack trace and
                // gives status 0; whatever was already filled into Export stays there.
                DBCode.Write_Prot(ex.ToString(), strDebugDatei);
                iStatus = 0;
            }
            finally
            {
                // Runs on every exit, including the early -1 returns, and closes the two lookup
                // tables only if they were created and are still valid.
                if (datArtCustC != null && datArtCustC.isValid())
                {
                    datArtCustC.close();
                }
                if (datEanCode != null && datEanCode.isValid())
                {
                    datEanCode.close();
                }
                if (Waitform != null)
                {
                    try
                    {
                        // Errors while closing or disposing the wait form are swallowed, so they
                        // cannot replace the method's result or exception.
                        Waitform.Close();
                        Waitform.Dispose();
                    }
                    catch
                    {
                    }
                }
            }

            // 1 on success or 0 after a caught exception; the -1 results leave the method earlier,
            // from inside the try.
            return iStatus;
        }
    }
}
