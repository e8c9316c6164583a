/*
 * Holds selection helpers for branches, companies, ELSTER export IDs and tills. Each helper
 * gathers master-data records, filters them, and builds a string table with the row position in
 * column 0 and the key in column 1. The table is handed to AI_Selektiere.SelektiereObj, and the
 * helper returns true only when a choice comes back from it. Heading arrays have one entry fewer
 * than the table has columns, because there is no heading for the position column.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace HisGui.ELSTER
{
    public static class globaleFunktionen
    {
        #region Auswahl-Dialoge

        /// <summary>
        /// Only branches of strFirmaNr are offered, or all branches when it is empty. When none
        /// qualify, the dialog is not shown, strFiliale is left unchanged and the result is false.
        /// </summary>
        public static bool AuswahlFiliale(ref string strFiliale, bool bLeerErlaubt = false, string strFirmaNr = "")
        {
            List<string> liFilNr = new List<string>();
            bool bGefunden = false;

            foreach (MiroRo.Basisdaten.AI_Filiale objFiliale in MiroRo.Basisdaten.AI_Filiale.getObjList(MiroRo.Basisdaten.AI_Filiale.SortModus.sort_nr, true))
            {
                if (strFirmaNr == string.Empty || objFiliale.getFirma() == strFirmaNr)
                {
                    liFilNr.Add(objFiliale.getNummer());
                }
            }
            if (liFilNr.Count > 0)
            {
                string[,] arrInfo = new string[liFilNr.Count, 5];
                string[] arrSpalten = {"Filiale",
                                       "Name",
                                       "Inaktiv",
                                       "Online"};
                for (int i = 0; i < liFilNr.Count; i++)
                {
                    string dmy = liFilNr[i];
                    // Each branch is fetched again by number to fill its row and is disposed right
                    // after; the name is trimmed, and "X" marks inactive or online branches.
                    using (MiroRo.Basisdaten.AI_Filiale objFil = MiroRo.Basisdaten.AI_Filiale.getObject(dmy))
                    {
                        arrInfo[i, 0] = i.ToString();
                        arrInfo[i, 1] = dmy;
                        arrInfo[i, 2] = objFil.getName1().Trim();
                        arrInfo[i, 3] = objFil.getInaktiv() ? "X" : "";
                        arrInfo[i, 4] = objFil.getFilTyp() == MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP.ONLINE ? "X" : "";
                    }
                }
                if (AI_Selektiere.SelektiereObj(out strFiliale, arrInfo, "Filiale", arrSpalten, bLeerErlaubt, nKeyColumn: 1))
                {
                    bGefunden = true;
                }
            }

            return bGefunden;
        }

        /// <summary>
        /// Works like AuswahlFiliale but offers every company, showing the trimmed name and ELSTER
        /// tax number.
        /// </summary>
        public static bool AuswahlFirma(ref string strFirma, bool bLeerErlaubt = false)
        {
            List<string> liFirmaNr = new List<string>();
            bool bGefunden = false;

            foreach (MiroRo.Basisdaten.AI_Firma objFirma in MiroRo.Basisdaten.AI_Firma.getObjList(MiroRo.Basisdaten.AI_Firma.SortModus.sort_nr, true))
            {
                liFirmaNr.Add(objFirma.getNummer());
            }
            if (liFirmaNr.Count > 0)
            {
                string[,] arrInfo = new string[liFirmaNr.Count, 4];
                string[] arrSpalten = {"Firma",
                                       "Name",
                                       "ELSTER-Steuernummer"};
                for (int i = 0; i < liFirmaNr.Count; i++)
                {
                    string dmy = liFirmaNr[i];
                    using (MiroRo.Basisdaten.AI_Firma objFirma = MiroRo.Basisdaten.AI_Firma.getObject(dmy))
                    {
                        arrInfo[i, 0] = i.ToString();
                        arrInfo[i, 1] = dmy;
                        arrInfo[i, 2] = objFirma.getName1().Trim();
                        arrInfo[i, 3] = objFirma.getElsterSteuerNr().Trim();
                    }
                }
                if (AI_Selektiere.SelektiereObj(out strFirma, arrInfo, "Firma", arrSpalten, bLeerErlaubt, nKeyColumn:1))
                {
                    bGefunden = true;
                }
            }

            return bGefunden;
        }

        /// <summary>
        /// Filters for AuswahlExportID; a record counts as cancelled when its StornoDatumZeit is
        /// not DateTime.MinValue.
        /// </summary>
        public enum EAuswahlExportIDModus
        {
            ALLE,
            NurNichtStorniert,
            NurStorniert,
            NurStornierbar,
        }

        public static bool AuswahlExportID(ref string strExportID, EAuswahlExportIDModus iModus)
        {
            System.Collections.Generic.SortedList<string, MiroRo.ELSTER.AI_ELSTER_ExportXMLInfo> sliXML = MiroRo.ELSTER.AI_ELSTER_ExportXMLInfo.getListeExportID_XMLInfo();
            bool bErgebnis = false;
            bool bAnzStorno;
            string strAnzahlAktiv = "";
            List<string> liDeltaExportIDs = new List<string>();

            // An export stops being cancellable once an uncancelled delta export refers to it, so
            // all such base IDs are gathered first. Example: full export A, uncancelled delta B
            // based on A, and full export C give [A], so only B and C stay selectable.
            if (iModus == EAuswahlExportIDModus.NurStornierbar)
            {
                // zuerst die Basis-IDs aller nicht stornierten "Delta-Exporte" sammeln
                foreach (System.Collections.Generic.KeyValuePair<string, MiroRo.ELSTER.AI_ELSTER_ExportXMLInfo> p in sliXML)
                {
                    if (p.Value.StornoDatumZeit == DateTime.MinValue && 
                        p.Value.ID_Basis != string.Empty && 
                        !liDeltaExportIDs.Contains(p.Value.ID_Basis))
                    {
                        liDeltaExportIDs.Add(p.Value.ID_Basis);
                    }
                }
            }

            bAnzStorno = false;
            // The loop runs backwards because RemoveAt shifts every later index, and a forward
            // loop would skip entries.
            for (int i = sliXML.Count - 1; i >= 0; i--)
            {
                bool bSelektiereDatensatz;

                switch (iModus)
                {
                    case EAuswahlExportIDModus.NurNichtStorniert:
                        bSelektiereDatensatz = sliXML.Values[i].StornoDatumZeit == DateTime.MinValue;
                        break;
                    case EAuswahlExportIDModus.NurStorniert:
                        bSelektiereDatensatz = sliXML.Values[i].StornoDatumZeit != DateTime.MinValue;
                        // In NurStorniert the cancellation columns are always shown; in ALLE they
                        // are shown only when some record is cancelled, and the other modes never
                        // show them.
                        bAnzStorno = true;
                        strAnzahlAktiv = " (storniert)";
                        break;
                    case EAuswahlExportIDModus.NurStornierbar:
                        bSelektiereDatensatz = sliXML.Values[i].StornoDatumZeit == DateTime.MinValue && // nicht storniert
                                               !liDeltaExportIDs.Contains(sliXML.Values[i].ID); // und noch keine Änderung zu der ID exportiert
                        strAnzahlAktiv = " (stornierbar)";
                        break;
                    default:
                        bSelektiereDatensatz = true;
                        if (sliXML.Values[i].StornoDatumZeit != DateTime.MinValue)
                        {
                            bAnzStorno = true;
                        }
                        break;
                }
                if (!bSelektiereDatensatz) { sliXML.RemoveAt(i); }
            }
            if (sliXML.Values.Count > 0)
            {
                // The two extra columns hold the cancellation time and user.
                string[,] arrInfo = new string[sliXML.Count, bAnzStorno ? 8 : 6];
                string[] arrSpalten = bAnzStorno ? new string[]{"ID",
                                                                "Typ",
                                                                "Änderungen zu ID",
                                                                "Anz. XML",
                                                                "Benutzer",
                                                                "Storno Datum/Zeit",
                                                                "Benutzer Storno"} : 
                                                  new string[]{"ID",
                                                                "Typ",
                                                                "Änderung zu ID",
                                                                "Anz. XML",
                                                                "Benutzer"};
                for (int i = 0; i < sliXML.Count; i++)
                {
                    MiroRo.ELSTER.AI_ELSTER_ExportXMLInfo sXMLInfo = sliXML.Values[i];
                    arrInfo[i, 0] = i.ToString().PadLeft(4);
                    arrInfo[i, 1] = sXMLInfo.ID;
                    // Rows without a base ID are labelled by position after filtering: the first
                    // remaining row in sorted key order counts as the first export and later ones
                    // as full exports.
                    arrInfo[i, 2] = sXMLInfo.ID_Basis != string.Empty ? "DELTA-Export" : i == 0 ? "ERST-Export" : "Komplett-Export";
                    arrInfo[i, 3] = sXMLInfo.ID_Basis;
                    arrInfo[i, 4] = sXMLInfo.AnzahlXML.ToString();
                    arrInfo[i, 5] = MiroRo.Misc.AI_GlobaleFunktionenCS.getHISUserName(sXMLInfo.ErfassungUserID);
                    if (bAnzStorno)
                    {
                        // Uncancelled rows leave both cancellation columns empty.
                        arrInfo[i, 6] = sXMLInfo.StornoDatumZeit != DateTime.MinValue ? sXMLInfo.StornoDatumZeit.ToString("dd.MM.yyyy  HH:mm:ss") + " Uhr" : "";
                        arrInfo[i, 7] = sXMLInfo.StornoDatumZeit != DateTime.MinValue ? MiroRo.Misc.AI_GlobaleFunktionenCS.getHISUserName(sXMLInfo.StornoUserID) : "";
                    }
                }
                // The mode suffix is appended to the dialog title; it stays empty for ALLE and
                // NurNichtStorniert.
                if (AI_Selektiere.SelektiereObj(out strExportID, arrInfo, "ELSTER-Export-ID" + strAnzahlAktiv, arrSpalten))
                {
                    bErgebnis = true;
                }
            }

            return bErgebnis;
        }

        /// <summary>
        /// Till filter for AuswahlKassen.
        /// </summary>
        public enum EAuswahlKassenModus
        {
            ALLE,
            NurMeldepflichtigFuerAusserbetriebnahme,
        }

        /// <summary>
        /// Returns the trimmed till numbers in the order getObjList supplies them, skipping empty
        /// numbers and repeats.
        /// </summary>
        public static System.Collections.Generic.List<string> getListeKassenNr()
        {
            string strKassenNr;
            System.Collections.Generic.List<string> liErgebnis = new System.Collections.Generic.List<string>();

            foreach (MiroRo.Basisdaten.AI_Kasse objKasse in MiroRo.Basisdaten.AI_Kasse.getObjList(true))
            {
                strKassenNr = objKasse.getNummer().Trim();
                if (strKassenNr != string.Empty &&
                    !liErgebnis.Contains(strKassenNr))
                {
                    liErgebnis.Add(strKassenNr);
                }
            }
            return liErgebnis;
        }


        /// <summary>
        /// The tills to choose from (in NurMeldepflichtigFuerAusserbetriebnahme only those to be
        /// reported to ELSTER that have no decommissioning date yet), picked in the selection
        /// dialog or, without bShowDialog, all of them. False when there is none or the dialog is
        /// cancelled; listAuswahl then stays as it was.
        /// </summary>
        public static bool AuswahlKassen(ref List<string> listAuswahl, EAuswahlKassenModus iModus, bool bShowDialog)
        {
            List<string> liKassen = new List<string>();
            List<string[]> liZeilen = new List<string[]>();
            foreach (MiroRo.Basisdaten.AI_Kasse objKasse in MiroRo.Basisdaten.AI_Kasse.getObjList(true))
            {
                // Each till object is disposed once its row is built, whether it is skipped or
                // kept.
                using (objKasse)
                {
                    string strKassenNr = objKasse.getNummer().Trim();
                    SortedList<MiroRo.ELSTER.Misc.ELSTER_MeldungN_Grund, string> slistGruende;
                    if (strKassenNr == string.Empty || liKassen.Contains(strKassenNr))
                        continue;
                    // The reasons returned by checkKasseMeldungJN are not used; a till is dropped
                    // when that check is false or a decommissioning date is already set.
                    if (iModus == EAuswahlKassenModus.NurMeldepflichtigFuerAusserbetriebnahme
                        && (!MiroRo.ELSTER.Misc.checkKasseMeldungJN(objKasse, out slistGruende, true) || objKasse.getAusserbetriebnahmeDatumISO().Trim() != string.Empty))
                        continue;
                    liKassen.Add(strKassenNr);
                    // Column 0 takes the list size before the add, so it matches the row's
                    // position.
                    liZeilen.Add(new string[] { liZeilen.Count.ToString(), strKassenNr, objKasse.getName().Trim(), objKasse.getFiliale().Trim() });
                }
            }
            if (liKassen.Count == 0)
                return false;
            if (!bShowDialog)
            {
                // Without the dialog, the caller receives the internal list itself, holding every
                // qualifying till.
                listAuswahl = liKassen;
                return true;
            }
            // Column 0 holds the row position; the key returned is the till number in column 1.
            string[,] arrInfo = new string[liZeilen.Count, 4];
            for (int i = 0; i < liZeilen.Count; i++)
                for (int j = 0; j < 4; j++)
                    arrInfo[i, j] = liZeilen[i][j];
            string[] arrAuswahl;
            // An empty selection is treated like a cancel, so listAuswahl is replaced only by a
            // non-empty choice.
            if (!AI_Selektiere.SelektiereObj(out arrAuswahl, arrInfo, "Kassen", new string[] { "Kasse", "Name", "Filiale" }, false, 1, 2) || arrAuswahl.Length == 0)
                return false;
            listAuswahl = new List<string>(arrAuswahl);
            return true;
        }

        #endregion Auswahl-Dialoge
    }
}
