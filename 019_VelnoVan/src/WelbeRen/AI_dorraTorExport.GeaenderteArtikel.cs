/*
 * Finds the articles of one web shop whose data changed after a stored change stamp, and clears
 * the size-stock fields of ARTDAT rows for chosen branches. pruefeAufGeaenderteArtikel walks every
 * ISHOPART record of the shop and checks a fixed series of tables, selected by settings and update
 * mode, for rows whose AZ value is greater than the threshold. On the first hit it records the
 * article number and moves on to the next shop article. The loescheAlleFirmenBestaende overloads
 * build a branch dictionary for one firm, or for all firms when the firm number is 0, and fill in
 * null for a missing blacklist or OR_ARTIK cursor. They then run either a full ARTDAT scan or an
 * OR_ARTIK-driven seek. Both paths zero BGR fields through
 * loescheAlleFilialbestaende_loescheARTDAT, which works under a record lock;
 * loescheBestaendeFuerEinenArtikel does the same for one article and leaves the caller's ARTDAT
 * cursor moved.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.ServiceModel;

using System.Collections.Generic;
using System.Linq;
using MiroRo.Basisdaten;
using RestSharp;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : MiroRo.AI_Modell
    {
        /// <summary>
        /// Returns the number of entries in UpdateArtikelListe, or 0 as soon as any table fails to
        /// open or select, which looks the same as "nothing changed". iUpdateModus 1 lists any shop
        /// article whose own ISHOPART record is newer than the stamp; 2 is a stock-only run.
        /// iAnzahlShopArtikel is only incremented, never reset, so the caller must initialise it.
        /// wait may be null, and then no progress is shown.
        /// </summary>
        public int pruefeAufGeaenderteArtikel(string IShopNr, int iUpdateModus, ref List<string> UpdateArtikelListe, ref int iAnzahlShopArtikel, ref HISForm.Tools.AI_WaitForm wait)
        {
            #region Declaration

            // Cleared first so the returned count and the list describe only this run, even though
            // the list is passed by reference.
            UpdateArtikelListe.Clear();

            string strIArtNr = "";
            // Change threshold: a record counts as changed only when its AZ value is strictly
            // greater than this, so a row stamped exactly at the threshold is not listed.
            uint iUpdateTimeStamp = 0;

            string strOrFiliale = "";
            string strInMandant = "";

            List<string> listExportFilialen = new List<string>();
            List<string> listFilialen = new List<string>();

            #endregion



            #region Globales aus den Einstellungen

            // Mode 2 uses the separate stock stamp only when that setting is non-empty; otherwise,
            // and in every other mode, the general update stamp applies.
            if (iUpdateModus == 2 && m_Einstellungen.strUpdateTimeStampBestand != string.Empty)
            {
                iUpdateTimeStamp = GetAZWert(m_Einstellungen.strUpdateTimeStampBestand);
            }
            else
            {
                iUpdateTimeStamp = GetAZWert(m_Einstellungen.strUpdateTimeStamp);
            }
            // The shop number leads to its branch and that branch to its Mandant. strOrFiliale
            // filters the FIL_PREI rows and strInMandant prefixes the MANPRGR seek key.
            // Convert.ToInt32 throws a FormatException when IShopNr or the branch is not numeric.
            strOrFiliale = MiroRo.DrareFen.AI_DrareFen.getObject(Convert.ToInt32(IShopNr)).getFiliale();
            strInMandant = MiroRo.Basisdaten.AI_Filiale.getObject(Convert.ToInt32(strOrFiliale)).getMandant();

            // These global flags decide which movement tables take part in the stock section
            // below; each flag enables one block of checks.
            bool bKundenauswahl = MiroRo.Misc.AI_Einstellungen.VirtuellBestandKundenauswahl;
            bool bOnlineVerkauf = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineVerkauf;
            bool bOnlineWE = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWE;
            bool bOnlineWV = MiroRo.Misc.AI_Einstellungen.VirtuellBestandOnlineWV;
            bool bAnforderungen = MiroRo.Misc.AI_Einstellungen.VirtuellBestandAnforderungen;
            bool bBestellung = MiroRo.Misc.AI_Einstellungen.VirtuellBestandManuell;
            bool bBestandVersand = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersand;
            bool bVersandAnforderung = MiroRo.Misc.AI_Einstellungen.VirtuellBestandVersandAnforderung;

            #endregion



            #region Vorbelegen

            // Branches whose movements count for virtual stock. For each article this is either
            // its own ISHOPFIL stock branches or, when it has none, the shop's export branches.
            List<string> listFilialen_virtuellerBestand = new List<string>();

            TaldeVik.DBDatei dbARTIKEL = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbARTDAT_txt = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbMANPRGR = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbARTDAT = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbFIL_PREI = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbISHOPART = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbISHOPATX = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbISHOPFTP = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbISHOPF2S = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbISHOPFIL = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbVERKTEMP = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbWE_TEMP = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbWV_TEMP = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbWV_POS = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbLAUFDET = new TaldeVik.DBDatei();
            TaldeVik.DBDatei dbVSP_BEST = new TaldeVik.DBDatei();
            // Opened only when manual orders count toward virtual stock and otherwise left null;
            // the order check below is guarded by the same flag.
            TaldeVik.DBDatei dbBLOCKBST = null;
            // Opened only when iExportLagerort is 2; the storage-location check below runs under
            // the same condition, so it is never null there.
            TaldeVik.DBDatei dbART_LAGR = null;



            // Open alle Dateien für die Prüfung auf Änderungen
            if (dbARTIKEL.OpenDatei("ARTIKEL") != TaldeVik.DBCode.__r4success || dbARTIKEL.select("IARTNR") != TaldeVik.DBCode.__r4success)
            {
                // Each table is opened and given the index that the later HISSeek calls rely on;
                // for example, VERKTEMP gets VERKTART and LAUFDET gets LAUFDINT.
                return 0;
            }
            if (dbARTDAT_txt.OpenDatei("ART_TXT2") != TaldeVik.DBCode.__r4success || dbARTDAT_txt.select("ART_TXT2") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbMANPRGR.OpenDatei("MANPRGR") != TaldeVik.DBCode.__r4success || dbMANPRGR.select("MANPRGR") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbARTDAT.OpenDatei("ARTDAT") != TaldeVik.DBCode.__r4success || dbARTDAT.select("ARTDAT") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbFIL_PREI.OpenDatei("FIL_PREI") != TaldeVik.DBCode.__r4success || dbFIL_PREI.select("FIL_PREI") != TaldeVik.DBCode.__r4success)
            {
                return 0;

            }
            if (dbISHOPART.OpenDatei("ISHOPART") != TaldeVik.DBCode.__r4success || dbISHOPART.select("ISHOPART") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbISHOPATX.OpenDatei("ISHOPATX") != TaldeVik.DBCode.__r4success || dbISHOPATX.select("ISHOPATX") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbISHOPFTP.OpenDatei("ISHOPFTP") != TaldeVik.DBCode.__r4success || dbISHOPFTP.select("ISHOPFTP") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbISHOPF2S.OpenDatei("ISHOPF2S") != TaldeVik.DBCode.__r4success || dbISHOPF2S.select("ISHOPF2S") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbISHOPFIL.OpenDatei("ISHOPFIL") != TaldeVik.DBCode.__r4success || dbISHOPFIL.select("ISHOPFIL") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbVERKTEMP.OpenDatei("VERKTEMP") != TaldeVik.DBCode.__r4success || dbVERKTEMP.select("VERKTART") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbWE_TEMP.OpenDatei("WE_TEMP") != TaldeVik.DBCode.__r4success || dbWE_TEMP.select("WE_TIART") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbWV_TEMP.OpenDatei("WV_TEMP") != TaldeVik.DBCode.__r4success || dbWV_TEMP.select("WV_TIART") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbWV_POS.OpenDatei("WV_POS") != TaldeVik.DBCode.__r4success || dbWV_POS.select("WV_POS") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbLAUFDET.OpenDatei("LAUFDET") != TaldeVik.DBCode.__r4success || dbLAUFDET.select("LAUFDINT") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }
            if (dbVSP_BEST.OpenDatei("VSP_BEST") != TaldeVik.DBCode.__r4success || dbVSP_BEST.select("VSP_BAID") != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }

            // BLOCKBST follows the same open-and-select rule, but only when manual orders are
            // enabled.
            if (bBestellung)
            {
                dbBLOCKBST = new TaldeVik.DBDatei();
                if (dbBLOCKBST.OpenDatei("BLOCKBST") != TaldeVik.DBCode.__r4success || dbBLOCKBST.select("BLOCKBST") != TaldeVik.DBCode.__r4success)
                {
                    return 0;
                }
            }

            // ART_LAGR follows the same open-and-select rule, but only when storage locations come
            // from ART_LAGR (mode 2).
            if (m_Einstellungen.iExportLagerort == 2)
            {
                dbART_LAGR = new TaldeVik.DBDatei();
                if (dbART_LAGR.OpenDatei("ART_LAGR") != TaldeVik.DBCode.__r4success || dbART_LAGR.select("ART_LAGR") != TaldeVik.DBCode.__r4success)
                {
                    return 0;
                }
            }

            // Only dbISHOPART is walked sequentially from the top; all other cursors are
            // repositioned per article by HISSeek.
            dbARTIKEL.HISTop();
            dbARTDAT.HISTop();
            dbMANPRGR.HISTop();
            dbFIL_PREI.HISTop();
            dbISHOPART.HISTop();
            dbISHOPATX.HISTop();
            dbISHOPFTP.HISTop();
            dbISHOPF2S.HISTop();
            dbISHOPFIL.HISTop();
            dbVERKTEMP.HISTop();

            // ISHOPF2S is indexed by shop number, so the matching rows are contiguous and the loop
            // stops at the first row of another shop; the result is the shop's export branch list.
            if (dbISHOPF2S.HISSeek(IShopNr) == TaldeVik.DBDatei.SUCCESS)
            {
                while (!dbISHOPF2S.eof() && dbISHOPF2S.GetTrim("ISHOPNR") == IShopNr)
                {
                    listExportFilialen.Add(dbISHOPF2S.GetStr("FILIALE"));
                    dbISHOPF2S.HISSkip();
                }
            }

            // Export-Einstellungen holen
            bool bBestand = ((iUpdateModus == 2) || m_Einstellungen.bUpdateBestaende) ? true : false;
            // bBestand is forced true in mode 2, while prices, texts, article data, images and
            // new-article play-out are forced false. Example: mode 2 with bUpdatePreise set gives
            // bPreise false and bBestand true.
            bool bPreise = ((iUpdateModus != 2) && m_Einstellungen.bUpdatePreise) ? true : false;
            bool bTexte = ((iUpdateModus != 2) && m_Einstellungen.bUpdateTexte) ? true : false;
            bool bArtikel = ((iUpdateModus != 2) && m_Einstellungen.bUpdateArtikel) ? true : false;
            bool bBilder = ((iUpdateModus != 2) && m_Einstellungen.bUpdateBilder) ? true : false;
            // With bNeuanlage false, shop articles whose GESEXPORT flag is not set are skipped
            // entirely; with it true they are checked like exported ones.
            bool bNeuanlage = ((iUpdateModus != 2) && m_Einstellungen.bUpdateNeuanlageAusspielen) ? true : false;
            #endregion



            #region Prüfschleife

            // Loop über alle Shopsartikel
            bool bWait = (wait != null);

            // The step defaults to 1 and the count to 0; both are used only when a wait form was
            // passed.
            int wait_Step = 1;
            int wait_Count = 0;
            if (bWait)
            {
                // The progress range covers all ISHOPART records, including those of other shops,
                // because the loop scans the whole table. Math.Max keeps the upper bound at least
                // 1 when the table is empty.
                wait_Step = VelnoVan.GlobaleFunktionen.getWaitStep(dbISHOPART.recCount());
                wait.setRange(0, Math.Max(dbISHOPART.recCount(), 1), wait_Step);
                wait.Value = wait.Minimum;
            }

            // A full sequential scan of ISHOPART rather than a seek by shop number; records of
            // other shops are filtered out inside the loop.
            while (!dbISHOPART.eof())
            {
                // Progress advances once per ISHOPART record, so the bar reaches its end together
                // with the scan.
                if (bWait) VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, wait_Step, ref wait_Count);


                // Compares the untrimmed ISHOPNR field with IShopNr.
                if (dbISHOPART.GetStr("ISHOPNR") != IShopNr)
                {
                    dbISHOPART.HISSkip();
                    continue;
                }
                // Counted before the deleted and not-exported filter, so iAnzahlShopArtikel
                // includes deleted and not-yet-exported records of this shop.
                iAnzahlShopArtikel++;

                // Deleted shop articles never reach the checks, and neither do articles never
                // fully exported unless new articles are to be played out.
                if (dbISHOPART.deleted() || (!bNeuanlage && !dbISHOPART.GetBool("GESEXPORT") ))
                {
                    dbISHOPART.HISSkip();
                    continue;
                }

                // This article number is the seek key, alone or combined, for every table checked
                // below.
                strIArtNr = dbISHOPART.GetStr("IARTNR");



                // nur Daten, die seit dem letzen Datum geändert wurden
                if (iUpdateModus == 1 && dbISHOPART.GetAZ() > iUpdateTimeStamp)
                {
                    // In mode 1 a newer ISHOPART stamp alone is enough. The article is listed and
                    // none of the other tables are consulted; the Contains guard keeps the list
                    // free of duplicates.
                    if (!UpdateArtikelListe.Contains(strIArtNr))
                    {
                        UpdateArtikelListe.Add(strIArtNr);
                    }
                    dbISHOPART.HISSkip();
                    continue;
                }



                // Artikelstamm Update
                if (bArtikel)
                {
                    // ARTIKEL holds one master record per article. If the seek fails, the text and
                    // storage-location checks below still run for this article.
                    if (dbARTIKEL.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS && dbARTIKEL.GetAZ() > iUpdateTimeStamp)
                    {
                        if (!UpdateArtikelListe.Contains(strIArtNr))
                        {
                            UpdateArtikelListe.Add(strIArtNr);
                        }
                        dbISHOPART.HISSkip();
                        continue;
                    }



                    // Texte-Update
                    if (!UpdateArtikelListe.Contains(strIArtNr))
                    {
                        // Every check from here on follows one pattern: seek the first row for the
                        // key, walk the contiguous rows while the key still matches, skip deleted
                        // rows, and add the article on the first row newer than the threshold. A
                        // hit then skips all remaining checks for this shop article.
                        if (dbARTDAT_txt.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            while (!dbARTDAT_txt.eof() && dbARTDAT_txt.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbARTDAT_txt.deleted())
                                {
                                    dbARTDAT_txt.HISSkip();
                                    continue;
                                }
                                if (dbARTDAT_txt.GetAZ() > iUpdateTimeStamp)
                                {
                                    // Unlike the later blocks, this add has no Contains guard
                                    // inside the loop; the surrounding if has already ensured the
                                    // article is not yet listed.
                                    UpdateArtikelListe.Add(strIArtNr);
                                    break;
                                }
                                dbARTDAT_txt.HISSkip();
                            }

                            // Membership in the list, rather than a bFound flag, tells whether
                            // this text scan found a change.
                            if (UpdateArtikelListe.Contains(strIArtNr))
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }


                    // Lagerort-Update
                    if (!UpdateArtikelListe.Contains(strIArtNr))
                    {
                        // Storage locations are checked only when they come from ART_LAGR; any
                        // other iExportLagerort value skips this check.
                        if (m_Einstellungen.iExportLagerort == 2) // ArtDat-Lagerort
                        {
                            if (dbART_LAGR.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                            {
                                while (!dbART_LAGR.eof() && dbART_LAGR.GetStr("IARTNR") == strIArtNr)
                                {
                                    if (dbART_LAGR.deleted())
                                    {
                                        dbART_LAGR.HISSkip();
                                        continue;
                                    }

                                    if (dbART_LAGR.GetAZ() > iUpdateTimeStamp)
                                    {
                                        UpdateArtikelListe.Add(strIArtNr);
                                        break;
                                    }

                                    dbART_LAGR.HISSkip();
                                }

                                // As with the text scan, membership in the list tells whether a
                                // changed location row was found before the shop article is
                                // advanced.
                                if (UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    dbISHOPART.HISSkip();
                                    continue;
                                }
                            }
                        }
                    }
                }



                // Preise
                if (bPreise)
                {
                    // Filialpreistabelle
                    if (dbFIL_PREI.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        // Each block keeps its own bFound, so a hit in one table cannot leak into
                        // the next block.
                        bool bFound = false;
                        while (!dbFIL_PREI.eof() && dbFIL_PREI.GetStr("IARTNR") == strIArtNr)
                        {
                            if (dbFIL_PREI.deleted())
                            {
                                dbFIL_PREI.HISSkip();
                                continue;
                            }
                            // Only price rows of the shop's own branch count. Rows of other
                            // branches are walked past even when newer. Example: strOrFiliale "12"
                            // matches a row whose trimmed FILIALE is "12".
                            if (dbFIL_PREI.GetTrim("FILIALE") == strOrFiliale && dbFIL_PREI.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                            {
                                UpdateArtikelListe.Add(strIArtNr);
                                bFound = true;
                                break;
                            }
                            dbFIL_PREI.HISSkip();
                        }
                        if (bFound)
                        {
                            dbISHOPART.HISSkip();
                            continue;
                        }
                    }


                    // Mandantenpreistabelle
                    if (dbMANPRGR.HISSeek(strInMandant + strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        // The MANPRGR key is Mandant followed by article number, so the seek lands
                        // on that pair's first row. The loop checks both fields to stop at the
                        // next article or Mandant.
                        bool bFound = false;
                        while (!dbMANPRGR.eof() && dbMANPRGR.GetStr("MANDANT") == strInMandant && dbMANPRGR.GetStr("IARTNR") == strIArtNr)
                        {
                            if (dbMANPRGR.deleted())
                            {
                                dbMANPRGR.HISSkip();
                                continue;
                            }
                            if (dbMANPRGR.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                            {
                                UpdateArtikelListe.Add(strIArtNr);
                                bFound = true;
                                break;
                            }
                            dbMANPRGR.HISSkip();
                        }
                        if (bFound)
                        {
                            dbISHOPART.HISSkip();
                            continue;
                        }
                    }
                }



                // Bestände
                if (bBestand)
                {
                    // Both lists are reused for every article and must be cleared here, or
                    // branches from the previous article would widen this article's stock check.
                    listFilialen.Clear(); // Filialen, die zur Bestandsberechnung verwendet werden
                    listFilialen_virtuellerBestand.Clear(); // Filialen, die für den virtuellen Bestand verwendet werden


                    // Bestandsfilialen des Shopartikels
                    if (dbISHOPFIL.HISSeek(strIArtNr + IShopNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        // ISHOPFIL is keyed by article plus shop. A branch that appears in several
                        // rows is added only once.
                        while (!dbISHOPFIL.eof() && dbISHOPFIL.GetStr("IARTNR") == strIArtNr && dbISHOPFIL.GetTrim("ISHOPNR") == IShopNr)
                        {
                            if (!listFilialen.Contains(dbISHOPFIL.GetTrim("BESTANDFIL")))
                            {
                                listFilialen.Add(dbISHOPFIL.GetTrim("BESTANDFIL"));
                            }
                            dbISHOPFIL.HISSkip();
                        }
                    }
                    // Fallback rule. Example: the article has no ISHOPFIL rows and the shop
                    // exports to branches 1 and 3, so stock movements of branches 1 and 3 count.
                    if (listFilialen.Count > 0)
                    {
                        foreach (string strFil in listFilialen)
                        {
                            listFilialen_virtuellerBestand.Add(strFil);
                        }
                    }
                    else
                    {
                        foreach (string strFil in listExportFilialen)
                        {
                            listFilialen_virtuellerBestand.Add(strFil);
                        }
                    }



                    // Artikelbestand
                    if (dbARTDAT.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        bool bFound = false;

                        // ARTDAT stock rows count only for branches in the virtual-stock list; a
                        // newer row of any other branch is ignored.
                        while (!dbARTDAT.eof() && dbARTDAT.GetStr("IARTNR") == strIArtNr)
                        {
                            if (dbARTDAT.deleted())
                            {
                                dbARTDAT.HISSkip();
                                continue;
                            }
                            if (listFilialen_virtuellerBestand.Contains(dbARTDAT.GetTrim("FILIALE")) && dbARTDAT.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                            {
                                UpdateArtikelListe.Add(strIArtNr);
                                bFound = true;
                                break;
                            }
                            dbARTDAT.HISSkip();
                        }
                        if (bFound)
                        {
                            dbISHOPART.HISSkip();
                            continue;
                        }
                    }



                    // Online-Verkauf
                    if (bOnlineVerkauf)
                    {
                        // Online sales (VERKTEMP) count only when that flag is set and the row's
                        // branch is in the list.
                        if (dbVERKTEMP.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;
                            while (!dbVERKTEMP.eof() && dbVERKTEMP.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbVERKTEMP.deleted())
                                {
                                    dbVERKTEMP.HISSkip();
                                    continue;
                                }
                                if (listFilialen_virtuellerBestand.Contains(dbVERKTEMP.GetTrim("FILIALE")) && dbVERKTEMP.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }
                                dbVERKTEMP.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }



                    // Versandanforderungen / Anforderungen
                    if (bVersandAnforderung || bAnforderungen)
                    {
                        // Either of the two request flags enables this scan. WV_POS rows are not
                        // filtered by branch, so any newer row of the article is a change.
                        if (dbWV_POS.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;
                            while (!dbWV_POS.eof() && dbWV_POS.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbWV_POS.deleted())
                                {
                                    dbWV_POS.HISSkip();
                                    continue;
                                }

                                if (dbWV_POS.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }

                                dbWV_POS.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }

                    // Versand
                    if (bBestandVersand)
                    {
                        // Shipping stock rows (VSP_BEST) are likewise taken without a branch
                        // filter.
                        if (dbVSP_BEST.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;
                            while (!dbVSP_BEST.eof() && dbVSP_BEST.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbVSP_BEST.deleted())
                                {
                                    dbVSP_BEST.HISSkip();
                                    continue;
                                }
                                if (dbVSP_BEST.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }
                                dbVSP_BEST.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }



                    // Online-Warenverteilung
                    if (bOnlineWV)
                    {
                        // Online goods distribution is checked only when that flag is set.
                        if (dbWV_TEMP.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;

                            while (!dbWV_TEMP.eof() && dbWV_TEMP.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbWV_TEMP.deleted())
                                {
                                    dbWV_TEMP.HISSkip();
                                    continue;
                                }
                                // A distribution row counts when either its source branch (VONFIL)
                                // or its target branch (ANFIL) is in the list.
                                if ((listFilialen_virtuellerBestand.Contains(dbWV_TEMP.GetTrim("VONFIL")) || listFilialen_virtuellerBestand.Contains(dbWV_TEMP.GetTrim("ANFIL"))) && dbWV_TEMP.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }
                                dbWV_TEMP.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }

                    // Online-Wareneingang
                    if (bOnlineWE)
                    {
                        // Online goods receipts are checked only when that flag is set.
                        if (dbWE_TEMP.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;
                            while (!dbWE_TEMP.eof() && dbWE_TEMP.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbWE_TEMP.deleted())
                                {
                                    dbWE_TEMP.HISSkip();
                                    continue;
                                }

                                // Goods receipt rows count only for listed branches, like the
                                // sales rows.
                                if (listFilialen_virtuellerBestand.Contains(dbWE_TEMP.GetTrim("FILIALE")) && dbWE_TEMP.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }

                                dbWE_TEMP.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }

                    // Kundenauswahl
                    if (bKundenauswahl)
                    {
                        // Customer selection rows (LAUFDET) count only when that flag is set and
                        // the row's branch is listed.
                        if (dbLAUFDET.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;

                            while (!dbLAUFDET.eof() && dbLAUFDET.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbLAUFDET.deleted())
                                {
                                    dbLAUFDET.HISSkip();
                                    continue;
                                }

                                if (listFilialen_virtuellerBestand.Contains(dbLAUFDET.GetTrim("FILIALE")) && dbLAUFDET.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }

                                dbLAUFDET.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }

                    // Bestellung
                    if (bBestellung)
                    {
                        // dbBLOCKBST was opened under the same bBestellung flag, so it is valid
                        // here. Its rows carry no branch filter.
                        if (dbBLOCKBST.HISSeek(strIArtNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            bool bFound = false;

                            while (!dbBLOCKBST.eof() && dbBLOCKBST.GetStr("IARTNR") == strIArtNr)
                            {
                                if (dbBLOCKBST.deleted())
                                {
                                    dbBLOCKBST.HISSkip();
                                    continue;
                                }
                                if (dbBLOCKBST.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                                {
                                    UpdateArtikelListe.Add(strIArtNr);
                                    bFound = true;
                                    break;
                                }
                                dbBLOCKBST.HISSkip();
                            }
                            if (bFound)
                            {
                                dbISHOPART.HISSkip();
                                continue;
                            }
                        }
                    }
                }



                // Texte 
                if (bTexte)
                {
                    // Shop-specific texts are keyed by article plus shop number, so only this
                    // shop's text rows are compared.
                    bool bFound = false;
                    if (dbISHOPATX.HISSeek(strIArtNr + IShopNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        while (!dbISHOPATX.eof() && dbISHOPATX.GetStr("IARTNR") == strIArtNr && dbISHOPATX.GetTrim("ISHOPNR") == IShopNr)
                        {
                            if (dbISHOPATX.deleted())
                            {
                                dbISHOPATX.HISSkip();
                                continue;
                            }
                            if (dbISHOPATX.GetAZ() > iUpdateTimeStamp && !UpdateArtikelListe.Contains(strIArtNr))
                            {
                                UpdateArtikelListe.Add(strIArtNr);
                                bFound = true;
                                break;
                            }
                            dbISHOPATX.HISSkip();
                        }
                        if (bFound)
                        {
                            dbISHOPART.HISSkip();
                            continue;
                        }
                    }
                }

                // Reached only when no check found a change; every hit above has already advanced
                // the cursor and continued.
                dbISHOPART.HISSkip();
            }
            #endregion


            #region dbClose
            // Tables are closed only on this normal path; the two optional tables are closed only
            // when their setting opened them.
            dbARTIKEL.close();
            dbARTDAT_txt.close();
            dbMANPRGR.close();
            dbARTDAT.close();
            dbFIL_PREI.close();
            dbISHOPART.close();
            dbISHOPATX.close();
            dbISHOPFTP.close();
            dbISHOPF2S.close();
            dbISHOPFIL.close();
            dbVERKTEMP.close();
            dbWE_TEMP.close();
            dbWV_TEMP.close();
            dbWV_POS.close();
            dbLAUFDET.close();
            dbVSP_BEST.close();
            if (bBestellung && dbBLOCKBST != null && dbBLOCKBST.isValid())
            {
                dbBLOCKBST.close();
            }
            if (m_Einstellungen.iExportLagerort == 2 && dbART_LAGR != null && dbART_LAGR.isValid())
            {
                dbART_LAGR.close();
            }
            #endregion


            // Equals the number of distinct changed article numbers, since every add is guarded
            // against duplicates.
            return(UpdateArtikelListe.Count);
        }



        // löscht alle Bestandszeilen eines Artikels der Firma = Firmablock
        // die Funktion ändert die Aktuelle Postion des ARTDAT nach dem Aufruf!
        private int loescheBestaendeFuerEinenArtikel(string strIArtNr, ref SortedList<string, string> slistFilialeListe, ref TaldeVik.DBDatei ARTDAT)
        {
            // Zeroes the BGR fields of one article's rows for the branches keyed in
            // slistFilialeListe. If ARTDAT is not valid it is reopened, and -1 is returned when
            // that fails. 0 is returned when the article is not found or its first row is not the
            // summary branch row. The cursor is left after the article's last row.
            string strSumZeiFil = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();

            int result = 0;

            string strFil;
            int iBGR;
            bool bVName = false;

            if (!ARTDAT.isValid())
            {
                ARTDAT.OpenDatei("ARTDAT");
                ARTDAT.select("ARTDAT");
                if (!ARTDAT.isValid())
                {
                    return -1;
                }
            }
            // The index order puts the article's summary row first, so the seek must land on it
            // for the method to go on.
            if (ARTDAT.HISSeek(strIArtNr) != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }

            bool bEntryChanged;
            int iSumZeiRecNo = 0;
            // The summary row's record number is kept so the cursor can return to it after the
            // branch rows.
            if (ARTDAT.GetTrim("FILIALE") == strSumZeiFil)
            {
                iSumZeiRecNo = ARTDAT.recNo();
            }
            else
            {
                return 0;
            }

            // hier werden die alten Bestände mitgeschrieben um im Sammelsatz die Werte zu korrigieren
            int[] iOldBGR = null;
            bool[] bBGRChanged = null;
            if (bVName)
            {
                iOldBGR = new int[MiroRo.Misc.AI_Einstellungen.MaxGroesse]; 
                bBGRChanged = new bool[MiroRo.Misc.AI_Einstellungen.MaxGroesse];
                for (int i = 1; i <= MiroRo.Misc.AI_Einstellungen.MaxGroesse; i++)
                {
                    iOldBGR[i - 1] = ARTDAT.GetInt(string.Format("BGR{0}", i));
                    bBGRChanged[i - 1] = false;
                }
            }
            // Steps past the summary row so the loop below never zeroes it.
            ARTDAT.HISSkip();


            // alle Filialsätze des Artikels durchlaufen
            while (!ARTDAT.eof() && ARTDAT.GetTrim ("IARTNR") == strIArtNr)
            {
                strFil = ARTDAT.GetTrim("FILIALE");
                // Only branches keyed in the list are touched, and only when the lock succeeds; a
                // row that cannot be locked is left unchanged without a log entry.
                if (slistFilialeListe.ContainsKey(strFil) && ARTDAT.HISLock())
                {
                    bEntryChanged = false;
                    // The size fields are named BGR1 up to BGR followed by MaxGroesse, built from
                    // a 1-based index.
                    for (int i = 1; i <= MiroRo.Misc.AI_Einstellungen.MaxGroesse; i++)
                    {
                        // Fields already at 0 are not rewritten, so a row whose sizes are all 0
                        // keeps its state.
                        iBGR = ARTDAT.GetInt(string.Format("BGR{0}", i));
                        if (iBGR != 0)
                        {
                            bEntryChanged = true;

                            // hier den alten Wert mitschreiben um im SUmzeisatz anzupassen
                            if (bVName)
                            {
                                iOldBGR[i - 1] = iOldBGR[i - 1] - iBGR;
                                bBGRChanged[i - 1] = true;
                            }

                            ARTDAT.PutGr(string.Format("BGR{0}", i), 0);
                        }
                    }
                    // SchreibeAZ is called only when at least one size field was non-zero.
                    if (bEntryChanged) ARTDAT.SchreibeAZ();

                    ARTDAT.unlock();
                }
                // Moves on to the article's next branch row; at the end the cursor rests on the
                // next article or at eof.
                ARTDAT.HISSkip(); // nächster Datensatz Artikel/Filiale
            }

            // Summensatz mit den korrigierten Beständen aktualisieren
            if (bVName && ARTDAT.go(iSumZeiRecNo) == TaldeVik.DBCode.__r4success)
            {
                if (ARTDAT.HISLock())
                {
                    bEntryChanged = false;
                    for (int i = 1; i <= MiroRo.Misc.AI_Einstellungen.MaxGroesse; i++)
                    {
                        if (bBGRChanged[i - 1])
                        {
                            bEntryChanged = true;
                            ARTDAT.PutGr(string.Format("BGR{0}", i), iOldBGR[i - 1]);
                        }
                    }

                    if (bEntryChanged) ARTDAT.SchreibeAZ();

                    ARTDAT.unlock();
                }

                result = 1;
            }

            return result;
        }



        
        // Bestand der Filialen vom Shopimport löschen
        private int loescheAlleFirmenBestaende(string strFirma, ref HISForm.Tools.AI_WaitForm wait)
        {
            // Convenience overload without a blacklist or OR_ARTIK cursor; the null cursor routes
            // the work to the full ARTDAT scan.
            List<string> listIArtNrBlacklist = null;
            TaldeVik.DBDatei OR_ARTIK = null;
            return loescheAlleFirmenBestaende(strFirma, ref listIArtNrBlacklist, ref OR_ARTIK, ref wait);
        }
        private int loescheAlleFirmenBestaende(string strFirma, ref List<string> listIArtNrBlacklist, ref HISForm.Tools.AI_WaitForm wait)
        {
            // Passes the caller's blacklist through; the null cursor again selects the full scan.
            TaldeVik.DBDatei OR_ARTIK = null;
            return loescheAlleFirmenBestaende(strFirma, ref listIArtNrBlacklist, ref OR_ARTIK, ref wait);
        }
        // Bestand der Filialen vom Shopimport löschen
        private int loescheAlleFirmenBestaende(string strFirma, ref TaldeVik.DBDatei OR_ARTIK, ref HISForm.Tools.AI_WaitForm wait)
        {
            // Passes the caller's OR_ARTIK cursor through with no blacklist, so a non-null cursor
            // selects the seek-based variant.
            List<string> listIArtNrBlacklist = null;
            return loescheAlleFirmenBestaende(strFirma, ref listIArtNrBlacklist, ref OR_ARTIK, ref wait);
        }
        // Bestand der Filialen vom Shopimport löschen
        private int loescheAlleFirmenBestaende(string strFirma, ref List<string> listIArtNrBlacklist, ref TaldeVik.DBDatei OR_ARTIK, ref HISForm.Tools.AI_WaitForm wait)
        {
            // The firm number is reformatted with m_strFormatStringFirma so it compares equal to
            // getFirma() and to OR_ARTIK's FIRMA field. Convert.ToInt32 throws for a non-numeric
            // firm.
            strFirma = string.Format(m_strFormatStringFirma, Convert.ToInt32(strFirma));

            Dictionary<string, string> m_dictFilialListe;
            // Firm 0 selects every branch of every firm.
            bool bAll = (Convert.ToInt32(strFirma) == 0);

            m_dictFilialListe = new Dictionary<string, string>();
            // The dictionary maps branch number to dealer branch. Only its keys are used by the
            // deleting methods, and a repeated branch number is taken once.
            foreach (MiroRo.Basisdaten.AI_Filiale of in MiroRo.Basisdaten.AI_Filiale.getObjList())
            {
                if (bAll || of.getFirma () == strFirma)
                {
                    // nur eindeutige Filialen aufnehmen
                    if (!m_dictFilialListe.ContainsKey(of.getNummer ()))
                    {
                        m_dictFilialListe.Add(of.getNummer (), of.getOrHaendlerFiliale ());
                    }
                }
            }

            // Without an OR_ARTIK cursor every ARTDAT row is scanned; with one, only the firm's
            // articles listed in OR_ARTIK are visited.
            if (OR_ARTIK == null)
            {
                return loescheAlleFilialbestaende(ref m_dictFilialListe, ref listIArtNrBlacklist, ref wait);
            }


            return loescheAlleFilialbestaende_OR_ARTIK(strFirma, ref m_dictFilialListe, ref listIArtNrBlacklist, ref OR_ARTIK, ref wait);
        }
        // Bestand der Filialen vom Shopimport löschen
        private int loescheAlleFilialbestaende(ref Dictionary<string, string> FilialListe, ref List<string> listIArtNrBlacklist, ref HISForm.Tools.AI_WaitForm wait)
        {
            // Scans all of ARTDAT and zeroes the sizes of rows whose branch is in FilialListe and
            // whose article is not blacklisted. Returns 1, or -1 after a protocol entry when
            // ARTDAT cannot be opened. wait is used without a null check, so it must be non-null.
            string strSumZeiFil = MiroRo.Misc.AI_Einstellungen.SumZeiFIL();
            int result = 1;


            TaldeVik.DBDatei ARTDAT = new TaldeVik.DBDatei("ARTDAT");
            if (!ARTDAT.isValid() || ARTDAT.select("ARTDAT") != TaldeVik.DBCode.__r4success)
            {
                // On failure the handle is closed if it was opened and then disposed before
                // returning, so nothing is left open.
                TaldeVik.DBCode.Write_Prot(string.Format("ARTDAT konnte nicht geöffnet werden!"), m_strORProtokoll, true);
                if (ARTDAT.isValid()) ARTDAT.close();
                ARTDAT.Dispose();
                ARTDAT = null;
                return(-1);
            }
            // Automatic stamping is turned off for this handle; the helper calls SchreibeAZ
            // itself, and only for rows it actually changed.
            ARTDAT.SetAutoAZ(false);


            int wait_Step = 1;
            int wait_Count = 0;
            wait_Step = VelnoVan.GlobaleFunktionen.getWaitStep(ARTDAT.recCount());
            // The range covers every ARTDAT record, and the upper bound is at least 1 for an empty
            // table.
            wait.setRange(0, Math.Max(ARTDAT.recCount(), 1), wait_Step);
            wait.Value = wait.Minimum;
            ARTDAT.HISTop();
            // Loop über alle Datensätze
            while (!ARTDAT.eof())
            {
                VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait , wait_Step, ref wait_Count);


                // überspringen von markierten Datensätzen
                if (ARTDAT.deleted())
                {
                    // Deleted rows are passed over without any change.
                    ARTDAT.HISSkip();
                    continue;
                }

                // nicht den Summesatz für alles löschen
                if (ARTDAT.GetTrim("FILIALE") == strSumZeiFil)
                {
                    // The summary branch row is never zeroed, whichever branches are in the list.
                    ARTDAT.HISSkip();
                    continue; // nächster Datensatz Artikel/Filiale
                }




                // nur Firma, wenn nicht alle Firmen
                if (FilialListe.ContainsKey(ARTDAT.GetTrim("FILIALE")))
                {
                    // A null blacklist means no article is excluded; the untrimmed IARTNR value is
                    // looked up in it.
                    if (listIArtNrBlacklist == null || !listIArtNrBlacklist.Contains(ARTDAT.GetStr("IARTNR")))
                    {
                        loescheAlleFilialbestaende_loescheARTDAT(ref ARTDAT);
                    }
                }
                ARTDAT.HISSkip();
            }


            // The handle is closed only when valid and then disposed on every path that reaches
            // here.
            if (ARTDAT.isValid())
            {
                ARTDAT.close();
            }
            ARTDAT.Dispose();
            ARTDAT = null;


            return(result);
        }

        // Bestand der Filialen vom Shopimport löschen
        private int loescheAlleFilialbestaende_OR_ARTIK(string strFirma, ref Dictionary<string, string> FilialListe, ref List<string> listIArtNrBlacklist, ref TaldeVik.DBDatei OR_ARTIK, ref HISForm.Tools.AI_WaitForm wait)
        {
            // Seek-based variant: visits only the firm's articles listed in OR_ARTIK and zeroes
            // their ARTDAT rows for branches in FilialListe. Returns 1, or -1 when ARTDAT cannot
            // be opened.
            int result = 1;


            TaldeVik.DBDatei ARTDAT = new TaldeVik.DBDatei("ARTDAT");
            if (!ARTDAT.isValid() || ARTDAT.select("ARTDAT") != TaldeVik.DBCode.__r4success)
            {
                TaldeVik.DBCode.Write_Prot(string.Format("ARTDAT konnte nicht geöffnet werden!"), m_strORProtokoll, true);
                if (ARTDAT.isValid()) ARTDAT.close();
                ARTDAT.Dispose();
                ARTDAT = null;
                return (-1);
            }
            // As in the full scan, stamping is left to the helper's explicit SchreibeAZ call.
            ARTDAT.SetAutoAZ(false);



            // Switches the caller's OR_ARTIK cursor to its OR_ARTNR index so it can seek by firm;
            // if that select fails nothing is deleted and 1 is still returned.
            if (OR_ARTIK.select("OR_ARTNR") == TaldeVik.DBCode.__r4success)
            {
                string strIArtNr;


                // A first pass counts the firm's OR_ARTIK rows only to size the progress range;
                // the second seek restarts at the same first row.
                int OR_ARTIK_RecCount = 0;
                OR_ARTIK.HISSeek(strFirma);
                // The firm field is read before eof is tested, and the loop ends at the first row
                // of another firm.
                while (OR_ARTIK.GetStr("FIRMA") == strFirma && !OR_ARTIK.eof())
                {
                    OR_ARTIK_RecCount++;
                    OR_ARTIK.HISSkip();
                }

                int wait_Step = 1;
                int wait_Count = 0;
                // The step and range come from the counted rows, with the upper bound kept at
                // least 1 when the firm has none.
                wait_Step = VelnoVan.GlobaleFunktionen.getWaitStep(OR_ARTIK_RecCount);
                wait.setRange(0, Math.Max(OR_ARTIK_RecCount, 1), wait_Step);
                wait.Value = wait.Minimum;
                OR_ARTIK.HISSeek(strFirma);
                // Loop über alle Datensätze
                while (OR_ARTIK.GetStr("FIRMA") == strFirma && !OR_ARTIK.eof())
                {
                    // Progress advances once per OR_ARTIK row of the firm, matching the count from
                    // the first pass.
                    VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, wait_Step, ref wait_Count);

                    // überspringen von markierten Datensätzen
                    if (OR_ARTIK.deleted())
                    {
                        OR_ARTIK.HISSkip();
                        continue;
                    }

                    // This untrimmed article number is used both for the blacklist lookup and as
                    // the ARTDAT seek key.
                    strIArtNr = OR_ARTIK.GetStr("IARTNR");


                    // Blacklisted articles keep all their stock rows.
                    if (listIArtNrBlacklist != null && listIArtNrBlacklist.Contains(strIArtNr))
                    {
                        OR_ARTIK.HISSkip();
                        continue;
                    }


                    // Few branches mean one direct seek on article plus branch each; many branches
                    // mean walking all of the article's rows and filtering. Example: 3 branches
                    // with a limit of 5 give 3 direct seeks per article.
                    if (FilialListe.Count <= m_iBestandLoeschen_Komplett_OR_ARTIK_MaxAnzFilSeek)
                    {
                        foreach (string strOrFil in FilialListe.Keys)
                        {
                            // A failed seek just means the article has no row for that branch, and
                            // the next branch is tried.
                            if (ARTDAT.HISSeek(strIArtNr + strOrFil) == TaldeVik.DBCode.__r4success)
                            {
                                loescheAlleFilialbestaende_loescheARTDAT(ref ARTDAT);
                            }
                        }
                    }
                    else if (ARTDAT.HISSeek(strIArtNr) == TaldeVik.DBCode.__r4success)
                    {
                        // The article's rows are contiguous under this index, so the walk stops at
                        // the next article.
                        while (ARTDAT.GetStr("IARTNR") == strIArtNr && !ARTDAT.eof())
                        {
                            // nur Firma, wenn nicht alle Firmen
                            if (FilialListe.ContainsKey(ARTDAT.GetTrim("FILIALE")))
                            {
                                loescheAlleFilialbestaende_loescheARTDAT(ref ARTDAT);
                            }
                            ARTDAT.HISSkip();
                        }
                    }


                    // Advances to the firm's next OR_ARTIK row whether or not anything was
                    // deleted.
                    OR_ARTIK.HISSkip();
                }



                // Puts the caller's cursor back on the OR_ARTIK index, since the cursor is shared
                // by reference.
                OR_ARTIK.select("OR_ARTIK");
            }



            if (ARTDAT.isValid())
            {
                ARTDAT.close();
            }
            ARTDAT.Dispose();
            ARTDAT = null;


            return(result);
        }

        // löscht nur einen ARTDAT Datensatz
        private void loescheAlleFilialbestaende_loescheARTDAT(ref TaldeVik.DBDatei ARTDAT)
        {
            // Zeroes every non-zero BGR field of the current ARTDAT row under a lock and calls
            // SchreibeAZ only when a field changed. The cursor position is not moved.
            if (ARTDAT.HISLock())
            {
                bool b = false;
                for (int i = 1; i <= MiroRo.Misc.AI_Einstellungen.MaxGroesse; i++)
                {
                    if (ARTDAT.GetInt(string.Format("BGR{0}", i)) != 0)
                    {
                        b = true;
                        ARTDAT.PutGr(string.Format("BGR{0}", i), 0);
                    }
                }
                if (b) ARTDAT.SchreibeAZ();

                ARTDAT.unlock();
            }
            else
            {
                // When the lock fails, the row stays unchanged and its article and branch are
                // written to the protocol, so skipped rows can be traced.
                TaldeVik.DBCode.Write_Prot(string.Format("Datensatz in ARTDAT konnte nicht gelockt werden: IArtNr: {0} / Filiale: {1}"
                    , ARTDAT.GetStr("IARTNR"), ARTDAT.GetStr("FILIALE")), m_strORProtokoll, true);
            }
        }
    }
}
