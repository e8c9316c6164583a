/*
 * Serves the inter-process contract inside the hosting process. The single-instance service
 * attribute makes one IPCServer object answer every call, and since the class keeps no fields, no
 * state passes between calls. Stock queries load an article and read its branch stock array. DZV
 * order and shipping calls turn the request's positions into a position list, read a per-operation
 * switch from HisCloudConnectorWin.ini and route to either AI_VersandBestellungCS or
 * AI_VersandBestellungCS_DummySZ. POSXChange calls pass straight to AI_POSXChange. Most methods
 * turn exceptions into a return value, while the two stock methods and getDZVVersandpapiere let
 * exceptions propagate out of the method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MiroRo.DrareFen;
using HisCloudLib.Basis;

namespace MiroRo.IPC
{
    /// <summary>
    /// Die Serverimplementation des IIS Contractes.
    /// Diese läuft immer im gleichen Prozess des Startservers
    /// </summary>
    [System.ServiceModel.ServiceBehaviorAttribute(
       InstanceContextMode=System.ServiceModel.InstanceContextMode.Single
       )]
    public class IPCServer: IPCContract
    {
        /// <summary>
        /// getDVZBestand holt einzelnen Artikelbestand einer Filiale für einen Artikel und Größe
        /// </summary>
        /// <param name="filiale"></param>
        /// <param name="iartnr"></param>
        /// <param name="groesse"></param>
        /// <returns></returns>
        public int getDVZBestand(string filiale, string iartnr, int groesse)
        {
            Artikel.AI_Artikel oArtikel;

            oArtikel = new Artikel.AI_Artikel();
            oArtikel.loadWithIArtNr(iartnr);
            // getBestAll returns one stock value per size, with index 0 holding size 1, so groesse
            // is 1-based: groesse 3 reads element [2]. A groesse of 0 or above the array length
            // throws IndexOutOfRangeException, which is not caught here.
            return oArtikel.getBestAll(filiale)[groesse - 1];
        }

        /// <summary>
        /// getDVZBestände holt alle Artikelbestände einer Filiale für einen Art
        /// </summary>
        /// <param name="filiale"></param>
        /// <param name="iartnr"></param>
        /// <returns></returns>
        public int[] getDVZBestände(string filiale, string iartnr)
        {
            Artikel.AI_Artikel oArtikel;

            oArtikel = new Artikel.AI_Artikel();
            oArtikel.loadWithIArtNr(iartnr);
            // Returns the whole per-size array from getBestAll, the same result getDVZBestand
            // indexes into, so element i holds the stock of size i+1.
            return oArtikel.getBestAll(filiale);
        }

        /// <summary>
        /// getDZVVersandDetails() Holt Details zu einem Versand in einem DZV-Objekte
        /// </summary>
        /// <param name="iRechNr"></param>
        /// <returns></returns>
        public HisCloudLib.Versand.DZVVersandPapiere getDZVVersandpapiere(int iRechNr)
        {
            HisCloudLib.Versand.DZVVersandPapiere oDZVVersandPapiere;

            oDZVVersandPapiere = new HisCloudLib.Versand.DZVVersandPapiere();

            // The invoice number is zero-padded to AI_VersandBestellung.LenRechNr digits. The
            // inner Format builds a pattern such as "{0:D06}" when LenRechNr is 6, and the outer
            // Format then turns 4711 into "004711". The same padding is repeated in
            // setDZVStorniereRechnung and setDZVVersandBestaetigungRechnung.
            AI_VersandBestellungCS.DZVholeDokumente(
                String.Format(String.Format("{{0:D0{0}}}", AI_VersandBestellung.LenRechNr), iRechNr),
                out oDZVVersandPapiere.m_strPDFRechnung,
                out oDZVVersandPapiere.m_strPDFLabel,
                out oDZVVersandPapiere.m_strFormatRechnung, out oDZVVersandPapiere.m_strFormatLabel);
            // Success needs both an invoice PDF and a label PDF; having only one of them still
            // yields m_bOK false.
            oDZVVersandPapiere.m_bOK = ((oDZVVersandPapiere.m_strPDFRechnung.Length > 0) && ((oDZVVersandPapiere.m_strPDFLabel.Length > 0)));
            if (!oDZVVersandPapiere.m_bOK)
            {
                // On failure, empty documents are replaced with null, so the caller gets null for
                // a missing document. A non-empty document is kept even when the other one is
                // missing.
                if (oDZVVersandPapiere.m_strPDFRechnung == String.Empty) oDZVVersandPapiere.m_strPDFRechnung = null;
                if (oDZVVersandPapiere.m_strPDFLabel == String.Empty) oDZVVersandPapiere.m_strPDFLabel = null;
            }

            return oDZVVersandPapiere;
        }

        /// <summary>
        /// setDZVStorniereRechnung() Storniert die eine Versendungsrechnung im ERP und die Finanzrechnung für den Kunden wenn schon vorhanden.
        /// </summary>
        /// <param name="iRechNr">Die Rechnungsnummer</param>
        /// <returns></returns>
        public bool setDZVStorniereRechnung(int iRechNr)
        {
            try
            {
                // Any exception, whether from the number formatting or from the cancellation
                // itself, is reported as false. False therefore does not distinguish a refused
                // cancellation from an error.
                return AI_VersandBestellungCS.DZVstorniereRechnung(String.Format(String.Format("{{0:D0{0}}}", AI_VersandBestellung.LenRechNr), iRechNr), true, true);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// setDZVVersandBestaetigungRechnung() Bestätigt die Versendung der Waren im DZV. Sobald die Bestätigung gesendet wurde, 
        /// darf zu dieser Rechnung nichts mehr verändert, gelöscht oder storniert werden!
        /// </summary>
        /// <param name="iRechNr">Die Rechnungsnummer</param>
        /// <returns>true/false bei Erfolg/Misserfolg</returns>
        public bool setDZVVersandBestaetigungRechnung(int iRechNr)
        {
            try
            {
                // Uses the same invoice number padding as getDZVVersandpapiere, and exceptions
                // likewise become false.
                return AI_VersandBestellungCS.DZVbestaetigeVersand(String.Format(String.Format("{{0:D0{0}}}", AI_VersandBestellung.LenRechNr), iRechNr));
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// DZVablehnenPos() Lehnt die Positionen der im ERP angelegten Bestellung ab,
        /// für die keine weitere Bearbeitung erfolgen kann.
        /// 
        /// iBestellNr muss im HIS schon vorhanden sein!
        /// </summary>
        /// <param name="oAnfrageBestellungAblehnen"></param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungAblehnen(HisCloudLib.DZV.AnfrageBestellungAblehnen oAnfrageBestellungAblehnen)
        {
            try
            {
                System.Collections.Generic.SortedList<int, int> slAblehnenPos;
                string strUser;

                // Diese Artikel zur weiteren Bearbeitung ablehnen
                slAblehnenPos = new SortedList<int,int>();
                // Only positions whose actual quantity is below the target quantity are rejected,
                // keyed by position number with the actual quantity as value. For example,
                // position 3 with soll 2 and ist 1 becomes entry (3, 1), while position 4 with
                // soll 2 and ist 2 is skipped. A position number appearing twice makes
                // SortedList.Add throw, which the catch turns into NOTOK_GENERIC.
                foreach (HisCloudLib.DZV.StornoPosition oPos in oAnfrageBestellungAblehnen.positionen)
                    if (oPos.mengeist < oPos.mengesoll) slAblehnenPos.Add(oPos.position, oPos.mengeist);
                // The ini file is HisCloudConnectorWin.ini inside the directory returned by
                // TaldeVik.DBCode.GetUSER(). This class reads it again on every call.
                strUser = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
                // 0 is passed as the default. Any non-zero value under section
                // AI_VersandBestellungCS_DummySZ, key DZVablehnenPos, routes the rejection to
                // AI_VersandBestellungCS_DummySZ; otherwise AI_VersandBestellungCS handles it.
                if (MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVablehnenPos", 0, strUser) != 0)
                {
                    // The DummySZ variant takes one more boolean argument than the
                    // AI_VersandBestellungCS call below.
                    return AI_VersandBestellungCS_DummySZ.DZVablehnenPos(oAnfrageBestellungAblehnen.bestellnummer, slAblehnenPos, true, true);
                }
                return AI_VersandBestellungCS.DZVablehnenPos(oAnfrageBestellungAblehnen.bestellnummer, slAblehnenPos, true);
            }
            catch (Exception)
            {
                return Errorcode.NOTOK_GENERIC;
            }
        }
        
        /// <summary>
        /// DZVannehmenPos() Akzeptiert die im HIS angelegte Bestellung.
        /// Nur Positionen, deren Ist-Menge der Soll-Menge entspricht, werden angenommen.
        /// </summary>
        /// <param name="oAnfrageBestellungAnnehmen"></param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungAnnehmen(HisCloudLib.DZV.AnfrageBestellungAnnehmen oAnfrageBestellungAnnehmen)
        {
            try
            {
                System.Collections.Generic.SortedList<int, int> slAnnehmenPos;
                string strUser;

                // Diese Artikel zur weiteren Bearbeitung zusenden
                slAnnehmenPos = new SortedList<int,int>();
                foreach (HisCloudLib.DZV.AnnahmePosition oPos in oAnfrageBestellungAnnehmen.positionen)
                {
                    // Acceptance mirrors rejection: only positions whose actual quantity equals
                    // the target quantity are passed on. For example, soll 2 with ist 2 becomes
                    // entry (position, 2), while soll 2 with ist 1 is left out. A duplicate
                    // position number throws in Add and ends as NOTOK_GENERIC.
                    if (oPos.mengeist == oPos.mengesoll) slAnnehmenPos.Add(oPos.position, oPos.mengeist);
                }
                strUser = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
                // The switch key here is DZVannehmenPos, separate from the rejection switch.
                if (MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVannehmenPos", 0, strUser) != 0)
                {
                    return AI_VersandBestellungCS_DummySZ.DZVannehmenPos(oAnfrageBestellungAnnehmen.bestellnummer, slAnnehmenPos);
                }
                return AI_VersandBestellungCS.DZVannehmenPos(oAnfrageBestellungAnnehmen.bestellnummer, slAnnehmenPos);
            }
            catch (Exception)
            {
                return Errorcode.NOTOK_GENERIC;
            }
        }

        /// <summary>
        /// DZVstornierenPos() Storniert die im ERP angelegte Bestellung 
        ///               aus verschiedenen Gründen komplett,
        /// 
        /// iBestellNr muss im HIS schon vorhanden sein!
        /// </summary>
        /// <param name="oAnfrageBestellungStornieren"></param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungStornieren(HisCloudLib.DZV.AnfrageBestellungStornieren oAnfrageBestellungStornieren)
        {
            try
            {
                System.Collections.Generic.SortedList<int, int> slStornierenPos;
                string strUser;

                // Diese Artikel stornieren
                slStornierenPos = new SortedList<int,int>();
                // Cancellation filters positions exactly like setDZVHisBestellungAblehnen, taking
                // only those whose ist is below soll.
                foreach (HisCloudLib.DZV.StornoPosition oPos in oAnfrageBestellungStornieren.positionen)
                    if (oPos.mengeist < oPos.mengesoll) slStornierenPos.Add(oPos.position, oPos.mengeist);
                strUser = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
                // This reads the DZVablehnenPos key and calls DZVablehnenPos on both targets.
                // Cancellation therefore follows the rejection switch and shares its processing;
                // the two methods differ only in the request type they read positions and order
                // number from.
                if (MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVablehnenPos", 0, strUser) != 0)
                {
                    return AI_VersandBestellungCS_DummySZ.DZVablehnenPos(oAnfrageBestellungStornieren.bestellnummer, slStornierenPos, true, true);
                }
                return AI_VersandBestellungCS.DZVablehnenPos(oAnfrageBestellungStornieren.bestellnummer, slStornierenPos, true);
            }
            catch (Exception)
            {
                return Errorcode.NOTOK_GENERIC;
            }
        }

        /// <summary>
        /// DZVbestätigeVersandPos() Bestätigt den Versand der zum Versand bereiten Bestellposition.
        /// 
        /// iBestellNr muss im HIS schon vorhanden sein!
        /// 
        /// eine DHL-Versandmarke mit eventuell einen Retourenlabel sollte in den 
        /// Auftragsinformationen vorhanden sein und kann abgerufen werden
        /// </summary>
        /// <param name="oAnfrageBestellungBestaetigen"></param>
        /// <returns>Errorcode</returns>
        public Errorcode setDZVHisBestellungVersandBestaetigen(HisCloudLib.DZV.AnfrageBestellungBestätigen oAnfrageBestellungBestaetigen)
        {
            try
            {
                System.Collections.Generic.List<int> liBestaetigePos;
                string strUser;

                // Diese Artikel als versendet bestätigen
                liBestaetigePos = new System.Collections.Generic.List<int>();
                foreach (HisCloudLib.DZV.AnnahmePosition oPos in oAnfrageBestellungBestaetigen.positionen)
                {
                    // Confirmation passes only position numbers, not quantities, and only for
                    // positions whose ist equals soll. A List is used, so a repeated position
                    // number is passed on twice instead of throwing as in the SortedList methods.
                    if (oPos.mengeist == oPos.mengesoll) liBestaetigePos.Add(oPos.position);
                }

                strUser = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
                // The switch key here is DZVbestaetigeVersandPos.
                if (MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVbestaetigeVersandPos", 0, strUser) != 0)
                {
                    return AI_VersandBestellungCS_DummySZ.DZVbestaetigeVersandPos(oAnfrageBestellungBestaetigen.bestellnummer, liBestaetigePos);
                }
                return AI_VersandBestellungCS.DZVbestaetigeVersandPos(oAnfrageBestellungBestaetigen.bestellnummer, liBestaetigePos);
            }
            catch (Exception)
            {
                return Errorcode.NOTOK_GENERIC;
            }
        }
        
        /// <summary>
        /// DZVholeDokumente() Dokumente zum Versand der zum Artikelversand 
        /// bereiten Bestellung (Auftrag/Rechnung/Versandmarke) als JPG abholen
        /// </summary>
        /// <param name="oAnfrageDokumente"></param>
        /// <returns></returns>
        public HisCloudLib.Versand.DZVVersandPapiere DZVHisBestellungHoleDokumente(HisCloudLib.DZV.AnfrageDokumente oAnfrageDokumente)
        {
            HisCloudLib.Versand.DZVVersandPapiere oDZVVersandPapiere;
            string strUser;

            oDZVVersandPapiere = new HisCloudLib.Versand.DZVVersandPapiere();

            try
            {
                Int64 iBestNr;

                strUser = System.IO.Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnectorWin.ini");
                // The document id must parse as a 64-bit integer order number. If it does not, no
                // document source is called and the freshly constructed DZVVersandPapiere is
                // returned unchanged.
                if (Int64.TryParse(oAnfrageDokumente.id, out iBestNr))
                {
                    // The DZVholeDokumente switch chooses the source. Besides invoice and label,
                    // this call also fills the delivery note and its format.
                    if (MiroRoNET.GetIni("AI_VersandBestellungCS_DummySZ", "DZVholeDokumente", 0, strUser) != 0)
                    {
                        // The DummySZ result counts as success when it equals Errorcode.ErrNone,
                        // whereas the AI_VersandBestellungCS result below is compared with
                        // Errorcode.ER_FEHLER_KEIN.
                        oDZVVersandPapiere.m_bOK = AI_VersandBestellungCS_DummySZ.DZVholeDokumente(
                            iBestNr,
                            out oDZVVersandPapiere.m_strPDFLieferschein,
                            out oDZVVersandPapiere.m_strPDFRechnung,
                            out oDZVVersandPapiere.m_strPDFLabel,
                            out oDZVVersandPapiere.m_strFormatLieferschein, out oDZVVersandPapiere.m_strFormatRechnung, out oDZVVersandPapiere.m_strFormatLabel) == Errorcode.ErrNone;
                    }
                    else
                    {
                        oDZVVersandPapiere.m_bOK = AI_VersandBestellungCS.DZVholeDokumente(
                            iBestNr,
                            out oDZVVersandPapiere.m_strPDFLieferschein,
                            out oDZVVersandPapiere.m_strPDFRechnung,
                            out oDZVVersandPapiere.m_strPDFLabel,
                            out oDZVVersandPapiere.m_strFormatLieferschein, out oDZVVersandPapiere.m_strFormatRechnung, out oDZVVersandPapiere.m_strFormatLabel) == Errorcode.ER_FEHLER_KEIN;
                    }
                    // After the call, success also requires a non-empty invoice and label; the
                    // delivery note may be empty. Unlike getDZVVersandpapiere, empty strings are
                    // left as they are rather than replaced by null.
                    oDZVVersandPapiere.m_bOK = (oDZVVersandPapiere.m_bOK && (oDZVVersandPapiere.m_strPDFRechnung.Length > 0) && (oDZVVersandPapiere.m_strPDFLabel.Length > 0));
                }
            }
            catch (Exception exDBC)
            {
                if ((exDBC.Data != null) && (exDBC.Data.Count > 0))
                {
                    try
                    {
                        Errorcode e = (Errorcode)exDBC.Data[0];
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // Exceptions from parsing or from either document source are caught above, so the
            // method returns this object rather than throwing, and the caller has to check m_bOK.
            return oDZVVersandPapiere;
        }

        /// <summary>
        /// POSXChange_holeBestand() Holt im POSXChange-Object einen Artikel und liefert den Bestand zurück
        /// </summary>
        /// <param name="Abfrage"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Abfrage_Bestand POSXChange_holeBestand(HisCloudLib.POSXChange.Abfrage_Bestand Abfrage)
        {
            // The answer object is created before the call, so if holeBestand throws before
            // writing its out parameter, the caller gets this empty object. The exception is
            // swallowed without setting an error code, unlike in the buche methods.
            HisCloudLib.POSXChange.Antwort_Abfrage_Bestand oAnwort = new HisCloudLib.POSXChange.Antwort_Abfrage_Bestand();

            try
            {
                POSXChange.AI_POSXChange.holeBestand(Abfrage, out oAnwort);
            }
            catch (Exception)
            {
            }
            return oAnwort;
        }

        /// <summary>
        /// POSXChange_holeGutscheinBuchungen() Holt im POSXChange-Object die Gutscheinbuchungen
        /// </summary>
        /// <param name="Abfrage"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Abfrage_GutscheinBuchungen POSXChange_holeGutscheinBuchungen(HisCloudLib.POSXChange.Abfrage_GutscheinBuchungen Abfrage)
        {
            // Same pattern as POSXChange_holeBestand: errors are swallowed silently, and the
            // caller receives whatever answer object oAnwort holds at that point.
            HisCloudLib.POSXChange.Antwort_Abfrage_GutscheinBuchungen oAnwort = new HisCloudLib.POSXChange.Antwort_Abfrage_GutscheinBuchungen();

            try
            {
                POSXChange.AI_POSXChange.holeGutscheinBuchungen(Abfrage, out oAnwort);
            }
            catch (Exception)
            {
            }
            return oAnwort;
        }

        /// <summary>
        /// POSXChange_bucheVERKTEMP() POSXChange-Object bucht VERKTEMP-Sätze
        /// </summary>
        /// <param name="Meldung"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheVERKTEMP(HisCloudLib.POSXChange.Meldung_VerkTemp Meldung)
        {
            // Created up front so an answer exists even if bucheVERKTEMP throws before assigning
            // its out parameter.
            HisCloudLib.POSXChange.Antwort_Meldung oAnwort = new HisCloudLib.POSXChange.Antwort_Meldung();

            try
            {
                POSXChange.AI_POSXChange.bucheVERKTEMP(Meldung, out oAnwort);
            }
            catch (Exception)
            {
                // On any exception, the answer carries ERR_UNBEKANNTER_FEHLER together with the
                // resend value that Antwort.getResend derives for that code. It is set on
                // whichever object oAnwort refers to when the exception occurs.
                oAnwort.errorcode = (int)Errorcode.ERR_UNBEKANNTER_FEHLER;
                oAnwort.resend = HisCloudLib.Basis.Antwort.getResend(Errorcode.ERR_UNBEKANNTER_FEHLER);
            }
            return oAnwort;
        }

        /// <summary>
        /// POSXChange_bucheGUTSTEMP() POSXChange-Object bucht GUTSTEMP-Sätze
        /// </summary>
        /// <param name="Meldung"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheGUTSTEMP(HisCloudLib.POSXChange.Meldung_GutsTemp Meldung)
        {
            HisCloudLib.POSXChange.Antwort_Meldung oAnwort = new HisCloudLib.POSXChange.Antwort_Meldung();

            try
            {
                POSXChange.AI_POSXChange.bucheGUTSTEMP(Meldung, out oAnwort);
            }
            catch (Exception)
            {
                // Same error marking as in POSXChange_bucheVERKTEMP, applied to the GUTSTEMP
                // answer.
                oAnwort.errorcode = (int)Errorcode.ERR_UNBEKANNTER_FEHLER;
                oAnwort.resend = HisCloudLib.Basis.Antwort.getResend(Errorcode.ERR_UNBEKANNTER_FEHLER);
            }
            return oAnwort;
        }

        /// <summary>
        /// POSXChange_bucheWETemp() POSXChange-Object bucht WETEMP-Sätze
        /// </summary>
        /// <param name="Meldung"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheWETemp(HisCloudLib.POSXChange.Meldung_WETemp Meldung)
        {
            HisCloudLib.POSXChange.Antwort_Meldung oAnwort = new HisCloudLib.POSXChange.Antwort_Meldung();

            try
            {
                POSXChange.AI_POSXChange.bucheWETemp(Meldung, out oAnwort);
            }
            catch (Exception)
            {
                // Same error marking as in POSXChange_bucheVERKTEMP, applied to the WETemp answer.
                oAnwort.errorcode = (int)Errorcode.ERR_UNBEKANNTER_FEHLER;
                oAnwort.resend = HisCloudLib.Basis.Antwort.getResend(Errorcode.ERR_UNBEKANNTER_FEHLER);
            }
            return oAnwort;
        }

        /// <summary>
        /// POSXChange_bucheWVTemp() POSXChange-Object bucht WVTEMP-Sätze
        /// </summary>
        /// <param name="Meldung"></param>
        /// <returns></returns>
        public HisCloudLib.POSXChange.Antwort_Meldung POSXChange_bucheWVTemp(HisCloudLib.POSXChange.Meldung_WVTemp Meldung)
        {
            HisCloudLib.POSXChange.Antwort_Meldung oAnwort = new HisCloudLib.POSXChange.Antwort_Meldung();

            try
            {
                POSXChange.AI_POSXChange.bucheWVTemp(Meldung, out oAnwort);
            }
            catch (Exception)
            {
                // Same error marking as in POSXChange_bucheVERKTEMP, applied to the WVTemp answer.
                oAnwort.errorcode = (int)Errorcode.ERR_UNBEKANNTER_FEHLER;
                oAnwort.resend = HisCloudLib.Basis.Antwort.getResend(Errorcode.ERR_UNBEKANNTER_FEHLER);
            }
            return oAnwort;
        }
    }
}
