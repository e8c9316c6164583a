/*
 * Static helpers of the shipping-order class cover bookkeeping accounts, branch lists,
 * distribution of positions across branches, a per-article stock cache, document archiving and
 * follow-up for carrier shipments. getDatevKtoNr picks a revenue account for an invoice record.
 * Unless a shop or postage setting decides first, it consults getDatevKtoNrNachLand, whose country
 * tables come from einlesenVS_DATEV, before falling back to the settings-driven rules.
 * verteileAllePositionen picks a distribution routine from the shop's import type and the global
 * settings. holeVerfuegbarenBestandFuerVerteilePositionen serves stock arrays from two caches the
 * caller owns, handing back a working copy so the original figures stay intact.
 * getUmlagerFilialenSyraren reads the VS_F2S table by weekday and hour, while getUmlagerFilialen
 * reads it by shop number.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Net.Mail;
using TaldeVik;

using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo.Kunden;

namespace MiroRo.DrareFen
{
    public partial class AI_VersandBestellung : MDL_WrapperBase
    {
        /// <summary>
        /// Lazily read flag for CyvimexKeinRckPDF: -1 means the setting has not been read yet, and
        /// afterwards it holds the raw configured value for the rest of the process.
        /// </summary>
        private static int s_iCyvimexKeinRckPDF = -1;

        /// <summary>
        /// Returns the bookkeeping account for an invoice record, or for its shipping costs when
        /// bVersandkosten is set. Country tables take precedence over all later rules, so a country
        /// entry overrides the Amazon, Mivalio and payment-type accounts.
        /// </summary>
        private static string getDatevKtoNr(DBDatei VSK_RECH, bool bVersandkosten, AI_DrareFen pShop)
        {
            string erg;
            string strErg;
            AI_Kunde kunde;
            string land;
            AI_VersandParam.Zahlart zahlart;

            strErg = null;
            kunde = null;
            land = null;
            zahlart = null;

            // The order of the checks decides the account. The shop account comes first, then the
            // postage account for shipping costs, then the country table, and after that the
            // Amazon, Mivalio and payment-type rules. The shop rule yields an empty string when
            // no shop is given.
            if (MiroRo.Misc.AI_Einstellungen.VersandDatevIShopKto)
            {
                // With the shop-account setting on, no other rule is tried, so a null shop gives
                // an empty account rather than falling through to the country table.
                if (pShop != null)
                {
                    erg = pShop.getVSDTVKto().Trim();
                }
                else
                {
                    erg = string.Empty;
                }
            }
            else if (MiroRo.Misc.AI_Einstellungen.VersandDatevPorto && bVersandkosten)
            {
                //Soll für alle Versandkosten das Konto für Versandkosten verwendet werden ?
                erg = MiroRo.Misc.AI_Einstellungen.VersandDatevPortoErloesKto.Trim();
            }
            else
            {
                // A null or empty result means the country tables had no usable entry, and the
                // remaining rules are tried in order.
                strErg = getDatevKtoNrNachLand(VSK_RECH);
                if ((strErg != null) && (strErg.Length > 0))
                {
                    erg = strErg;
                }
                else if (MiroRo.Misc.AI_Einstellungen.VersandAoA)
                {
                    // With VersandAoA set, an empty account is returned whenever no country entry
                    // matched, and the Amazon and payment-type settings are ignored.
                    erg = string.Empty;
                }
                else if (MiroRo.Misc.AI_Einstellungen.VersandDatevAmazon && VSK_RECH.GetInt("ZAHLART") == ZAHLART_AMAZON)
                {
                    //Soll die Zahlart Amazon immer das gleiche Datevkonto verwenden ?
                    erg = MiroRo.Misc.AI_Einstellungen.VersandDatevAmazonErloesKto.Trim();

                }
                else if (IstMivalio)
                {
                    //seltsame Mivalio-Regelung
                    strErg = string.Empty;
                    kunde = null;

                    // Customer country and shop number together select a fixed account. For
                    // example, country "A" with shop 22 gives "43302", while country "D" with shop
                    // 20 matches nothing and falls back to VersandDatevKonto.
                    try
                    {
                        kunde = new AI_Kunde(VSK_RECH.GetStr("KUND_NR"));
                        //Land
                        land = kunde.getLand().Trim();
                        // The country is compared exactly after trimming, so lower-case codes or
                        // other countries get no fixed account and end in the fallback below.
                        if (land.CompareTo("D") == 0)
                        {
                            if (pShop.getShopNr() == 22)
                            {
                                strErg = "44020";
                            }
                        }
                        else if (land.CompareTo("A") == 0)
                        {
                            if (pShop.getShopNr() == 20)
                            {
                                strErg = "43300";
                            }
                            else if (pShop.getShopNr() == 22)
                            {
                                strErg = "43302";
                            }
                        }
                        else if (land.CompareTo("CH") == 0)
                        {
                            if (pShop.getShopNr() == 20)
                            {
                                strErg = "41200";
                            }
                            else if (pShop.getShopNr() == 22)
                            {
                                strErg = "41202";
                            }
                        }

                        // In this branch the fallback account is used without the Trim applied in
                        // the payment-type branch.
                        if (strErg.Length == 0)
                        {
                            strErg = MiroRo.Misc.AI_Einstellungen.VersandDatevKonto;
                        }

                        if (kunde != null) { kunde.Dispose(); kunde = null; }

                    }
                    catch (System.Exception)
                    {
                        // Any exception, from loading the customer or from reading the shop, skips
                        // the fallback, so the account is whatever strErg held at that point,
                        // normally the empty string.
                        if (kunde != null) { kunde.Dispose(); kunde = null; }
                    }
                    erg = strErg;
                }
                else
                {
                    erg = null;
                    //Zahlart-Datevkonto benutzen
                    if (MiroRo.Misc.AI_Einstellungen.VersandDatevZahlartKto)
                    {
                        // The payment type's revenue account wins only when the setting is on and
                        // the account is non-empty; otherwise erg stays null and the default
                        // account below is used.
                        zahlart = getZahlart(VSK_RECH.GetInt("ZAHLART"));
                        if ((zahlart.m_strFibuErloes != null) && (zahlart.m_strFibuErloes.Length > 0))
                        {
                            erg = zahlart.m_strFibuErloes.Trim();
                        }
                    }
                    //oder normales Kto
                    if (erg == null)
                    {
                        erg = MiroRo.Misc.AI_Einstellungen.VersandDatevKonto.Trim();
                    }
                }
            }

            return erg;
        }

        /// <summary>
        /// Looks up the account for the customer's country in the net or gross table, depending on
        /// the invoice's NETTORECH flag, and falls back to the "EU" entry for EU countries. It
        /// returns null when nothing usable is found.
        /// </summary>
        private static string getDatevKtoNrNachLand(DBDatei VSK_RECH)
        {
            object o = null;
            AI_Kunde kunde = null;
            string land = null;
            string landErsatz = null;
            string strKtoNr = null;

            // The tables are filled before every lookup, so this method can be called without any
            // prior setup.
            einlesenVS_DATEV();

            // Only the gross table's contents are checked here, so an empty gross table disables
            // the lookup even for net invoices.
            if (s_slBruttoKto == null || s_slBruttoKto.Count == 0)
            {
                return null;
            }

            kunde = null;
            try
            {
				kunde = new AI_Kunde(VSK_RECH.GetStr("KUND_NR"));
                land = kunde.getLand().Trim();
                // A customer without a country is treated as "D".
                if (land.Length == 0)
                {
                    land = "D";
                }

                o = null;
                if (VSK_RECH.GetBool("NETTORECH"))
                {
                    o = s_slNettoKto[land];
                }
                else
                {
                    o = s_slBruttoKto[land];
                }

                // Example: a gross invoice for a customer in an EU country that has no entry of
                // its own uses the gross table's "EU" entry. Non-EU countries get no substitute.
                if ((o == null) && MiroRo.Misc.AI_Einstellungen.istEU_Land(land))
                {
                    landErsatz = "EU";
                    if (VSK_RECH.GetBool("NETTORECH"))
                    {
                        o = s_slNettoKto[landErsatz];
                    }
                    else
                    {
                        o = s_slBruttoKto[landErsatz];
                    }
                }

                // Entries that are blank after trimming count as missing, so the caller moves on
                // to its next rule.
                if ((o != null) && (o.ToString().Trim().Length > 0))
                {
                    strKtoNr = o.ToString().Trim();
                }

                if (kunde != null) { kunde.Dispose(); kunde = null; }

            }
            catch (System.Exception)
            {
                // Exceptions are swallowed here. The method then returns null, because strKtoNr is
                // only assigned after all lookups have succeeded.
                if (kunde != null) { kunde.Dispose(); kunde = null; }
            }

            return strKtoNr;
        }

        private static double berechneNachlassAbsolut(double dPreis, double dNachlass, bool bProzent)
        {
            // Converts a discount into an absolute amount. A zero or negative discount gives 0,
            // and an absolute discount is returned unchanged.
            double dErg;
            //Berechnung des Absoluten Nachlasses

            if (dNachlass <= 0)
            {
                dErg = 0;
            }
            else if (!bProzent)
            {
                dErg = dNachlass;
            }
            else if (dPreis == 0)
            {
                dErg = 0;
            }
            else
            {
                double dAltPreis;
                // A percentage discount is read as taken off the original price, which is
                // recovered first. Example: price 80 with 20 percent gives 80 / 0.8 = 100, so the
                // discount is 20.
                dAltPreis = Module1.AIRoundFrac(dPreis / (1.0 - dNachlass / 100.0), 2);
                dErg = dAltPreis - dPreis;
            }

            return dErg;
        }

        /// <summary>
        /// Strips VAT from a gross amount and rounds to two places. Example: 119 gross at 19
        /// percent gives 100 / 119 * 119 = 100. A rate of zero or below returns the amount
        /// unchanged.
        /// </summary>
        public static double berechneNettoAusBrutto(double dBrutto, double dMwSt)
        {
            if (dMwSt > 0)
            {
                return Module1.AIRoundFrac((100.0 / (100.0 + dMwSt)) * dBrutto, 2);
            }

            return dBrutto;
        }



        /// <summary>
        /// Each carrier reimport runs only when both its reimport and its poll settings are on. The
        /// called methods check the same pairs again, so they are also safe to call directly.
        /// </summary>
        public static void reimportVersender()
        {
            if (MiroRo.Misc.AI_Einstellungen.VersandDHLReimport && MiroRo.Misc.AI_Einstellungen.VersandDHLPoll)
            {
                reimportDHL();
            }

            if (MiroRo.Misc.AI_Einstellungen.VersandDHLGKPReimport && MiroRo.Misc.AI_Einstellungen.VersandDHLGKPPoll)
            {
                reimportGKP();
            }

            if (MiroRo.Misc.AI_Einstellungen.VersandDPDReimport && MiroRo.Misc.AI_Einstellungen.VersandDPDPoll)
            {
                reimportDPD();
            }
        }

        /// <summary>
        /// Shares the reimportDHL(bool) routine, passing true to select the GKP variant. It returns
        /// false without doing anything when the settings are off.
        /// </summary>
        public static bool reimportGKP()
        {
            bool bErg;

            if (MiroRo.Misc.AI_Einstellungen.VersandDHLGKPPoll && MiroRo.Misc.AI_Einstellungen.VersandDHLGKPReimport)
            {
                bErg = reimportDHL(true);
            }
            else
            {
                bErg = false;
            }

            return bErg;
        }

        /// <summary>
        /// Passes false to the shared reimportDHL(bool) routine, selecting the non-GKP variant.
        /// </summary>
        public static bool reimportDHL()
        {
            bool bErg;

            if (MiroRo.Misc.AI_Einstellungen.VersandDHLPoll && MiroRo.Misc.AI_Einstellungen.VersandDHLReimport)
            {
                bErg = reimportDHL(false);
            }
            else
            {
                bErg = false;
            }

            return bErg;
        }

        /// <summary>
        /// Holt eine Liste der Umlagerfilialen für das angebene Shop.
        /// </summary>
        /// <param name="strIshop"></param>
        /// <returns></returns>
        public static string[] getUmlagerFilialen(string strIshop)
        {
            string[] vErg = null;

            try
            {
                // A shop number that is not an integer makes Convert throw. The exception is
                // swallowed and null is returned instead of an empty array.
                vErg = getUmlagerFilialen(Convert.ToInt32(strIshop));
            }
            catch (System.Exception)
            {
                //Ignore
            }

            return vErg;
        }

        /// <summary>
        /// Holt eine Liste der Umlagerfilialen für das angebene Shop.
        /// </summary>
        /// <param name="iIshop"></param>
        /// <returns></returns>
        public static string[] getUmlagerFilialen(int iIshop)
        {
            // Collects the FILIALE values of all VS_F2S rows for the given shop number, in index
            // order. When the table cannot be opened or nothing matches, it returns an empty
            // array.
            DBDatei FIL2SHOP = null;
			int i;

			ArrayList vErg = null;

            FIL2SHOP = null;
            string[] vFilialenVerteilung = null;
            vErg = new ArrayList();

            FIL2SHOP = new DBDatei();
            try
            {
                if (FIL2SHOP.OpenDatei("VS_F2S") == DBDatei.SUCCESS)
                {
                    FIL2SHOP.select("VS_F2S");

                    // Builds a zero-padding format from the ISHOPNR field length so that the seek
                    // key matches the stored key. Example: a length of 4 gives "{0:D04}", so shop
                    // 7 seeks "0007".
                    string strF = string.Format("{{0:D0{0}}}", FIL2SHOP.GetFeldLen("ISHOPNR"));
                    if (FIL2SHOP.HISSeek(string.Format(strF, iIshop)) == DBDatei.SUCCESS)
                    {
                        // The loop relies on matching rows being adjacent in the index and stops
                        // at the first row with a different shop number or at the end of the file.
                        do
                        {
                            vErg.Add(FIL2SHOP.GetStr("FILIALE"));
                            FIL2SHOP.HISSkip();

                        } while ((!FIL2SHOP.eof()) && (iIshop == FIL2SHOP.GetInt("ISHOPNR")));
                    }

                    FIL2SHOP.close();
                }
            }
            catch (System.Exception)
            {
                //Ignore
            }
            if (FIL2SHOP != null) { FIL2SHOP.Dispose(); FIL2SHOP = null; }

            // Copies the ArrayList into a typed string array, so callers always get an array here,
            // possibly empty.
            vFilialenVerteilung = new string[vErg.Count];
            for (i = 0; i < vErg.Count; i++)
            {
                vFilialenVerteilung[i] = (string)vErg[i];
            }

            return vFilialenVerteilung;
        }

        /// <summary>
        /// Liefert eine sortierte Liste aller Umlager nach Postitionen, die verwendet werden solllen!
        /// </summary>
        /// <returns></returns>
        protected static SortedList<string, List<string>> getUmlagerFilialenSyraren()
        {
            DBDatei FIL2SHOP = null;
            SortedList<string, List<string>> slErg = null;
            string strIshopNr = null;
            string strVorWahl = null;
            int iTag;
            int iDbCode;
            int iStunde;
            int iStunden;
            int iMinuten;
            int i;
            int j;
            string strPos;
            string strFil;
            bool bForceAlleIds = false;
            string strIshop = null;
            List<string> vTmp = null;
            List<string> vFils = null;

            TaldeVik.DBCode.Write_Prot("Start: getUmlagerFilialenSyraren");

            // Uses the VS_F2S table keyed by weekday digit plus two-digit hour, rather than by
            // shop number, to find the branch groups valid now. Branches are grouped by POS, and
            // every group and branch is written to the log.
            DateTime dateNow = DateTime.Now;

            //Tagesnummer in der Woche ermitteln (Mo=1, Di=2, Mi=3, So=7)
            iTag = (int)(dateNow.DayOfWeek);
            // DayOfWeek counts Sunday as 0. Mapping it to 7 gives Monday=1 through Sunday=7,
            // matching the first digit of the table keys.
            if (iTag == 0)
            {
                iTag = 7;
            }

            iStunde = dateNow.Hour;

            //b) Uhrzeit aus Konfiguration einlesen [Syraren /UmlFilMaxZeitTag7], wenn nicht vorhanden 16:00
            strVorWahl = MiroRo.MiroRoNET.GetIniApp("Syraren", string.Format("UmlFilMaxZeitTag{0}", iTag), "16:00");
            // The cutoff is read as "HH:MM". Each part falls back on its own, so a malformed value
            // like "17" gives 17:00.
            iStunden = 16;
            iMinuten = 0;

            try
            {
                iStunden = Convert.ToInt32(strVorWahl.Substring(0, 2));
            }
            catch (System.Exception)
            {
                iStunden = 16;
            }

            try
            {
                iMinuten = Convert.ToInt32(strVorWahl.Substring(3, 2));
            }
            catch (System.Exception)
            {
                iMinuten = 0;
            }

            //c) wenn aktuelle Zeit > [UmlFilMaxZeitTag7] dann nächste Zeit benutzen
            if ((dateNow.Hour > iStunden) ||
                    ((dateNow.Hour == iStunden) && (dateNow.Minute >= iMinuten)))
            {
                // Once the day's cutoff is reached, the next day is used from hour 0. Example:
                // Sunday 18:30 with a 16:00 cutoff seeks key "100".
                if (iTag == 7)
                {
                    iTag = 1;
                }
                else
                {
                    iTag++;
                }

                // Only iStunde is reset; minutes play no part in the key, which is day digit plus
                // two-digit hour, such as "314" for Wednesday 14:00.
                iStunde = 0;
            }

            //e) VS_F2S auslesen – Tagesnr (Mo=1, Di=2, Mi=3 usw.) Zeitbereich für [TAG][ev. >01]
            slErg = new SortedList<string, List<string>>();

            FIL2SHOP = null;
            try
            {
                // The whole lookup sits in a try block. On any error the groups collected so far
                // are returned, possibly none.
                FIL2SHOP = new DBDatei("VS_F2S");
                if (FIL2SHOP.isValid())
                {
                    FIL2SHOP.select("VS_F2S");


                    bForceAlleIds = false;
                    strIshopNr = string.Empty;
                    //Gruppencode + TimeCode
                    iDbCode = FIL2SHOP.HISSeek(string.Format("{0}{1:D02}", iTag, iStunde));
                    // An exact key match takes that row's ISHOPNR as the group code to collect.
                    if (iDbCode == DBCode.__r4success)
                    {
                        strIshopNr = FIL2SHOP.GetStr("ISHOPNR");
                    }
                    else if ((iDbCode == DBCode.__r4after) || (iDbCode == DBCode.__r4eof))
                    { //n.i.O - muss vorheriger Eintrag geholt werden
                        // Without an exact match the previous record is tried. At the start of the
                        // file, the first record is used only if its day digit equals the wanted
                        // day.
                        if (FIL2SHOP.HISSkip(-1) == DBCode.__r4bof) //Anfang der Datei, daran koennt man sehen, dass Tag 1 auf jedenfall 01 hat
                        {
                            FIL2SHOP.HISSkip();

                            try
                            {
                                strIshop = FIL2SHOP.GetTrim("ISHOPNR");
                                if (Convert.ToInt32(strIshop.Substring(0, 1)) == iTag)
                                {
                                    iDbCode = DBCode.__r4success;
                                    strIshopNr = FIL2SHOP.GetStr("ISHOPNR");
                                }
                            }
                            catch (System.Exception)
                            {
                                //Ignore
                            }
                        }
                        else
                        { //Eintrag vorher ist noch aus diesem Tag zugehörig
                            // iDbCode is reset so that rows are collected only if the reseek below
                            // succeeds.
                            iDbCode = -1;
                            try
                            {
                                strIshop = FIL2SHOP.GetTrim("ISHOPNR");
                                if (Convert.ToInt32(strIshop.Substring(0, 1)) == iTag)
                                {
                                    iDbCode = FIL2SHOP.HISSeek(strIshop);
                                    if (iDbCode == DBCode.__r4success)
                                    {
                                        strIshopNr = FIL2SHOP.GetStr("ISHOPNR");
                                    }
                                }
                                else
                                {
                                    // The previous record belongs to an earlier day, so the wanted
                                    // day has no entry before the current hour. In that case the
                                    // first entry of the day is used instead.
                                    bForceAlleIds = true;
                                }
                            }
                            catch (System.Exception)
                            {
                                //Ignore
                            }
                        }
                    }

                    //wenn gar keinen Treffer, dann alle Einträge für aktuellen Tag benutzen
                    if (bForceAlleIds)
                    {
                        // Seeking by the day digit alone lands on that day's first key, whose
                        // ISHOPNR becomes the group code.
                        iDbCode = FIL2SHOP.HISSeek(string.Format("{0}", iTag));
                        if (iDbCode == DBCode.__r4success)
                        {
                            strIshopNr = FIL2SHOP.GetStr("ISHOPNR");
                        }
                    }

                    //Umlager-Filialen aller Ids dieser Uhrzeit holen.
                    if (iDbCode == DBCode.__r4success)
                    {
                        // All consecutive rows with the same trimmed ISHOPNR are gathered. Each
                        // row's FILIALE is appended to the list of its POS, so duplicate branches
                        // within a POS are kept.
                        do
                        {
                            strPos = FIL2SHOP.GetStr("POS");

                            strFil = FIL2SHOP.GetStr("FILIALE");

                            // SortedList keeps the POS groups in key order, and callers rely on
                            // that order when walking the groups.
                            if (slErg.ContainsKey(strPos))
                            {
                                slErg[strPos].Add(strFil);
                            }
                            else
                            {
                                vTmp = new List<string>();
                                vTmp.Add(strFil);
                                slErg.Add(strPos, vTmp);
                            }

                            FIL2SHOP.HISSkip();

                        } while ((!FIL2SHOP.eof()) && (strIshopNr.CompareTo(FIL2SHOP.GetTrim("ISHOPNR")) == 0));
                    }

                    FIL2SHOP.close();
                }
            }
            catch (System.Exception)
            {
                //Ignore
            }
            if (FIL2SHOP != null)
            {
                FIL2SHOP.Dispose();
                FIL2SHOP = null;
            }

            if (slErg != null)
            {
                // Writes every group and its branches to the log, to show which distribution was
                // used.
                for (i = 0; i < slErg.Keys.Count; i++)
                {
                    TaldeVik.DBCode.Write_Prot(string.Concat("Gruppe ", slErg.Keys[i]));
                    for (j = 0; j < slErg[slErg.Keys[i]].Count; j++)
                    {
                        vFils = slErg[slErg.Keys[i]];
                        TaldeVik.DBCode.Write_Prot(vFils[j]);
                    }
                }
            }

            TaldeVik.DBCode.Write_Prot("Ende: getUmlagerFilialenSyraren");

            return slErg;
        }

        /// <summary>
        /// Picks the distribution routine from the shop's import type. vAusschlussFils may be null,
        /// as the shorter overloads pass. For customer import the settings are checked in the order
        /// Lantenia, Syraren, VelroDex, and null is returned when none is set.
        /// </summary>
        protected static List<STRUC_DOKUMENT_POS> verteileAllePositionen(AI_DrareFen shop, string strVerkFil, string strLagerFil,
                List<STRUC_DOKUMENT_POS> vInPos, List<string> vAusschlussFils)
        {
            List<STRUC_DOKUMENT_POS> vErg;

            if (shop.getVSImpArt() == AI_DrareFen.VSIMPART_ESPRIT)
            {
                vErg = verteilePositionen(shop.getShopNr(), strVerkFil, strLagerFil, vInPos, vAusschlussFils);
            }
            else if (shop.getVSImpArt() == AI_DrareFen.VSIMPART_MOD)
            {
                vErg = verteilePositionenDezentral(shop.getShopNr(), strVerkFil, strLagerFil, vInPos, vAusschlussFils);
            }
            else if (shop.getVSImpArt() == AI_DrareFen.VSIMPART_KUNDE)
            {
                if (MiroRo.Misc.AI_Einstellungen.Lantenia)
                {
                    // The Lantenia routine takes no storage branch, so strLagerFil is not used on
                    // this path.
                    vErg = verteilePositionenLantenia(shop.getShopNr(), strVerkFil, vInPos, vAusschlussFils);
                }
                else if (MiroRo.Misc.AI_Einstellungen.Syraren)
                {
                    //Sortierung Syraren - Wochen- und Zeitspezifisch
                    vErg = verteilePositionenSyraren(shop.getShopNr(), strVerkFil, strLagerFil, vInPos, vAusschlussFils);
                }
                else if (MiroRo.Misc.AI_Einstellungen.VelroDex)
                {
                    vErg = verteilePositionenVelroDex(shop.getShopNr(), strVerkFil, strLagerFil, vInPos, vAusschlussFils);
                }
                else
                {
                    vErg = null;
                }
            }
            else
            {
                // Any import type other than the three checked above uses the standard
                // distribution.
                vErg = verteilePositionenStandard(shop.getShopNr(), strVerkFil, strLagerFil, vInPos, vAusschlussFils);
            }

            return vErg;
        }
        protected static List<STRUC_DOKUMENT_POS> verteileAllePositionen(AI_DrareFen shop, string strVerkFil, string strLagerFil,
                    List<STRUC_DOKUMENT_POS> vInPos)
        {
            // Convenience overloads from here on forward to the full variants with no excluded
            // branches.
            return verteileAllePositionen(shop, strVerkFil, strLagerFil, vInPos, null);
        }

        protected static List<STRUC_DOKUMENT_POS> verteilePositionenStandard(int lIShopId, string strVerkFil, string strLagerFil,
                List<STRUC_DOKUMENT_POS> vInPos)
        {
            return verteilePositionenStandard(lIShopId, strVerkFil, strLagerFil, vInPos, null);
        }

        protected static List<STRUC_DOKUMENT_POS> verteilePositionen(int lIShopId, string strVerkFil, string strLagerFil,
                List<STRUC_DOKUMENT_POS> vInPos)
        {
            return verteilePositionen(lIShopId, strVerkFil, strLagerFil, vInPos, null);
        }

        protected static List<STRUC_DOKUMENT_POS> verteilePositionenDezentral(int lIShopId, string strVerkFil, string strLagerFil,
                List<STRUC_DOKUMENT_POS> vInPos)
        {
            return verteilePositionenDezentral(lIShopId, strVerkFil, strLagerFil, vInPos, null);
        }

        protected static List<STRUC_DOKUMENT_POS> verteilePositionenSyraren(int lIShopId, string strVerkFil, string strLagerFil,
                List<STRUC_DOKUMENT_POS> vInPos)
        {
            return verteilePositionenSyraren(lIShopId, strVerkFil, strLagerFil, vInPos, null);
        }

        protected static List<STRUC_DOKUMENT_POS> verteilePositionenLantenia(int lIShopId, string strVerkFil,
                List<STRUC_DOKUMENT_POS> vInPos)
        {
            return verteilePositionenLantenia(lIShopId, strVerkFil, vInPos, null);
        }

        /// <summary>
        /// Holt den verfügbaren Bestand, der für die Verteilung der
        /// Positionen verwendet wird.
        /// </summary>
        /// <param name="strIArtNr"></param>
        /// <param name="strFil"></param>
        /// <param name="bMindern"></param>
        /// <param name="listVerfueg"></param>
        /// <param name="listVerfuegTmp"></param>
        /// <param name="artikel"></param>
        /// <param name="vStrBestFil"></param>
        /// <returns></returns>
        private static int[] holeVerfuegbarenBestandFuerVerteilePositionen(string strIArtNr, string strFil, bool bMindern,
            SortedList<string, SortedList<string, int[]>> listVerfueg, SortedList<string, SortedList<string, int[]>> listVerfuegTmp,
            AI_Artikel artikel, string[] vStrBestFil)
        {
            int[] vErg = null;
            int i;

            string strTmpFil;
            int[] iBestTmp = null;
			bool bLoad;
			SortedList<string, int[]> slBest;
			SortedList<string, int[]> slBestTmp;
            int[] iErg;
            SortedList<string, int[]> listBestGlobal;
            SortedList<string, int[]> listBest;
            int[] iTmpBest;

			// When a branch list is given and the article/branch pair is not cached, the stock for
			// all listed branches is loaded in one call and put into listVerfueg. Arrays from this
			// call are stored as returned, without MaxGroesse padding.
			if (vStrBestFil != null)
			{
				if (!listVerfueg.ContainsKey(strIArtNr) ||
						!listVerfueg[strIArtNr].ContainsKey(strFil))
				{
					bLoad = false;
					// An article object that is already persistent with the same number is reused,
					// which avoids reloading it from the database.
					if (artikel.IstPersistent() && (string.Compare(strIArtNr.Trim(), artikel.getIArtNr().Trim()) == 0))
					{
						bLoad = true;
					}
					else
					{
						bLoad = artikel.loadWithIArtNr(strIArtNr);
					}

					if (bLoad)
					{
						listBestGlobal = artikel.getVirtuellBestAll(vStrBestFil);
						for (i = 0; i < listBestGlobal.Keys.Count; i++)
						{
							strTmpFil = listBestGlobal.Keys[i];
							iBestTmp = listBestGlobal[strTmpFil];

							if (listVerfueg.ContainsKey(strIArtNr))
							{
								if (listVerfueg[strIArtNr].ContainsKey(strTmpFil))
								{
									// Entries for other branches that are already cached are
									// replaced by the fresh figures. Working copies in
									// listVerfuegTmp that were cloned earlier are not refreshed.
									listVerfueg[strIArtNr][strTmpFil] = iBestTmp;
								}
								else
								{
									listVerfueg[strIArtNr].Add(strTmpFil, iBestTmp);
								}
							}
							else
							{
								listBest = new SortedList<string, int[]>();
								listBest.Add(strTmpFil, iBestTmp);
								listVerfueg.Add(strIArtNr, listBest);
							}
						}
					}
				}
			}

			// If the bulk load did not cover strFil, the branch's stock is loaded on its own into
			// a zero-filled array with one slot per size up to MaxGroesse.
			if (!listVerfueg.ContainsKey(strIArtNr) ||
					!listVerfueg[strIArtNr].ContainsKey(strFil))
			{
				vErg = new int[MiroRo.Misc.AI_Einstellungen.MaxGroesse];
				for (i = 0; i < vErg.Length; i++)
				{
					vErg[i] = 0;
				}

				if (!artikel.IstPersistent() || (string.Compare(strIArtNr.Trim(), artikel.getIArtNr().Trim()) != 0))
				{
					if (!artikel.loadWithIArtNr(strIArtNr))
					{
						// If the article cannot be loaded, the zero array is returned without
						// being cached, so a later call for the same pair tries again.
						return vErg;
					}
				}
				// Copies no more than both lengths allow: sizes beyond MaxGroesse are dropped and
				// missing sizes stay 0. bMindern only affects this single-branch load.
				iTmpBest = artikel.getVirtuellBestAll(strFil, bMindern);
				for (i = 0; (i < iTmpBest.Length) && (i < vErg.Length); i++)
				{
					vErg[i] = iTmpBest[i];
				}

				if (listVerfueg.ContainsKey(strIArtNr))
				{
					listVerfueg[strIArtNr].Add(strFil, vErg);
				}
				else
				{
					slBest = new SortedList<string, int[]>();
					slBest.Add(strFil, vErg);
					listVerfueg.Add(strIArtNr, slBest);
				}
			}

			// The first request for a pair clones the cached stock into listVerfuegTmp. The
			// returned array is that working copy, so callers can reduce it while planning and
			// listVerfueg keeps the original figures.
			if (!listVerfuegTmp.ContainsKey(strIArtNr) ||
					!listVerfuegTmp[strIArtNr].ContainsKey(strFil))
			{
				iErg = (int[])((listVerfueg[strIArtNr])[strFil]);
				iBestTmp = (int[])(iErg.Clone());
				if (listVerfuegTmp.ContainsKey(strIArtNr))
				{
					listVerfuegTmp[strIArtNr].Add(strFil, iBestTmp);
				}
				else
				{
					slBestTmp = new SortedList<string, int[]>();
					slBestTmp.Add(strFil, iBestTmp);
					listVerfuegTmp.Add(strIArtNr, slBestTmp);
				}
			}
			// Later calls return the same working-copy array, so reductions made by earlier
			// positions carry over to later ones.
			vErg = (int[])((listVerfuegTmp[strIArtNr])[strFil]);
			return vErg;
		}

		private static int[] holeVerfuegbarenBestandFuerVerteilePositionen(string strIArtNr, string strFil, bool bMindern,
			SortedList<string, SortedList<string, int[]>> listVerfueg, SortedList<string, SortedList<string, int[]>> listVerfuegTmp,
            AI_Artikel artikel)
        {
            return holeVerfuegbarenBestandFuerVerteilePositionen(strIArtNr, strFil, bMindern, listVerfueg, listVerfuegTmp,
                artikel, (string[])null);
        }

        private static int[] holeVerfuegbarenBestandFuerVerteilePositionen(string strIArtNr, string strFil, bool bMindern,
            SortedList<string, SortedList<string, int[]>> listVerfueg, SortedList<string, SortedList<string, int[]>> listVerfuegTmp,
            AI_Artikel artikel, List<string> vStrBestFil)
        {
            string[] vStr = null;

            int i = 0;
            // Converts the branch list to an array for the main overload.
            vStr = new string[vStrBestFil.Count];
            for (i = 0; i < vStr.Length; i++)
            {
                vStr[i] = vStrBestFil[i];
            }

            return holeVerfuegbarenBestandFuerVerteilePositionen(strIArtNr, strFil, bMindern, listVerfueg, listVerfuegTmp, artikel, vStr);
        }


        /**** Rechnung ****/
        private static unsafe bool makeRechELO(CDateiObject* VSK_RECH)
        {
            // Archives an invoice record as document kind PAPIERART_RECHNUNG.
            return makeELO(VSK_RECH, AI_VersandParam.PAPIERART_RECHNUNG);
        }

        /**** Lieferschein ****/
        private static unsafe bool makeLiefELO(CDateiObject* VSK_LIEF)
        {
            // Archives a delivery-note record as document kind PAPIERART_LIEFERSCHEIN.
            return makeELO(VSK_LIEF, AI_VersandParam.PAPIERART_LIEFERSCHEIN);
        }

        /**** Gutschrift ****/
        private static unsafe bool makeGutsELO(CDateiObject* VSK_GUTS, bool bRetoure)
        {
            int iPapierart;

            // A return uses the returns-slip kind, any other credit note the credit-note kind.
            // Both go through the same makeELO call.
            if (bRetoure)
            {
                iPapierart = AI_VersandParam.PAPIERART_RETOURENSCHEIN;
            }
            else
            {
                iPapierart = AI_VersandParam.PAPIERART_GUTSCHRIFT;
            }

            return makeELO(VSK_GUTS, iPapierart);
        }

        /// <summary>
        /// Shortcut for getHerkunft with its flag set to false.
        /// </summary>
        public int getHerkunft()
        {
            return getHerkunft(false);
        }

        /// <summary>
        /// Schickt für cyvimex eine Mail mit den Versandpapieren zur Rechnung.
        /// 
        /// Ausgehend von der Versandbuch-Tabelle.
        /// </summary>
        /// <param name="strMailID"></param>
        /// <param name="strRechNr"></param>
        /// <returns>
        /// -1 wenn nichts geändert wurde,
        /// STATUS_RUEST_KEIN_RUESTEN wenn Änderung in Rüststatus, etc. vorgenommen wurde
        /// </returns>
        public static int cyvimexVersendeVersandpapiere(string strMailID, string strRechNr, bool bMovePDF)
        {
            DBDatei VSK_RECH = null;
            string strEmail;
            AI_VersandParam.Versandart vpEintrag = null;

            strEmail = null;
            Exception ex = null;
            int iReturn = -1;

            VSK_RECH = null;

            // Looks up the invoice by number in VSK_RECH through the VSK_RN index. A missing table
            // or invoice raises an exception, which is logged and rethrown below.
            try
            {
                VSK_RECH = new DBDatei("VSK_RECH");
                if (!VSK_RECH.isValid())
                {
                    throw new ApplicationException();
                }
                VSK_RECH.select("VSK_RN");
                if (VSK_RECH.HISSeek(strRechNr) != DBDatei.SUCCESS)
                {
                    throw new ApplicationException();
                }

                // The shipping type comes from the invoice's VS_KOSTEN field. Papers are mailed
                // only for the four carrier types listed. For any other type nothing is sent and
                // -1 is returned.
                vpEintrag = AI_VersandParam.getVersandart(VSK_RECH.GetInt("VS_KOSTEN"));

                if ((vpEintrag.m_iPaketdienst == AI_VersandParam.Paketdienste.paketdienstGLS)
                        || (vpEintrag.m_iPaketdienst == AI_VersandParam.Paketdienste.paketdienstCyvimex)
                        || (vpEintrag.m_iPaketdienst == AI_VersandParam.Paketdienste.paketdienstCyvimexDHLBarcode)
                        || (vpEintrag.m_iPaketdienst == AI_VersandParam.Paketdienste.paketdienstCyvimexDHL)
                   )
                {

                    strEmail = strMailID;

                    if ((strEmail == null) || (strEmail.Length == 0))
                    {
                        // Without an explicit address, the configured cyvimex address is used. If
                        // neither is set, an exception is raised and logged.
                        strEmail = MiroRoNET.GetIniApp("cyvimex", "MAILID", "");
                    }

                    if (strEmail.Length == 0)
                    {
                        throw new ApplicationException();
                    }

                    // The record is locked before mailing so that the status update below cannot
                    // clash with other writers. If the lock fails, nothing is sent and -1 is
                    // returned.
                    if (VSK_RECH.HISLock())
                    {
                        // RUESTATUS is set only after sendMailToCustomer reports success, so a
                        // failed mail leaves the status unchanged and the call returns -1.
                        if (sendMailToCustomer(strEmail, VSK_RECH.GetStr("BESTNR"), strRechNr, 1, (SendCompletedEventHandler)null))
                        {
                            iReturn = STATUS_RUEST_KEIN_RUESTEN;
                            VSK_RECH.Put("RUESTATUS", STATUS_RUEST_KEIN_RUESTEN);
                        }
                        VSK_RECH.unlock();
                    }
                }

                if (VSK_RECH.isValid())
                {
                    VSK_RECH.close();
                }

                if (VSK_RECH != null) { VSK_RECH.Dispose(); VSK_RECH = null; }


            }
            catch (System.Exception ex1)
            {
                // Closes and disposes the table, logs the error under the CYVIMEXMAILER action
                // with the invoice number, and then rethrows to the caller.
                ex = ex1;

                if (VSK_RECH != null)
                {
                    if (VSK_RECH.isValid())
                    {
                        VSK_RECH.close();
                    }

                    if (VSK_RECH != null) { VSK_RECH.Dispose(); VSK_RECH = null; }
                }

                addError2Prot(MiroRo.DrareFen.AI_VersandBestellung.AKTION.CYVIMEXMAILER,
                    string.Format("Versenden Versandpapiere Rechnung {0}.", strRechNr), ex.Message);

                throw ex;
            }  //Catch

            return iReturn;
        }

        /// <summary>
        /// True only when the cyvimex KeinRckPDF setting is exactly 1. The value is read once and
        /// cached in s_iCyvimexKeinRckPDF.
        /// </summary>
        private static bool CyvimexKeinRckPDF
        {
            get
            {
                // The -1 sentinel is replaced on the first read, so later changes to the setting
                // are not picked up while the process runs.
                if (s_iCyvimexKeinRckPDF < 0)
                {
                    s_iCyvimexKeinRckPDF = MiroRoNET.GetIniApp("cyvimex", "KeinRckPDF", 0);
                }

                if (s_iCyvimexKeinRckPDF == 1)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Erstellt ein Label für den Lieferschein
        /// </summary>
        /// <param name="strLiefNr"></param>
        /// <param name="vsart"></param>
        /// <param name="bSofortdruck"></param>
        /// <returns></returns>
        public static bool erstelleLabelFuerLieferschein(string strLiefNr, AI_VersandParam.Versandart vsart, bool bSofortdruck)
        {
            // Delivery-note labels reuse the invoice label routine, with false passed as its last
            // argument.
            return erstelleLabelFuerRechnung(strLiefNr, vsart, bSofortdruck, false);
        }

        /// <summary>
        /// Erstellt ein Label für den Lieferschein und druckt es sofort.
        /// </summary>
        /// <param name="strLiefNr"></param>
        /// <param name="vsart"></param>
        /// <returns></returns>
        public static bool erstelleLabelFuerLieferschein(string strLiefNr, AI_VersandParam.Versandart vsart)
        {
            // The two-argument overload always prints immediately.
            return erstelleLabelFuerLieferschein(strLiefNr, vsart, true);
        }
    }
}
