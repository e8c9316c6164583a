/*
 * Wraps a native order object, reached through the m_pVerBest pointer, and lets managed code call
 * it through Module1. Load methods call initLoad before the native load. reset clears the native
 * object first, then runs initLoad and closeDateien. String getters turn native character pointers
 * into managed strings, and each takes a refresh flag that is passed through. Three ini settings
 * are read lazily into static caches that all instances share. The class also decides from country
 * and VAT ID rules whether a customer gets a net invoice. Chains of stock overloads fill omitted
 * trailing flags with false, one flag per hop.
 */
using System.Collections.Generic;
using System;
using System.IO;
using System.Runtime.InteropServices;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Kunden;
using MiroRo.Misc;
using HisUsr;


//*****************************************************************
//  Class MiroRo.DrareFen.AI_VersandBestellung
//*****************************************************************
namespace MiroRo.DrareFen
{
	public partial class AI_VersandBestellung
		: MDL_WrapperBase
	{
        /// <summary>
        /// Lazy caches for ini values, where -1 means not read yet; they are static, so every
        /// instance shares one read per process. An ini value of 0 or more is stored and never read
        /// again, but a negative ini value leaves the cache below zero, so the ini is read again on
        /// each access.
        /// </summary>
        private static int iAuswTeilRech = -1;
        private static int iTimeout = -1;
        private static int iFilterDatumMitZeit = -1;

        /// <summary>
        /// True whenever either of the two settings flags is set, without touching the ini.
        /// Otherwise it is true only if RECHNUNG/AuswTeilRech is positive. For example, an ini
        /// value of 2 gives true, while a missing key, which defaults to 0, gives false.
        /// </summary>
        private static bool AuswTeilRech
        {
            // The U1 marshalling attribute makes the bool cross the interop boundary as a single
            // byte; the same attribute is used on the bool returns and parameters throughout this
            // class.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool b;
                if (AI_Einstellungen.dorraTor || AI_Einstellungen.Lantenia)
                {
                    b = true;
                }
                else
                {
                    // The early return for the two flags means the ini key is never read in those
                    // setups, so iAuswTeilRech can stay at -1 for the whole run.
                    if (iAuswTeilRech < 0)
                    {
                        iAuswTeilRech = MiroRoNET.GetIniApp("RECHNUNG", "AuswTeilRech", 0);
                    }
                    b = iAuswTeilRech > 0;
                }
                return b;
            }
        }

        /// <summary>
        /// Returns the raw value of Misc/SMTP_Timeout, default 0, with no unit conversion or range
        /// check, so a 0 from a missing key is passed on as is.
        /// </summary>
        private static int SMTP_TimeoutMilliSec
        {
            get
            {
                if (iTimeout < 0)
                {
                    iTimeout = MiroRoNET.GetIniApp("Misc", "SMTP_Timeout", 0);
                }
                return iTimeout;
            }
        }

