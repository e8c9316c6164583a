/*
 * Reads an order sheet, a text file of "Key=Value" lines with named blocks of tab-separated
 * entries, into a dictionary of values and one of block entries, then applies them to one or more
 * articles. importOrderSheet parses the file once and, for each target article, sets its
 * attributes with setzeArtikel, inserts it when it is new, then writes signals and user texts with
 * setzeTexte and price groups with legePreiseAn. Wert, Zahl, Betrag and Block read the parsed data
 * and give empty, 0 or an empty list where a key or block is absent. Each sheet's outcome is
 * recorded in an AI_OrderSheetImportStatus.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

using HISForm.Tools;
using MiroRo.Artikel;
using MiroRo.Basisdaten;

namespace MiroRo.OrderSheet
{
    public partial class AI_OrderSheetImport
    {
        /// <summary>
        /// Imports one order sheet: the article (found by its ArtikelNr, created when there is
        /// none), its attributes, signals and user texts, and its price groups (PreisAnlegen).
        /// With listIArtNr the sheet's data goes to those articles instead. The sheet is a text
        /// file of "Key=Value" lines with the keys above; a block between its "&lt;... Start&gt;"
        /// and "&lt;... Ende&gt;" lines holds one entry a line, its "Key=Value" pairs separated by
        /// tabs. Every sheet adds one status entry.
        /// </summary>
        public static void importOrderSheet(string strFileName, List<string> listIArtNr, ref List<AI_OrderSheetImportStatus> listImportStatus, ref AI_WaitForm wait)
        {
            // The caller may pass null; a new list is then handed back through the ref parameter.
            if (listImportStatus == null)
                listImportStatus = new List<AI_OrderSheetImportStatus>();
            // The status is added before anything can fail, so even a sheet that throws or lacks
            // ArtikelNr leaves an entry.
            AI_OrderSheetImportStatus status = new AI_OrderSheetImportStatus(strFileName);
            listImportStatus.Add(status);
            try
            {
                Dictionary<string, string> daten;
                Dictionary<string, List<Dictionary<string, string>>> bloecke;
                leseOrderSheet(strFileName, out daten, out bloecke);

                // Without the sheet's ArtikelNr no article can be found or created, so the sheet
                // stops here with only this error recorded.
                string strArtikelNr = Wert(daten, m_strDataKey_ArtikelNr);
                if (strArtikelNr == string.Empty)
                {
                    status.Fehler = "ArtikelNr fehlt";
                    return;
                }
                if (wait != null)
                    wait.MeldText = strArtikelNr;

                // A single null target means "the article named by the sheet's ArtikelNr"; a given
                // list sends the sheet's data to those internal numbers, none of which is ever
                // created.
                List<string> listZiel = new List<string>();
                if (listIArtNr != null && listIArtNr.Count > 0)
                    listZiel.AddRange(listIArtNr);
                else
                    listZiel.Add(null);

                foreach (string strIArtNr in listZiel)
                {
                    using (AI_Artikel artikel = new AI_Artikel())
                    {
                        // A null target is looked up by the sheet's ArtikelNr; a missing one there
                        // is created below, a missing listed article is skipped.
                        bool bVorhanden = strIArtNr != null ? artikel.loadWithIArtNr(strIArtNr) : artikel.loadWithArtikel_Nr(strArtikelNr);
                        if (strIArtNr != null && !bVorhanden)
                        {
                            status.Fehler = "Artikel " + strIArtNr + " nicht gefunden";
                            // Fehler keeps only the latest message; the other targets are still
                            // processed.
                            continue;
                        }
                        // For a new article bNeu makes setzeArtikel keep the values in the object,
                        // which insert then writes together with the ArtikelNr.
                        int iSaison = setzeArtikel(artikel, daten, bloecke, !bVorhanden);
                        if (!bVorhanden)
                        {
                            artikel.setArtikel_Nr(strArtikelNr, false);
                            artikel.insert();
                        }
                        string strNeuIArtNr = artikel.getIArtNr();
                        // An empty internal number after load or insert means the article is not
                        // in the table, so texts and prices are skipped for it.
                        if (strNeuIArtNr == string.Empty)
                        {
                            status.Fehler = "Artikel " + strArtikelNr + " konnte nicht angelegt werden";
                            continue;
                        }
                        status.IArtNr.Add(strNeuIArtNr);
                        // Texts and prices come only after the article has an internal number,
                        // which legePreiseAn needs as the price groups' key.
                        setzeTexte(artikel, bloecke);
                        legePreiseAn(strNeuIArtNr, daten, bloecke, artikel, iSaison);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception ends the whole sheet; articles already handled stay listed in
                // status.IArtNr.
                status.Fehler = ex.Message;
            }
        }

        /// <summary>
        /// The lines of the sheet: the values outside the blocks, and the entries of each block by
        /// its name. Keys and block names are compared without regard to case.
        /// </summary>
        private static void leseOrderSheet(string strFileName, out Dictionary<string, string> daten, out Dictionary<string, List<Dictionary<string, string>>> bloecke)
        {
            // Both dictionaries ignore case, so "artikelnr" and "ArtikelNr" are the same key and a
            // later line overwrites an earlier one.
            daten = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            bloecke = new Dictionary<string, List<Dictionary<string, string>>>(StringComparer.OrdinalIgnoreCase);
            // Name of the block currently open; null while reading lines outside any block.
            string strBlock = null;
            // A missing or unreadable file throws here and is recorded as the sheet's error by
            // importOrderSheet.
            foreach (string strZeileRoh in File.ReadAllLines(strFileName, Encoding.Default))
            {
                string strZeile = strZeileRoh.Trim();
                if (strZeile == string.Empty)
                    continue;
                // A start line opens a block even while another is open; a name seen twice adds
                // its entries to the same list.
                if (strZeile.StartsWith("<") && strZeile.EndsWith(" Start>"))
                {
                    // Cuts "<" and " Start>" (1 + 7 characters): "<Preisgruppen Start>" has 20
                    // characters, so Substring(1, 12) gives "Preisgruppen".
                    strBlock = strZeile.Substring(1, strZeile.Length - 8);
                    if (!bloecke.ContainsKey(strBlock))
                        bloecke.Add(strBlock, new List<Dictionary<string, string>>());
                    continue;
                }
                // Only the end line of the open block closes it; any other "<... Ende>" inside a
                // block is read as an entry line.
                if (strBlock != null && strZeile.Equals("<" + strBlock + " Ende>", StringComparison.OrdinalIgnoreCase))
                {
                    strBlock = null;
                    continue;
                }
                if (strBlock == null)
                    leseWert(strZeile, daten);
                else
                {
                    // Every line inside a block adds an entry, even one without any "Key=Value"
                    // pair, which then is an empty dictionary.
                    Dictionary<string, string> eintrag = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    // The raw line is split, so leading or trailing tabs just give empty pieces,
                    // which leseWert ignores.
                    foreach (string strPaar in strZeileRoh.Split('\t'))
                        leseWert(strPaar.Trim(), eintrag);
                    bloecke[strBlock].Add(eintrag);
                }
            }
        }

        private static void leseWert(string strPaar, Dictionary<string, string> werte)
        {
            // Only the first '=' separates, so "Text=a=b" gives key "Text" and value "a=b"; i > 0
            // drops lines without '=' or with an empty key such as "=x".
            int i = strPaar.IndexOf('=');
            if (i > 0)
                werte[strPaar.Substring(0, i).Trim()] = strPaar.Substring(i + 1).Trim();
        }

        /// <summary>
        /// Absent keys read as the empty string, which every caller treats as "not given".
        /// </summary>
        private static string Wert(Dictionary<string, string> werte, string strKey)
        {
            string s;
            return werte.TryGetValue(strKey, out s) ? s : string.Empty;
        }

        private static int Zahl(Dictionary<string, string> werte, string strKey)
        {
            int i;
            // Non-numbers, decimals and empty values all give 0, which callers take as "not
            // given".
            return int.TryParse(Wert(werte, strKey), NumberStyles.Integer, CultureInfo.InvariantCulture, out i) ? i : 0;
        }

        private static double Betrag(Dictionary<string, string> werte, string strKey)
        {
            double d;
            // A decimal comma is turned into a point first, so "12,50" reads as 12.5; an
            // unparsable or empty value gives 0.0.
            return double.TryParse(Wert(werte, strKey).Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0.0;
        }

        private static List<Dictionary<string, string>> Block(Dictionary<string, List<Dictionary<string, string>>> bloecke, string strBlock)
        {
            List<Dictionary<string, string>> l;
            // A missing block reads as an empty list, so callers can loop over it without
            // checking.
            return bloecke.TryGetValue(strBlock, out l) ? l : new List<Dictionary<string, string>>();
        }

        /// <summary>
        /// The attributes the sheet gives (an empty value leaves the article's one); written at
        /// once to an article of the table, kept until insert for a new one. Returns the season
        /// found for the sheet's season text (0 when none).
        /// </summary>
        private static int setzeArtikel(AI_Artikel artikel, Dictionary<string, string> daten, Dictionary<string, List<Dictionary<string, string>>> bloecke, bool bNeu)
        {
            // bWrite false keeps each set call in the article object only; true writes it to the
            // table at once.
            bool bWrite = !bNeu;
            int iSaison = 0;
            string strSaison = Wert(daten, m_strDataKey_SaisonText);
            // Every season is disposed by the using, also those after the first match; the first
            // season whose trimmed text equals the sheet's text, ignoring case, wins.
            if (strSaison != string.Empty)
                foreach (AI_Saison saison in AI_Saison.getObjList())
                    using (saison)
                        if (iSaison == 0 && string.Equals(saison.getText().Trim(), strSaison, StringComparison.OrdinalIgnoreCase))
                            iSaison = saison.getNr();
            if (iSaison > 0)
                artikel.setSaison(iSaison, bWrite);
            if (Wert(daten, m_strDataKey_HerstellerNr) != string.Empty)
                artikel.setLieferant(Wert(daten, m_strDataKey_HerstellerNr), bWrite);
            if (Wert(daten, m_strDataKey_HisID_Warengruppe) != string.Empty)
                artikel.setWarGrp(Wert(daten, m_strDataKey_HisID_Warengruppe), bWrite);
            // The value is checked to be above 0 before the cast to uint, so negative numbers
            // never reach the setter.
            if (Zahl(daten, m_strDataKey_HisID_Farbe) > 0)
                artikel.setFarbe((uint)Zahl(daten, m_strDataKey_HisID_Farbe), bWrite);
            if (Zahl(daten, m_strDataKey_HisID_Material) > 0)
                artikel.setMaterial((uint)Zahl(daten, m_strDataKey_HisID_Material), bWrite);
            if (Zahl(daten, m_strDataKey_HisID_Form) > 0)
                artikel.setForm((uint)Zahl(daten, m_strDataKey_HisID_Form), bWrite);
            if (Zahl(daten, m_strDataKey_HisID_GG) > 0)
                artikel.setGroess(Zahl(daten, m_strDataKey_HisID_GG), bWrite);
            if (Zahl(daten, m_strDataKey_HisID_ArtikelArt) > 0)
                artikel.setArt((uint)Zahl(daten, m_strDataKey_HisID_ArtikelArt), bWrite);
            if (Zahl(daten, m_strDataKey_HisID_Einheit) > 0)
                artikel.setEinheit((uint)Zahl(daten, m_strDataKey_HisID_Einheit), bWrite);
            if (Wert(daten, m_strDataKey_FabrikArtikelNr) != string.Empty)
                artikel.setLiefNr(Wert(daten, m_strDataKey_FabrikArtikelNr), bWrite);
            if (Wert(daten, m_strDataKey_Modellfamilie) != string.Empty)
                artikel.setGrundArt(Wert(daten, m_strDataKey_Modellfamilie), bWrite);
            if (Wert(daten, m_strDataKey_ZusatzText) != string.Empty)
                artikel.setZus_Text(Wert(daten, m_strDataKey_ZusatzText), bWrite);
            // "1", "J" or "j" set the flag; any other non-empty value clears it.
            if (Wert(daten, m_strDataKey_NOS) != string.Empty)
                artikel.setNOS_Artikel(Wert(daten, m_strDataKey_NOS) == "1" || Wert(daten, m_strDataKey_NOS).ToUpper() == "J", bWrite);
            if (Wert(daten, m_strDataKey_FarbeZusatztext) != string.Empty)
                artikel.setFarbTxt(Wert(daten, m_strDataKey_FarbeZusatztext), bWrite);
            if (Wert(daten, m_strDataKey_MaterialZusatztext) != string.Empty)
                artikel.setMaterialTxt(Wert(daten, m_strDataKey_MaterialZusatztext), bWrite);
            if (Wert(daten, m_strDataKey_FormZusatztext) != string.Empty)
                artikel.setFormTxt(Wert(daten, m_strDataKey_FormZusatztext), bWrite);
            if (Wert(daten, m_strDataKey_WeiteZusatztext) != string.Empty)
                artikel.setWeiteTxt(Wert(daten, m_strDataKey_WeiteZusatztext), bWrite);
            return iSaison;
        }

        /// <summary>
        /// The signals (block Signale: Nr, SignalText) and user texts (block Benutzertexte: Nr,
        /// Text) of the sheet.
        /// </summary>
        private static void setzeTexte(AI_Artikel artikel, Dictionary<string, List<Dictionary<string, string>>> bloecke)
        {
            foreach (Dictionary<string, string> signal in Block(bloecke, m_strDataKey_Signale))
                if (Zahl(signal, m_strDataKey_Signale_Nr) > 0)
                    artikel.setSignal(Zahl(signal, m_strDataKey_Signale_Nr), Wert(signal, m_strDataKey_Signale_SignalText));
            foreach (Dictionary<string, string> text in Block(bloecke, m_strDataKey_Benutzertexte))
                if (Zahl(text, m_strDataKey_Benutzertexte_Nr) > 0)
                    artikel.setBenutzer(Wert(text, m_strDataKey_Benutzertexte_Text), Zahl(text, m_strDataKey_Benutzertexte_Nr));
        }

        /// <summary>
        /// One price group per entry of the block Preisgruppen, numbered 1, 2 ... per client in
        /// the order of the sheet. A group reaches from the size after the client's previous
        /// group (the sheet's GroesseVon for the first) to its "Groesse Bis", a size text of the
        /// article's size grid; the article spans GroesseVon to GroesseBis, where the sheet gives
        /// none the range its groups hold (GRANF/GREND, the same in each of them).
        /// </summary>
        private static void legePreiseAn(string strIArtNr, Dictionary<string, string> daten, Dictionary<string, List<Dictionary<string, string>>> bloecke, AI_Artikel artikel, int iSaison)
        {
            // 0 here means the sheet gives no size bound for the article.
            int iGrAnf = Zahl(daten, m_strDataKey_GroesseVon);
            int iGrEnd = Zahl(daten, m_strDataKey_GroesseBis);
            // A missing bound is taken from the existing price group 1 of the first entry's
            // client, with the other bound kept when the sheet gives it.
            if ((iGrAnf == 0 || iGrEnd == 0) && Block(bloecke, m_strDataKey_Preisgruppen).Count > 0)
                using (AI_PreisGrp alt = new AI_PreisGrp(Wert(Block(bloecke, m_strDataKey_Preisgruppen)[0], m_strDataKey_Preisgruppen_HisID_Mandant), strIArtNr, 1))
                    if (alt.IstPersistent)
                    {
                        iGrAnf = iGrAnf == 0 ? alt.getGrAnf() : iGrAnf;
                        iGrEnd = iGrEnd == 0 ? alt.getGrEnd() : iGrEnd;
                    }
            // The VAT code stays 0 when the sheet names no article kind.
            int iMwSt = 0;
            if (Zahl(daten, m_strDataKey_HisID_ArtikelArt) > 0)
                using (AI_ArtikelArt art = AI_ArtikelArt.getObject(Zahl(daten, m_strDataKey_HisID_ArtikelArt)))
                    iMwSt = art.getMWST();
            // Last size index reached per client, so each client's groups follow on from its own
            // previous one.
            Dictionary<string, int> gruppen = new Dictionary<string, int>();
            foreach (Dictionary<string, string> eintrag in Block(bloecke, m_strDataKey_Preisgruppen))
            {
                OS_Preisgruppe pg = new OS_Preisgruppe();
                pg.m_strHisID_Mandant = Wert(eintrag, m_strDataKey_Preisgruppen_HisID_Mandant);
                int iLetzte;
                // For a client not yet seen TryGetValue leaves iLetzte at 0, so the group starts
                // at the article's GroesseVon.
                gruppen.TryGetValue(pg.m_strHisID_Mandant, out iLetzte);
                pg.m_strGroesseBis = Wert(eintrag, m_strDataKey_Preisgruppen_GroesseBis);
                // Example: GroesseVon 1 and two entries of one client ending at sizes in positions
                // 5 and 9 give the ranges 1 to 5 and 6 to 9.
                pg.m_iGroessenindexVon = iLetzte == 0 ? iGrAnf : iLetzte + 1;
                pg.m_iGroessenindexBis = iGrEnd;
                if (pg.m_strGroesseBis != string.Empty)
                    using (AI_Groessen gg = new AI_Groessen(artikel.getGroess()))
                    {
                        int iPos = gg.getGroePos(pg.m_strGroesseBis, true, true);
                        // An empty or unknown size text leaves the group's end at the article's
                        // GroesseBis.
                        if (iPos > 0)
                            pg.m_iGroessenindexBis = iPos;
                    }
                // Stored even when unchanged, so a following group of this client starts one past
                // this end.
                gruppen[pg.m_strHisID_Mandant] = pg.m_iGroessenindexBis;
                pg.m_iGruppe = 1;
                // Counts the earlier entries of the same client: entries for clients A, B, A get
                // group numbers 1, 1 and 2.
                foreach (Dictionary<string, string> vorher in Block(bloecke, m_strDataKey_Preisgruppen))
                {
                    // Reference comparison, so the loop stops at this very entry even when another
                    // has identical values.
                    if (vorher == eintrag)
                        break;
                    if (Wert(vorher, m_strDataKey_Preisgruppen_HisID_Mandant) == pg.m_strHisID_Mandant)
                        pg.m_iGruppe++;
                }
                pg.m_strEK_Waehrung = Wert(eintrag, m_strDataKey_Preisgruppen_EK_Waehrung);
                pg.m_dEK_BetragWaehrung = Betrag(eintrag, m_strDataKey_Preisgruppen_EK_BetragWaehrung);
                pg.m_dVK_MandantWaehrung = Betrag(eintrag, m_strDataKey_Preisgruppen_VK_MandantWaehrung);
                pg.m_dRabatt1Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt1Proz);
                pg.m_dRabatt2Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt2Proz);
                pg.m_dRabatt3Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt3Proz);
                pg.m_dRabatt4Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt4Proz);
                pg.m_dRabatt5Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt5Proz);
                pg.m_dRabatt6Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt6Proz);
                pg.m_dRabatt7Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt7Proz);
                pg.m_dRabatt8Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt8Proz);
                pg.m_dRabatt9Proz = Betrag(eintrag, m_strDataKey_Preisgruppen_Rabatt9Proz);
                pg.m_strRabatt10Text = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt10Text);
                pg.m_dReklaRabProz = Betrag(eintrag, m_strDataKey_Preisgruppen_ReklaRabProz);
                pg.m_strRabatt1Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt1Von);
                pg.m_strRabatt2Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt2Von);
                pg.m_strRabatt3Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt3Von);
                pg.m_strRabatt4Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt4Von);
                pg.m_strRabatt5Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt5Von);
                pg.m_strRabatt6Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt6Von);
                pg.m_strRabatt7Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt7Von);
                pg.m_strRabatt8Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt8Von);
                pg.m_strRabatt9Von = Wert(eintrag, m_strDataKey_Preisgruppen_Rabatt9Von);
                pg.m_strReklaRabVon = Wert(eintrag, m_strDataKey_Preisgruppen_ReklaRabVon);
                pg.m_dSkontoProz = Betrag(eintrag, m_strDataKey_Preisgruppen_SkontoProz);
                pg.m_iSkontoTage = Zahl(eintrag, m_strDataKey_Preisgruppen_SkontoTage);
                pg.m_iValutaTage = Zahl(eintrag, m_strDataKey_Preisgruppen_ValutaTage);
                pg.m_strTransport_Waehrung = Wert(eintrag, m_strDataKey_Preisgruppen_Transport_Waehrung);
                pg.m_dTransport_BetragWaehrung = Betrag(eintrag, m_strDataKey_Preisgruppen_Transport_BetragWaehrung);
                // The article's whole span goes with each group's own range; the complaint
                // discount's "from" text is passed a second time as the last argument.
                PreisAnlegen(strIArtNr, iGrAnf, iGrEnd, pg, iMwSt, iSaison, pg.m_strReklaRabVon);
            }
        }
    }

    /// <summary>
    /// The result of importing one order sheet: the sheet, the internal numbers of the articles
    /// it went to, and the reason it stopped (empty when it went through).
    /// </summary>
    public class AI_OrderSheetImportStatus
    {
        public string Datei;
        /// <summary>
        /// Gets one internal number per article the sheet reached; stays empty when none did.
        /// </summary>
        public List<string> IArtNr = new List<string>();
        /// <summary>
        /// Empty until a failure; only the last failure is kept.
        /// </summary>
        public string Fehler = string.Empty;

        public AI_OrderSheetImportStatus(string strDatei)
        {
            Datei = strDatei;
        }
    }

    /// <summary>
    /// Settings of the order-sheet import (HISOrderSheetImport.ini in the user folder): the texts
    /// of discounts 1 to 9 every imported price group gets ([Rabatt] RabTxt1 ... RabTxt9).
    /// </summary>
    public class AI_OrderSheetImportSettings
    {
        private string m_strIniDatei = "";
        /// <summary>
        /// Index 0 holds discount 1, so the array covers discounts 1 to 9.
        /// </summary>
        private string[] m_strRabTxt = new string[9];

        public AI_OrderSheetImportSettings(string strIniDatei)
        {
            m_strIniDatei = strIniDatei;
            // All texts start empty, so getRabTxt returns an empty string when leseINI is not
            // called or finds no file.
            for (int i = 0; i < m_strRabTxt.Length; i++)
            {
                m_strRabTxt[i] = string.Empty;
            }
        }

        /// <summary>
        /// Without the file all texts stay empty.
        /// </summary>
        public void leseINI()
        {
            // Without a path or file the texts stay as they are.
            if (m_strIniDatei == string.Empty || !System.IO.File.Exists(m_strIniDatei))
            {
                return;
            }
            for (int i = 0; i < m_strRabTxt.Length; i++)
            {
                // Keys RabTxt1 to RabTxt9 in section [Rabatt]; a missing key gives the empty
                // default.
                m_strRabTxt[i] = MiroRoNET.GetIni("Rabatt", string.Format("RabTxt{0}", i + 1), string.Empty, m_strIniDatei);
            }
        }

        /// <summary>
        /// Text of discount iNr (1 to 9).
        /// </summary>
        public string getRabTxt(int iNr)
        {
            // iNr outside 1 to 9 throws IndexOutOfRangeException.
            return m_strRabTxt[iNr - 1];
        }
    }
}
