using System;
using System.Collections.Generic;

using TaldeVik;

namespace MiroRo.Reklamation
{
    /// <summary>
    /// A complaint: its header in RV_REKLA (key REKLAM_NR, tag RV_REKLA), the branch records in
    /// RV_FIL (tag RV_FIL) and the price records in RV_PREIS, all carrying REKLAM_NR.
    /// </summary>
    public class AI_Reklamation : IDisposable
    {
        /// <summary>
        /// Kind of complaint. Its number is not shown by the code; it is stored once insert is
        /// written.
        /// </summary>
        public enum REK_TYP
        {
            REK_AUTOMATISCH
        }

        protected string m_strReklamNr = string.Empty;
        protected bool m_bIstPersistent = false;

        /// <summary>
        /// Loads the complaint strReklamNr; IstPersistent tells whether it exists.
        /// </summary>
        public AI_Reklamation(string strReklamNr)
        {
            using (DBDatei RV_REKLA = new DBDatei("RV_REKLA"))
            {
                if (RV_REKLA.isValid() && RV_REKLA.select("RV_REKLA") == DBCode.__r4success
                    && RV_REKLA.HISSeek(strReklamNr) == DBCode.__r4success
                    && RV_REKLA.GetTrim("REKLAM_NR") == strReklamNr.Trim())
                {
                    m_strReklamNr = RV_REKLA.GetStr("REKLAM_NR");
                    m_bIstPersistent = true;
                }
                RV_REKLA.close();
            }
        }

        /// <summary>
        /// Creates a complaint for one article (quantities per size index) and returns it.
        /// </summary>
        public static AI_Reklamation insert(string strArtikelID, REK_TYP eTyp, string strArg3, string strArg4,
                                            string strFiliale, DateTime dtDatum, List<int> listGroessenMenge,
                                            string strFehlerart, string strFehlerbeschreibung1, string strFehlerbeschreibung2,
                                            string strVonKundeText, string strKommentar, bool bKasse,
                                            string strVerkaufID, string strIDBuchungsergebnis)
        {
            throw new NotImplementedException("AI_Reklamation.insert");
        }

        public bool IstPersistent()
        {
            return m_bIstPersistent;
        }

        public string getReklamNr()
        {
            return m_strReklamNr;
        }

        /// <summary>
        /// Deletes the complaint's header and, with bMitUnterdateien, its RV_FIL and RV_PREIS
        /// records. False when the header could not be locked.
        /// </summary>
        public bool deleteIt(bool bMitUnterdateien)
        {
            if (!m_bIstPersistent)
                return false;
            using (DBDatei RV_REKLA = new DBDatei("RV_REKLA"))
            {
                if (!RV_REKLA.isValid() || RV_REKLA.select("RV_REKLA") != DBCode.__r4success
                    || RV_REKLA.HISSeek(m_strReklamNr) != DBCode.__r4success || !RV_REKLA.HISLock())
                    return false;
                RV_REKLA.LoeschSatz();
                RV_REKLA.flush();
                RV_REKLA.unlock();
                RV_REKLA.close();
            }
            if (bMitUnterdateien)
            {
                foreach (string strDatei in new string[] { "RV_FIL", "RV_PREIS" })
                {
                    using (DBDatei datei = new DBDatei(strDatei))
                    {
                        if (!datei.isValid())
                            continue;
                        datei.select();
                        for (datei.HISTop(); !datei.eof(); datei.HISSkip())
                        {
                            if (datei.GetStr("REKLAM_NR") == m_strReklamNr && datei.HISLock())
                            {
                                datei.LoeschSatz();
                                datei.unlock();
                            }
                        }
                        datei.flush();
                        datei.close();
                    }
                }
            }
            m_bIstPersistent = false;
            return true;
        }

        /// <summary>
        /// The object keeps no table open.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
