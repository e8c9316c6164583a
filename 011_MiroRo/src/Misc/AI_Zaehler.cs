using System;
using TaldeVik;

namespace MiroRo.Misc
{
    /// <summary>
    /// A numbered counter in the table ZAEHLER (DBF folder; ID N 4 = the ZAEHLER_ID value,
    /// ZAEHLER N 10 = the counter). Opened with bLock, the counter's record stays locked until
    /// UnLockZaehler or Dispose, so it also serves as a lock between workstations: istGueltig is
    /// false when the record could not be locked. The table and a missing record are created on
    /// first use.
    /// </summary>
    public class AI_Zaehler : AI_Modell
    {
        /// <summary>
        /// The numbers are stored in ZAEHLER.ID: never change or reuse one.
        /// </summary>
        public enum ZAEHLER_ID : int
        {
            RECHNR = 1,
            VERSAND_NACHLASS_LNR = 2,
            VORGANG_VERSANDLIEF = 3,
            RUESTKOP = 4,
            RUESTEN_LOCK = 5,
            LOCK_TBMARKET = 6,
            PKT_KOPF = 7,
            VKPROT_LOCK_VKP = 8,
            INVENTUR = 9,
            INVENTUR_RESTTAGE = 10,
            INVPREIS = 11,
            INV_BEW_ID = 12,
            Z_INVABWPAR = 13,
            ANZAHL_KASSENVERKAUF = 14,
            BACKOFF_WV = 15,
            ZAEHLER_ID_WEIMPKAS = 16,
            Datenaustausch_Orchestrator_VkReklG = 17,
        }

        protected ZAEHLER_ID m_eId;

        /// <summary>
        /// Table "ZAEHLER"
        /// </summary>
        protected DBDatei m_ZAEHLER;

        public AI_Zaehler(ZAEHLER_ID eId, bool bLock)
        {
            m_eId = eId;
            m_ZAEHLER = new DBDatei("ZAEHLER");
            if (!m_ZAEHLER.isValid())
            {
                FIELD4INFONet[] felder = new FIELD4INFONet[] {
                    new FIELD4INFONet("ID", 'N', 4, 0, 0),
                    new FIELD4INFONet("ZAEHLER", 'N', 10, 0, 0) };
                if (m_ZAEHLER.HISCreate("ZAEHLER", felder, true) != DBCode.__r4success)
                    return;
            }
            if (!sucheSatz())
            {
                if (m_ZAEHLER.NeuAppend() != DBCode.__r4success)
                    return;
                m_ZAEHLER.Put("ID", (int)m_eId);
                m_ZAEHLER.Put("ZAEHLER", 0);
                m_ZAEHLER.flush();
            }
            m_bIstPersistent = !bLock || m_ZAEHLER.HISLock();
            m_bLocked = bLock && m_bIstPersistent;
        }

        private bool sucheSatz()
        {
            for (m_ZAEHLER.HISTop(); !m_ZAEHLER.eof(); m_ZAEHLER.HISSkip())
            {
                if (m_ZAEHLER.GetInt("ID") == (int)m_eId)
                    return true;
            }
            return false;
        }

        public int HoleZaehler()
        {
            if (!istGueltig())
                return 0;
            return m_ZAEHLER.GetInt("ZAEHLER");
        }

        public void PutZaehler(int iZaehler)
        {
            if (!istGueltig())
                return;
            m_ZAEHLER.Put("ZAEHLER", iZaehler);
            m_ZAEHLER.flush();
        }

        public void UnLockZaehler()
        {
            UnLockZaehler(false);
        }

        /// <summary>
        /// Releases the lock; bSchliessen also closes the table.
        /// </summary>
        public void UnLockZaehler(bool bSchliessen)
        {
            if (m_bLocked)
            {
                m_ZAEHLER.flush();
                m_ZAEHLER.unlock();
                m_bLocked = false;
            }
            if (bSchliessen)
            {
                closeDateien();
                m_bIstPersistent = false;
            }
        }

        public override void closeDateien()
        {
            if (m_ZAEHLER != null && m_ZAEHLER.isValid())
                m_ZAEHLER.close();
        }

        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing && m_ZAEHLER != null)
                {
                    UnLockZaehler(true);
                    m_ZAEHLER.Dispose();
                }
                m_bDisposed = true;
            }
        }
    }
}