        /// <summary>
        /// True only if Filter/DatumMitZeit is positive. The integer is cached once and compared on
        /// each call, so a later ini change has no effect until the process restarts.
        /// </summary>
        private static bool FilterDatumMitZeit
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                if (iFilterDatumMitZeit < 0)
                {
                    iFilterDatumMitZeit = MiroRoNET.GetIniApp("Filter", "DatumMitZeit", 0);
                }
                return iFilterDatumMitZeit > 0;
            }
        }

        /// <summary>
        /// initLoad runs before the native load so that state from an earlier order is cleared
        /// before the native side fills the object. The bool result is the native call's success
        /// and is returned unchanged.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool load(long iBestellNr)
        {
            initLoad();
            return Module1.AI_VersandBestellung_load(m_pVerBest, iBestellNr);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool load(int iBestellNr)
        {
            initLoad();
            return load((long)iBestellNr);
        }

        /// <summary>
        /// Loads the order by an invoice number instead of the order number, with the same
        /// initLoad-then-native order as load.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool loadWithRechNr(int iNr)
        {
            initLoad();
            return Module1.AI_VersandBestellung_loadWithRechNr(m_pVerBest, iNr);
        }

        /// <summary>
        /// Loads by a delivery number, with the same initLoad step first; success comes from the
        /// native call.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool loadWithLiefNr(int iNr)
        {
            initLoad();
            return Module1.AI_VersandBestellung_loadWithLiefNr(m_pVerBest, iNr);
        }

        /// <summary>
        /// The order matters: the native object is reset first, then managed load state is
        /// reinitialised, then open files are closed, so no file stays attached to the cleared
        /// order.
        /// </summary>
        public unsafe void reset()
        {
            Module1.AI_VersandBestellung_reset(m_pVerBest);
            initLoad();
            closeDateien();
        }

        /// <summary>
        /// Releases the writer and then the lock file stream. Each field is set to null afterwards,
        /// so calling this twice is harmless.
        /// </summary>
        private void delSperren()
        {
            if (m_writer != null)
            {
                m_writer.Close();
                m_writer = null;
            }
            if (m_fs != null)
            {
                m_fs.Close();
                // The stream is closed before the delete; m_fs.Name still returns the path after
                // Close. A failed delete is swallowed and m_fs is cleared anyway, so that file is
                // not retried here.
                try
                {
                    File.Delete(m_fs.Name);
                }
                catch (System.Exception )
                {
                }
                m_fs = null;
            }
        }

        /// <summary>
        /// Decides net invoicing, trying each case in turn. It is false if the setting is off, if
        /// the address country is empty, or if that country equals the system country. With an EU
        /// system country, a non-EU address gives true and an EU address needs a non-empty VAT ID.
        /// A system country of CH gives true for any other country. Any other system country gives
        /// false. Example: system DE and address AT give true only with a VAT ID; system DE and
        /// address US give true.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool hatKundeNettoRech(AI_Kunde kunde, [MarshalAs(UnmanagedType.U1)] bool bLiefAdr)
        {
            bool bOk = false;
            string strAdrLand = null;
            string strSysLand = null;

            if (!AI_Einstellungen.VersandMitNettoRech)
            {
                bOk = false;
            }
            else
            {
                // bLiefAdr chooses the delivery-address country from getLandL over the main
                // country from getLand. Both are trimmed, so a country made only of spaces counts
                // as empty.
                if (bLiefAdr)
                {
                    strAdrLand = kunde.getLandL().Trim();
                }
                else
                {
                    strAdrLand = kunde.getLand().Trim();
                }

                if (strAdrLand.Length == 0)
                {
                    bOk = false;
                }
                else
                {
                    strSysLand = (AI_Einstellungen.Systemland.Trim());
                    // The comparison ignores case, so "de" and "DE" count as the same country and
                    // give false.
                    if (string.Compare(strAdrLand, strSysLand, true) == 0)
                    {
                        bOk = false;
                    }
                    else if (AI_Einstellungen.istEU_Land(strSysLand))
                    {
                        if (!AI_Einstellungen.istEU_Land(strAdrLand))
                        {
                            bOk = true;
                        }
                        else
                        {
                            // Only the length of the trimmed VAT ID is checked; its format is not
                            // validated here.
                            bOk = kunde.getUSTID().Trim().Length > 0;
                        }
                    }
                    else if (string.Compare(strSysLand, "CH", true) == 0)
                    {
                        bOk = true;
                    }
                    else
                    {
                        bOk = false;
                    }
                }
            }
            return bOk;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool hatKundeNettoRech(AI_Kunde kunde)
        {
            return hatKundeNettoRech(kunde, false);
        }


        /// <summary>
        /// Each overload forwards all its arguments and appends false for the next flag. An
        /// overload missing n trailing flags therefore passes through n hops, with each omitted
        /// flag set to false.
        /// </summary>
        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWV)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, bVirtuellBestandOnlineWV, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, false);
        }

        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, bVirtuellBestandVersand, false);
        }

        /// <summary>
        /// The shortest form: only bUnbearbeitetBlocken is given, so every following flag, starting
        /// with bVirtuellBestandVersand, becomes false through the chain.
        /// </summary>
        public SortedList<string, int[]> getBlockBestandProFil(string strIArtNr, string[] vInPutFils, [MarshalAs(UnmanagedType.U1)] bool bUnbearbeitetBlocken)
        {
            return getBlockBestandProFil(strIArtNr, vInPutFils, bUnbearbeitetBlocken, false);
        }

        /// <summary>
        /// Static chain for a single branch code in strFil instead of a branch array. As above,
        /// each hop appends false for the next omitted flag.
        /// </summary>
        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWV)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, bVirtuellBestandOnlineWV, false);
        }

        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, false);
        }

        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, false);
        }

        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, false);
        }

        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, false);
        }

        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, false);
        }

        /// <summary>
        /// The shortest single-branch form; every flag after bVirtuellBestandVersand ends up false.
        /// </summary>
        public static int[] getBlockFilBestand(string strIArtNr, string strFil, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand)
        {
            return getBlockFilBestand(strIArtNr, strFil, bVirtuellBestandVersand, false);
        }

        /// <summary>
        /// Static chain for stock over all branches, so no branch argument is taken. Each hop again
        /// appends false for the next omitted flag.
        /// </summary>
        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWV)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, bVirtuellBestandOnlineWV, false);
        }

        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineWE)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, bVirtuellBestandOnlineWE, false);
        }

        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandAnforderungen)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, bVirtuellBestandAnforderungen, false);
        }

        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandOnlineVerkauf)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, bVirtuellBestandOnlineVerkauf, false);
        }

        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandKundenauswahl)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, bVirtuellBestandKundenauswahl, false);
        }

        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersandAnforderung)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, bVirtuellBestandVersandAnforderung, false);
        }

        /// <summary>
        /// The shortest all-branch form; every flag after bVirtuellBestandVersand becomes false.
        /// </summary>
        public static int[] getBlockAllBestand(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bVirtuellBestandVersand)
        {
            return getBlockAllBestand(strIArtNr, bVirtuellBestandVersand, false);
        }

        /// <summary>
        /// Passes iJahr straight to the native count with no range check here.
        /// </summary>
        public static int getAnzRechnungen(int iJahr)
        {
            return Module1.AI_VersandBestellung_getAnzRechnungen(iJahr);
        }

        /// <summary>
        /// Passes -1 as the year; this file does not show how the native side treats -1.
        /// </summary>
        public static int getAnzRechnungen()
        {
            return getAnzRechnungen(-1);
        }

        /// <summary>
        /// With bNurBenutzerFilialen true, the list is limited to the branches returned by the
        /// current user from the mandant singleton. With false, null is passed as the branch array.
        /// </summary>
        public static SVersandBest[] getKundenBestellungen(string strIArtNr, [MarshalAs(UnmanagedType.U1)] bool bNurBenutzerFilialen)
        {
            SVersandBest[] result;
            if (bNurBenutzerFilialen)
            {
                result = getKundenBestellungen(strIArtNr, ((USR_User)USR_HisMandant.Exemplar()).getFilialen());
            }
            else
            {
                // The cast to string[] makes the call pick the branch-array overload explicitly.
                result = getKundenBestellungen(strIArtNr, (string[])null);
            }
            return result;
        }

        /// <summary>
        /// Defaults to limiting the result to the current user's branches.
        /// </summary>
        public static SVersandBest[] getKundenBestellungen(string strIArtNr)
        {
            return getKundenBestellungen(strIArtNr, true);
        }

        /// <summary>
        /// bRefresh is passed on to the native getter. The native character pointer goes through
        /// Module1.getStr, and the result is built into a new managed string, so later native
        /// changes do not alter a string already returned.
        /// </summary>
        public unsafe string getBestNr([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getBestNr(m_pVerBest, bRefresh)));
        }

        /// <summary>
        /// Parameterless getters pass false for bRefresh; this one and every other parameterless
        /// getter in the file do the same.
        /// </summary>
        public string getBestNr()
        {
            return getBestNr(false);
        }

        /// <summary>
        /// The three FremdId getters use the same pointer-to-string path as getBestNr; each reads
        /// its own native field.
        /// </summary>
        public unsafe string getFremdId([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getFremdId(m_pVerBest, bRefresh)));
        }

        public string getFremdId()
        {
            return getFremdId(false);
        }

        public unsafe string getFremdId2([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getFremdId2(m_pVerBest, bRefresh)));
        }

        public string getFremdId2()
        {
            return getFremdId2(false);
        }

        public unsafe string getFremdId3([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getFremdId3(m_pVerBest, bRefresh)));
        }

        public string getFremdId3()
        {
            return getFremdId3(false);
        }

        /// <summary>
        /// The KundMand and KundNr getters return the customer-related strings of the loaded order.
        /// Calling one before a successful load returns whatever the native object holds.
        /// </summary>
        public unsafe string getKundMand([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getKundMand(m_pVerBest, bRefresh)));
        }

        public string getKundMand()
        {
            return getKundMand(false);
        }

        public unsafe string getKundNr([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getKundNr(m_pVerBest, bRefresh)));
        }

        public string getKundNr()
        {
            return getKundNr(false);
        }

        /// <summary>
        /// The four Benutz getters follow the same pattern, one native field each; false is the
        /// default when no refresh flag is given.
        /// </summary>
        public unsafe string getBenutz1([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getBenutz1(m_pVerBest, bRefresh)));
        }

        public string getBenutz1()
        {
            return getBenutz1(false);
        }

        public unsafe string getBenutz2([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getBenutz2(m_pVerBest, bRefresh)));
        }

        public string getBenutz2()
        {
            return getBenutz2(false);
        }

        public unsafe string getBenutz3([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getBenutz3(m_pVerBest, bRefresh)));
        }

        public string getBenutz3()
        {
            return getBenutz3(false);
        }

        public unsafe string getBenutz4([MarshalAs(UnmanagedType.U1)] bool bRefresh)
        {
            return new string(Module1.getStr((NativeChar*)Module1.AI_VersandBestellung_getBenutz4(m_pVerBest, bRefresh)));
        }

        public string getBenutz4()
        {
            return getBenutz4(false);
        }
	}
}
