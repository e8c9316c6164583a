/*
 * Updates stored article data from one imported XML article, and reports import and mapping state
 * by email. The private import helpers take already-open DBDatei tables and lookup dictionaries
 * from their caller. One syncs per-size rows in OR_ARSKU, one writes shop colour and texts into
 * ISHOPART/ISHOPATX, one overwrites price groups, one downloads pictures, and one tests branch
 * stock. Price, picture and shop-text updates are gated by a settings list keyed by shop number:
 * "000" is the fallback for shop texts and the only entry consulted for prices and pictures, and a
 * flag equal to "1" switches an update on. The two public methods work independently of the
 * helpers: one walks OR_STAT backwards to find each firm's latest import, the other scans five
 * mapping tables for unmapped rows, and each mails its result to recipients read from the import
 * ini file.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.IO;
using System.Windows.Forms;

using Newtonsoft.Json;

using MiroRo;
using MiroRo.Artikel;

using TaldeVik;
using VelnoVan;
using System.Net.Mail;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : AI_Modell
    {
        #region dorraTor_EXPORT

        /// <summary>
        /// Aktualisiert die OR_ARSKU für einen angegebenen Artikel
        /// </summary>
        private void ImportXML_schreibe_OR_ARSKU(ref DBDatei OR_ARSKU, String strIArtNr, bool bNeuanlage, String strOR_Firma, Dictionary<String, String> POS_EAN_GG, String[] astrXMLEAN, String[] astrXMLPOS, String[] astrXMLGroessenOrg, String[] astrXMLEANOrg, String[] astrHArtikelNrGroesse)
        {
            // Neue Größen in OR_ARSKU eintragen
            foreach (KeyValuePair<String, String> kvPair in POS_EAN_GG)
            {
                // Only sizes whose EAN is non-empty and appears in astrXMLEAN are written. The
                // EAN's position in astrXMLEAN is also the index into astrHArtikelNrGroesse, so
                // the two arrays must be parallel. For example, with astrXMLEAN = {E1, E2} and
                // this size mapped to E2, the index is 1 and H_ARTNR_GR gets
                // astrHArtikelNrGroesse[1].
                if (kvPair.Value != String.Empty && Array.IndexOf(astrXMLEAN, kvPair.Value) >= 0)
                {
                    // On the OR_ARSKU index the key is article number, size and firm concatenated
                    // in that order. A miss means this size has no row yet for this firm, so one
                    // is appended.
                    if (OR_ARSKU.HISSeek(strIArtNr + kvPair.Key + strOR_Firma) != DBCode.__r4success)
                    {
                        // The row is filled only when both the append and the lock succeed. If
                        // either fails, this size is skipped without any report.
                        if (OR_ARSKU.NeuAppend() == DBCode.__r4success && OR_ARSKU.HISLock())
                        {
                            OR_ARSKU.Put("IARTNR", strIArtNr);
                            OR_ARSKU.Put("GROESSE", kvPair.Key);
                            OR_ARSKU.Put("FIRMA", strOR_Firma);
                            OR_ARSKU.Put("H_ARTNR_GR", astrHArtikelNrGroesse[Array.IndexOf(astrXMLEAN, kvPair.Value)]);
                            // Every write path in this method calls SchreibeAZ and then unlock on
                            // the locked row; the update and delete branches below follow the same
                            // pair.
                            OR_ARSKU.SchreibeAZ();
                            OR_ARSKU.unlock();
                        }
                    }
                    else
                    {
                        // For an existing row only H_ARTNR_GR is refreshed, since the key fields
                        // already match the seek.
                        if (OR_ARSKU.HISLock())
                        {
                            OR_ARSKU.Put("H_ARTNR_GR", astrHArtikelNrGroesse[Array.IndexOf(astrXMLEAN, kvPair.Value)]);
                            OR_ARSKU.SchreibeAZ();
                            OR_ARSKU.unlock();
                        }
                    }
                }
            }

            // Removing sizes runs only for existing articles; a newly created article has no
            // earlier rows to clean up.
            if (!bNeuanlage)
            {
                List<String> lstrLoeschen = new List<string>();
                // OR_ARTG2 is seeked with keys built as article, then firm, then size, so a seek
                // on article plus firm lands on the first row of this pair. The finally block
                // switches back to OR_ARSKU.
                OR_ARSKU.select("OR_ARTG2");
                try
                {
                    // OR_ARSKU gefundene unerwünschte und nicht im Import definierte Grössen entfernen
                    OR_ARSKU.HISSeek(strIArtNr + strOR_Firma);
                    // The scan stops at the first row whose article or firm differs, so it visits
                    // only this article's sizes for this firm.
                    while (OR_ARSKU.GetTrim("IARTNR") == strIArtNr && OR_ARSKU.GetTrim("FIRMA") == strOR_Firma && !OR_ARSKU.eof())
                    {
                        string strGroesse = OR_ARSKU.GetTrim("GROESSE");
                        // A size is marked when the import's size dictionary has no key for it.
                        // The Contains check keeps each size in the list once, even if several
                        // rows share it.
                        if (!POS_EAN_GG.ContainsKey(strGroesse) && !lstrLoeschen.Contains(strGroesse))
                        {
                            lstrLoeschen.Add(strGroesse);
                        }
                        OR_ARSKU.HISSkip();
                    }

                    // Deletion happens in a second pass rather than during the scan, so the loop
                    // above steps with HISSkip over rows that are not being removed at the same
                    // time.
                    foreach (String strGroesse in lstrLoeschen)
                    {
                        // Under OR_ARTG2 the key order is article, firm, size, unlike the article,
                        // size, firm order used by the insert loop above.
                        if (OR_ARSKU.HISSeek(strIArtNr + strOR_Firma + strGroesse) == DBCode.__r4success)
                        {
                            if (OR_ARSKU.HISLock())
                            {
                                OR_ARSKU.LoeschSatz();
                                OR_ARSKU.SchreibeAZ();
                                OR_ARSKU.unlock();
                            }
                        }
                    }
                }
                catch
                {
                    // keine Fehlerbehandlung
                }
                finally
                {
                    // Restoring OR_ARSKU as the active index matters because the insert loop seeks
                    // with article+size+firm keys, which only fit that index.
                    OR_ARSKU.select("OR_ARSKU");
                }                
            }
        }

        /// <summary>
        /// For each ISHOPART row of the article, picks that shop's update settings or, failing
        /// that, the "000" entry. It may then rewrite the shop colour, and the short and long texts
        /// per language in ISHOPATX. Shops with neither their own entry nor a "000" entry are left
        /// untouched.
        /// </summary>
        private void ImportXML_UpdateIShopDaten(ref DBDatei ISHOPART, ref DBDatei ISHOPATX, ref AI_Artikel Artikel, ref AI_dorraTorArtikel XMLArtikel, SortedList<String, AI_dorraTorArtikeldatenUpdate> slistShop_ArtikeldatenUpdate, String strHaendlerArtikelIArtNrProt, String strORProtokoll)
        {
            String strIArtNr = Artikel.getIArtNr();
            // The seek lands on the first ISHOPART row for this article. The loop then continues
            // while IARTNR still matches, visiting each shop row of the article once.
            ISHOPART.HISSeek(strIArtNr);
            while (ISHOPART.GetStr("IARTNR") == strIArtNr)
            {
                String strIShopNr = ISHOPART.GetStr("ISHOPNR");
                // prüfen ob iShop überhaubt vorkommt
                AI_dorraTorArtikeldatenUpdate Shop_ArtikeldatenUpdate = null;
                // A shop's own settings take precedence; "000" serves only as the default for
                // shops without an entry.
                if (slistShop_ArtikeldatenUpdate.ContainsKey(strIShopNr))
                {
                    Shop_ArtikeldatenUpdate = slistShop_ArtikeldatenUpdate[strIShopNr];
                }
                else if (slistShop_ArtikeldatenUpdate.ContainsKey("000"))
                {
                    Shop_ArtikeldatenUpdate = slistShop_ArtikeldatenUpdate["000"];
                }
                if (Shop_ArtikeldatenUpdate != null)
                {
                    // Each flag is compared with the string "1"; any other value, including null,
                    // leaves that part unchanged.
                    if (Shop_ArtikeldatenUpdate.m_strUpdate_IShopFarbe == "1")
                    {
                        // ISHOPART
                        String strFarbe = String.Format("{0:D03}", Artikel.getFarbe());
                        // The row is locked and written only when the colour differs, so unchanged
                        // rows are never locked.
                        if (ISHOPART.GetStr("FARBE") != strFarbe)
                        {
                            if (ISHOPART.HISLock())
                            {
                                ISHOPART.Put("FARBE", strFarbe);
                                ISHOPART.unlock();
                            }
                        }
                    }

                    if (Shop_ArtikeldatenUpdate.m_strUpdate_IShopKurztext == "1")
                    {
                        // ISHOPATX
                        if (XMLArtikel.Kurzbeschreibungen != null)
                        {
                            if (XMLArtikel.Kurzbeschreibungen.Kurzbeschreibung.Length != 0)
                            {
                                foreach (AI_dorraTorArtikelKurzbeschreibung kb in XMLArtikel.Kurzbeschreibungen.Kurzbeschreibung)
                                {
                                    bool bCmd = false;
                                    // Null, empty or whitespace-only texts are skipped, so an
                                    // import cannot blank an existing text.
                                    if (kb.Text != null && kb.Text.Trim() != String.Empty)
                                    {
                                        // The key takes the language of the imported text.
                                        string strSprache = kb.Sprache;

                                        // ISHOPATX rows are keyed by article, shop and language
                                        // concatenated. A miss appends a row and fills its key
                                        // fields; a hit takes a lock only when the trimmed stored
                                        // short text differs from the imported one.
                                        if (ISHOPATX.HISSeek(strIArtNr + strIShopNr + strSprache) != DBCode.__r4success)
                                        {
                                            if (ISHOPATX.NeuAppend() == DBCode.__r4success && ISHOPATX.HISLock())
                                            {
                                                bCmd = true;
                                                ISHOPATX.Put("IARTNR", strIArtNr);
                                                ISHOPATX.Put("ISHOPNR", strIShopNr);
                                                ISHOPATX.Put("SPRACHE", strSprache);
                                            }
                                        }
                                        else if (ISHOPATX.GetTrim("KURZTEXT") != kb.Text.Trim())
                                        {
                                            bCmd = ISHOPATX.HISLock();
                                        }
                                        // bCmd is true only while a lock is held, so Put and
                                        // unlock happen only on a locked row. The text is stored
                                        // trimmed, the same way it is compared.
                                        if (bCmd)
                                        {
                                            ISHOPATX.Put("KURZTEXT", kb.Text.Trim());
                                            ISHOPATX.unlock();
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Long texts go into the same per-language ISHOPATX row as the short texts.
                    // When both flags are set, a row appended for a short text is found again
                    // here, and only its LANGTEXT changes.
                    if (Shop_ArtikeldatenUpdate.m_strUpdate_IShopText == "1")
                    {
                        // ISHOPATX
                        if (XMLArtikel.Beschreibungen != null)
                        {
                            if (XMLArtikel.Beschreibungen.Beschreibung.Length != 0)
                            {
                                foreach (AI_dorraTorArtikelBeschreibung bt in XMLArtikel.Beschreibungen.Beschreibung)
                                {
                                    bool bCmd = false;
                                    if (bt.Text != null && bt.Text.Trim() != String.Empty)
                                    {
                                        string strSprache = bt.Sprache;

                                        // Same seek, append and compare logic as for the short
                                        // text, but comparing and writing LANGTEXT.
                                        if (ISHOPATX.HISSeek(strIArtNr + strIShopNr + strSprache) != DBCode.__r4success)
                                        {
                                            if (ISHOPATX.NeuAppend() == DBCode.__r4success && ISHOPATX.HISLock())
                                            {
                                                bCmd = true;
                                                ISHOPATX.Put("IARTNR", strIArtNr);
                                                ISHOPATX.Put("ISHOPNR", strIShopNr);
                                                ISHOPATX.Put("SPRACHE", strSprache);
                                            }
                                        }
                                        else if (ISHOPATX.GetTrim("LANGTEXT") != bt.Text.Trim())
                                        {
                                            bCmd = ISHOPATX.HISLock();
                                        }
                                        if (bCmd)
                                        {
                                            ISHOPATX.Put("LANGTEXT", bt.Text.Trim());
                                            ISHOPATX.unlock();
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // HISSkip runs for every row, including rows without applicable settings, so the
                // loop always advances to the next shop.
                ISHOPART.HISSkip();
            }
        }

        /// <summary>
        /// When the "000" settings enable price updates, overwrites the article's price groups from
        /// imported prices and logs every change. In each group, the first size in its range with a
        /// positive imported price sets VK1. VK2 and VK3 are then cleared and the active-price
        /// marker is reset.
        /// </summary>
        private void ImportXML_UpdatePreise(Dictionary<String, String> POS_EAN_GG, Dictionary<String, Double[,]> XMLPreise, ref AI_Artikel Artikel, ref AI_dorraTorArtikel XMLArtikel, SortedList<String, AI_dorraTorArtikeldatenUpdate> slistShop_ArtikeldatenUpdate, String strHaendlerArtikelIArtNrProt, String strORProtokoll)
        {
            // prüfen ob Stamm vorkommt
            AI_dorraTorArtikeldatenUpdate Shop_ArtikeldatenUpdate = null;
            // Only the "000" entry is consulted; shop-specific entries have no effect on prices.
            if (slistShop_ArtikeldatenUpdate.ContainsKey("000"))
            {
                Shop_ArtikeldatenUpdate = slistShop_ArtikeldatenUpdate["000"];
            }
            if (Shop_ArtikeldatenUpdate == null || Shop_ArtikeldatenUpdate.m_strUpdate_Preis != "1" )
            {
                return;
            }

            foreach (AI_PreisGrp PreisGrp in Artikel.getPreisGrp())
            {
                String strPOS = "";
                // The current values are captured before any setter runs, so the protocol can show
                // old and new values side by side.
                double dblvk1 = PreisGrp.getVK1();
                double dblvk2 = PreisGrp.getVK2();
                double dblvk3 = PreisGrp.getVK3();
                int ipos = PreisGrp.getAktivPreis();

                double[,] dblPreise = new double[1, 4];
                // Sizes run from getGrVon to getGrBis inclusive. Each is formatted with two
                // digits, so 5 becomes "05", to match the keys of POS_EAN_GG.
                for (int igr = PreisGrp.getGrVon(); igr <= PreisGrp.getGrBis(); igr++)
                {
                    // The size key yields a value that in turn keys XMLPreise, and only element
                    // [0,0] of that array is used. Zero or negative prices are passed over so the
                    // next size is tried. Example: range 3..5, no entry for "03", and "04" leads
                    // to a price of 49.95, so VK1 becomes 49.95.
                    if (POS_EAN_GG.TryGetValue(String.Format("{0:D02}", igr), out strPOS) && XMLPreise.TryGetValue(strPOS, out dblPreise) && dblPreise[0, 0] > 0)
                    {
                        // bisher nur wenn geändert
                        String strProt = "";
                        // Each field is set and logged only when it differs, so a group already
                        // matching the import produces no protocol line.
                        if (dblvk1 != dblPreise[0, 0])
                        {
                            strProt += String.Format("VK1 {0:0.00}->{1:0.00} ", dblvk1, dblPreise[0, 0]);
                            PreisGrp.setVK1(dblPreise[0, 0]);
                        }
                        if (dblvk2 != 0)
                        {
                            strProt += String.Format("VK2 {0:0.00}->{1:0.00} ", dblvk2, 0);
                            PreisGrp.setVK2(0);
                        }
                        if (dblvk3 != 0)
                        {
                            strProt += String.Format("VK3 {0:0.00}->{1:0.00} ", dblvk3, 0);
                            PreisGrp.setVK3(0);
                        }
                        // An active price other than 1 is reset. The protocol records the target
                        // as 1, while setPrAktiv receives an empty string.
                        if (ipos != 1)
                        {
                            strProt += String.Format("AktivPreis {0}->{1} ", ipos, 1);
                            PreisGrp.setPrAktiv("");
                        }

                        // A protocol line is written only when at least one change was collected.
                        // It names the article number, the price group and the caller-supplied
                        // identifier.
                        if (strProt != String.Empty)
                        {
                            TaldeVik.DBCode.Write_Prot(string.Format("Preisanpassung für Z-Artikel {0} Preisgruppe {1} durch {2}: {3}",
                                Artikel.getArtikel_Nr(), PreisGrp.getGruppe(), strHaendlerArtikelIArtNrProt, strProt), strORProtokoll, true);
                        }
                        // The break ends the size loop after the first usable price. Later sizes
                        // of the same group never change it, even when their imported prices
                        // differ.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Downloads pictures for the imported article through downloadBilder, with one gate. If
        /// the article already has JPG files in its picture folder and a settings list is given,
        /// the download happens only when the "000" settings enable picture updates. Without
        /// existing pictures, or with a null list, no setting is checked.
        /// </summary>
        private void ImportXML_UpdateBilder(String strImportVerzeichnisBilder, ref AI_Artikel Artikel, ref AI_dorraTorArtikel XMLArtikel, SortedList<String, AI_dorraTorArtikeldatenUpdate> slistShop_ArtikeldatenUpdate, String strHaendlerArtikelIArtNrProt, String strUebergabeFirma, String strORProtokoll)
        {
            String strIArtNr = Artikel.getIArtNr();
            String strBilderVerzeichnis = TaldeVik.DBCode.GetBILDER();

            // The picture folder is the GetBILDER root, then the first three characters of the
            // internal article number, then the full number. For example, "1234567" gives
            // <root>/123/1234567. All four conditions must hold for the settings gate to apply at
            // all.
            if (Directory.Exists(Path.Combine(strBilderVerzeichnis, strIArtNr.Substring(0, 3))) &&
                Directory.Exists(Path.Combine(strBilderVerzeichnis, strIArtNr.Substring(0, 3), strIArtNr)) &&
                Directory.GetFiles(Path.Combine(strBilderVerzeichnis, strIArtNr.Substring(0, 3), strIArtNr), "*.JPG").Length != 0 &&
                slistShop_ArtikeldatenUpdate != null)
            {
                // prüfen ob Stamm vorkommt
                AI_dorraTorArtikeldatenUpdate Shop_ArtikeldatenUpdate = null;
                if (slistShop_ArtikeldatenUpdate.ContainsKey("000"))
                {
                    Shop_ArtikeldatenUpdate = slistShop_ArtikeldatenUpdate["000"];
                }
                // Returning here skips the download. When there is no "000" entry or its flag is
                // not "1", existing pictures are kept as they are.
                if (Shop_ArtikeldatenUpdate == null || Shop_ArtikeldatenUpdate.m_strUpdate_Bilder != "1")
                {
                    return;
                }
            }

            // The download needs the specified flag plus a non-null URL container and list. It is
            // given the XML article number, the import picture directory and the transfer firm.
            if (XMLArtikel.BilderURLSpecified && XMLArtikel.BilderURL != null && XMLArtikel.BilderURL.BildURL != null)
            {
                HisTradebyteImport.AI_TradebyteImport.downloadBilder(XMLArtikel.BilderURL.BildURL, XMLArtikel.ArtikelNr, strImportVerzeichnisBilder, strUebergabeFirma, m_strORProtokoll);
            }
        }

        /// <summary>
        /// Returns true as soon as any branch in the given list has a stock line with a nonzero
        /// quantity. Returns false when the branch array is null, no listed branch matches, or all
        /// matching quantities are zero.
        /// </summary>
        private Boolean pruefeBestandOK(AI_dorraTorArtikel XMLArtikel, SortedList<string, String> m_slistOrHaendlerFilialListe)
        {
            Boolean bBestandOk = false;
            if (XMLArtikel.BestaendeFilialen.BestandFiliale != null)
            {
                foreach (AI_dorraTorArtikelBestandFiliale Filialebestand in XMLArtikel.BestaendeFilialen.BestandFiliale)
                {
                    String strProtStatus = "";
                    // Vorne mit 0 auffüllen
                    String strHaendlerFilialNrAuffuellt = Filialebestand.Filiale;
                    // A branch number whose length differs from m_iLenHaendlerFilialNr is parsed
                    // as an integer and reformatted with m_strFormatStringHaendlerFilialNr. With a
                    // three-digit zero-padding format, "7" would become "007". Numbers of the
                    // expected length are used unchanged.
                    if (strHaendlerFilialNrAuffuellt.Length != m_iLenHaendlerFilialNr)
                    {
                        strHaendlerFilialNrAuffuellt = String.Format(m_strFormatStringHaendlerFilialNr, Convert.ToInt32(strHaendlerFilialNrAuffuellt));
                    }
                    // Branches missing from the list are ignored, and the value returned by the
                    // lookup plays no part in the result.
                    if (m_slistOrHaendlerFilialListe.TryGetValue(strHaendlerFilialNrAuffuellt, out strProtStatus))
                    {
                        //Bestand Gültigkeit prüfen
                        for (int i = 0; i < Filialebestand.Bestand.Length; i++)
                        {
                            // Any nonzero quantity counts, negative ones included. The inner break
                            // keeps bBestandOk true, and the outer break then ends the branch
                            // loop.
                            bBestandOk = (Filialebestand.Bestand[i].Menge != 0);
                            if (bBestandOk)
                            {
                                break;
                            }
                        }
                    }
                    if (bBestandOk)
                    {
                        break;
                    }
                }
            }
            return bBestandOk;
        }

        /// <summary>
        /// Lese die OR_STAT und mailt eine Übersicht der Import-Status
        /// </summary>
        public void sendeImportStatus()
        {
            using (TaldeVik.DBDatei OR_STAT = new TaldeVik.DBDatei("OR_STAT"))
            {
                // If the table cannot be opened or selected, no mail is sent; the file is still
                // closed below.
                if (OR_STAT.isValid() && OR_STAT.select("OR_STAT") == TaldeVik.DBCode.__r4success)
                {
                    // Both lists start with every firm, name keyed by number, and a firm is
                    // removed once a record for it is found. Whatever remains at the end has no
                    // record at all (Produktiv) or no full import (Test).
                    SortedList<String, String> slstFirmaProduktiv = new SortedList<string, string>();
                    SortedList<String, String> slstFirmaTest = new SortedList<string, string>();
                    // Entries are grouped by the raw IMPORT_DAT string, so firms with identical
                    // timestamps share one list, and the groups are sorted by that text.
                    SortedList<String, List<ImportStatus>> slstImportStatus = new SortedList<String, List<ImportStatus>>();
                    SortedList<String, List<ImportStatus>> slstImportStatusGesamtdaten = new SortedList<String, List<ImportStatus>>();

                    foreach (MiroRo.Basisdaten.AI_Firma Firma in MiroRo.Basisdaten.AI_Firma.getObjList())
                    {
                        slstFirmaProduktiv.Add(Firma.getNummer(), Firma.getName1().Trim());
                        slstFirmaTest.Add(Firma.getNummer(), Firma.getName1().Trim());
                    }

                    // Walking upward from the bottom with HISSkip(-1) means the first record met
                    // for each firm is the one nearest the end of the file, and that is the one
                    // reported. The loop stops early once both lists are empty.
                    OR_STAT.bottom();
                    while ((slstFirmaProduktiv.Count > 0 || slstFirmaTest.Count > 0) && !OR_STAT.bof())
                    {
                        string strFirmaNr = OR_STAT.GetStr("FIRMA");
                        if (slstFirmaProduktiv.ContainsKey(strFirmaNr))
                        {
                            string strZeit_A = OR_STAT.GetStr("IMPORT_DAT");
                            if (!slstImportStatus.ContainsKey(strZeit_A))
                            {
                                slstImportStatus.Add(strZeit_A, new List<ImportStatus>());
                            }
                            slstImportStatus[strZeit_A].Add(
                                    new ImportStatus(strFirmaNr, slstFirmaProduktiv[strFirmaNr],
                                        OR_STAT.GetBool("IMP_UPDATE"), OR_STAT.GetInt("IMP_ANZGES"),
                                        OR_STAT.GetInt("IMP_ANZNEU"), OR_STAT.GetInt("IMP_ANZUPD"), OR_STAT.GetInt("IMP_ANZBES"))
                                );
                            slstFirmaProduktiv.Remove(strFirmaNr);
                        }
                        // The second list only takes records with IMP_UPDATE false. For it the
                        // report therefore shows the last full import, which may be older than the
                        // firm's latest record.
                        if (slstFirmaTest.ContainsKey(strFirmaNr) && !OR_STAT.GetBool("IMP_UPDATE"))
                        {
                            string strZeit_A = OR_STAT.GetStr("IMPORT_DAT");
                            if (!slstImportStatusGesamtdaten.ContainsKey(strZeit_A))
                            {
                                slstImportStatusGesamtdaten.Add(strZeit_A, new List<ImportStatus>());
                            }
                            slstImportStatusGesamtdaten[strZeit_A].Add(
                                    new ImportStatus(strFirmaNr, slstFirmaTest[strFirmaNr],
                                        OR_STAT.GetBool("IMP_UPDATE"), OR_STAT.GetInt("IMP_ANZGES"),
                                        OR_STAT.GetInt("IMP_ANZNEU"), OR_STAT.GetInt("IMP_ANZUPD"), OR_STAT.GetInt("IMP_ANZBES"))
                                );
                            slstFirmaTest.Remove(strFirmaNr);
                        }
                        OR_STAT.HISSkip(-1);
                    }

                    string strIniDateiEmail = GlobaleFunktionen.getIniDatei_HisImport("", "");

                    // Recipients and thresholds come from the import ini file. The warning window
                    // defaults to 24 hours for any import and 10 days for full imports.
                    String strMailTo = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTSTATUS_MAILTO", "support@mailservice.example", strIniDateiEmail);
                    String strMailToCC = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTSTATUS_MAILTO_CC", "", strIniDateiEmail);
                    String strMailToBCC = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTSTATUS_MAILTO_BCC", "", strIniDateiEmail);
                    Int32 iStunden = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTSTATUS_WARNUNG_STUNDEN", 24, strIniDateiEmail);
                    Int32 iTage = MiroRoNET.GetIni("DORRATOR", "DORRATOR_IMPORTSTATUS_WARNUNG_GESAMT_TAGE", 10, strIniDateiEmail);

                    // The cut-offs are now minus the configured hours and now minus the configured
                    // days. With the defaults and a run at 12:00, the first cut-off is 12:00 on
                    // the previous day.
                    DateTime dt7 = (DateTime.Now).AddHours(-1 * iStunden);
                    DateTime dt30 = (DateTime.Now).AddDays(-1 * iTage);

                    // These section headers stay in the body even when no firm is listed under
                    // them; only the "no information yet" sections are emptied when nothing
                    // remains for them.
                    string strBodyOhneImportOhnebestand = String.Format("Folgende Firmen haben in den letzten {0} Stunden KEINE Daten geschickt: \r\n", iStunden);
                    string strBodyMitImportOhneBestand = String.Format("Folgende Firmen haben in den letzten {0} Stunden Daten geschickt: \r\n", iStunden);
                    string strBodyOhneImportgar = "Für folgende Firmen liegen noch keine Informationen über den letzten Import vor:\r\n";

                    string strBodyOhneImportOhnebestandGesamt = String.Format("Folgende Firmen haben in den letzten {0} Tagen KEINE GESAMTDATEN geschickt: \r\n", iTage);
                    string strBodyMitImportOhneBestandGesamt = String.Format("Folgende Firmen haben in den letzten {0} Tagen Gesamtdaten geschickt: \r\n", iTage);
                    string strBodyOhneImportgarGesamt = "Für folgende Firmen liegen noch keine Informationen über den letzten Import von Gesamtdaten vor:\r\n";


                    foreach (KeyValuePair<string, List<ImportStatus>> kvp in slstImportStatus)
                    {
                        string strZeit_A = kvp.Key;
                        try
                        {
                            // IMPORT_DAT is read as 14 digits: year (4), then month, day, hour,
                            // minute and second (2 each). A shorter or non-numeric value throws,
                            // and the catch drops that whole timestamp group from the mail.
                            DateTime dtZeit = new DateTime(
                                Convert.ToInt32(strZeit_A.Substring(0, 4)),
                                Convert.ToInt32(strZeit_A.Substring(4, 2)),
                                Convert.ToInt32(strZeit_A.Substring(6, 2)),
                                Convert.ToInt32(strZeit_A.Substring(8, 2)),
                                Convert.ToInt32(strZeit_A.Substring(10, 2)),
                                Convert.ToInt32(strZeit_A.Substring(12, 2))
                                );
                            // Imports older than the cut-off are listed as having sent no data in
                            // the period, newer ones as having sent data. The export type is
                            // derived from IMP_UPDATE.
                            if (dtZeit < dt7)
                            {
                                foreach (ImportStatus imps in kvp.Value)
                                {
                                    strBodyOhneImportOhnebestand += string.Format("{0} {1} (Letzter Import: {2}, Typ: {3}, Anzahl Gesamt: {4}, Anzahl Neu: {5}, Anzahl Update {6}, Anzahl mit Bestand {7})\r\n",
                                        imps.m_strFirmaNr,
                                        imps.m_strFirmaName,
                                        string.Format("{0} um {1} Uhr", dtZeit.ToString("dd.MM.yyyy"), dtZeit.ToString("HH:mm:ss")),
                                        imps.m_bUpdate ? "Update/Delta-Export" : "Komplett-Export",
                                        imps.m_iAnzahlGesamt,
                                        imps.m_iAnzahlNeu,
                                        imps.m_iAnzahlUpdate,
                                        imps.m_iAnzahlBestand);
                                }
                            }
                            else
                            {
                                foreach (ImportStatus imps in kvp.Value)
                                {
                                    strBodyMitImportOhneBestand += string.Format("{0} {1} (Letzter Import: {2}, Typ: {3}, Anzahl Gesamt: {4}, Anzahl Neu: {5}, Anzahl Update {6}, Anzahl mit Bestand {7})\r\n",
                                        imps.m_strFirmaNr,
                                        imps.m_strFirmaName,
                                        string.Format("{0} um {1} Uhr", dtZeit.ToString("dd.MM.yyyy"), dtZeit.ToString("HH:mm:ss")),
                                        imps.m_bUpdate ? "Update/Delta-Export" : "Komplett-Export",
                                        imps.m_iAnzahlGesamt,
                                        imps.m_iAnzahlNeu,
                                        imps.m_iAnzahlUpdate,
                                        imps.m_iAnzahlBestand);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // keine Fehlerbehandlung
                        }    
                    }
                    foreach (KeyValuePair<string, List<ImportStatus>> kvp in slstImportStatusGesamtdaten)
                    {
                        string strZeit_A = kvp.Key;
                        try
                        {
                            DateTime dtZeit = new DateTime(
                                Convert.ToInt32(strZeit_A.Substring(0, 4)),
                                Convert.ToInt32(strZeit_A.Substring(4, 2)),
                                Convert.ToInt32(strZeit_A.Substring(6, 2)),
                                Convert.ToInt32(strZeit_A.Substring(8, 2)),
                                Convert.ToInt32(strZeit_A.Substring(10, 2)),
                                Convert.ToInt32(strZeit_A.Substring(12, 2))
                                );
                            // Same split for full imports, using the day-based cut-off instead of
                            // the hour-based one.
                            if (dtZeit < dt30)
                            {
                                foreach (ImportStatus imps in kvp.Value)
                                {
                                    strBodyOhneImportOhnebestandGesamt += string.Format("{0} {1} (Letzter Import Gesamtdaten: {2}, Anzahl Gesamt: {3}, Anzahl Neu: {4}, Anzahl Update {5}, Anzahl mit Bestand {6})\r\n",
                                        imps.m_strFirmaNr,
                                        imps.m_strFirmaName,
                                        string.Format("{0} um {1} Uhr", dtZeit.ToString("dd.MM.yyyy"), dtZeit.ToString("HH:mm:ss")),
                                        imps.m_iAnzahlGesamt,
                                        imps.m_iAnzahlNeu,
                                        imps.m_iAnzahlUpdate,
                                        imps.m_iAnzahlBestand);
                                }
                            }
                            else
                            {
                                foreach (ImportStatus imps in kvp.Value)
                                {
                                    strBodyMitImportOhneBestandGesamt += string.Format("{0} {1} (Letzter Import Gesamtdaten: {2}, Anzahl Gesamt: {3}, Anzahl Neu: {4}, Anzahl Update {5}, Anzahl mit Bestand: {6})\r\n",
                                        imps.m_strFirmaNr,
                                        imps.m_strFirmaName,
                                        string.Format("{0} um {1} Uhr", dtZeit.ToString("dd.MM.yyyy"), dtZeit.ToString("HH:mm:ss")),
                                        imps.m_iAnzahlGesamt,
                                        imps.m_iAnzahlNeu,
                                        imps.m_iAnzahlUpdate,
                                        imps.m_iAnzahlBestand);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // keine Fehlerbehandlung
                        }
                    }

                    strBodyOhneImportOhnebestand += "\r\n\r\n";
                    strBodyMitImportOhneBestand += "\r\n\r\n";
                    // Firms still in slstFirmaProduktiv had no OR_STAT record at all. If none
                    // remain, the section text is emptied, so neither its header nor the trailing
                    // blank lines appear.
                    if (slstFirmaProduktiv.Count > 0)
                    {
                        foreach (KeyValuePair<string, string> kvp in slstFirmaProduktiv)
                        {
                            strBodyOhneImportgar += string.Format("{0} {1}\r\n",
                                kvp.Key,
                                kvp.Value);
                        }
                        strBodyOhneImportgar += "\r\n\r\n";
                    }
                    else
                    {
                        strBodyOhneImportgar = "";
                    }

                    strBodyOhneImportOhnebestandGesamt += "\r\n\r\n";
                    strBodyMitImportOhneBestandGesamt += "\r\n\r\n";
                    // Same handling for firms never seen with a full import.
                    if (slstFirmaTest.Count > 0)
                    {
                        foreach (KeyValuePair<string, string> kvp in slstFirmaTest)
                        {
                            strBodyOhneImportgarGesamt += string.Format("{0} {1}\r\n",
                                kvp.Key,
                                kvp.Value);
                        }
                        strBodyOhneImportgarGesamt += "\r\n\r\n";
                    }
                    else
                    {
                        strBodyOhneImportgarGesamt = "";
                    }
                    // Gesamtdaten erst ab 1.7.2018 melden
                    if (DateTime.Now.Date < new DateTime(2018, 7, 1))
                    {
                        strBodyOhneImportOhnebestandGesamt = "";
                        strBodyMitImportOhneBestandGesamt = "";
                        strBodyOhneImportgarGesamt = "";
                    }
                    string strDispMailTo = strMailTo;
                    string strDispMailToCC = strMailToCC;
                    string strDispMailToBCC = strMailToBCC;
                    string strDispSubject = String.Format("dorraTor Import-Status Stand {0} {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                    // The body order is: stale imports, stale full imports, recent imports, recent
                    // full imports, firms without any record, firms without a full-import record.
                    string strDispBody = strBodyOhneImportOhnebestand + strBodyOhneImportOhnebestandGesamt
                        + strBodyMitImportOhneBestand + strBodyMitImportOhneBestandGesamt
                        + strBodyOhneImportgar + strBodyOhneImportgarGesamt;
                    string strDispAttachements = "";

                    // The mail goes out without attachments; the last argument is passed as an
                    // empty string.
                    GlobaleFunktionen.sendEmail(strDispMailTo, strDispMailToCC, strDispMailToBCC, strDispSubject, strDispBody, strDispAttachements, "");
                }
                OR_STAT.close();
            }
        }

        /// <summary>
        /// Prüfen ob Mappen fehlen und mailen diese
        /// </summary>
        public void sendeMappingStatus()
        {
            string strDatenbank;
            string strSpalteNr;
            string strSpalteNameH;
            string strSpalteNameShort;
            string strInhaltFehlende;
            // strMeldenGesamt collects the whole body across tables. strMeldenLF holds one table's
            // text, and strMelden holds the pending lines for the current firm.
            string strMeldenGesamt = "";
            string strMelden = "";
            string strMeldenLF = "";
            string strMeldenFirma = "";
            List<string> lstrDatenbanken = new List<string>();
            lstrDatenbanken.Add("OR_LIEF");
            lstrDatenbanken.Add("OR_FARB");
            lstrDatenbanken.Add("OR_MAT");
            lstrDatenbanken.Add("OR_WGRP");
            lstrDatenbanken.Add("OR_SAIS");

            // OR_LIEF, OR_FARB, OR_MAT, OR_WGRP, OR_SAIS
            foreach (String strDatei in lstrDatenbanken)
            {
                strMeldenFirma = "";
                strMeldenLF = "";
                strMelden = "";
                // Each table supplies an import-side number and name column (prefixed H_) and one
                // mapped column. A row counts as missing when the mapped column is blank.
                switch (strDatei)
                {
                    case "OR_LIEF":
                        strSpalteNr = "H_LIEFNR";
                        strSpalteNameH = "H_LIEFNAME";
                        strSpalteNameShort = "LIEFNR";
                        strInhaltFehlende = "Fehlende Mappings für folgende Lieferanten:";
                        break;
                    case "OR_FARB":
                        strSpalteNr = "H_FARBNR";
                        strSpalteNameH = "H_FARBNAME";
                        strSpalteNameShort = "FARBNR";
                        strInhaltFehlende = "Fehlende Mappings für folgende Farben:";
                        break;
                    case "OR_MAT":
                        strSpalteNr = "H_MATNR";
                        strSpalteNameH = "H_MATNAME";
                        strSpalteNameShort = "MATNR";
                        strInhaltFehlende = "Fehlende Mappings für folgende Materialien:";
                        break;
                    case "OR_WGRP":
                        strSpalteNr = "H_WGRPNR";
                        strSpalteNameH = "H_WGRPNAME";
                        strSpalteNameShort = "WGRPNR";
                        strInhaltFehlende = "Fehlende Mappings für folgende Warengruppen:";
                        break;
                    case "OR_SAIS":
                        strSpalteNr = "H_SAISNR";
                        strSpalteNameH = "H_SAISNAME";
                        strSpalteNameShort = "SAISNR";
                        strInhaltFehlende = "Fehlende Mappings für folgende Saisons:";
                        break;
                    // The default leaves all column names empty, so the check below skips any
                    // table not handled by the switch.
                    default:
                        strSpalteNr = "";
                        strSpalteNameH = "";
                        strSpalteNameShort = "";
                        strInhaltFehlende = "";
                        break;
                }

                if (strSpalteNr != string.Empty && strSpalteNameH != string.Empty && strSpalteNameShort != string.Empty)
                {
                    using (TaldeVik.DBDatei select = new TaldeVik.DBDatei(strDatei))
                    {
                        // A table that cannot be opened or selected adds nothing to the mail.
                        if (select.isValid() && select.select(strDatei) == TaldeVik.DBCode.__r4success)
                        {
                            select.HISTop();
                            while (!select.eof())
                            {
                                if (select.GetTrim(strSpalteNameShort) == string.Empty)
                                {
                                    // Rows are grouped by consecutive FIRMA values in table order.
                                    // When the firm changes, the lines collected so far are
                                    // flushed under a heading with firm number, name and the
                                    // table's label. A firm whose rows are not adjacent appears in
                                    // several blocks.
                                    if (select.GetTrim("FIRMA") != strMeldenFirma)
                                    {
                                        if (strMelden != string.Empty)
                                        {
                                            strMeldenLF = strMeldenLF + string.Format("Firma {0} ", strMeldenFirma);
                                            // The firm name is looked up for each block; an
                                            // invalid firm object yields "UNBEKANNT" instead of a
                                            // name.
                                            using (MiroRo.Basisdaten.AI_Firma Firma = MiroRo.Basisdaten.AI_Firma.getObject(strMeldenFirma))
                                            {
                                                if (Firma.isValid())
                                                {
                                                    strMeldenLF = strMeldenLF + Firma.getName1().Trim();
                                                }
                                                else
                                                {
                                                    strMeldenLF = strMeldenLF + "UNBEKANNT";
                                                }
                                            }
                                            strMeldenLF = strMeldenLF + " / " + strInhaltFehlende + "\r\n";
                                            strMeldenLF = strMeldenLF + strMelden + "\r\n\r\n";
                                            strMelden = "";

                                        }
                                        strMeldenFirma = select.GetTrim("FIRMA");
                                    }
                                    // Each line holds the untrimmed import number and the trimmed
                                    // import name.
                                    strMelden = strMelden + select.GetStr(strSpalteNr) + " " + select.GetTrim(strSpalteNameH) + "\r\n";
                                }
                                select.HISSkip();
                            }
                            // After the scan, the last firm's lines are flushed here, since no
                            // firm change triggered their flush inside the loop.
                            if (strMelden != string.Empty)
                            {
                                strMeldenLF = strMeldenLF + string.Format("Firma {0}: ", strMeldenFirma);
                                using (MiroRo.Basisdaten.AI_Firma Firma = MiroRo.Basisdaten.AI_Firma.getObject(strMeldenFirma))
                                {
                                    if (Firma.isValid())
                                    {
                                        strMeldenLF = strMeldenLF + Firma.getName1().Trim();
                                    }
                                    else
                                    {
                                        strMeldenLF = strMeldenLF + "UNBEKANNT";
                                    }
                                    strMeldenLF = strMeldenLF + " / " + strInhaltFehlende + "\r\n";
                                    strMeldenLF = strMeldenLF + strMelden + "\r\n\r\n";
                                    strMelden = "";
                                }
                            }
                            // Only tables with missing mappings add text. strMeldenLF is reset for
                            // each table at the top of the loop, so nothing carries over between
                            // tables.
                            if (strMeldenLF != string.Empty)
                            {
                                strMeldenGesamt = strMeldenGesamt + strMeldenLF;
                            }
                        }
                        select.close();
                    }
                }
            }

            string strIni = GlobaleFunktionen.getIniDatei_HisImport("", "");

            string strMailTo = MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAPPINGSTATUS_MAILTO", "support@mailservice.example", strIni);
            string strMailToCC = MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAPPINGSTATUS_MAILTO_CC", "", strIni);
            string strMailToBCC = MiroRoNET.GetIni("DORRATOR", "DORRATOR_MAPPINGSTATUS_MAILTO_BCC", "", strIni);

            string strDispSubject = "";
            string strDispBody = "";
            // An empty total gives the OK subject. This also happens when none of the tables could
            // be opened.
            if (strMeldenGesamt != string.Empty)
            {
                strDispSubject = string.Format("dorraTor Mapping-FEHLER Stand {0} {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                strDispBody = strMeldenGesamt;
            }
            else
            {
                strDispSubject = string.Format("dorraTor Mapping OK Stand {0} {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                strDispBody = "Es sind alle Mappings eingetragen\r\n";
            }

            GlobaleFunktionen.sendEmail(strMailTo, strMailToCC, strMailToBCC, strDispSubject, strDispBody, "", "");
        }
        #endregion


    }
}
