/*
 * Creates percentage discount records and books their redemptions in two TaldeVik database files,
 * PROZGUTK with one record per discount position and PROZGUTP with one record per redemption.
 * schreibeKunden gets an action ID from HoleNaechsteAktionsID, takes one reference number per
 * customer from HoleNaechsteNr, and calls schreibeEinzelPosition once for each percentage.
 * CouponEinloesungKasse later finds a position by mandant, reference number and position, updates
 * its status and counter, and appends a redemption record. The lookups and the PROZGUTK writes
 * share one handle, so each of them selects its index tag first. Results come back as int codes: 1
 * for success, 0 or a negative value for the check that stopped the call.
 */
using System;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.ProzNachlass
{
    /// <summary>
    /// Keeps both file handles for the object's lifetime: the constructor opens them, and
    /// Dispose(true) closes them and then disposes them.
    /// </summary>
    public class AI_ProzNachlass : AI_Modell
    {
        #region Attributes
        /// <summary>
        /// Discount position file, shared by the number lookups (tags PROZGUTK and PROZGUID) and by
        /// both write methods.
        /// </summary>
        protected TaldeVik.DBDatei m_PROZGUTK = null;
        /// <summary>
        /// Redemption file, written only by CouponEinloesungKasse.
        /// </summary>
        protected TaldeVik.DBDatei m_PROZGUTP = null;
        #endregion

        #region AI_ProzNachlass()
        public AI_ProzNachlass()
        {
            // The result of openDateien is discarded, so construction succeeds even when a file is
            // not valid.
            openDateien();
        }

        ~AI_ProzNachlass()
        {
            // With disposing false, only the disposed flag is set; the file handles are neither
            // closed nor disposed on this path.
            Dispose(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    // Files are closed before their handles are disposed.
                    closeDateien();

                    if (this.m_PROZGUTK != null)
                        this.m_PROZGUTK.Dispose();
                    if (this.m_PROZGUTP != null)
                        this.m_PROZGUTP.Dispose();
                }
                m_bDisposed = true;
            }
        }

        public override void closeDateien()
        {
            if (this.m_PROZGUTK != null && this.m_PROZGUTK.isValid())
                this.m_PROZGUTK.close();
            if (this.m_PROZGUTP != null && this.m_PROZGUTP.isValid())
                this.m_PROZGUTP.close();
        }
        #endregion

        #region private int openDateien()
        /// <summary>
        /// Creates each handle only while it is still null, so a repeated call keeps the existing
        /// handles. Returns 1 when both files are valid and 0 as soon as one of them is not.
        /// </summary>
        private int openDateien()
        {
            // Dateien allozieren
            if (this.m_PROZGUTK == null) this.m_PROZGUTK = new TaldeVik.DBDatei("PROZGUTK");
            if (this.m_PROZGUTP == null) this.m_PROZGUTP = new TaldeVik.DBDatei("PROZGUTP");

            // Dateien öffnen
            if (this.m_PROZGUTK.isValid() == false) return 0;
            if (this.m_PROZGUTP.isValid() == false) return 0;

            return 1;
        }
        #endregion


        #region public int HoleNaechsteNr(string strMandant, string strFiliale, out string strRefNr)
        /// <summary>
        /// Computes, without writing anything, the next reference number for a branch: 3 branch
        /// digits followed by a 7-digit counter. Returns -100 when the tag cannot be selected, 0
        /// when the predecessor's REF_NR is not 10 characters long, and otherwise 1.
        /// </summary>
        public int HoleNaechsteNr(string strMandant, string strFiliale, out string strRefNr)
        {
            int iRetVal = 1;
            strRefNr = "";

            if (this.m_PROZGUTK.select("PROZGUTK") != TaldeVik.DBDatei.SUCCESS)
            {
                return -100;
            }
            
            // The probe is the mandant as passed, followed by the branch padded to 3 digits and
            // filled with 9s up to the REF_NR field length, so it sorts after every number of that
            // branch. For example, mandant "01", branch "12" and a 10-character field give "01" +
            // "0129999999".
            string strFil = $"{Convert.ToInt32(strFiliale):D03}";
            for (int i = 0; i < m_PROZGUTK.GetFeldLen("REF_NR") - 3; i++)
            {
                strFil += $"{9}";
            }

            string strField = $"{strMandant}{strFil}";

            int iSeek = m_PROZGUTK.HISSeek(strField);
            // Only an after or end-of-file seek result is handled here; any other result leaves
            // strRefNr empty and returns 1.
            if (iSeek == TaldeVik.DBCode.__r4after || iSeek == TaldeVik.DBCode.__r4eof)
            {
                // Gibt es keinen Vorgänger
                if (m_PROZGUTK.HISSkip(-1) == TaldeVik.DBCode.__r4bof)
                {
                    // With no record before the probe, the branch starts at counter 1; for
                    // example, branch "12" gives "0120000001".
                    strRefNr = $"{Convert.ToInt32(strFiliale):D03}{1:D07}";
                    return iRetVal;
                }
                else
                {
                    // Zeiger auf vorhanden Satz steht >auf1, also .bof() nicht Erreicht
                    // Vorhandenen Datensatz zurückschreiben, und dabei Mandantentest

                    //keine Filiolaentest der Firmenposition, solange alle Filialen diese Firmenposition nutzen
                    //Kunden sind zentral, also Nr. Soll Filialübergreieif vergeben werden.

                    if (strMandant != m_PROZGUTK.GetTrim("MANDANT"))       //Mandant ungleich,dann reftungprüfen bzw. neu machen
                    {
                        // The predecessor carries a different mandant, so numbering restarts at
                        // counter 1 for the requested branch.
                        strRefNr = $"{Convert.ToInt32(strFiliale):D03}{1:D07}";
                    }
                    else
                    {
                        // The counter is read from the predecessor's digits after the first three,
                        // whatever branch prefix they carry, and the requested branch is put in
                        // front. For example, "0120000041" for branch 12 yields "0120000042". A
                        // counter of 9999999 becomes 10000000, which D07 does not cut, so the
                        // result is 11 characters long.
                        string strNr = m_PROZGUTK.GetTrim("REF_NR");
                        if (strNr.Length == 10)
                        {
                            int iZaehler = Convert.ToInt32(strNr.Substring(3));
                            iZaehler++;
                            strRefNr = $"{ Convert.ToInt32(strFiliale):D03}{iZaehler:D07}";
                            return iRetVal;
                        }
                        else
                            return 0;
                    }
                }
            }

            return iRetVal;
        }
        #endregion

        #region public int HoleNaechsteAktionsID(string strMandant, string strFiliale, out string strID)
        /// <summary>
        /// Runs the same search as HoleNaechsteNr, but under the PROZGUID tag and on ID_AKTION.
        /// Action IDs therefore count separately from reference numbers, with the same
        /// branch-plus-counter format and the same return codes.
        /// </summary>
        public int HoleNaechsteAktionsID(string strMandant, string strFiliale, out string strID)
        {
            int iRetVal = 1;
            strID = "";

            if (this.m_PROZGUTK.select("PROZGUID") != TaldeVik.DBDatei.SUCCESS)
            {
                return -100;
            }
            
            string strFil = $"{Convert.ToInt32(strFiliale):D03}";
            for (int i = 0; i < m_PROZGUTK.GetFeldLen("ID_AKTION") - 3; i++)
            {
                strFil += $"{9}";
            }

            string strField = $"{strMandant}{strFil}";

            int iSeek = m_PROZGUTK.HISSeek(strField);
            if (iSeek == TaldeVik.DBCode.__r4after || iSeek == TaldeVik.DBCode.__r4eof)
            {
                // Gibt es keinen Vorgänger
                if (m_PROZGUTK.HISSkip(-1) == TaldeVik.DBCode.__r4bof)
                {
                    strID = $"{Convert.ToInt32(strFiliale):D03}{1:D07}";
                    return iRetVal;
                }
                else
                {
                    // Zeiger auf vorhanden Satz steht >auf1, also .bof() nicht Erreicht
                    // Vorhandenen Datensatz zurückschreiben, und dabei Mandantentest

                    //keine Filiolaentest der Firmenposition, solange alle Filialen diese Firmenposition nutzen
                    //Kunden sind zentral, also Nr. Soll Filialübergreieif vergeben werden.

                    if (strMandant != m_PROZGUTK.GetTrim("MANDANT"))       //Mandant ungleich,dann reftungprüfen bzw. neu machen
                    {
                        strID = $"{Convert.ToInt32(strFiliale):D03}{1:D07}";
                    }
                    else
                    {
                        string strNr = m_PROZGUTK.GetTrim("ID_AKTION");
                        if (strNr.Length == 10)
                        {
                            int iZaehler = Convert.ToInt32(strNr.Substring(3));
                            iZaehler++;
                            strID = $"{ Convert.ToInt32(strFiliale):D03}{iZaehler:D07}";
                            return iRetVal;
                        }
                        else
                            return 0;
                    }
                }
            }

            return iRetVal;
        }
        #endregion

        #region public int schreibeKunden(string strMandant, string strFiliale, string strIDAktion, string strAktionTxt, string[] aKunden, string strPersonalNr
        //     , string strGueltigAb, string strGueltigBis, bool bMehrfach, bool bEinzelposition, bool bReduzierungHIS, bool bReduzierungKasse, double dMinUmsatz, double dMaxUmsatz, int iVKArt, int iReduziergrund
        //     , double[] aProzent, out int iSatzZaehler)
        public int schreibeKunden(string strMandant, string strFiliale, string strIDAktion, string strAktionTxt, string[] aKunden, string strPersonalNr
             , string strGueltigAb, string strGueltigBis, bool bMehrfach, bool bEinzelposition, bool bReduzierungHIS, bool bReduzierungKasse, double dMinUmsatz, double dMaxUmsatz, int iVKArt, int iReduziergrund
             , double[] aProzent, out int iSatzZaehler)
        {
            // Writes one PROZGUTK record for each customer and percentage, all under one action
            // ID. Returns 0 for an empty percentage list, -1 for a rejected action ID, or the
            // first non-1 code from schreibeEinzelPosition; iSatzZaehler counts the records
            // written up to that point. For example, 2 customers and 3 percentages write 6 records
            // under two reference numbers, each with positions 1 to 3.
            int iRetVal = 1;
            string strRefNr = "";
            
            int iPosition = 1;
            iSatzZaehler = 0;

            if (aProzent.Length < 1)
                return 0;

            //Prüfen ob Aktionsnummer schon vorhanden
            string strTestNr = "";
            // An ID shorter than 10 characters is replaced by the next free one. A full-length ID
            // is accepted only if it equals the ID HoleNaechsteAktionsID would issue now;
            // otherwise the method returns -1. The lookup's own return code is not checked on
            // either path.
            if (strIDAktion.Length < 10)
            {
                HoleNaechsteAktionsID(strMandant, strFiliale, out strIDAktion);
            }
            else        //Prüfen ob aktuelle Nr. der Server-Nummer entspricht(schon vorhanden)
            {
                HoleNaechsteAktionsID(strMandant, strFiliale, out strTestNr);
                if (strIDAktion != strTestNr)
                {
                    return -1;
                }
            }
            
            if(aKunden.Length >= 1)
            {
                foreach (string strKunde in aKunden)
                {
                    // Each customer gets its own reference number. A failed lookup leaves the
                    // number empty, and schreibeEinzelPosition then rejects it with -20 at its
                    // length check.
                    HoleNaechsteNr(strMandant, strFiliale, out strRefNr);

                    // Positions restart at 1 for each reference number.
                    iPosition = 1;
                    foreach (double dProz in aProzent)
                    {
                        iRetVal = schreibeEinzelPosition(strMandant, strFiliale, strRefNr, iPosition++,
                                                         strIDAktion, strAktionTxt, strKunde, strPersonalNr,
                                                         strGueltigAb, strGueltigBis, bMehrfach, bEinzelposition, 
                                                         bReduzierungHIS, bReduzierungKasse, dMinUmsatz, dMaxUmsatz,
                                                         iVKArt, iReduziergrund, dProz);
                        if (iRetVal != 1)
                            return iRetVal;

                        iSatzZaehler++;
                    }
                }
            }
            else
            {
                // Without customers, one set of positions is written under a single reference
                // number with an empty customer number.
                HoleNaechsteNr(strMandant, strFiliale, out strRefNr);

                iPosition = 1;
                foreach (double dProz in aProzent)
                {
                    iRetVal = schreibeEinzelPosition(strMandant, strFiliale, strRefNr, iPosition++,
                                                     strIDAktion, strAktionTxt, "", strPersonalNr,
                                                     strGueltigAb, strGueltigBis, bMehrfach, bEinzelposition,
                                                     bReduzierungHIS, bReduzierungKasse, dMinUmsatz, dMaxUmsatz,
                                                     iVKArt, iReduziergrund, dProz);
                    if (iRetVal != 1)
                        return iRetVal;

                    iSatzZaehler++;
                }
            }
            
            return 1;
        }
        #endregion

        #region public int schreibeEinzelPosition(string strMandant, string strFiliale, string strRefNr, int iPosition, string strIDAktion, string strAktionTxt, string strKundenNr, string strPersonalNr
        //    , string strGueltigAb, string strGueltigBis, bool bMehrfach, bool bEinzelposition, bool bReduzierungHIS, bool bReduzierungKasse, double dMinUmsatz, double dMaxUmsatz, int iVKArt, int iReduziergrund
        //    , double dProzentwert)
        public int schreibeEinzelPosition(string strMandant, string strFiliale, string strRefNr, int iPosition, string strIDAktion, string strAktionTxt, string strKundenNr, string strPersonalNr
            , string strGueltigAb, string strGueltigBis, bool bMehrfach, bool bEinzelposition, bool bReduzierungHIS, bool bReduzierungKasse, double dMinUmsatz, double dMaxUmsatz, int iVKArt, int iReduziergrund
            , double dProzentwert)
        {
            // Appends one PROZGUTK record and fills it. Before any field is written, the checks
            // run in order and return -10 (tag select failed), -20 (reference number not 10
            // characters), -30 (position below 1) and -40 (append failed). The select is needed
            // because the shared handle may still be on the PROZGUID tag after an ID lookup.
            int iRetVal = 1;

            if (this.m_PROZGUTK.select("PROZGUTK") != TaldeVik.DBDatei.SUCCESS)
                return -10;

            if (strRefNr.Length != 10)
                return -20;

            if (iPosition < 1)
                return -30;

            // Customer and staff numbers are converted before the append, so a non-numeric value
            // throws without leaving a record behind.
            string strKundNrFmt = strKundenNr.Length >= 1
                ? string.Format($"{{0:D0{MiroRo.Misc.AI_Einstellungen.LenKundenNr}}}", Convert.ToUInt64(strKundenNr))
                : "";
            // The format string is built at run time: a length setting of 6 gives "{0:D06}", so
            // staff number "42" is written as "000042". An empty staff number throws a
            // FormatException.
            string strPersNrFmt = string.Format($"{{0:D0{MiroRo.Misc.AI_Einstellungen.PersonalLen}}}", Convert.ToUInt64(strPersonalNr));

            if (m_PROZGUTK.NeuAppend() != TaldeVik.DBCode.__r4success)
                return -40;

            // The lock result is not checked; all fields are written between HISLock and unlock.
            m_PROZGUTK.HISLock();
            m_PROZGUTK.Put("MANDANT", $"{Convert.ToInt32(strMandant):D02}");
            m_PROZGUTK.Put("REF_NR", strRefNr);
            m_PROZGUTK.Put("POS", $"{iPosition:D03}");
            m_PROZGUTK.Put("STATUS", "");       //noch nicht genutzt
            m_PROZGUTK.Put("ID_AKTION", strIDAktion);
            m_PROZGUTK.Put("AKTIONTXT", strAktionTxt.Trim());

            if (strKundenNr.Length >= 1)
            {
                // The customer number is zero-padded to the configured length. A non-numeric value
                // throws before the record is appended.
                m_PROZGUTK.Put("KUNDNR", strKundNrFmt);
            }
            else
                m_PROZGUTK.Put("KUNDNR", "");

            m_PROZGUTK.Put("PERSNR", strPersNrFmt);
            m_PROZGUTK.PutDatum("AUSSTDATUM");
            m_PROZGUTK.Put("PROZENT", dProzentwert);
            m_PROZGUTK.Put("MEHRFACH", bMehrfach ? "1" : "0");
            // A new position starts with ZAEHLER at 0 and an empty STATUS, both of which
            // CouponEinloesungKasse updates later.
            m_PROZGUTK.Put("ZAEHLER", 0);

            // Dates arrive as 8 characters in year, month, day order and are passed to PutDatum as
            // day, month, year. Any other length leaves the field unwritten.
            if (strGueltigAb.Length == 8)
                m_PROZGUTK.PutDatum("GUELTIGVON", Convert.ToInt32(strGueltigAb.Substring(6, 2)), Convert.ToInt32(strGueltigAb.Substring(4, 2)), Convert.ToInt32(strGueltigAb.Substring(0, 4)));

            if (strGueltigBis.Length == 8)
                m_PROZGUTK.PutDatum("GUELTIGBIS", Convert.ToInt32(strGueltigBis.Substring(6, 2)), Convert.ToInt32(strGueltigBis.Substring(4, 2)), Convert.ToInt32(strGueltigBis.Substring(0, 4)));
            
            m_PROZGUTK.Put("EINZEL_BON ", bEinzelposition ? "1" : "0");
            m_PROZGUTK.Put("HISREDUZ", bReduzierungHIS ? "1" : "0");
            m_PROZGUTK.Put("KASSEREDU", bReduzierungKasse ? "1" : "0");
            m_PROZGUTK.Put("RAB_VKART", iVKArt);
            // A reason of 0 or less is stored as empty; any other value is stored as 3 digits, so
            // 7 becomes "007".
            m_PROZGUTK.Put("RED_GRUND", iReduziergrund > 0 ? $"{iReduziergrund:D03}" : "");
            m_PROZGUTK.Put("MIN_VK", dMinUmsatz);
            m_PROZGUTK.Put("MAX_VK", dMaxUmsatz);

            m_PROZGUTK.unlock();
            
            return iRetVal;
        }
        #endregion

        #region public int CouponEinloesungKasse(string strMandant, string strRefNr, string strPosition, DateTime dtDatum, string strZeit, string strGutscheinNr, string strFilialNr, string strKasseNr
        //            , int iBelegNr, int iBelegPos, double dBetrag, int iPersonalNr, int iReduzierGrund, int iKundenNr)
        public int CouponEinloesungKasse(string strMandant, string strRefNr, string strPosition, DateTime dtDatum, string strZeit, string strGutscheinNr, string strFilialNr, string strKasseNr
                    , int iBelegNr, int iBelegPos, double dBetrag, int iPersonalNr, int iReduzierGrund, int iKundenNr)
        {
            // Books one redemption: it updates the matching PROZGUTK position and then appends a
            // PROZGUTP record. Returns -10, -20, -50 (no exact key match), -60 (lock failed) or
            // -40 (append failed), and otherwise 1.
            int iRetVal = 1;

            if (this.m_PROZGUTK.select("PROZGUTK") != TaldeVik.DBDatei.SUCCESS)
                return -10;

            if (strRefNr.Length != 10)
                return -20;

            // 1. Datei PROZGUTK schreiben
            int dbCode = this.m_PROZGUTK.HISSeek($"{Convert.ToUInt32(strMandant):D02}{Convert.ToUInt64(strRefNr):D010}{Convert.ToUInt32(strPosition):D03}");
            if (dbCode != TaldeVik.DBCode.__r4success)
            {
                return -50;
            }

            if (!this.m_PROZGUTK.HISLock())
            {
                return -60;
            }

            // Only a single-use position (MEHRFACH "0") with an empty status is marked "1".
            // Multi-use positions keep their status, and ZAEHLER counts every redemption either
            // way.
            if (this.m_PROZGUTK.GetStr("MEHRFACH") == "0" && this.m_PROZGUTK.GetTrim("STATUS") == String.Empty)
            {
                this.m_PROZGUTK.Put("STATUS", "1");
            }
            this.m_PROZGUTK.AddWert("ZAEHLER", 1);
            this.m_PROZGUTK.unlock();

            // The position has already been updated and unlocked at this point, so a -40 here
            // leaves the raised counter without a redemption record.
            if (this.m_PROZGUTP.NeuAppend() != TaldeVik.DBCode.__r4success)
                return -40;

            // 2. Datei PROZGUTP schreiben
            this.m_PROZGUTP.SetAutoAZ(false);
            this.m_PROZGUTP.Put("MANDANT", $"{Convert.ToInt32(strMandant):D02}");
            this.m_PROZGUTP.Put("REF_NR", $"{Convert.ToUInt64(strRefNr):D10}");
            // POS is written as passed, without padding, although the seek above padded it to 3
            // digits.
            this.m_PROZGUTP.Put("POS", $"{strPosition}");

            this.m_PROZGUTP.PutDatum("EINLDATUM", dtDatum);
            this.m_PROZGUTP.Put("EINLZEIT", strZeit);
            this.m_PROZGUTP.Put("EINLGUTNR", strGutscheinNr);
            this.m_PROZGUTP.Put("EINGLFILNR", strFilialNr);
            this.m_PROZGUTP.Put("EINLKASSNR", strKasseNr);
            this.m_PROZGUTP.Put("BELEGNR", iBelegNr);
            this.m_PROZGUTP.Put("BELEGPOS", iBelegPos);
            this.m_PROZGUTP.Put("EINLBETRAG", dBetrag);

            // The staff number and the reduction reason are stored as 6 and 3 digits when positive
            // and as empty otherwise. The customer number follows the same rule, using the
            // configured length.
            if (iPersonalNr > 0)
                this.m_PROZGUTP.Put("EINLPERSNR", $"{iPersonalNr:D06}");
            else
                this.m_PROZGUTP.Put("EINLPERSNR", "");

            if (iReduzierGrund > 0)
                this.m_PROZGUTP.Put("EINLREDGRU", $"{iReduzierGrund:D03}");
            else
                this.m_PROZGUTP.Put("EINLREDGRU", "");

            if (iKundenNr > 0)
                this.m_PROZGUTP.Put("EINLKUNDNR", string.Format($"{{0:D0{Convert.ToUInt16(MiroRo.Misc.AI_Einstellungen.LenKundenNr)}}}", iKundenNr));
            else
                this.m_PROZGUTP.Put("EINLKUNDNR", "");

            this.m_PROZGUTP.SchreibeAZ();
            this.m_PROZGUTP.unlock();
            this.m_PROZGUTP.SetAutoAZ(true);
            
            return iRetVal;
        }
        #endregion
    }
}
