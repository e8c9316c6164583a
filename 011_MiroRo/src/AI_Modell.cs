using System;

namespace MiroRo
{
    /// <summary>
    /// Abstract base of the business classes written in C# (inventory, till import, picking,
    /// shipping parameters, exports). A derived class keeps its tables open while it works,
    /// closes them in closeDateien and sets m_bIstPersistent once its record was loaded or
    /// inserted; m_bLocked reports whether the last write failed on a record lock.
    /// </summary>
    public abstract class AI_Modell : IDisposable
    {
        protected bool m_bDisposed;
        protected bool m_bIstPersistent;
        protected bool m_bLocked;

        public AI_Modell()
        {
            m_bDisposed = false;
            init();
        }

        /// <summary>
        /// Back to "nothing loaded": the derived reset() calls this before clearing its own
        /// values.
        /// </summary>
        protected void init()
        {
            m_bIstPersistent = false;
            m_bLocked = false;
        }

        /// <summary>
        /// Closes every table the object opened.
        /// </summary>
        public abstract void closeDateien();

        /// <summary>
        /// True while the object stands for a stored record.
        /// </summary>
        public bool istGueltig()
        {
            return m_bIstPersistent;
        }

        /// <summary>
        /// A derived class that can reload its record does so when bRefresh is set; the base knows
        /// only the cached state.
        /// </summary>
        public virtual bool istPersistent(bool bRefresh)
        {
            return istGueltig();
        }

        public bool istPersistent()
        {
            return istPersistent(false);
        }

        public bool Persistent
        {
            get
            {
                return istPersistent(false);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                }
                m_bDisposed = true;
            }
        }
    }
}
