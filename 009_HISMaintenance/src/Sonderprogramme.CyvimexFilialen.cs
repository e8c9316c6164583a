/*
 * Maintenance routines for articles, branches and iShops that work directly on DBDatei tables
 * through seek, lock, put, unlock and skip calls. The EAN12 correction handles one internal
 * article number per call: it zeroes stock, deactivates iShop rows, deletes, inserts or fills
 * dealer EANs per firm, pads 12-digit codes to 13, adds new EAN13 codes while widening the size
 * limits of the price groups, and links old and new article as replacements, logging every step to
 * the protocol writer. Other methods add or remove iShop–branch links in ISHOPF2S and VS_F2S,
 * clear branch stock in ARTDAT while keeping the central warehouse, maintain firm rows in OR_ISHOP
 * for the branches of given iShops, and choose the column names used for deleting duplicate
 * mapping entries. Most public methods open their own table and close and dispose it before
 * returning, and the ones that take a wait form size and advance its progress bar through the
 * GlobaleFunktionen helpers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using TaldeVik;
using MiroRo.DrareFen;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HISForm.Tools;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Works on one article and relies on tables the caller has already opened and positioned
        /// on the indexes used below. slistGroePos_EAN maps size position to dealer EAN for
        /// OR_ARTGR, slistGroePos_EAN_NEU maps size position to EAN13 codes for strIArtNr13, and
        /// slistFirmen_Status gives per firm -1 (delete), 0 (insert) or 1 (fill empty EANs).
        /// bKeineEAN13Vorhanden chooses between two paths: false zeroes stock, deactivates iShop
        /// rows and sets replacement articles; true pads existing 12-digit codes instead.
        /// </summary>
        private static void cyvimex_Korrektur_EAN12_Bereinigung(string strIArtNr,
            string strArtikelNr,
            string strIArtNr13,
            string strArtikelNr13,
            SortedList<string, string> slistGroePos_EAN,
            SortedList<string, string> slistGroePos_EAN_NEU,
            List<int> listGroePos_OK,
            SortedList<string, int> slistFirmen_Status,
            int iGG,
            bool bKeineEAN13Vorhanden,
            ref DBDatei ARTIKEL,
            ref DBDatei ARTDAT,
            ref DBDatei EAN_CODE2,
            ref DBDatei ISHOPART,
            ref DBDatei OR_ARTGR,
            ref StreamWriter swProtokoll,
            ref StreamWriter swHinweis,
            ref StreamWriter swFehler)
        {
            // The EAN13 article number is added to the start line only when one was given.
            swProtokoll.WriteLine("Bearbeitung IArtNr " + strIArtNr + (strIArtNr13 != string.Empty ? " / " + strIArtNr13 : "") + " - START");
            // Every protocol write is flushed at once, so the lines for all finished steps are
            // already on disk if a later step throws.
            swProtokoll.Flush();
            int iAnzahl;
            string strFirma;
            string strGroePos;
            string strCode;
            if (!bKeineEAN13Vorhanden) { // EAN12 AUF 0 setzen, außer wenn Preisänderung EAN12 auf EAN13 UND für diesen Artikel keine EAN13 vorhanden sind
                iAnzahl = 0;
                swProtokoll.Write("  Löschung Bestand (ARTDAT) IArtNr " + strIArtNr + ": ");
                swProtokoll.Flush();
                // The loop re-checks IARTNR on every row, so it stops at the first row of another
                // article and processes nothing if the seek leaves the cursor on a different
                // article.
                ARTDAT.HISSeek(strIArtNr);
                while (ARTDAT.GetTrim("IARTNR") == strIArtNr && !ARTDAT.eof()) {
                    // iAnzahl counts the records changed, each once after a successful lock.
                    if (ARTDAT.HISLock()) {
                        iAnzahl++;
                        // Size positions 1 to MaxGroesse are zeroed unless listed in
                        // listGroePos_OK, as in the branch stock routine.
                        for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++) {
                            if (!listGroePos_OK.Contains(i)) {
                                // Example: if listGroePos_OK holds only 2, BGR1 and BGR3 up to
                                // BGR[MaxGroesse] are set to 0 while BGR2 keeps its stock.
                                ARTDAT.PutGr("BGR" + i.ToString(), 0);
                            }
                        }
                        // SchreibeAZ is called while the lock is still held, before unlock
                        // releases the row.
                        ARTDAT.SchreibeAZ();
                        ARTDAT.unlock();
                    }
                    // The skip runs whether or not the lock succeeded, so a row locked elsewhere
                    // stays unchanged and is not counted.
                    ARTDAT.HISSkip();
                }
                swProtokoll.WriteLine(iAnzahl.ToString() + " Datensätze bearbeitet");
                swProtokoll.Flush();
            }
            // DEAKTIVIERUNG ISHOP EINTRÄGE
            if (!bKeineEAN13Vorhanden) { // iShop Einträge deaktivieren, da im iShop nur EAN13, außer wenn Preisänderung EAN12 auf EAN13 UND für diesen Artikel keine EAN13 vorhanden sind
                iAnzahl = 0;
                swProtokoll.Write("  Deaktivierung iShops (ISHOPART) IArtNr " + strIArtNr + ": ");
                swProtokoll.Flush();
                // Same seek-and-walk pattern as for ARTDAT; only the AKTIV flag is changed and no
                // SchreibeAZ call follows.
                ISHOPART.HISSeek(strIArtNr);
                while (ISHOPART.GetTrim("IARTNR") == strIArtNr && !ISHOPART.eof()) {
                    if (ISHOPART.HISLock()) {
                        iAnzahl++;
                        ISHOPART.Put("AKTIV", false);
                        ISHOPART.unlock();
                    }
                    ISHOPART.HISSkip();
                }
                swProtokoll.WriteLine(iAnzahl.ToString() + " Datensätze bearbeitet");
                swProtokoll.Flush();
            }
            // HÄNDLER EAN LÖSCHEN ODER EINSPIELEN
            foreach (KeyValuePair<string, int> kvpFirma in slistFirmen_Status) { //Firmen durchlaufen
                strFirma = kvpFirma.Key;
                iAnzahl = 0;
                swProtokoll.Write("  Übernahme Händler-EAN (OR_ARTGR) IArtNr " + strIArtNr + " für Firma " + strFirma + ": ");
                swProtokoll.Flush();
                // For a status other than -1, 0 or 1 nothing is changed and the protocol line
                // started above gets no count and no line ending.
                switch (kvpFirma.Value) {
                    case -1: // löschen
                        // The seek key is IArtNr directly followed by the firm, so OR_ARTGR must
                        // be on an index keyed by both fields in that order.
                        if (OR_ARTGR.HISSeek(strIArtNr + strFirma) == DBCode.__r4success) {
                            // After a delete the record pointer is no longer reliable, so the key
                            // is searched again on every pass. The loop ends only when no record
                            // with IArtNr plus Firma is left. Deleted records and records that
                            // could not be locked are skipped after each search.
                            int iGesperrt = 0;
                            // Example: rows A and B belong to the key and A is locked elsewhere.
                            // Pass 1 fails to lock A, iGesperrt becomes 1 and the key is sought
                            // again; pass 2 skips A with iUeberspringen, deletes B; pass 3 skips A
                            // again, finds no further row and breaks.
                            while (true) {
                                int iUeberspringen = iGesperrt;
                                // Deleted rows are stepped over without using up the skip count,
                                // because only live rows were counted in iGesperrt.
                                while (!OR_ARTGR.eof() && OR_ARTGR.GetTrim("IARTNR") == strIArtNr && OR_ARTGR.GetTrim("FIRMA") == strFirma && (OR_ARTGR.deleted() || iUeberspringen > 0)) {
                                    if (!OR_ARTGR.deleted()) {
                                        iUeberspringen--;
                                    }
                                    OR_ARTGR.HISSkip();
                                }
                                // Leaving the key group or reaching end of file means every
                                // deletable row has been handled.
                                if (OR_ARTGR.eof() || OR_ARTGR.GetTrim("IARTNR") != strIArtNr || OR_ARTGR.GetTrim("FIRMA") != strFirma) {
                                    break;
                                }
                                if (OR_ARTGR.HISLock()) {
                                    iAnzahl++;
                                    OR_ARTGR.LoeschSatz();
                                    OR_ARTGR.unlock();
                                }
                                else {
                                    // The counter only grows, so each row that could not be locked
                                    // is stepped over on every later pass and is not tried again.
                                    iGesperrt++;
                                }
                                // A failed seek means no row with this key is left, which also
                                // ends the loop.
                                if (OR_ARTGR.HISSeek(strIArtNr + strFirma) != DBCode.__r4success) {
                                    break;
                                }
                            }
                        }
                        swProtokoll.WriteLine(iAnzahl.ToString() + " gelöscht, da kein passender Eintrag in OR_ARTIK");
                        swProtokoll.Flush();
                        break;
                    case 0: // einspielen
                        // The size object for group iGG supplies the size text stored with each
                        // new row and is disposed after the firm's rows are written.
                        using (AI_Groessen groessen = AI_Groessen.getObject(iGG)) {
                            foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN) {
                                iAnzahl++;
                                // Status 0 stands for a firm without rows for this article, so
                                // each entry of slistGroePos_EAN is appended as a new row with no
                                // check for an existing one.
                                OR_ARTGR.NeuAppend();
                                OR_ARTGR.HISLock();
                                OR_ARTGR.Put("IARTNR", strIArtNr);
                                OR_ARTGR.Put("GROESSE", kvp.Key);
                                OR_ARTGR.Put("FIRMA", strFirma);
                                // Convert.ToInt16 throws a FormatException for a non-numeric size
                                // key. Rows are appended in the string order of the keys, so "10"
                                // comes before "2".
                                OR_ARTGR.Put("H_GROETXT", groessen.getGroesse(Convert.ToInt16(kvp.Key)));
                                OR_ARTGR.Put("H_EAN", kvp.Value);
                                OR_ARTGR.unlock();
                                // Here SchreibeAZ follows unlock, unlike the ARTDAT update above.
                                OR_ARTGR.SchreibeAZ();
                            }
                        }
                        swProtokoll.WriteLine(iAnzahl.ToString() + " Datensätze angelegt, da bisher nicht vorhanden");
                        swProtokoll.Flush();
                        break;
                    case 1: // ersetzen
                        // Only rows whose H_EAN is empty are filled; a dealer EAN already present
                        // is kept even if slistGroePos_EAN holds another one for that size.
                        OR_ARTGR.HISSeek(strIArtNr + strFirma);
                        // The walk ends as soon as IARTNR or FIRMA of the current row differs from
                        // this article and firm.
                        while (OR_ARTGR.GetTrim("IARTNR") == strIArtNr && OR_ARTGR.GetTrim("FIRMA") == strFirma) {
                            strGroePos = OR_ARTGR.GetTrim("GROESSE");
                            // The lock is tried last, so rows that need no change are never
                            // locked; a row that cannot be locked keeps its empty EAN.
                            if (slistGroePos_EAN.ContainsKey(strGroePos) && OR_ARTGR.GetTrim("H_EAN") == string.Empty && OR_ARTGR.HISLock()) {
                                iAnzahl++;
                                OR_ARTGR.Put("H_EAN", slistGroePos_EAN[strGroePos]);
                                OR_ARTGR.SchreibeAZ();
                                OR_ARTGR.unlock();
                            }
                            OR_ARTGR.HISSkip();
                        }
                        swProtokoll.WriteLine(iAnzahl.ToString() + " Datensätze EAN ergänzt");
                        swProtokoll.Flush();
                        break;
                    default:
                        break;
                }
            }
            // EAN12 AUF 13 ERHÖHEN
            if (bKeineEAN13Vorhanden) { // nur wenn Preisänderung EAN12 auf EAN13 UND für diesen Artikel keine EAN13 vorhanden sind
                iAnzahl = 0;
                swProtokoll.Write("  Erweiterung EAN 12 auf 13 (EAN_CODE) IArtNr " + strIArtNr + ": ");
                swProtokoll.Flush();
                // Codes are reached through the EAN_IART index here, and the EAN_CODE index is
                // selected again once the walk ends.
                EAN_CODE2.select("EAN_IART");
                EAN_CODE2.HISSeek(strIArtNr);
                while (EAN_CODE2.GetTrim("IARTNR") == strIArtNr && !EAN_CODE2.eof()) {
                    strCode = EAN_CODE2.GetTrim("CODE");
                    // Only trimmed codes of exactly 12 characters change; PadLeft adds one leading
                    // zero, for example 123456789012 becomes 0123456789012. Codes of other lengths
                    // are left as they are.
                    if (strCode.Length == 12 && EAN_CODE2.HISLock()) {
                        iAnzahl++;
                        EAN_CODE2.Put("CODE", strCode.PadLeft(13, '0'));
                        EAN_CODE2.unlock();
                    }
                    EAN_CODE2.HISSkip();
                }
                EAN_CODE2.select("EAN_CODE");
                swProtokoll.WriteLine(iAnzahl.ToString() + " Datensätze bearbeitet");
                swProtokoll.Flush();
            }
            // EAN13 (komplett neu) EINPFLEGEN
            if (strIArtNr13 != string.Empty && slistGroePos_EAN_NEU.Count > 0) {
                // Preisgrenzen anpassen
                uint uiGrVon = 0;
                uint uiGrBis = 0;
                uint uiGrVon_NEU = 0;
                uint uiGrBis_NEU = 0;
                // If the article cannot be loaded, both old limits stay 0; the lower limit then
                // stays 0 through Math.Min and the upper limit becomes the largest new size
                // position.
                using (AI_Artikel artikel = new AI_Artikel()) {
                    if (artikel.loadWithIArtNr(strIArtNr13)) {
                        uiGrVon = artikel.getGrVon();
                        uiGrBis = artikel.getGrBis();
                        uiGrVon_NEU = uiGrVon;
                        uiGrBis_NEU = uiGrBis;
                    }
                    // Testen ob die Grenzen überschritten sind
                    foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN_NEU) {
                        // Convert.ToUInt32 throws for a key that is not a non-negative number.
                        // Example: limits 3 to 8 and keys "2" and "9" give new limits 2 to 9.
                        uiGrVon_NEU = Math.Min(uiGrVon_NEU, Convert.ToUInt32(kvp.Key));
                        uiGrBis_NEU = Math.Max(uiGrBis_NEU, Convert.ToUInt32(kvp.Key));
                    }
                    // The price groups are changed only if at least one limit moved outward;
                    // positions inside the old range leave them untouched.
                    if (uiGrVon_NEU != uiGrVon || uiGrBis_NEU != uiGrBis) { // sind die Grenzen überschritten?
                        swProtokoll.WriteLine("  Anpassung der Preisgrenzen (MANPRGR/PREISGRP) IArtNr " + strIArtNr13 + ": ");
                        // Every price group gets the new start and end; only the first element
                        // gets a lower GrVon and only the last element a higher GrBis, so the
                        // array is treated as ordered from lowest to highest group.
                        AI_PreisGrp[] arrPrg = artikel.getPreisGrp(); // alle PRG holen
                        for (int i = 0; i < arrPrg.Length; i++) { // PRGs durchlaufen
                            // Old values are logged before the change and new values after it,
                            // giving a before and after pair per group in the protocol.
                            swProtokoll.WriteLine(string.Format("    Gruppe {0}: ALT GrAnf {1} GrEnd {2} GrVon {3} GrBis {4}", arrPrg[i].getGruppe(), arrPrg[i].getGrAnf(), arrPrg[i].getGrEnd(), arrPrg[i].getGrVon(), arrPrg[i].getGrBis()));
                            // Grenzen anpassen
                            arrPrg[i].setGrAnfEnd((int)uiGrVon_NEU, (int)uiGrBis_NEU, true);
                            if (uiGrVon_NEU != uiGrVon && i == 0) {
                                arrPrg[i].setGrVon((int)uiGrVon_NEU, true);
                            }
                            if (uiGrBis_NEU != uiGrBis && i == arrPrg.Length - 1) {
                                arrPrg[i].setGrBis((int)uiGrBis_NEU, true);
                            }
                            swProtokoll.WriteLine(string.Format("               NEU GrAnf {0} GrEnd {1} GrVon {2} GrBis {3}", arrPrg[i].getGrAnf(), arrPrg[i].getGrEnd(), arrPrg[i].getGrVon(), arrPrg[i].getGrBis()));
                        }
                    }
                }
                iAnzahl = 0;
                swProtokoll.WriteLine("  Ergänzung fehlender EAN13 (EAN_CODE) IArtNr " + strIArtNr13 + ":  START");
                // Seeks on EAN_IART use the EAN13 article number directly followed by the size
                // key, so each size position is looked up on its own.
                EAN_CODE2.select("EAN_IART");
                foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN_NEU) {
                    // Sizes that already have a code are skipped; existing codes are never
                    // overwritten here.
                    if (EAN_CODE2.HISSeek(strIArtNr13 + kvp.Key) != DBCode.__r4success) {
                        // A row is filled and counted only when both append and lock succeed.
                        if (EAN_CODE2.NeuAppend() == DBCode.__r4success && EAN_CODE2.HISLock()) {
                            iAnzahl++;
                            EAN_CODE2.Put("IARTNR", strIArtNr13);
                            EAN_CODE2.Put("GROESSE", kvp.Key);
                            EAN_CODE2.Put("CODE", kvp.Value);
                            EAN_CODE2.unlock();
                            swProtokoll.WriteLine("    GroePos: " + kvp.Key + " / EAN13: " + kvp.Value);
                        }
                    }
                }
                // EAN_CODE is selected again so the caller finds the table on the index it had
                // before.
                EAN_CODE2.select("EAN_CODE");
                swProtokoll.WriteLine("  Ergänzung fehlender EAN13 (EAN_CODE) IArtNr " + strIArtNr13 + ":  ENDE / " + iAnzahl.ToString() + " Datensätze hinzugefügt");
                swProtokoll.Flush();
            }
            // ERSATZARTIKEL SETZEN AUF 13, UNTER DER VORAUSSETZUNG DAS EAN IN EAN_CODE WIRKLICH VORHANDEN SIND
            if (!bKeineEAN13Vorhanden && strIArtNr != string.Empty && strArtikelNr != string.Empty && strIArtNr13 != string.Empty && strArtikelNr13 != string.Empty) {
                // The old article gets a text built from the format returned by
                // DBCode.DBGetText(32, 1, 660) with the new article number as argument; the new
                // article gets the reverse link from format 659 with the old number. The
                // parameters are overwritten only locally, since they are passed by value.
                if (ARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success && ARTIKEL.HISLock()) {
                    strArtikelNr13 = string.Format(DBCode.DBGetText(32, 1, 660), strArtikelNr13);
                    swProtokoll.WriteLine("  Setze Ersatzartikel " + strIArtNr + ": " + strArtikelNr13);
                    swProtokoll.Flush();
                    ARTIKEL.Put("ERSATZ_ART", strArtikelNr13);
                    ARTIKEL.unlock();
                }
                if (ARTIKEL.HISSeek(strIArtNr13) == DBCode.__r4success && ARTIKEL.HISLock()) {
                    strArtikelNr = string.Format(DBCode.DBGetText(32, 1, 659), strArtikelNr);
                    swProtokoll.WriteLine("  Setze Ersatzartikel " + strIArtNr13 + ": " + strArtikelNr);
                    swProtokoll.Flush();
                    ARTIKEL.Put("ERSATZ_ART", strArtikelNr);
                    ARTIKEL.unlock();
                }
            }
            // The closing line plus an empty line separates the articles in the protocol.
            swProtokoll.WriteLine("Bearbeitung IArtNr " + strIArtNr + " - ENDE");
            swProtokoll.WriteLine("");
            swProtokoll.Flush();
        }

        /// <summary>
        /// For every branch and iShop pair, seeks ISHOPF2S by iShop number directly followed by
        /// branch number. With bLoeschen true an existing row is deleted, with false a missing row
        /// is appended; the other two cases change nothing. Returns the number of rows deleted or
        /// added, which is 0 if the table cannot be opened or selected.
        /// </summary>
        public static int cyvimex_ISHOPF2S(List<string> listFilialen, List<string> listIShops, bool bLoeschen)
        {
            int result = 0;
            using (DBDatei ISHOPF2S = new DBDatei("ISHOPF2S"))
            {
                if (ISHOPF2S.isValid())
                {
                    if (ISHOPF2S.select("ISHOPF2S") == DBCode.__r4success)
                    {
                        foreach (string strFiliale in listFilialen)
                        {
                            foreach (string strIShop in listIShops)
                            {
                                if (ISHOPF2S.HISSeek(strIShop + strFiliale) == DBCode.__r4success)
                                {
                                    // A row that cannot be locked is not deleted and not counted.
                                    if (bLoeschen && ISHOPF2S.HISLock())
                                    {
                                        ISHOPF2S.LoeschSatz();
                                        ISHOPF2S.unlock();
                                        result++;
                                    }
                                }
                                else if (!bLoeschen && ISHOPF2S.NeuAppend() == DBCode.__r4success)
                                {
                                    ISHOPF2S.HISLock();
                                    ISHOPF2S.Put("ISHOPNR", strIShop);
                                    ISHOPF2S.Put("FILIALE", strFiliale);
                                    ISHOPF2S.unlock();
                                    result++;
                                }
                            }
                        }
                    }
                }
                // The table is closed explicitly before the using block disposes it.
                if (ISHOPF2S.isValid())
                {
                    ISHOPF2S.close();
                }
            }
            return result;
        }

        /// <summary>
        /// Appends one VS_F2S row per iShop for the given branch and position, without looking for
        /// an existing row, and returns the number of rows appended. FIRMA is filled only when the
        /// branch object is valid; otherwise it stays as NeuAppend left it.
        /// </summary>
        public static int cyvimex_VS_F2S_FilialeHinzufuegen(string strFilialNr, List<string> listIShops, string strPos)
        {
            int result = 0;
            using (DBDatei VS_F2S = new DBDatei("VS_F2S"))
            {
                if (VS_F2S.isValid())
                {
                    if (VS_F2S.select("VS_F2S") == DBCode.__r4success)
                    {
                        foreach (string strIShop in listIShops)
                        {
                            if (VS_F2S.NeuAppend() == DBCode.__r4success)
                            {
                                VS_F2S.HISLock();
                                VS_F2S.Put("ISHOPNR", strIShop);
                                VS_F2S.Put("FILIALE", strFilialNr);
                                VS_F2S.Put("POS", strPos);
                                // The branch object is fetched again for every iShop, although it
                                // is always the same branch.
                                using (AI_Filiale filiale = AI_Filiale.getObject(strFilialNr))
                                {
                                    if (filiale.isValid())
                                    {
                                        VS_F2S.Put("FIRMA", filiale.getFirma());
                                    }
                                }
                                VS_F2S.unlock();
                                result++;
                            }
                        }
                    }
                }
                if (VS_F2S.isValid())
                {
                    VS_F2S.close();
                }
            }
            return result;
        }

        /// <summary>
        /// Scans VS_F2S from the top and deletes every row whose branch and iShop both appear in
        /// the given lists; returns the number of deleted rows.
        /// </summary>
        public static int cyvimex_VS_F2S_FilialenEntfernen(List<string> listFilialen, List<string> listIShops)
        {
            int result = 0;
            string strFiliale;
            string strIShop;
            using (DBDatei DBRecord = new DBDatei("VS_F2S"))
            {
                if (DBRecord.isValid())
                {
                    if (DBRecord.select() == DBCode.__r4success)
                    {
                        DBRecord.HISTop();
                        while (!DBRecord.eof())
                        {
                            strFiliale = DBRecord.GetStr("FILIALE");
                            strIShop = DBRecord.GetStr("ISHOPNR");
                            // Trim is used only for the emptiness test; the membership test
                            // compares the values exactly as GetStr returns them, so the list
                            // entries must match that text.
                            if (strFiliale.Trim() != string.Empty && strIShop.Trim() != string.Empty && listFilialen.Contains(strFiliale) && listIShops.Contains(strIShop) && DBRecord.HISLock())
                            {
                                DBRecord.LoeschSatz();
                                DBRecord.unlock();
                                result++;
                            }
                            DBRecord.HISSkip();
                        }
                        if (DBRecord.isValid())
                        {
                            DBRecord.close();
                        }
                    }
                }
                // The return sits inside the using block, so the table is disposed on the way out.
                return result;
            }
        }

        public static int cyvimex_Korrektur_Hersteller(bool bFehlerLoeschen, bool bLaenge12LeerLoeschen, bool bBrand)
        {
            return 0;
        }

        /// <summary>
        /// Always advances the counter, but refreshes the wait form only on the first call, on
        /// every call when the maximum is below 1000, and otherwise on each multiple of
        /// iProgressBarSprungwert. Example: maximum 5000 and step 50 refresh at 1, 50, 100 and so
        /// on. For maxima of 1000 or more the step must not be zero.
        /// </summary>
        public static void cyvimex_Korrektur_Hersteller_ProgressBar(string strIArtNr, ref int iProgressBarAktuell, int iProgressBarMax, int iProgressBarSprungwert, ref AI_WaitForm wait)
        {
            iProgressBarAktuell = iProgressBarAktuell + 1;
            if (iProgressBarAktuell == 1 || iProgressBarMax < 1000 || iProgressBarAktuell % iProgressBarSprungwert == 0) {
                wait.m_ProgressBar.Value = iProgressBarAktuell;
                wait.m_LbText.Text = strIArtNr;
                wait.Refresh();
            }
        }

        /// <summary>
        /// Clears all stock of the given branches except the central warehouse. It first collects
        /// the firms of the branches, then for each firm the article numbers found in OR_ARTIK, and
        /// walks the ARTDAT rows of each article. Returns 1, or -1 as soon as OR_ARTIK or ARTDAT
        /// cannot be opened; firms handled before the failure keep their changes.
        /// </summary>
        public static int cyvimex_loescheAlleFilialbestaende(List<string> listFilialen, ref AI_WaitForm wait)
        {
            // Rows of this branch are never cleared, even if it is in listFilialen.
            string strFilNrZentrallager = AI_Einstellungen.SumZeiFIL();
            List<string> listFirmen = new List<string>();
            int iErg = 1;
            //==========================
            // Notierung der Firmen
            //==========================
            foreach (string filNr in listFilialen) {
                using (AI_Filiale filiale = AI_Filiale.getObject(filNr)) {
                    if (filiale.isValid()) {
                        string strFirma = filiale.getFirma();
                        // Each firm is taken once, and branches that are invalid or have an empty
                        // firm add nothing.
                        if (strFirma.Trim() != string.Empty && listFirmen.Contains(strFirma) == false) {
                            listFirmen.Add(strFirma);
                        }
                    }
                }
                listFirmen.Sort();
            }
            //********** DURCHLAUF PRO FIRMA *********
            foreach (string strFirma in listFirmen) {
                List<string> listIArtNr = new List<string>();
                DBDatei OR_ARTIK = new DBDatei("OR_ARTIK");
                if (OR_ARTIK.isValid() && OR_ARTIK.select("OR_ARTNR") == DBCode.__r4success) {
                    // On the OR_ARTNR index the firm is the leading key, so the walk collects that
                    // firm's articles and stops at the first row of another firm.
                    OR_ARTIK.HISSeek(strFirma);
                    while (OR_ARTIK.GetStr("FIRMA") == strFirma && !OR_ARTIK.eof()) {
                        string strIArtNrTemp = OR_ARTIK.GetStr("IARTNR");
                        // Duplicates are dropped, so each article is handled once per firm; an
                        // article that appears for several firms is visited again per firm, but
                        // finds its stock already at zero.
                        if (strIArtNrTemp.Trim() != string.Empty && listIArtNr.Contains(strIArtNrTemp) == false) {
                            listIArtNr.Add(strIArtNrTemp);
                        }
                        OR_ARTIK.HISSkip();
                    }
                    listIArtNr.Sort();
                }
                else {
                    DBCode.Write_Prot(string.Format("OR_ARTIK konnte nicht geöffnet werden!"));
                    iErg = -1;
                }
                if (OR_ARTIK.isValid()) {
                    OR_ARTIK.close();
                }
                OR_ARTIK.Dispose();
                OR_ARTIK = null;
                // abbrechen bei Fehler
                if (iErg < 0) {
                    return iErg;
                }
                DBDatei DBRecord = new DBDatei("ARTDAT");
                if (DBRecord.isValid() == false || DBRecord.select("ARTDAT") != DBCode.__r4success) {
                    DBCode.Write_Prot(string.Format("ARTDAT konnte nicht geöffnet werden!"));
                    if (DBRecord.isValid()) {
                        DBRecord.close();
                    }
                    DBRecord.Dispose();
                    DBRecord = null;
                    return -1;
                }
                // Automatic AZ writing is switched off; the helper calls SchreibeAZ itself, and
                // only for rows where a stock field changed.
                DBRecord.SetAutoAZ(false);
                int iStep = 1;
                int iStepIt = 0;
                iStep = GlobaleFunktionen.getWaitStep(listIArtNr.Count());
                // The maximum is at least 1, so an empty article list still gives a valid range.
                wait.setRange(0, Math.Max(listIArtNr.Count(), 1), iStep);
                wait.Value = wait.Minimum;
                foreach (string strIArtNr in listIArtNr) {
                    GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                    // The firm appears in the label only when several firms are processed.
                    if (listFirmen.Count > 1) {
                        wait.m_LbText.Text = "Firma: " + strFirma + " / IArtNr: " + strIArtNr;
                    }
                    else {
                        wait.m_LbText.Text = strIArtNr;
                    }
                    DBRecord.HISSeek(strIArtNr);
                    while (DBRecord.GetStr("IARTNR") == strIArtNr) {
                        if (!DBRecord.deleted()) {
                            // Zentrallager darf nicht gelöscht werden
                            if ((DBRecord.GetTrim("FILIALE") != strFilNrZentrallager) && (listFilialen.Contains(DBRecord.GetTrim("FILIALE")))) {
                                cyvimex_loescheAlleFilialbestaende_loescheARTDAT(ref DBRecord);
                            }
                        }
                        DBRecord.HISSkip();
                    }
                }
                if (DBRecord.isValid()) {
                    DBRecord.close();
                }
                DBRecord.Dispose();
                DBRecord = null;
            }
            return iErg;
        }

        /// <summary>
        /// Clears the same stock as cyvimex_loescheAlleFilialbestaende, but walks the whole ARTDAT
        /// table from the top instead of going article by article through OR_ARTIK. Returns 1, or
        /// -1 if ARTDAT cannot be opened.
        /// </summary>
        public static int cyvimex_loescheAlleFilialbestaende_ALT(List<string> listFilialen, ref AI_WaitForm wait)
        {
            string strFilNrZentrallager = AI_Einstellungen.SumZeiFIL();
            int iErg = 1;
            DBDatei DBRecord = new DBDatei("ARTDAT");
            if (DBRecord.isValid() == false || DBRecord.select("ARTDAT") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("ARTDAT konnte nicht geöffnet werden!"));
                if (DBRecord.isValid()) {
                    DBRecord.close();
                }
                DBRecord.Dispose();
                DBRecord = null;
                return -1;
            }
            DBRecord.SetAutoAZ(false);
            int iStep = 1;
            int iStepIt = 0;
            iStep = GlobaleFunktionen.getWaitStep(DBRecord.recCount());
            wait.setRange(0, Math.Max(DBRecord.recCount(), 1), iStep);
            wait.Value = wait.Minimum;
            DBRecord.HISTop();
            while (!DBRecord.eof()) {
                GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                // The label text changes only on passes where iStepIt is 0, so it is not rewritten
                // for every row.
                if (iStepIt == 0) {
                    wait.m_LbText.Text = DBRecord.GetStr("IARTNR");
                }
                // Zentrallager darf nicht gelöscht werden
                if (DBRecord.deleted()) {
                    DBRecord.HISSkip();
                }
                else if (DBRecord.GetTrim("FILIALE") == strFilNrZentrallager) {
                    DBRecord.HISSkip();
                }
                else {
                    if (listFilialen.Contains(DBRecord.GetTrim("FILIALE"))) {
                        cyvimex_loescheAlleFilialbestaende_loescheARTDAT(ref DBRecord);
                    }
                    DBRecord.HISSkip();
                }
            }
            if (DBRecord.isValid()) {
                DBRecord.close();
            }
            DBRecord.Dispose();
            DBRecord = null;
            return iErg;
        }

        /// <summary>
        /// Expects the cursor on the row to clear. Only fields that are not already 0 are written,
        /// and SchreibeAZ runs once per row and only if something changed; example: BGR1 = 0 and
        /// BGR2 = 4 sets just BGR2 and writes once. If the lock fails, the row stays unchanged and
        /// the article and branch are logged.
        /// </summary>
        private static void cyvimex_loescheAlleFilialbestaende_loescheARTDAT(ref DBDatei ARTDAT)
        {
            if (ARTDAT.HISLock()) {
                // Bestände löschen
                bool bErsetzung = false;
                for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++) {
                    if (ARTDAT.GetInt("BGR" + i.ToString()) != 0) {
                        bErsetzung = true;
                        ARTDAT.PutGr("BGR" + i.ToString(), 0);
                    }
                }
                if (bErsetzung) {
                    ARTDAT.SchreibeAZ();
                }
                ARTDAT.unlock();
            }
            else {
                DBCode.Write_Prot(string.Format("Datensatz in ARTDAT konnte nicht gelockt werden: IArtNr: {0} / Filiale: {1}", ARTDAT.GetStr("IARTNR"), ARTDAT.GetStr("FILIALE")));
            }
        }

        /// <summary>
        /// For every distinct branch of the given iShops, the OR_ISHOP row keyed by that branch
        /// directly followed by the firm is created if it is missing, and in either case H_FILIALE
        /// and RCKFIL are set to the given values. Returns 1, or -1 if the table cannot be opened.
        /// </summary>
        public static int cyvimex_OR_ISHOP_Firma_Hinzufuegen(string strFirma, string strH_FILIALE, string strRCKFIL, List<string> listIShops, ref AI_WaitForm wait)
        {
            int iErg = 1; 
            DBDatei OR_ISHOP = new DBDatei("OR_ISHOP");
            if (OR_ISHOP.isValid() == false || OR_ISHOP.select("OR_ISHOP") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("OR_ISHOP konnte nicht geöffnet werden!"));
                if (OR_ISHOP.isValid()) {
                    OR_ISHOP.close();
                }
                OR_ISHOP.Dispose();
                OR_ISHOP = null;
                return -1;
            }
            List<string> listVerkaufsfilialen = getListeIShopVerkaufsfilialen(listIShops);
            int iStep = 1;
            int iStepIt = 0;
            iStep = GlobaleFunktionen.getWaitStep(listVerkaufsfilialen.Count());
            wait.setRange(0, Math.Max(listVerkaufsfilialen.Count(), 1), iStep);
            wait.Value = wait.Minimum;
            // The loop values are the branch numbers from getListeIShopVerkaufsfilialen, and they
            // go into the ISHOP field and the seek key.
            foreach (string strIShopNr in listVerkaufsfilialen) {
                GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                if (OR_ISHOP.HISSeek(strIShopNr + strFirma) != DBCode.__r4success) {
                    OR_ISHOP.NeuAppend();
                    OR_ISHOP.HISLock();
                    OR_ISHOP.Put("ISHOP", strIShopNr);
                    OR_ISHOP.Put("FIRMA", strFirma);
                }
                else {
                    OR_ISHOP.HISLock();
                }
                OR_ISHOP.Put("H_FILIALE", strH_FILIALE);
                OR_ISHOP.Put("RCKFIL", strRCKFIL);
                OR_ISHOP.unlock();
            }
            if (OR_ISHOP.isValid()) {
                OR_ISHOP.close();
            }
            OR_ISHOP.Dispose();
            OR_ISHOP = null;
            return iErg;
        }

        /// <summary>
        /// Runs in two phases: it first notes H_FILIALE and RCKFIL per listed firm from existing
        /// OR_ISHOP rows, then creates the missing rows for every branch of the given iShops and
        /// every firm noted. Firms without a row that has both values filled get no new rows.
        /// Returns 1, or -1 if the table cannot be opened.
        /// </summary>
        public static int cyvimex_OR_ISHOP_Shops_Hinzufuegen(List<string> listIShops, List<string> listFirmen, ref AI_WaitForm wait)
        {
            int iErg = 1;
            SortedList<string, string> slistH_FILIALE = new SortedList<string, string>();
            SortedList<string, string> slistRCKFIL = new SortedList<string, string>();
            string strFirma;
            DBDatei OR_ISHOP = new DBDatei("OR_ISHOP");
            if (OR_ISHOP.isValid() == false || OR_ISHOP.select("OR_ISHOP") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("OR_ISHOP konnte nicht geöffnet werden!"));
                if (OR_ISHOP.isValid()) {
                    OR_ISHOP.close();
                }
                OR_ISHOP.Dispose();
                OR_ISHOP = null;
                return -1;
            }
            //========================================
            // Notierung der H_FILIALE und RCKFIL
            //========================================
            int iStep = 1;
            int iStepIt = 0;
            iStep = GlobaleFunktionen.getWaitStep(OR_ISHOP.recCount());
            wait.setRange(0, Math.Max(OR_ISHOP.recCount(), 1), iStep);
            wait.Value = wait.Minimum;
            OR_ISHOP.HISTop();
            while (!OR_ISHOP.eof()) {
                GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                if (OR_ISHOP.deleted()) {
                    OR_ISHOP.HISSkip();
                    continue;
                }
                strFirma = OR_ISHOP.GetStr("FIRMA");
                // The first row in table order with both fields filled sets a firm's values; rows
                // with an empty field do not block a later row of the same firm. Both lists always
                // get the same keys.
                if (listFirmen.Contains(strFirma) && !slistH_FILIALE.ContainsKey(strFirma)) {
                    if (OR_ISHOP.GetTrim("H_FILIALE") != string.Empty && OR_ISHOP.GetTrim("RCKFIL") != string.Empty) {
                        slistH_FILIALE.Add(strFirma, OR_ISHOP.GetTrim("H_FILIALE"));
                        slistRCKFIL.Add(strFirma, OR_ISHOP.GetTrim("RCKFIL"));
                    }
                }
                OR_ISHOP.HISSkip();
            }
            //===============================
            // Shops einfügen
            //===============================
            List<string> listVerkaufsfilialen = getListeIShopVerkaufsfilialen(listIShops);
            // The progress range now counts branch and firm pairs; with none it falls back to 1.
            iStep = GlobaleFunktionen.getWaitStep(listVerkaufsfilialen.Count() * slistH_FILIALE.Count());
            wait.setRange(0, Math.Max(listVerkaufsfilialen.Count() * slistH_FILIALE.Count(), 1), iStep);
            wait.Value = wait.Minimum;
            foreach (string strShop in listVerkaufsfilialen) {
                foreach (KeyValuePair<string, string> kvpFirma in slistH_FILIALE) {
                    GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                    strFirma = kvpFirma.Key;
                    // Only missing branch and firm rows are written; existing rows keep their
                    // H_FILIALE and RCKFIL.
                    if (OR_ISHOP.HISSeek(strShop + strFirma) != DBCode.__r4success) {
                        if (OR_ISHOP.HISSeek(strShop + strFirma) != DBCode.__r4success) {
                            OR_ISHOP.NeuAppend();
                            OR_ISHOP.HISLock();
                            OR_ISHOP.Put("ISHOP", strShop);
                            OR_ISHOP.Put("FIRMA", strFirma);
                        }
                        else {
                            OR_ISHOP.HISLock();
                        }
                        OR_ISHOP.Put("H_FILIALE", slistH_FILIALE[strFirma]);
                        OR_ISHOP.Put("RCKFIL", slistRCKFIL[strFirma]);
                        OR_ISHOP.unlock();
                    }
                }
            }
            if (OR_ISHOP.isValid()) {
                OR_ISHOP.close();
            }
            OR_ISHOP.Dispose();
            OR_ISHOP = null;
            return iErg;
        }

        /// <summary>
        /// Deletes the OR_ISHOP row for each pair of branch (from the given iShops) and listed
        /// firm. One seek per pair means at most one row per pair is removed per call; a row that
        /// cannot be locked stays. Returns 1, or -1 if the table cannot be opened.
        /// </summary>
        public static int cyvimex_OR_ISHOP_IShops_Firmen_Loeschen(List<string> listIShops, List<string> listFirmen, ref AI_WaitForm wait)
        {
            int iErg = 1;
            DBDatei OR_ISHOP = new DBDatei("OR_ISHOP");
            if (OR_ISHOP.isValid() == false || OR_ISHOP.select("OR_ISHOP") != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("OR_ISHOP konnte nicht geöffnet werden!"));
                if (OR_ISHOP.isValid()) {
                    OR_ISHOP.close();
                }
                OR_ISHOP.Dispose();
                OR_ISHOP = null;
                return -1;
            }
            List<string> listVerkaufsfilialen = getListeIShopVerkaufsfilialen(listIShops);
            int iStep = 1;
            int iStepIt = 0;
            iStep = GlobaleFunktionen.getWaitStep(listVerkaufsfilialen.Count() * listFirmen.Count());
            wait.setRange(0, Math.Max(listVerkaufsfilialen.Count() * listFirmen.Count(), 1), iStep);
            wait.Value = wait.Minimum;
            foreach (string strShop in listVerkaufsfilialen) {
                foreach(string strFirma in listFirmen) {
                    GlobaleFunktionen.WaitStepIt(ref wait, iStep, ref iStepIt);
                    if (OR_ISHOP.HISSeek(strShop + strFirma) == DBCode.__r4success && OR_ISHOP.HISLock()) {
                        OR_ISHOP.LoeschSatz();
                        OR_ISHOP.unlock();
                    }
                }
            }
            if (OR_ISHOP.isValid()) {
                OR_ISHOP.close();
            }
            OR_ISHOP.Dispose();
            OR_ISHOP = null;
            return iErg;
        }

        /// <summary>
        /// Turns iShop numbers into the distinct, non-empty branch numbers of valid shops, in
        /// first-seen order. Convert.ToInt32 throws for an iShop entry that is not a number.
        /// </summary>
        private static List<string> getListeIShopVerkaufsfilialen(List<string> listIShops)
        {
            List<string> listFilialen = new List<string>();
            foreach (string strIShop in listIShops) {
                using (AI_DrareFen shop = AI_DrareFen.getObject(Convert.ToInt32(strIShop))) {
                    // Emptiness is tested on the trimmed branch, while the duplicate test and the
                    // stored value use the text as getFiliale returns it.
                    if (shop.istGueltig() && shop.getFiliale().Trim() != string.Empty && listFilialen.Contains(shop.getFiliale()) == false) {
                        listFilialen.Add(shop.getFiliale());
                    }
                }
            }
            return listFilialen;
        }

        /// <summary>
        /// Chooses the firm, partner number, partner name and primary columns for one of five
        /// mapping tables, then opens the table and hands it with these columns to the overload of
        /// the same name. Returns -1 for an unknown table name or a table that cannot be opened,
        /// otherwise 1.
        /// </summary>
        public static int cyvimex_Mapping_DoppelteEintraegeLoeschen(string strDateiname, List<string> listFirmen, ref AI_WaitForm wait)
        {
            int iErg = 1;
            string strFirmenspalte = "";
            string strMappingPartnerPrimaerspalte = "";
            string strMappingPartnerBezeichnungspalte = "";
            string strPrimaerspalte = "";
            // Everything from the first dot on is cut, so "or_farb.dbf" becomes "or_farb" and then
            // "OR_FARB".
            if (strDateiname.Contains(".")) {
                strDateiname = strDateiname.Substring(0, strDateiname.IndexOf("."));
            }
            strDateiname = strDateiname.ToUpper();
            switch (strDateiname) {
                case "OR_FARB":
                    strFirmenspalte = "FIRMA";
                    strMappingPartnerPrimaerspalte = "H_FARBNR";
                    strMappingPartnerBezeichnungspalte = "H_FARBNAME";
                    strPrimaerspalte = "FARBNR";
                    break;
                case "OR_LIEF":
                    strFirmenspalte = "FIRMA";
                    strMappingPartnerPrimaerspalte = "H_LIEFNR";
                    strMappingPartnerBezeichnungspalte = "H_LIEFNAME";
                    strPrimaerspalte = "LIEFNR";
                    break;
                case "OR_MAT":
                    strFirmenspalte = "FIRMA";
                    strMappingPartnerPrimaerspalte = "H_MATNR";
                    strMappingPartnerBezeichnungspalte = "H_MATNAME";
                    strPrimaerspalte = "MATNR";
                    break;
                case "OR_SAIS":
                    strFirmenspalte = "FIRMA";
                    strMappingPartnerPrimaerspalte = "H_SAISNR";
                    strMappingPartnerBezeichnungspalte = "H_SAISNAME";
                    strPrimaerspalte = "SAISNR";
                    break;
                case "OR_WGRP":
                    strFirmenspalte = "FIRMA";
                    strMappingPartnerPrimaerspalte = "H_WGRPNR";
                    strMappingPartnerBezeichnungspalte = "H_WGRPNAME";
                    strPrimaerspalte = "WGRPNR";
                    break;
            }
            // An empty primary column means no case matched, so the method returns before opening
            // any table.
            if (strPrimaerspalte == string.Empty) {
                return -1;
            }
            DBDatei Mapping = new DBDatei(strDateiname);
            if (Mapping.isValid() == false || Mapping.select(strDateiname) != DBCode.__r4success) {
                DBCode.Write_Prot(string.Format("{0} konnte nicht geöffnet werden!", strDateiname));
                if (Mapping.isValid()) {
                    Mapping.close();
                }
                Mapping.Dispose();
                Mapping = null;
                return -1;
            }
            // The overload's return value is not used; the result depends only on the table being
            // opened.
            cyvimex_Mapping_DoppelteEintraegeLoeschen(Mapping, strFirmenspalte, strMappingPartnerPrimaerspalte, strMappingPartnerBezeichnungspalte, strPrimaerspalte, listFirmen, ref wait);
            if (Mapping.isValid()) {
                Mapping.close();
            }
            Mapping.Dispose();
            Mapping = null;
            return iErg;
        }
    }
}
