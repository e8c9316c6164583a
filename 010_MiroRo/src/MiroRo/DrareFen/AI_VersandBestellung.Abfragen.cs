/*
 * Adds convenience overloads and document helpers to the order wrapper, whose native handle
 * m_pVerBest feeds the string getters. The parameterless getters forward false as their flag,
 * while the single-argument setters and the two status calculations forward true. Trigger -1 and
 * stage VERKAUF_GEBUCHT are filled in when the caller gives none. The status-message helpers read
 * position and quantity pairs from VSP_RECH, VSP_BEST or VSP_GUTS into a SortedList keyed by
 * position string. They then construct an order for the number and hand the list, with a
 * STATUS_MESSAGE action, to the instance sendeStatusMeldung. The print helpers pack numbers,
 * operator, mode, remark and PDF path into calls to druckeBestellungen and druckeRechnung.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellung : MDL_WrapperBase
    {
        /// <summary>
        /// Reads the VerkFil value through the native handle, passing bRefresh through to
        /// VerBestGetVerkFil unchanged. new string copies the null-terminated characters returned
        /// by CStringGetString into a managed string, so the result no longer points into native
        /// memory.
        /// </summary>
        public unsafe string getVerkFil([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(NativeMethods.CStringGetString((ATL.NativeChar*)NativeMethods.VerBestGetVerkFil(m_pVerBest, bRefresh)));
        }

        /// <summary>
        /// The parameterless form passes false for bRefresh, as every parameterless getter in this
        /// file does for its flag.
        /// </summary>
        public string getVerkFil()
        {
            return getVerkFil(false);
        }

        /// <summary>
        /// Same pattern as getVerkFil, using VerBestGetIShopID on the same m_pVerBest handle and
        /// returning a managed copy of the text.
        /// </summary>
        public unsafe string getIShopID([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(NativeMethods.CStringGetString((ATL.NativeChar*)NativeMethods.VerBestGetIShopID(m_pVerBest, bRefresh)));
        }

        public string getIShopID()
        {
            return this.getIShopID(false);
        }

        /// <summary>
        /// Same pattern again, using VerBestGetWaehrung, with the refresh flag passed straight to
        /// the native call.
        /// </summary>
        public unsafe string getWaehrung([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(NativeMethods.CStringGetString((ATL.NativeChar*)NativeMethods.VerBestGetWaehrung(m_pVerBest, bRefresh)));
        }

        public string getWaehrung()
        {
            return this.getWaehrung(false);
        }

        /// <summary>
        /// This and the following single-call getters, down to getOnlyOneShipping, only supply
        /// false for the flag that the string getters above call bRefresh.
        /// </summary>
        public int getStatus()
        {
            return this.getStatus(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getStatusExpo()
        {
            return this.getStatusExpo(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getNettoRechnungen()
        {
            return this.getNettoRechnungen(false);
        }

        /// <summary>
        /// Maps a payment-type ID to its Zahlart record by searching the static array s_vZahlarten,
        /// which is shared by all instances.
        /// </summary>
        private static AI_VersandParam.Zahlart getZahlart(int iID)
        {
            // einlesenZahlarten is called on every lookup, before the array is searched.
            AI_VersandBestellung.einlesenZahlarten();
            int iIndex;
            AI_VersandParam.Zahlart zahlart;

            // Array.BinarySearch compares each probed element with the boxed int through the
            // element's IComparable. s_vZahlarten therefore has to be sorted by the same key that
            // comparison uses; in an unsorted array an existing ID can be missed.
            iIndex = Array.BinarySearch(s_vZahlarten, (object)iID);

            // A miss yields a negative value, the complement of the insertion point, e.g. -3 when
            // the ID would belong at index 2. The caller then receives a newly constructed Zahlart
            // rather than null.
            if (iIndex < 0)
            {
                zahlart = new AI_VersandParam.Zahlart();
                return zahlart;
            }

            zahlart = s_vZahlarten[iIndex];
            return zahlart;
        }

        //
        // Zusammenfassung:
        //     Liest die Zahlart zu einer Bestellung aus.
        //
        // Rückgabewerte:
        //     ID der Zahlart (AI_VersandZahlarten.NB_ID)
        //
        // Bemerkungen:
        //     Die Zahlart wird mit ID zurückgegeben.
        public int getZahlart()
        {
            // Unlike the static getZahlart(int) above, which returns a whole record for an ID,
            // this returns the ID stored on the order.
            return this.getZahlart(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getLieferAdr()
        {
            return this.getLieferAdr(false);
        }

        public int getVS_Kosten()
        {
            return this.getVS_Kosten(false);
        }

        public double getVS_Betrag()
        {
            return this.getVS_Betrag(false);
        }

        public DateTime getBestDat()
        {
            return this.getBestDat(false);
        }

        public string getPlattform()
        {
            return this.getPlattform(false);
        }

        public string getPlattformStatus()
        {
            return this.getPlattformStatus(false);
        }

        public string getOriginLabels()
        {
            return getOriginLabels(false);
        }

        public string getOriginDocuments()
        {
            return this.getOriginDocuments(false);
        }

        public string getOriginInvoices()
        {
            return getOriginInvoices(false);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool getOnlyOneShipping()
        {
            return this.getOnlyOneShipping(false);
        }

        //
        // Zusammenfassung:
        //     Gibt die Anzahl der versandten Artikel einer Position zurück.
        //
        // Parameter:
        //   strPos:
        public int getAnzPosVersandt(string strPos)
        {
            // Convert.ToInt32 turns null into 0 and throws on text such as "3a" or on values
            // outside the int range. Any exception, including one thrown by the int overload,
            // collapses into -1. Example: "12" is looked up as position 12, while "x" returns -1
            // without any lookup.
            try
            {
                return this.getAnzPosVersandt(Convert.ToInt32(strPos));
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>
        /// Passes true as the second argument, as every single-argument setter from here to
        /// setBenutz4 does.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool setStatus(int status)
        {
            return this.setStatus(status, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setZahlart(int iZahlart)
        {
            return this.setZahlart(iZahlart, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setStatusExpo([MarshalAs(UnmanagedType.U1)] bool bExpo)
        {
            return this.setStatusExpo(bExpo, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setNettoRechnungen([MarshalAs(UnmanagedType.U1)] bool bNettoRechnung)
        {
            // The bool is turned into 1 or 0 because the overload it calls takes an int for this
            // value.
            return this.setNettoRechnungen((bNettoRechnung ? 1 : 0), true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setKundNr(string str)
        {
            return this.setKundNr(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setIShopID(string str)
        {
            return this.setIShopID(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPlattform(string str)
        {
            return this.setPlattform(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setPlattformStatus(string strPlattformstatus)
        {
            return this.setPlattformStatus(strPlattformstatus, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBenutz1(string str)
        {
            return this.setBenutz1(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBenutz2(string str)
        {
            return this.setBenutz2(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBenutz3(string str)
        {
            return this.setBenutz3(str, true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool setBenutz4(string str)
        {
            return this.setBenutz4(str, true);
        }

        //
        // Zusammenfassung:
        //     Bucht bestellte Artikel (Verkauf)
        //
        // Parameter:
        //   strPos:
        //
        //   iBuchungsStufe:
        [return: MarshalAs(UnmanagedType.U1)]
        public bool bucheVerkaeufe(string strPos, int iBuchungsStufe)
        {
            // DateTime.Now is read once, so the posting carries the local time of the call. The
            // overload below lets callers post with an earlier date instead.
            DateTime dt = DateTime.Now;
            return this.bucheVerkaeufe(strPos, iBuchungsStufe, dt);
        }

        //
        // Zusammenfassung:
        //     Bucht Verkäufe rückwirkend
        //
        // Parameter:
        //   strPos:
        //
        //   dt:
        [return: MarshalAs(UnmanagedType.U1)]
        public bool bucheVerkaeufe(string strPos, DateTime dt)
        {
            // Posts with stage VERKAUF_GEBUCHT and the caller's date rather than the current time.
            return this.bucheVerkaeufe(strPos, VERKAUF_GEBUCHT, dt);
        }

        public int berechneBestStatus()
        {
            // Both status calculations, this one and aktualisiereBestStatus, pass true to their
            // overloads.
            return this.berechneBestStatus(true);
        }

        public int aktualisiereBestStatus()
        {
            return this.aktualisiereBestStatus(true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungShipped(int iTrigger, string strBestNr, SortedList<string, int> slistPos)
        {
            // The argument order changes here: the order number comes first, then the trigger,
            // then bReadConfig true and the SHIPPED action.
            return sendeStatusMeldung(strBestNr, iTrigger, true, AI_VersandBestellung.STATUS_MESSAGE.SHIPPED, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungShipped(string strBestNr, SortedList<string, int> slistPos)
        {
            // -1 is the trigger that every overload in this file supplies when the caller gives
            // none.
            return sendeStatusMeldungShipped(-1, strBestNr, slistPos);
        }

        /// <summary>
        /// Builds the position list from either an invoice (bRechnung true) or an order and sends a
        /// SHIPPED message. Returns false on any read error or when the invoice cannot be mapped to
        /// an order.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungShipped(int iTrigger, string strDocNr, [MarshalAs(UnmanagedType.U1)] bool bRechnung)
        {
            DBDatei dBDatei = null, dBDatei2 = null;
            SortedList<string, int> slistPos = null;
            AI_VersandBestellung aI_VersandBestellung = null;
            bool result;

            // The list is created before branching so that both paths fill the same SortedList,
            // keyed by POS with the quantity as value.
            slistPos = new SortedList<string, int>();

            if (bRechnung)
            {
                dBDatei = null;
                try
                {
                    dBDatei = new TaldeVik.DBDatei("VSP_RECH");
                    if (dBDatei.isValid())
                    {
                        // Selects VSP_RNP before the seek. The loop relies on the rows of one
                        // invoice following each other and stops at eof or at the first row whose
                        // RECHNR differs from strDocNr.
                        dBDatei.select("VSP_RNP");
                        if (dBDatei.HISSeek(strDocNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            // Being a do-while, the row found by the seek is handled before the
                            // RECHNR check runs for the first time.
                            do
                            {
                                // Only rows whose STATUS equals STATUS_RECHPOS_LIEFERBAR are
                                // collected, with RECH_MENGE as quantity. A second row with the
                                // same POS makes Add throw, and the catch below turns that into
                                // false.
                                if (dBDatei.GetInt("STATUS") == AI_VersandBestellung.STATUS_RECHPOS_LIEFERBAR)
                                {
                                    slistPos.Add(dBDatei.GetStr("POS"), dBDatei.GetInt("RECH_MENGE"));
                                }
                                dBDatei.HISSkip();
                            }
                            while (!dBDatei.eof() && string.Compare(dBDatei.GetStr("RECHNR"), strDocNr) == 0);
                        }
                    }
                    // On a normal pass the table is closed and disposed here. If an exception
                    // occurs, the catch does the same cleanup and returns false before any message
                    // is sent.
                    if (dBDatei.isValid())
                    {
                        dBDatei.close();
                    }

                    if (dBDatei != null)
                        dBDatei.Dispose();
                }
                catch (Exception)
                {
                    if (dBDatei != null)
                    {
                        if (dBDatei.isValid())
                        {
                            dBDatei.close();
                        }
                        if (dBDatei != null)
                            dBDatei.Dispose();

                    }
                    return false;
                }
                // A failed seek leaves the list empty, and the code still goes on to the send
                // step.
                aI_VersandBestellung = null;
                try
                {
                    bool result2 = false;
                    aI_VersandBestellung = new AI_VersandBestellung();
                    // The invoice is mapped back to its order by loadWithRechNr. If that fails,
                    // nothing is sent and result2 stays false. Otherwise the number from getBestNr
                    // and the collected list go to the SHIPPED overload.
                    if (aI_VersandBestellung.loadWithRechNr(strDocNr))
                    {
                        result2 = AI_VersandBestellung.sendeStatusMeldungShipped(iTrigger, aI_VersandBestellung.getBestNr(), slistPos);
                    }
                    if (aI_VersandBestellung != null)
                    {
                        aI_VersandBestellung.Dispose();
                    }
                    aI_VersandBestellung = null;
                    return result2;
                }
                catch (Exception)
                {
                    // An exception while loading or sending disposes the order object and reports
                    // false.
                    if (aI_VersandBestellung != null)
                    {
                        aI_VersandBestellung.Dispose();
                        aI_VersandBestellung = null;
                    }
                    return false;
                }
            }
            // Order path: every row of the order is collected through VSP_BNP with BEST_MENGE as
            // quantity, without the status filter that the invoice path applies.
            dBDatei2 = null;
            try
            {
                dBDatei2 = new TaldeVik.DBDatei("VSP_BEST");
                if (dBDatei2.isValid())
                {
                    dBDatei2.select("VSP_BNP");
                    if (dBDatei2.HISSeek(strDocNr) == TaldeVik.DBDatei.SUCCESS)
                    {
                        do
                        {
                            // As in the invoice path, a repeated POS makes Add throw and leads to
                            // false.
                            slistPos.Add(dBDatei2.GetStr("POS"), dBDatei2.GetInt("BEST_MENGE"));
                            dBDatei2.HISSkip();
                        }
                        while (!dBDatei2.eof() && string.Compare(dBDatei2.GetStr("BESTNR"), strDocNr) == 0);
                    }
                    dBDatei2.close();
                    if (dBDatei2 != null)
                        dBDatei2.Dispose();
                    dBDatei2 = null;
                }
            }
            catch (Exception)
            {
                // Any exception while reading aborts with false, after closing and disposing the
                // table if it was created.
                if (dBDatei2 != null)
                {
                    if (dBDatei2.isValid())
                    {
                        dBDatei2.close();
                    }

                    if (dBDatei2 != null)
                        dBDatei2.Dispose();
                }
                return false;
            }
            // Here the document number itself is sent as the order number, since no invoice lookup
            // is involved.
            result = AI_VersandBestellung.sendeStatusMeldungShipped(iTrigger, strDocNr, slistPos);

            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungShipped(string strDocNr, [MarshalAs(UnmanagedType.U1)] bool bRechnung)
        {
            // Default trigger -1 with the same invoice-or-order choice.
            return AI_VersandBestellung.sendeStatusMeldungShipped(-1, strDocNr, bRechnung);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(int iTrigger, string strBestNr, SortedList<string, int> slistPos)
        {
            // Same routing as the shipped variant, but with the RETURNED action.
            return sendeStatusMeldung(strBestNr, iTrigger, true, AI_VersandBestellung.STATUS_MESSAGE.RETURNED, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(string strBestNr, SortedList<string, int> slistPos)
        {
            return AI_VersandBestellung.sendeStatusMeldungReturned(-1, strBestNr, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(int iTrigger, string strBestNr, string strPos, int iAnz)
        {
            SortedList<string, int> slistPos = null;
            slistPos = new SortedList<string, int>();
            // Wraps one position and quantity into a single-entry list; since the list is new,
            // this Add cannot meet a duplicate.
            slistPos.Add(strPos, iAnz);
            return AI_VersandBestellung.sendeStatusMeldungReturned(iTrigger, strBestNr, slistPos);
        }

        /// <summary>
        /// Reads credit-note positions from VSP_GUTS through VSP_GNP, either for the whole order or
        /// for one credit note, and sends them as RETURNED. Unlike the shipped variants, read
        /// errors don't stop the send.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(int iTrigger, string strBestNr, string strLfdNr)
        {
            DBDatei dBDatei = null;
            SortedList<string, int> slistPos = null;
            slistPos = new SortedList<string, int>();
            dBDatei = null;
            try
            {
                dBDatei = new TaldeVik.DBDatei("VSP_GUTS");
                if (dBDatei.isValid())
                {
                    dBDatei.select("VSP_GNP");
                    // An empty strLfdNr reads the whole order. A null one throws here instead; the
                    // catch swallows that, so the message then goes out with an empty list.
                    if (strLfdNr.Length == 0)
                    {
                        // Rows are followed while BESTNR still equals the order number, starting
                        // with the row the seek lands on.
                        if (dBDatei.HISSeek("" + strBestNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            string strGSNr = dBDatei.GetStr("GUTSNR");
                            do
                            {
                                // When GUTSNR changes the list is replaced, so only the positions
                                // of the last credit note in the run reach the message. Example:
                                // credit note A with positions 1 and 2, then B with position 1,
                                // yields a list with just position 1 and B's quantity. The reset
                                // also keeps position 1 from A and B from colliding in Add.
                                if (string.Compare(dBDatei.GetStr("GUTSNR"), strGSNr) != 0)
                                {
                                    slistPos = new SortedList<string, int>();
                                    strGSNr = dBDatei.GetStr("GUTSNR");
                                }
                                slistPos.Add(dBDatei.GetStr("POS"), dBDatei.GetInt("GUTS_MENGE"));
                                dBDatei.HISSkip();
                            }
                            while (!dBDatei.eof() && string.Compare(dBDatei.GetStr("BESTNR"), strBestNr) == 0);
                        }
                    }
                    else
                    {
                        // With strLfdNr given, the seek key is the order number followed directly
                        // by strLfdNr. Rows are taken while both BESTNR and GUTSNR still match.
                        if (dBDatei.HISSeek("" + strBestNr + strLfdNr) == TaldeVik.DBDatei.SUCCESS)
                        {
                            do
                            {
                                slistPos.Add(dBDatei.GetStr("POS"), dBDatei.GetInt("GUTS_MENGE"));
                                dBDatei.HISSkip();
                            }
                            while (!dBDatei.eof() && string.Compare(dBDatei.GetStr("BESTNR"), strBestNr) == 0 && string.Compare(dBDatei.GetStr("GUTSNR"), strLfdNr) == 0);
                        }
                    }
                    dBDatei.close();
                }
                if (dBDatei != null)
                    dBDatei.Dispose();
                dBDatei = null;
            }
            catch (Exception)
            {
                // Errors are swallowed after cleanup, so the method still sends, using whatever
                // positions were collected before the failure.
                if (dBDatei != null)
                {
                    if (dBDatei.isValid())
                    {
                        dBDatei.close();
                    }
                    if (dBDatei != null)
                        dBDatei.Dispose();
                    dBDatei = null;
                }
            }

            // The list goes to the SortedList overload, which loads the order by number and sends
            // RETURNED.
            return AI_VersandBestellung.sendeStatusMeldungReturned(iTrigger, strBestNr, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(int iTrigger, string strBestNr)
        {
            // string.Empty selects the branch that reads every credit note of the order.
            return AI_VersandBestellung.sendeStatusMeldungReturned(iTrigger, strBestNr, string.Empty);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungReturned(string strBestNr, string strLfdNr)
        {
            return AI_VersandBestellung.sendeStatusMeldungReturned(-1, strBestNr, strLfdNr);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungCanceled(int iTrigger, string strBestNr, SortedList<string, int> slistPos)
        {
            // CANCELED action, otherwise routed like shipped and returned.
            return sendeStatusMeldung(strBestNr, iTrigger, true, AI_VersandBestellung.STATUS_MESSAGE.CANCELED, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungCanceled(int iTrigger, string strBestNr, string strLfdNr, int iAnz)
        {
            SortedList<string, int> slistPos = null;
            slistPos = new SortedList<string, int>();
            // strLfdNr becomes the key of the position list here, taking the role that strPos has
            // in the returned overload.
            slistPos.Add(strLfdNr, iAnz);
            return AI_VersandBestellung.sendeStatusMeldungCanceled(iTrigger, strBestNr, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungCanceled(string strBestNr, string strLfdNr, int iAnz)
        {
            SortedList<string, int> slistPos = null;
            slistPos = new SortedList<string, int>();
            slistPos.Add(strLfdNr, iAnz);
            return AI_VersandBestellung.sendeStatusMeldungCanceled(-1, strBestNr, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungOutOfStock(int iTrigger, string strBestNr, SortedList<string, int> slistPos)
        {
            // OUTOFSTOCK action with the caller's list.
            return sendeStatusMeldung(strBestNr, iTrigger, true, AI_VersandBestellung.STATUS_MESSAGE.OUTOFSTOCK, slistPos);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldungOutOfStock(int iTrigger, string strBestNr, string strLfdNr, int iAnz)
        {
            SortedList<string, int> slistPos = null;
            slistPos = new SortedList<string, int>();
            // Single-entry list keyed by strLfdNr with quantity iAnz, as in the canceled
            // overloads.
            slistPos.Add(strLfdNr, iAnz);
            return AI_VersandBestellung.sendeStatusMeldungOutOfStock(iTrigger, strBestNr, slistPos);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   bReadConfig:
        //     Flag ob die Statusmeldunegn aus der VSP_KONF gelesen werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public bool sendeStatusMeldung(int iTrigger, [MarshalAs(UnmanagedType.U1)] bool bReadConfig)
        {
            // Passes NOTHING with an empty list, so no action or positions are given and only
            // trigger and bReadConfig vary.
            return this.sendeStatusMeldung(iTrigger, bReadConfig, AI_VersandBestellung.STATUS_MESSAGE.NOTHING, new SortedList<string, int>());
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   aktion:
        [return: MarshalAs(UnmanagedType.U1)]
        public bool sendeStatusMeldung(STATUS_MESSAGE aktion, SortedList<string, int> slistPos)
        {
            // Supplies trigger -1 and bReadConfig true around the caller's action and list.
            return this.sendeStatusMeldung(-1, true, aktion, slistPos);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   bReadConfig:
        //     Flag ob die Statusmeldunegn aus der VSP_KONF gelesen werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public bool sendeStatusMeldung([MarshalAs(UnmanagedType.U1)] bool bReadConfig)
        {
            // Chains to the trigger overload with -1, which in turn adds NOTHING and an empty
            // list.
            return this.sendeStatusMeldung(-1, bReadConfig);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        [return: MarshalAs(UnmanagedType.U1)]
        public bool sendeStatusMeldung()
        {
            return this.sendeStatusMeldung(true);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        //
        //   bReadConfig:
        //     Flag ob die Statusmeldunegn aus der VSP_KONF gelesen werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr, int iTrigger, [MarshalAs(UnmanagedType.U1)] bool bReadConfig, STATUS_MESSAGE aktion, SortedList<string, int> slistPos)
        {
            // Constructs the order from strBestNr and sends only when IstPersistent returns true.
            // An unknown number therefore yields false without a message, and the temporary object
            // is disposed afterwards.
            AI_VersandBestellung aI_VersandBestellung = null;
            bool result = false;

            aI_VersandBestellung = new AI_VersandBestellung(strBestNr);
            if (aI_VersandBestellung.IstPersistent())
            {
                result = aI_VersandBestellung.sendeStatusMeldung(iTrigger, bReadConfig, aktion, slistPos);
            }

            if (aI_VersandBestellung != null)
                aI_VersandBestellung.Dispose();

            return result;
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        //
        //   bReadConfig:
        //     Flag ob die Statusmeldunegn aus der VSP_KONF gelesen werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr, int iTrigger, [MarshalAs(UnmanagedType.U1)] bool bReadConfig)
        {
            // Supplies NOTHING and a fresh empty list, so the static path matches the instance
            // overload without an action.
            return AI_VersandBestellung.sendeStatusMeldung(strBestNr, iTrigger, bReadConfig, AI_VersandBestellung.STATUS_MESSAGE.NOTHING, new SortedList<string, int>());
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr, int iTrigger)
        {
            return AI_VersandBestellung.sendeStatusMeldung(strBestNr, iTrigger, true);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        //
        //   aktion:
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr, STATUS_MESSAGE aktion, SortedList<string, int> slistPos)
        {
            return AI_VersandBestellung.sendeStatusMeldung(strBestNr, -1, true, aktion, slistPos);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        //
        //   bReadConfig:
        //     Flag ob die Statusmeldunegn aus der VSP_KONF gelesen werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr, [MarshalAs(UnmanagedType.U1)] bool bReadConfig)
        {
            return AI_VersandBestellung.sendeStatusMeldung(strBestNr, -1, bReadConfig);
        }

        //
        // Zusammenfassung:
        //     Sendet evtl. statusmeldungen an die Shops.
        //
        // Parameter:
        //   strBestNr:
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool sendeStatusMeldung(string strBestNr)
        {
            return AI_VersandBestellung.sendeStatusMeldung(strBestNr, -1, true);
        }

        //
        // Zusammenfassung:
        //     Liest die Daten der Rechnung aus.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer der die Daten übergeben werden.
        public STRUC_RECH getRechnung(string strRechNr)
        {
            // Returns a newly constructed STRUC_RECH when strRechNr is null or no invoice matches,
            // so callers get an object rather than null in those cases.
            STRUC_RECH[] vRechnungen = null;
            STRUC_RECH result = null;

            result = new STRUC_RECH();
            if (strRechNr != null)
            {
                // getRechnungen() is called on each lookup and scanned linearly. The first entry
                // whose m_strRechNr compares equal under the culture-sensitive, case-sensitive
                // string.Compare wins.
                vRechnungen = this.getRechnungen();
                for (int i = 0; i < vRechnungen.Length; i++)
                {
                    if (string.Compare(strRechNr, vRechnungen[i].m_strRechNr) == 0)
                    {
                        result = vRechnungen[i];
                        break;
                    }
                }
            }

            return result;
        }

        //
        // Zusammenfassung:
        //     Liest die Daten der Rechnung aus.
        public STRUC_RECH[] getRechnungen()
        {
            return this.getRechnungen(false);
        }

        //
        // Zusammenfassung:
        //     Liefert ein Array mit Austrag-Optionsdaten für ein systemunabhängiges COMBO oder
        //     LIST Feld für Bestellungen.
        //
        // Parameter:
        //   filter:
        //     Filteroptionen für die Bestellungen.
        public static AI_VersandBestellung.SVersandDokuFilterAuswahl[] getBestellungen(SVersandDokuFilter filter)
        {
            // Passes true as the second argument to the filtered overload.
            return AI_VersandBestellung.getBestellungen(filter, true);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Bestellung direkt aus.
        //
        // Parameter:
        //   strBestNr:
        //     Bestellnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeBestellung(string strBestNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            // Wraps the single number into a one-element array. It passes false as the fourth
            // argument and a null filter, whereas both array overloads below pass true.
            string[] vBestellungen = null;
            vBestellungen = new string[1];
            vBestellungen[0] = strBestNr;
            return AI_VersandBestellung.druckeBestellungen(vBestellungen, strPersonal, bSofortdruck, false, (SVersandDokuFilter)null);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebenen Bestellungen direkt aus.
        //
        // Parameter:
        //   vStrBestNr:
        //     Array mit Bestellnummern
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        //
        //   filter:
        //     Filteroptionen für die Bestellungen.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeBestellungen(string[] vStrBestNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck, SVersandDokuFilter filter)
        {
            // Forwards the caller's filter with true as the fourth argument.
            return AI_VersandBestellung.druckeBestellungen(vStrBestNr, strPersonal, bSofortdruck, true, filter);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebenen Bestellungen direkt aus.
        //
        // Parameter:
        //   vStrBestNr:
        //     Array mit Bestellnummern
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeBestellungen(string[] vStrBestNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            return AI_VersandBestellung.druckeBestellungen(vStrBestNr, strPersonal, bSofortdruck, true, (SVersandDokuFilter)null);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebenen Rechnungen direkt aus.
        //
        // Parameter:
        //   vStrRechNr:
        //     Array mit Rechnungsnummern
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeRechnungen(string[] vStrRechNr, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            // Forwards with a null filter.
            return AI_VersandBestellung.druckeRechnungen(vStrRechNr, bSofortdruck, (SVersandDokuFilter)null);
        }

        /// <summary>
        /// Inserts 0 between the remark pointer and the table handles and forwards every handle
        /// unchanged.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private static unsafe bool druckeRechnung([MarshalAs(UnmanagedType.U1)] bool bLaufZettel, [MarshalAs(UnmanagedType.U1)] bool bDruckImStapel, ATL.NativeResource* pstrBemerkung, CDateiObject* VSK_RECH, CDateiObject* VSP_RECH, CDateiObject* VSP_BEST, CDateiObject* VSK_BEST, CDateiObject* VST_RECH, CDateiObject* VST_REPO, CDateiObject* VST_BEST, CDateiObject* VST_BEPO, CDateiObject* VSP_BRAB, CDateiObject* VSAMAZON, CDateiObject* ARTIKEL, CDateiObject* EAN_CODE, CDateiObject* KUNDEN, CDateiObject* OR_ARTIK, CDateiObject* OR_ARTGR, CDateiObject* AUSW001, CDateiObject* AUSW004, CDateiObject* AUSWARTIKEL, CDateiObject* AUSWKUNDEN)
        {
            return druckeRechnung(bLaufZettel, bDruckImStapel, pstrBemerkung, 0, VSK_RECH, VSP_RECH, VSP_BEST, VSK_BEST, VST_RECH, VST_REPO, VST_BEST, VST_BEPO, VSP_BRAB, VSAMAZON, ARTIKEL, EAN_CODE, KUNDEN, OR_ARTIK, OR_ARTGR, AUSW001, AUSW004, AUSWARTIKEL, AUSWKUNDEN);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private static bool druckeRechnung(string strRechNr, string strPersonal, int iModus, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck, string strBemerkung, string strPDFPfad)
        {
            // Passes false for the last flag, which the public overloads call bDruckImStapel.
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, iModus, bSofortdruck, strBemerkung, strPDFPfad, false);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Rechnung direkt aus.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        //
        //   bDruckImStapel:
        //     Flag ob die Rechnung nur für Druckstapale aufbereitet werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeRechnung(string strRechNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck, [MarshalAs(UnmanagedType.U1)] bool bDruckImStapel)
        {
            // Mode 1 is used for the normal invoice, while druckeZweitRechnung uses 2 and the
            // Laufzettel variants 0. The remark and PDF path are null here.
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, 1, bSofortdruck, (string)null, (string)null, bDruckImStapel);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Rechnung direkt aus.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeRechnung(string strRechNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            // Same as above with bDruckImStapel fixed to false.
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, 1, bSofortdruck, (string)null, (string)null, false);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Rechnung in eine PDF.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   strPDFPfad:
        //     Pfad zur PDF
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeRechnungPDF(string strRechNr, string strPersonal, string strPDFPfad)
        {
            // A PDF path is given and bSofortdruck is forced to true, so the preview or printer
            // choice described for false is not requested.
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, 1, true, (string)null, strPDFPfad);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Zweit-Rechnung direkt aus.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeZweitRechnung(string strRechNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck)
        {
            // When AI_Einstellungen.Master24 is set, the second invoice goes through
            // druckeZweitRechnungProFil instead of mode 2 of druckeRechnung.
            if (AI_Einstellungen.Master24)
            {
                return druckeZweitRechnungProFil(strRechNr, strPersonal, bSofortdruck);
            }
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, 2, bSofortdruck, (string)null, (string)null);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Rechnung als Laufzettel direkt aus.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPersonal:
        //     Bediener des Druckes
        //
        //   bSofortdruck:
        //     Wenn False, wird zur Vorschau bzw. Auswahl ob und auf welchen Drucker der Druck
        //     weitergeschickt werden soll.
        //
        //   strLaufzetteltext:
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeLaufzettel(string strRechNr, string strPersonal, [MarshalAs(UnmanagedType.U1)] bool bSofortdruck, string strLaufzetteltext)
        {
            // The Laufzettel text travels in the remark argument, together with mode 0.
            return AI_VersandBestellung.druckeRechnung(strRechNr, strPersonal, 0, bSofortdruck, strLaufzetteltext, (string)null, false);
        }

        //
        // Zusammenfassung:
        //     Druckt die übergebene Rechnung als Laufzettel in eine PDF.
        //
        // Parameter:
        //   strRechNr:
        //     Rechnungsnummer
        //
        //   strPDFPfad:
        //     Pfad zur PDF
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool druckeLaufzettelPDF(string strRechNr, string strPDFPfad)
        {
            // Uses an empty operator name, mode 0 and output directly into strPDFPfad.
            return AI_VersandBestellung.druckeRechnung(strRechNr, string.Empty, 0, true, (string)null, strPDFPfad);
        }
    }
}
