/*
 * Answers stock and voucher queries from tills and books till messages about sales, vouchers,
 * goods receipts and transfers into temporary tables. The four booking methods share one pattern:
 * find the till's row in BELEGB by matching FILIALE to the message's Kasse, check the message
 * against a booking mark stored in that row, then append a new row to the target table or flag
 * existing rows as cancelled. Every public method builds its response object first, carries an
 * Errorcode through its branches and at the end stores it together with the resend flag that
 * getResend derives from it. Stock refresh calls go through startLiveStock, which writes failures
 * to the protocol instead of passing them on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;

using HisCloudLib;
using HisCloudLib.Basis;
using HisCloudLib.POSXChange;

using TaldeVik;

using MiroRo.Misc;

namespace MiroRo.POSXChange
{
    /// <summary>
    /// All members are static and share no fields, so each call opens and closes its own tables and
    /// reads the settings in AI_Einstellungen afresh.
    /// </summary>
    public static class AI_POSXChange
    {
        /// <summary>
        /// Returns per-branch virtual stock by size for one article, plus supplier stock as an
        /// extra pseudo-branch when that setting is on. The article is opened with ADM: true; if it
        /// is not valid the response carries ERR_FILIAL_ARTIKEL_GUELTIG and no stock lists.
        /// </summary>
        public static void holeBestand(Abfrage_Bestand Abfrage, out Antwort_Abfrage_Bestand Antwort)
        {
            // ERR_NOT survives a valid article only if the branch loop runs zero times, that is
            // when the requested list and the fallback list from AI_Filiale are both empty.
            Errorcode errorcode = Errorcode.ERR_NOT;

            Antwort = new Antwort_Abfrage_Bestand();
            Antwort.IArtNr = Abfrage.IArtNr;
            List<GroesseMenge> groessemengen;

            using (Artikel.AI_Artikel a = new Artikel.AI_Artikel(Abfrage.IArtNr, ADM: true))
            {
                if (a.istGueltig())
                {
                    int[] vbestand = new int[AI_Einstellungen.MaxGroesse];

                    // An absent or empty branch list means all branches; the request object's
                    // Filialen property is overwritten with the full list from AI_Filiale.
                    if (Abfrage.Filialen == null || Abfrage.Filialen.Count == 0)
                    {
                        Abfrage.Filialen = new List<string>(Basisdaten.AI_Filiale.getStringVector());
                    }

                    foreach (string filiale in Abfrage.Filialen)
                    {
                        // getVirtuellBestAll returns an array indexed by size position minus one;
                        // the array allocated above is replaced on each pass.
                        vbestand = a.getVirtuellBestAll(filiale);
                        groessemengen = new List<GroesseMenge>();

                        // Only the article's own size range is read. Example: range 3..5 reads
                        // vbestand[2], vbestand[3] and vbestand[4]; a quantity of 0 is dropped,
                        // while a negative quantity is kept because the test is != 0.
                        for (uint gr = a.getGrVon(); gr <= a.getGrBis(); gr++)
                        {
                            if (vbestand[gr - 1] != 0)
                            {
                                groessemengen.Add(new GroesseMenge((int)gr, vbestand[gr - 1]));
                            }
                        }

                        // A branch without any non-zero size is left out of the response, yet the
                        // call still counts as successful for it.
                        if (groessemengen.Count() > 0)
                        {
                            Antwort.FilialBestaende.Add(new FilialBestand(filiale, groessemengen));
                        }

                        // das wird immer geliefert, auch wenn der Bestand leer ist
                        errorcode = Errorcode.ERR_NO_DB_ERROR;
                    }

                    // The process-wide ServicePointManager protocol setting is saved, raised by
                    // setSecurityProtocolTlsMax for the supplier lookup and put back afterwards,
                    // because that setting affects every connection the process makes.
                    if (AI_Einstellungen.AnzeigeHerstellerbestand == true)
                    {
                        SecurityProtocolType temp = ServicePointManager.SecurityProtocol;
                        AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(true);

                        SortedList<int, int> liefLagerbestand = null;
                        if (SupplierStock.GetLiefLagerBestandAvailable(Abfrage.IArtNr, ref liefLagerbestand) == true)
                        {
                            if (liefLagerbestand != null)
                            {
                                groessemengen = new List<GroesseMenge>();

                                foreach (KeyValuePair<int, int> bestand in liefLagerbestand)
                                {
                                    // Unlike branch stock, only positive supplier quantities are
                                    // listed; the key is used as the size position.
                                    if (bestand.Value > 0)
                                    {
                                        groessemengen.Add(new GroesseMenge(bestand.Key, bestand.Value));
                                    }
                                }

                                // The supplier entry uses a pseudo branch code of 'H' repeated to
                                // the branch number length, e.g. HHH for length 3, and is added
                                // even when no size has a positive quantity.
                                Antwort.FilialBestaende.Add(new FilialBestand(new string('H', Basisdaten.AI_Filiale.getLenNummer()), groessemengen));
                            }
                        }

                        ServicePointManager.SecurityProtocol = temp;
                    }
                }
                else
                {
                    errorcode = Errorcode.ERR_FILIAL_ARTIKEL_GUELTIG;
                }
            }
            // resend is derived from the final code, so each branch above has to leave errorcode
            // at the intended result.
            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Lists the non-cancelled bookings of one voucher (number plus issuing till) from GUTSTEMP
        /// that the caller does not have yet, judged per till by receipt number. Two query
        /// parameters are required, Kasse as string and MitAbfrageKasse as bool; if either is
        /// missing or typed differently the result is ERR_ABFRAGE_PARAMETER and the table is not
        /// opened.
        /// </summary>
        public static void holeGutscheinBuchungen(Abfrage_GutscheinBuchungen Abfrage, out Antwort_Abfrage_GutscheinBuchungen Antwort)
        {
            int datentyp;
            Errorcode errorcode = Errorcode.ERR_NOT;
            string KasseDF;
            bool MitAbfrageKasse;

            Antwort = new Antwort_Abfrage_GutscheinBuchungen();
            Antwort.GutscheinNummer = Abfrage.GutscheinNummer;
            Antwort.GutscheinKasse = Abfrage.GutscheinKasse;

            // datentyp is preset to the expected type before each lookup and compared afterwards,
            // so a parameter that exists with another type is rejected.
            datentyp = (int)HisCloudLib.Enums.Abfrage_Parameter_Wert_Datentyp.STRING;
            KasseDF = "";
            if (!Abfrage.getAbfrageParameter_Datatyp("Kasse", ref datentyp) || datentyp != (int)HisCloudLib.Enums.Abfrage_Parameter_Wert_Datentyp.STRING || !Abfrage.getAbfrageParameter_WertString("Kasse", ref KasseDF))
            {
                errorcode = Errorcode.ERR_ABFRAGE_PARAMETER;
            }

            datentyp = (int)HisCloudLib.Enums.Abfrage_Parameter_Wert_Datentyp.BOOL;
            MitAbfrageKasse = false;
            if (!Abfrage.getAbfrageParameter_Datatyp("MitAbfrageKasse", ref datentyp) || datentyp != (int)HisCloudLib.Enums.Abfrage_Parameter_Wert_Datentyp.BOOL || !Abfrage.getAbfrageParameter_WertBool("MitAbfrageKasse", ref MitAbfrageKasse))
            {
                errorcode = Errorcode.ERR_ABFRAGE_PARAMETER;
            }

            if (errorcode == Errorcode.ERR_NOT)
            {
                // Kassen maps a till to the last receipt number the caller already holds. Entries
                // with an empty till name are skipped, and for a till reported twice the first
                // value wins.
                SortedList<string, int> Kassen = new SortedList<string, int>();
                if (Abfrage.KassenVerbuchungsstand != null)
                {
                    Kassen = new SortedList<string, int>();
                    foreach (KasseVerbuchungsstand verbValues in Abfrage.KassenVerbuchungsstand)
                    {
                        if (verbValues.Kasse != String.Empty && !Kassen.ContainsKey(verbValues.Kasse))
                        {
                            Kassen.Add(verbValues.Kasse, verbValues.BelegB_Verbucht);
                        }
                    }
                }

                using (DBDatei gutTemp = new DBDatei("GUTSTEMP"))
                {
                    // Index GUTSTGUT is selected so that HISSeek on voucher number plus voucher
                    // till lands on this voucher's bookings; the loop reads them in index order
                    // and stops at the first row whose GUT_NUMMER or GUT_KASSE differs.
                    if (gutTemp.isValid() && (gutTemp.select("GUTSTGUT") == DBCode.__r4success))
                    {
                        gutTemp.HISSeek(Abfrage.GutscheinNummer + Abfrage.GutscheinKasse);
                        while (gutTemp.GetStr("GUT_NUMMER") == Abfrage.GutscheinNummer && gutTemp.GetStr("GUT_KASSE") == Abfrage.GutscheinKasse && !gutTemp.eof())
                        {
                            // Cancelled bookings are stepped over and do not add their till to the
                            // marks.
                            if (gutTemp.GetBool("STORNIERT") == true)
                            {
                                gutTemp.HISSkip();
                                continue;
                            }

                            // bei MitAbfrageKasse == false wird die Kasse aus den Parametern verwendet (also die Kasse, von der die Abfrage kommt) und keine Gutscheinbuchungen mit Belegen aus dieser Kasse geliefert
                            string Kasse = gutTemp.GetStr("KASSE");
                            if (MitAbfrageKasse == false && Kasse == KasseDF)
                            {
                                gutTemp.HISSkip();
                                continue;
                            }

                            // A till the caller did not report gets mark 0, so all its bookings
                            // with a positive receipt number are returned. Example: marks {01:
                            // 120}; from till 01 receipt 121 is returned and receipt 118 is not.
                            if (!Kassen.ContainsKey(Kasse))
                            {
                                Kassen.Add(Kasse, 0);
                            }

                            // A booking is returned only if its receipt number is strictly greater
                            // than its till's mark.
                            int belegnr = gutTemp.GetInt("BELEGNR");
                            if (belegnr > Kassen[Kasse])
                            {
                                // The date goes out as dd.MM.yyyy, the same layout the booking
                                // methods below parse from incoming voucher and sales messages.
                                Antwort.GutscheinBuchungen.Add(new GutscheinBuchung(Abfrage.GutscheinNummer, Abfrage.GutscheinKasse, Kasse, gutTemp.GetStr("FILIALE"), belegnr, gutTemp.GetInt("POS"), gutTemp.GetInt("BEW_ART"), gutTemp.GetDouble("BETRAG"), gutTemp.GetStr("WAEHRUNG"), gutTemp.GetDatum("DATUM").ToString("dd.MM.yyyy"), gutTemp.GetStr("ZEIT")));
                            }

                            gutTemp.HISSkip();
                        }

                        // Success is reported even when no booking matched; an empty list is a
                        // valid answer.
                        errorcode = Errorcode.ERR_NO_DB_ERROR;
                    }
                    else
                    {
                        // ERR_FOPEN covers both a table that could not be opened and an index that
                        // could not be selected.
                        errorcode = Errorcode.ERR_FOPEN;
                    }

                    // close is called only for a valid table; disposal at the end of the using
                    // block follows in either case.
                    if (gutTemp.isValid()) { gutTemp.close(); }
                }
            }
            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Books one sales position, or the cancellation of a whole receipt, into VERKTEMP. A
        /// message is taken only if its receipt number is above the till's VERBUCHT mark or, for
        /// selection entries without receipt number, if its selection number sorts after LAUFBUCH;
        /// older messages are acknowledged with ERR_NO_DB_ERROR and change nothing. A cancellation
        /// passes the same check with the BelegNr or AuswahlNr it carries.
        /// </summary>
        public static void bucheVERKTEMP(Meldung_VerkTemp Meldung, out Antwort_Meldung Antwort)
        {
            Errorcode errorcode = Errorcode.ERR_NOT;
            // These two settings decide below whether a booked row starts a stock refresh: the
            // first for rows with a receipt number, the second for rows with a selection number.
            bool startLiveStock = AI_Einstellungen.VirtuellBestandOnlineVerkauf;
            bool VbAuswahlAnf = AI_Einstellungen.VirtuellBestandKundenauswahl;

            Antwort = new Antwort_Meldung();
            Antwort.Dateiname = Meldung.Dateiname;

            using (DBDatei belegB = new DBDatei("BELEGB"))
            {
                if (belegB.isValid())
                {
                    bool bFindMandant = false;
                    // BELEGB is scanned from the top for the first non-deleted row whose FILIALE
                    // equals the message's till; the cursor stays on that row, whose marks the
                    // checks below read.
                    belegB.top();
                    while (bFindMandant == false && belegB.eof() == false)
                    {
                        bFindMandant = (belegB.deleted() == false && belegB.GetStr("FILIALE") == Meldung.Kasse);
                        if (bFindMandant == false) { belegB.HISSkip(); }
                    }

                    if (bFindMandant)
                    {
                        // BelegNr goes through Convert.ToInt32, so a non-numeric value throws here
                        // instead of producing an error code. string.Compare on AuswahlNr compares
                        // text, so selection numbers need equal width to order like numbers, e.g.
                        // 9 sorts after 10.
                        if ((Meldung.BelegNr != String.Empty && Convert.ToInt32(Meldung.BelegNr) > belegB.GetInt("VERBUCHT")) ||
                                (Meldung.AuswahlNr != String.Empty && Meldung.BelegNr == String.Empty && string.Compare(Meldung.AuswahlNr, belegB.GetStr("LAUFBUCH")) > 0))
                        {
                            using (DBDatei verkTemp = new DBDatei("VERKTEMP"))
                            {
                                if (verkTemp.isValid() && (verkTemp.select("VERKTEMP") == DBCode.__r4success))
                                {
                                    // normale Meldung
                                    if (Meldung.StornoBelegNr == String.Empty)
                                    {
                                        String sBelegNr = "";
                                        String sPos = "";
                                        if (Meldung.BelegNr != String.Empty)
                                        {
                                            // The inner Format builds a pattern from the field
                                            // width, e.g. width 6 gives {0:D06}, so receipt 42
                                            // becomes 000042 and matches the stored key form.
                                            sBelegNr = String.Format(String.Format("{{0:D0{0}}}", verkTemp.GetStr("BELEGNR").Length), Convert.ToInt32(Meldung.BelegNr));
                                            sPos = String.Format(String.Format("{{0:D0{0}}}", verkTemp.GetStr("POS").Length), Convert.ToInt32(Meldung.Pos));
                                        }

                                        // The key is till + receipt + position; a selection entry
                                        // without receipt puts blanks of the BELEGNR and POS
                                        // widths in their place, followed by selection number and
                                        // position. Only when no row matches is a new one
                                        // appended, so a repeated message is acknowledged without
                                        // change.
                                        if ((Meldung.BelegNr != String.Empty && verkTemp.HISSeek(Meldung.Kasse + sBelegNr + sPos) != DBCode.__r4success) ||
                                            (Meldung.BelegNr == String.Empty && verkTemp.HISSeek(Meldung.Kasse + new String(' ', verkTemp.GetStr("BELEGNR").Length) + new String(' ', verkTemp.GetStr("POS").Length) + Meldung.AuswahlNr + Meldung.AuswahlPos) != DBCode.__r4success))
                                        {
                                            verkTemp.NeuAppend();
                                            verkTemp.HISLock();
                                            // The new row stays locked while its fields are put
                                            // and is released only after SchreibeAZ.
                                            verkTemp.SetAutoAZ(false);

                                            verkTemp.Put("IMP_DATUM", DateTime.Now.ToString("yyyyMMdd"));
                                            verkTemp.Put("IMP_ZEIT", DateTime.Now.ToString("HHmmss"));
                                            verkTemp.Put("ART", Convert.ToInt32(Meldung.Art));
                                            // For a selection entry sBelegNr and sPos are empty,
                                            // so BELEGNR stays blank; the refresh check below
                                            // tells the two kinds of row apart through GetTrim on
                                            // BELEGNR and AUSWAHLNR.
                                            verkTemp.Put("BELEGNR", sBelegNr);
                                            verkTemp.Put("POS", sPos);
                                            // Datum is read as DD.MM.YYYY: characters 7 to 10 are
                                            // the year, 4 to 5 the month and 1 to 2 the day; a
                                            // string shorter than ten characters makes Substring
                                            // throw.
                                            verkTemp.PutDatum("DATUM", new DateTime(Convert.ToInt32(Meldung.Datum.Substring(6, 4)), Convert.ToInt32(Meldung.Datum.Substring(3, 2)), Convert.ToInt32(Meldung.Datum.Substring(0, 2))));

                                            verkTemp.Put("FILIALE", Meldung.Filiale);
                                            // GROESSE is padded to its field width the same way as
                                            // the receipt number; the refresh call reads it back
                                            // and converts it to int.
                                            verkTemp.Put("GROESSE", String.Format(String.Format("{{0:D0{0}}}", verkTemp.GetStr("GROESSE").Length), Convert.ToInt32(Meldung.Groesse)));
                                            verkTemp.Put("IARTNR", Meldung.IArtNr);
                                            verkTemp.Put("KASSE", Meldung.Kasse);
                                            verkTemp.Put("MENGE", Meldung.Menge);
                                            verkTemp.Put("PERSNR", Meldung.PersNr);
                                            verkTemp.Put("PREIS", Meldung.Preis);
                                            verkTemp.Put("WAEHRUNG", Meldung.Waehrung);
                                            verkTemp.Put("ZEIT", Meldung.Zeit);
                                            // A customer number of 0 or less is stored as an empty
                                            // field rather than as zeros.
                                            if (Meldung.KundeNr > 0)
                                            {
                                                verkTemp.Put("KUND_NR", String.Format(String.Format("{{0:D0{0}}}", verkTemp.GetStr("KUND_NR").Length), Meldung.KundeNr));
                                            }
                                            else
                                            {
                                                verkTemp.Put("KUND_NR", String.Empty);
                                            }
                                            verkTemp.Put("REDGRUND_P", Meldung.RedGrundPos);
                                            verkTemp.Put("REDGRUND_V", Meldung.RedGrundVorgang);

                                            verkTemp.Put("AUSWAHLNR", Meldung.AuswahlNr);
                                            verkTemp.Put("AUSWAHLPOS", Meldung.AuswahlPos);

                                            verkTemp.SchreibeAZ();
                                            verkTemp.unlock();

                                            // LiveStock-Aufrufe
                                            if ((startLiveStock == true && verkTemp.GetTrim("BELEGNR") != String.Empty) ||
                                                    (VbAuswahlAnf == true && verkTemp.GetTrim("AUSWAHLNR") != String.Empty))
                                            {
                                                // The refresh uses the values just written, read
                                                // back from the current row after unlock.
                                                startLiveStock_VERKTEMP(verkTemp.GetInt("ART"), verkTemp.GetStr("IARTNR"), verkTemp.GetStr("FILIALE"), Convert.ToInt32(verkTemp.GetStr("GROESSE")), verkTemp.GetInt("MENGE"));
                                            }
                                        }
                                    }
                                    // Storno
                                    else
                                    {
                                        // A cancellation addresses the whole receipt: the key is
                                        // till + padded receipt without position, and the loop
                                        // flags each following row with the same KASSE and
                                        // BELEGNR, position by position.
                                        String sBelegNr = String.Format(String.Format("{{0:D0{0}}}", verkTemp.GetStr("BELEGNR").Length), Convert.ToInt32(Meldung.StornoBelegNr));

                                        verkTemp.HISSeek(Meldung.Kasse + sBelegNr);
                                        while (Meldung.Kasse == verkTemp.GetStr("KASSE") && sBelegNr == verkTemp.GetStr("BELEGNR"))
                                        {
                                            verkTemp.HISLock();
                                            verkTemp.Put("STORNIERT", true);
                                            verkTemp.unlock();

                                            // LiveStock-Aufrufe
                                            if ((startLiveStock == true && verkTemp.GetTrim("BELEGNR") != String.Empty) ||
                                                    (VbAuswahlAnf == true && verkTemp.GetTrim("AUSWAHLNR") != String.Empty))
                                            {
                                                // Each flagged position starts its own refresh under
                                                // the same conditions as a new row; here GROESSE is
                                                // read with GetInt, while the insert path converts
                                                // the GetStr value.
                                                startLiveStock_VERKTEMP(verkTemp.GetInt("ART"), verkTemp.GetStr("IARTNR"), verkTemp.GetStr("FILIALE"), verkTemp.GetInt("GROESSE"), verkTemp.GetInt("MENGE"));
                                            }

                                            verkTemp.HISSkip();
                                        }
                                    }

                                    // Success covers new rows, ignored repeats and cancellations
                                    // alike.
                                    errorcode = Errorcode.ERR_NO_DB_ERROR;
                                }
                                else
                                {
                                    errorcode = Errorcode.ERR_FOPEN;
                                }

                                if (verkTemp.isValid()) { verkTemp.close(); }
                            }
                        }
                        else
                        {
                            // Reached when the message is not newer than the till's marks: with
                            // neither number given it is rejected as a parameter error, otherwise
                            // it counts as already booked and is acknowledged.
                            if (Meldung.BelegNr == String.Empty && Meldung.AuswahlNr == String.Empty)
                            {
                                errorcode = Errorcode.ERR_ABFRAGE_PARAMETER;
                            }
                            else
                            {
                                errorcode = Errorcode.ERR_NO_DB_ERROR;
                            }
                        }
                    }
                    else
                    {
                        // No non-deleted BELEGB row carries this till, so nothing is booked.
                        errorcode = Errorcode.ERR_KASSE_NICHT_GEFUNDEN;
                    }
                }
                else
                {
                    errorcode = Errorcode.ERR_FOPEN;
                }

                if (belegB.isValid()) { belegB.close(); }
            }
            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Starts a stock refresh only for sale types Verk, Kassa and VKInfo, and only with an
        /// article number and a non-zero quantity; other types are ignored. The quantity itself is
        /// not passed on, only article, branch and size.
        /// </summary>
        private static void startLiveStock_VERKTEMP(int iArt, string strIArtNr, string strFiliale, int iGGPos, int iMenge)
        {
            switch (iArt)
            {
                case (int)Enums.Verkauf_Art.Verk: // 1 Verkauf
                case (int)Enums.Verkauf_Art.Kassa: // 7 Barzahlung
                case (int)Enums.Verkauf_Art.VKInfo: // 20 VK-Info
                    {
                        if (strIArtNr != String.Empty && iMenge != 0)
                        {
                            startLiveStock(strIArtNr, strFiliale, iGGPos, true, "HisPOSXChangeMaster / bucheVerkauf");
                        }
                        break;
                    }
            }
        }
        /// <summary>
        /// Books one voucher movement, or the cancellation of a whole receipt, into GUTSTEMP, which
        /// holeGutscheinBuchungen later reads. No stock refresh is started here.
        /// </summary>
        public static void bucheGUTSTEMP(Meldung_GutsTemp Meldung, out Antwort_Meldung Antwort)
        {
            bool startLiveStock = true;
            Errorcode errorcode = Errorcode.ERR_NOT;
            Antwort = new Antwort_Meldung();
            Antwort.Dateiname = Meldung.Dateiname;

            using (DBDatei belegB = new DBDatei("BELEGB"))
            {
                if (belegB.isValid())
                {
                    bool bFindMandant = false;
                    belegB.top();
                    while (bFindMandant == false && belegB.eof() == false)
                    {
                        bFindMandant = (belegB.deleted() == false && belegB.GetStr("FILIALE") == Meldung.Kasse);
                        if (bFindMandant == false) { belegB.HISSkip(); }
                    }

                    if (bFindMandant)
                    {
                        // With startLiveStock set to true above, || short-circuits, so each
                        // message of a found till enters this block and the VERBUCHT comparison is
                        // not evaluated.
                        if (startLiveStock || (Meldung.BelegNr != String.Empty && Convert.ToInt32(Meldung.BelegNr) > belegB.GetInt("VERBUCHT")))
                        {
                            using (DBDatei gutTemp = new DBDatei("GUTSTEMP"))
                            {
                                // The writer selects index GUTSTEMP for the till + receipt +
                                // position key, while holeGutscheinBuchungen reads through
                                // GUTSTGUT.
                                if (gutTemp.isValid() && (gutTemp.select("GUTSTEMP") == DBCode.__r4success))
                                {
                                    // normale Meldung
                                    if (Meldung.StornoBelegNr == String.Empty)
                                    {
                                        String sBelegNr = "";
                                        String sPos = "";
                                        if (Meldung.BelegNr != String.Empty)
                                        {
                                            sBelegNr = String.Format(String.Format("{{0:D0{0}}}", gutTemp.GetStr("BELEGNR").Length), Convert.ToInt32(Meldung.BelegNr));
                                            sPos = String.Format(String.Format("{{0:D0{0}}}", gutTemp.GetStr("POS").Length), Convert.ToInt32(Meldung.Pos));
                                        }

                                        // A normal message without BelegNr writes nothing yet
                                        // still ends with ERR_NO_DB_ERROR; a row that already
                                        // exists under the same key is left as is.
                                        if (Meldung.BelegNr != String.Empty && gutTemp.HISSeek(Meldung.Kasse + sBelegNr + sPos) != DBCode.__r4success)
                                        {
                                            gutTemp.NeuAppend();
                                            gutTemp.HISLock();
                                            gutTemp.SetAutoAZ(false);

                                            gutTemp.Put("IMP_DATUM", DateTime.Now.ToString("yyyyMMdd"));
                                            gutTemp.Put("IMP_ZEIT", DateTime.Now.ToString("HHmmss"));

                                            gutTemp.Put("KASSE", Meldung.Kasse);
                                            gutTemp.Put("FILIALE", Meldung.Filiale);
                                            gutTemp.Put("BELEGNR", sBelegNr);
                                            gutTemp.Put("POS", sPos);
                                            gutTemp.Put("GUT_NUMMER", Meldung.GutscheinNummer);
                                            gutTemp.Put("GUT_KASSE", Meldung.GutscheinKasse);
                                            gutTemp.Put("GUT_ART", Meldung.GutscheinArt);
                                            // BewegungArt is stored in its string form;
                                            // holeGutscheinBuchungen reads BEW_ART back with
                                            // GetInt.
                                            gutTemp.Put("BEW_ART", Meldung.BewegungArt.ToString());
                                            gutTemp.Put("BETRAG", Meldung.Betrag);
                                            gutTemp.Put("WAEHRUNG", Meldung.Waehrung);
                                            // Datum, GueltigAb and GueltigBis all use the
                                            // DD.MM.YYYY layout; the two validity dates are
                                            // optional and an empty string leaves their field
                                            // unset.
                                            gutTemp.PutDatum("DATUM", new DateTime(Convert.ToInt32(Meldung.Datum.Substring(6, 4)), Convert.ToInt32(Meldung.Datum.Substring(3, 2)), Convert.ToInt32(Meldung.Datum.Substring(0, 2))));
                                            gutTemp.Put("ZEIT", Meldung.Zeit);

                                            gutTemp.Put("PERSNR", Meldung.PersNr);

                                            if (Meldung.KundeNr > 0)
                                            {
                                                gutTemp.Put("KUND_NR", String.Format(String.Format("{{0:D0{0}}}", gutTemp.GetStr("KUND_NR").Length), Meldung.KundeNr));
                                            }
                                            else
                                            {
                                                gutTemp.Put("KUND_NR", String.Empty);
                                            }
                                            gutTemp.Put("NUMMER_EXT", Meldung.NummerExtern);
                                            gutTemp.Put("BARAUS", Meldung.Barauszahlbar);
                                            gutTemp.Put("TEILEINLOE", Meldung.Teileinloesbar);
                                            gutTemp.Put("AUFLADBAR", Meldung.Aufladbar);
                                            if (Meldung.GueltigAb != String.Empty)
                                            {
                                                gutTemp.PutDatum("GUELT_AB", new DateTime(Convert.ToInt32(Meldung.GueltigAb.Substring(6, 4)), Convert.ToInt32(Meldung.GueltigAb.Substring(3, 2)), Convert.ToInt32(Meldung.GueltigAb.Substring(0, 2))));
                                            }
                                            if (Meldung.GueltigBis != String.Empty)
                                            {
                                                gutTemp.PutDatum("GUELT_BIS", new DateTime(Convert.ToInt32(Meldung.GueltigBis.Substring(6, 4)), Convert.ToInt32(Meldung.GueltigBis.Substring(3, 2)), Convert.ToInt32(Meldung.GueltigBis.Substring(0, 2))));
                                            }


                                            gutTemp.Put("MWSTCODE", Meldung.MwStCode);
                                            gutTemp.Put("MWST", Meldung.MwSt);

                                            gutTemp.SchreibeAZ();
                                            gutTemp.unlock();
                                        }
                                    }
                                    // Storno
                                    else
                                    {
                                        // The cancellation flags all positions of the receipt, as
                                        // in bucheVERKTEMP; flagged rows are then skipped by
                                        // holeGutscheinBuchungen.
                                        String sBelegNr = String.Format(String.Format("{{0:D0{0}}}", gutTemp.GetStr("BELEGNR").Length), Convert.ToInt32(Meldung.StornoBelegNr));

                                        gutTemp.HISSeek(Meldung.Kasse + sBelegNr);
                                        while (Meldung.Kasse == gutTemp.GetStr("KASSE") && sBelegNr == gutTemp.GetStr("BELEGNR"))
                                        {
                                            gutTemp.HISLock();
                                            gutTemp.Put("STORNIERT", true);
                                            gutTemp.unlock();

                                            gutTemp.HISSkip();
                                        }
                                    }

                                    // Success covers new rows, ignored repeats, messages without
                                    // receipt and cancellations alike.
                                    errorcode = Errorcode.ERR_NO_DB_ERROR;
                                }
                                else
                                {
                                    errorcode = Errorcode.ERR_FOPEN;
                                }

                                if (gutTemp.isValid()) { gutTemp.close(); }
                            }
                        }
                    }
                    else
                    {
                        errorcode = Errorcode.ERR_KASSE_NICHT_GEFUNDEN;
                    }
                }
                else
                {
                    errorcode = Errorcode.ERR_FOPEN;
                }

                if (belegB.isValid()) { belegB.close(); }
            }
            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Books one goods-receipt line into WE_TEMP or flags an existing one as cancelled.
        /// Messages whose WE number is not above the till's WEINGBUCH mark are acknowledged without
        /// change. The key is only till plus WE number, so a later message with the same till and
        /// number finds that row and only its Storno flag is applied.
        /// </summary>
        public static void bucheWETemp(Meldung_WETemp Meldung, out Antwort_Meldung Antwort)
        {
            Errorcode errorcode = Errorcode.ERR_NOT;
            string Vglstr;
            bool bStartLiveStock = AI_Einstellungen.VirtuellBestandOnlineWE;

            Antwort = new Antwort_Meldung();
            Antwort.Dateiname = Meldung.Dateiname;

            using (DBDatei belegB = new DBDatei("BELEGB"))
            {
                if (belegB.isValid())
                {
                    #region Kassendaten holen
                    bool bFindMandant = false;
                    belegB.top();
                    while (bFindMandant == false && belegB.eof() == false)
                    {
                        bFindMandant = (belegB.deleted() == false && belegB.GetStr("FILIALE") == Meldung.Kasse);
                        if (bFindMandant == false) { belegB.HISSkip(); }
                    }
                    #endregion Kassendaten holen

                    #region Verarbeiten Meldungen
                    if (bFindMandant)
                    {
                        // WENummer is compared as an integer here, while the key below uses the
                        // same string padded with zeros.
                        if (Convert.ToInt32(Meldung.WENummer) > belegB.GetInt("WEINGBUCH"))
                        {
                            using (DBDatei weTemp = new DBDatei("WE_TEMP"))
                            {
                                if (weTemp.isValid() && (weTemp.select("WE_TEMP") == DBCode.__r4success))
                                {
                                    bool insert = false;
                                    // Example: with a WE_NUMMER width of 8, till 01 and number 123
                                    // give the key 0100000123.
                                    Vglstr = Meldung.Kasse + Meldung.WENummer.PadLeft(weTemp.GetStr("WE_NUMMER").Length, '0');
                                    if (weTemp.HISSeek(Vglstr) != DBCode.__r4success)
                                    {
                                        insert = true;
                                        weTemp.NeuAppend();
                                        weTemp.HISLock();
                                        weTemp.SetAutoAZ(false);

                                        weTemp.Put("IMP_DATUM", DateTime.Now.ToString("yyyyMMdd"));
                                        weTemp.Put("IMP_ZEIT", DateTime.Now.ToString("HHmmss"));

                                        weTemp.Put("WE_NUMMER", Meldung.WENummer.PadLeft(weTemp.GetStr("WE_NUMMER").Length, '0'));
                                        // Unlike sales and vouchers, the goods-receipt date
                                        // arrives as YYYYMMDD: characters 1 to 4 are the year, 5
                                        // to 6 the month and 7 to 8 the day.
                                        weTemp.PutDatum("DATUM", new DateTime(Convert.ToInt32(Meldung.Datum.Substring(0, 4)), Convert.ToInt32(Meldung.Datum.Substring(4, 2)), Convert.ToInt32(Meldung.Datum.Substring(6, 2))));

                                        weTemp.Put("FILIALE", Meldung.Filiale);
                                        // The size is written with at least two digits, e.g. 5
                                        // becomes 05, regardless of the field width.
                                        weTemp.Put("GROESSE", String.Format("{0:D02}", Convert.ToInt32(Meldung.Groesse)));
                                        weTemp.Put("IARTNR", Meldung.IArtNr);
                                        weTemp.Put("KASSE", Meldung.Kasse);
                                        weTemp.Put("MENGE", Meldung.Menge);
                                        weTemp.Put("PERSNR", Meldung.PersNr);
                                        weTemp.Put("ZEIT", Meldung.Zeit);
                                        // A cancellation that arrives before its receipt line
                                        // creates the row already flagged.
                                        weTemp.Put("STORNIERT", Meldung.Storno);

                                        weTemp.SchreibeAZ();
                                        weTemp.unlock();
                                    }
                                    else
                                    {
                                        if (Meldung.Storno)
                                        {
                                            weTemp.HISLock();
                                            weTemp.Put("STORNIERT", true);
                                            weTemp.unlock();
                                        }
                                    }

                                    // Success is set before the refresh, and the refresh cannot
                                    // change it because startLiveStock handles its own failures.
                                    errorcode = Errorcode.ERR_NO_DB_ERROR;

                                    // Stock is refreshed only when something changes: a new row
                                    // that is not cancelled, or a cancellation of an existing row.
                                    // A new row that arrives cancelled and a repeat without
                                    // cancellation start nothing. The values come from the current
                                    // row, that is the new or the found one.
                                    if (bStartLiveStock == true && (
                                            (insert && Meldung.Storno == false) ||
                                            (insert == false && Meldung.Storno)))
                                    {
                                        startLiveStock(weTemp.GetStr("IARTNR"), weTemp.GetStr("FILIALE"), weTemp.GetInt("GROESSE"), true, "HisPOSXChangeMaster / bucheWE");
                                    }
                                }
                                else
                                {
                                    errorcode = Errorcode.ERR_FOPEN;
                                }

                                if (weTemp.isValid()) { weTemp.close(); }
                            }
                        }
                        else
                        {
                            // The WE number is not above WEINGBUCH, so the message counts as
                            // already booked.
                            errorcode = Errorcode.ERR_NO_DB_ERROR;
                        }
                    }
                    #endregion Verarbeiten Meldungen
                    else
                    {
                        errorcode = Errorcode.ERR_KASSE_NICHT_GEFUNDEN;
                    }
                }
                else
                {
                    errorcode = Errorcode.ERR_FOPEN;
                }

                if (belegB.isValid()) { belegB.close(); }
            }

            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Books one transfer line into WV_TEMP or flags an existing one as cancelled. Whether a
        /// message is new is tested by VorgangTyp; for any type other than the four listed nothing
        /// is written and the call reports ERR_NO_DB_ERROR.
        /// </summary>
        public static void bucheWVTemp(Meldung_WVTemp Meldung, out Antwort_Meldung Antwort)
        {
            Errorcode errorcode = Errorcode.ERR_NOT;
            string Vglstr;
            // Controls whether a changed row starts a stock refresh for both branches of the
            // transfer.
            bool bStartLiveStock = AI_Einstellungen.VirtuellBestandOnlineWV;
            bool VbAnforderungenInfo = AI_Einstellungen.VirtuellBestandAnforderungen;

            Antwort = new Antwort_Meldung();
            Antwort.Dateiname = Meldung.Dateiname;

            using (DBDatei belegB = new DBDatei("BELEGB"))
            {
                if (belegB.isValid())
                {
                    #region Kassendaten holen
                    bool bFindMandant = false;
                    belegB.top();
                    while (bFindMandant == false && belegB.eof() == false)
                    {
                        bFindMandant = (belegB.deleted() == false && belegB.GetStr("FILIALE") == Meldung.Kasse);
                        if (bFindMandant == false) { belegB.HISSkip(); }
                    }
                    #endregion Kassendaten holen

                    #region Verarbeiten Meldungen
                    if (bFindMandant)
                    {
                        bool bMeldVerarbeiten = false;
                        switch (Meldung.VorgangTyp)
                        {
                            case "WVV":
                                // WVV and WVA compare capture date and time as one string against
                                // KUMLDAT + KUMLZEIT, so both need the same fixed-width layout for
                                // text order to match time order.
                                bMeldVerarbeiten = (String.Compare(Meldung.ErfassungDatum + Meldung.ErfassungZeit, belegB.GetStr("KUMLDAT") + belegB.GetStr("KUMLZEIT")) > 0);
                                break;
                            case "WVA":
                                bMeldVerarbeiten = (String.Compare(Meldung.ErfassungDatum + Meldung.ErfassungZeit, belegB.GetStr("KUMLDAT") + belegB.GetStr("KUMLZEIT")) > 0);
                                break;
                            case "BAU":
                                // BAU and BEI compare the transfer number as an integer against
                                // WV_BUCH; an empty WVNummer makes Convert.ToInt32 throw.
                                bMeldVerarbeiten = (Convert.ToInt32(Meldung.WVNummer) > belegB.GetInt("WV_BUCH"));
                                break;
                            case "BEI":
                                bMeldVerarbeiten = (Convert.ToInt32(Meldung.WVNummer) > belegB.GetInt("WV_BUCH"));
                                break;
                        }

                        if (bMeldVerarbeiten)
                        {
                            using (DBDatei wvTemp = new DBDatei("WV_TEMP"))
                            {
                                if (wvTemp.isValid() && (wvTemp.select("WV_TEMP") == DBCode.__r4success))
                                {
                                    bool insert = false;
                                    // Key layout: till + transaction type + number, zero-padded
                                    // (all zeros when empty), + shift number padded with blanks +
                                    // article + size as sent. The size is written two-digit, so it
                                    // should arrive in that form to be found again.
                                    Vglstr = "";
                                    Vglstr += Meldung.Kasse;
                                    Vglstr += Meldung.VorgangTyp;
                                    if (Meldung.WVNummer != String.Empty)
                                    {
                                        Vglstr += Meldung.WVNummer.PadLeft(wvTemp.GetStr("WV_NUMMER").Length, '0');
                                    }
                                    else
                                    {
                                        Vglstr += new String('0', wvTemp.GetStr("WV_NUMMER").Length);
                                    }
                                    // The shift number is padded right with blanks to the
                                    // VERSCHI_NR width for the key, while the field itself is
                                    // written below as received.
                                    Vglstr += Meldung.VerschiebeNr.PadRight(wvTemp.GetStr("VERSCHI_NR").Length);
                                    Vglstr += Meldung.IArtNr;
                                    Vglstr += Meldung.Groesse;
                                    // Only when the full key is not found is a line appended;
                                    // otherwise only a cancellation is applied to the found row.
                                    if (wvTemp.HISSeek(Vglstr) != DBCode.__r4success)
                                    {
                                        insert = true;
                                        wvTemp.NeuAppend();
                                        wvTemp.HISLock();
                                        wvTemp.SetAutoAZ(false);

                                        wvTemp.Put("IMP_DATUM", DateTime.Now.ToString("yyyyMMdd"));
                                        wvTemp.Put("IMP_ZEIT", DateTime.Now.ToString("HHmmss"));

                                        wvTemp.Put("VORGANGTYP", Meldung.VorgangTyp);
                                        wvTemp.Put("KASSE", Meldung.Kasse);
                                        wvTemp.Put("FILIALE", Meldung.Filiale);
                                        wvTemp.Put("VONFIL", Meldung.VonFiliale);
                                        wvTemp.Put("ANFIL", Meldung.AnFiliale);
                                        // An empty number is padded to zeros here, the same as in
                                        // the key.
                                        wvTemp.Put("WV_NUMMER", Meldung.WVNummer.PadLeft(wvTemp.GetStr("WV_NUMMER").Length, '0'));
                                        wvTemp.Put("ART", Meldung.Art);
                                        wvTemp.Put("VERSCHI_NR", Meldung.VerschiebeNr);
                                        wvTemp.Put("ERFDAT", Meldung.ErfassungDatum);
                                        wvTemp.Put("ERFZEIT", Meldung.ErfassungZeit);
                                        wvTemp.Put("IARTNR", Meldung.IArtNr);
                                        wvTemp.Put("GROESSE", String.Format("{0:D02}", Convert.ToInt32(Meldung.Groesse)));
                                        wvTemp.Put("MENGE", Meldung.Menge);
                                        wvTemp.Put("PERSNR", Meldung.PersNr);
                                        wvTemp.Put("STORNIERT", Meldung.Storno);

                                        wvTemp.SchreibeAZ();
                                        wvTemp.unlock();
                                    }
                                    else
                                    {
                                        if (Meldung.Storno)
                                        {
                                            wvTemp.HISLock();
                                            wvTemp.Put("STORNIERT", true);
                                            wvTemp.unlock();
                                        }
                                    }

                                    errorcode = Errorcode.ERR_NO_DB_ERROR;

                                    if (bStartLiveStock == true && (
                                            (insert && Meldung.Storno == false) ||
                                            (insert == false && Meldung.Storno)))
                                    {
                                        // Same change rule as for goods receipts; a transfer
                                        // touches two branches, so the refresh runs for the
                                        // sending branch VONFIL and the receiving branch ANFIL.
                                        startLiveStock(wvTemp.GetStr("IARTNR"), wvTemp.GetStr("VONFIL"), wvTemp.GetInt("GROESSE"), true, "HisPOSXChangeMaster / bucheWV");
                                        startLiveStock(wvTemp.GetStr("IARTNR"), wvTemp.GetStr("ANFIL"), wvTemp.GetInt("GROESSE"), true, "HisPOSXChangeMaster / bucheWV");
                                    }
                                }
                                else
                                {
                                    errorcode = Errorcode.ERR_FOPEN;
                                }

                                if (wvTemp.isValid()) { wvTemp.close(); }
                            }
                        }
                        else
                        {
                            // The message is not newer than the mark for its type, or its type is
                            // not one of the four, so it counts as already booked.
                            errorcode = Errorcode.ERR_NO_DB_ERROR;
                        }
                    }
                    #endregion Verarbeiten Meldungen
                    else
                    {
                        errorcode = Errorcode.ERR_KASSE_NICHT_GEFUNDEN;
                    }
                }
                else
                {
                    errorcode = Errorcode.ERR_FOPEN;
                }

                if (belegB.isValid()) { belegB.close(); }
            }

            Antwort.errorcode = (int)errorcode;
            Antwort.resend = HisCloudLib.Basis.Antwort.getResend(errorcode);
        }
        /// <summary>
        /// Starts a live stock entry through DBCode.LiveStockStarteEintrag. Any exception is caught
        /// and written to the protocol, so a failed refresh does not abort the booking method that
        /// called it.
        /// </summary>
        private static void startLiveStock(string strIArtNr, string strFiliale, int iGGPos, bool bPruefen, string strAufrufInfo)
        {
            try
            {
                DBCode.LiveStockStarteEintrag(strIArtNr, strFiliale, iGGPos, bPruefen);
            }
            catch (Exception ex)
            {
                // The protocol line starts with strAufrufInfo, which names the calling booking,
                // followed by all arguments and the full exception text.
                DBCode.Write_Prot(String.Format("{0}\r\n:Problem bei Aufruf LiveStockStarteEintrag({1}, {2}, {3}, {4}): {5}",
                    strAufrufInfo, strIArtNr, strFiliale, iGGPos, bPruefen.ToString(), ex.ToString()));
            }
        }
    }
}
