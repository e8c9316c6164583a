/*
 * Wraps a native CAI_Personal record. getObject parses a personnel number, zero-pads it to the
 * width in AI_Einstellungen.PersonalLen and passes the padded text to a two-argument constructor;
 * on any exception it falls back to an empty wrapper. Integer lookups are turned into text and
 * follow the same path. Parameterless getters forward with false as the second argument, and the
 * single-argument setters forward with true. The pointer constructor borrows its pointer, and
 * disposal runs OnFinalize before the MDL_WrapperBase cleanup.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using MiroRo;
using MiroRo.Misc;

namespace MiroRo.Basisdaten
{
    public partial class AI_Personal : MDL_WrapperBase
    {
        /// <summary>
        /// Set to true by init and cleared only when the pointer constructor adopts a non-null
        /// pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        unsafe private CAI_Personal* m_pPersonal;
        /// <summary>
        /// Borrows pPers without taking ownership. A null argument leaves the pointer null. If a
        /// step throws, the finally block disposes the base before the exception leaves the
        /// constructor.
        /// </summary>
        unsafe private AI_Personal(CAI_Personal* pPers)
        {
            bool bOK = false;
            try
            {
                this.init();
                if (pPers != null)
                {
                    this.m_pPersonal = pPers;
                    this.m_bPtrToDelete = false;
                }
                bOK = true;
            }
            finally
            {
                if (bOK == false)
                {
                    base.Dispose(true);
                }
            }
        }
        private void OnDispose()
        {
            this.OnFinalize();
        }

        public string getNummer()
        {
            string rVal = getNummer(false);
            return rVal;
        }
        public string getMandant()
        {
            string rVal = getMandant(false);
            return rVal;
        }
        public string getAnrede()
        {
            string rVal = getAnrede(false);
            return rVal;
        }
        public string getNachname()
        {
            string rVal = getNachname(false);
            return rVal;
        }
        public string getVorname()
        {
            string rVal = getVorname(false);
            return rVal;
        }
        public string getStrasse()
        {
            string rVal = getStrasse(false);
            return rVal;
        }
        public string getLand()
        {
            string rVal = getLand(false);
            return rVal;
        }
        public string getPLZ()
        {
            string rVal = getPLZ(false);
            return rVal;
        }
        public string getOrt()
        {
            string rVal = getOrt(false);
            return rVal;
        }
        public string getEMail()
        {
            string rVal = getEMail(false);
            return rVal;
        }
        public string getTelefon()
        {
            string rVal = getTelefon(false);
            return rVal;
        }
        public string getBeschreibung1()
        {
            string rVal = getBeschreibung1(false);
            return rVal;
        }
        public DateTime getGeburtsdatum()
        {
            DateTime rVal = getGeburtsdatum(false);
            return rVal;
        }
        public DateTime getEintrittsdatum()
        {
            DateTime rVal = getEintrittsdatum(false);
            return rVal;
        }
        public DateTime getAustrittsdatum()
        {
            DateTime rVal = getAustrittsdatum(false);
            return rVal;
        }
        /// <summary>
        /// getLenNummer and LenNummer both call Module1.eng() on every access, so they always
        /// return the same value and never cache it.
        /// </summary>
        unsafe public static int getLenNummer()
        {
            int rVal = Module1.eng();
            return rVal;
        }
        unsafe public static int LenNummer
        {
            get
            {
                int rVal = Module1.eng();
                return rVal;
            }
        }
        public string getKundenRefNr()
        {
            string rVal = getKundenRefNr(false);
            return rVal;
        }
        public string getVWLKonto()
        {
            string rVal = getVWLKonto(false);
            return rVal;
        }
        /// <summary>
        /// The single-argument setters pass true as the second argument, whereas the getters above
        /// pass false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public bool setMandant(string strMandant)
        {
            bool rVal = setMandant(strMandant, true);
            return rVal;
        }
        [return: MarshalAs(UnmanagedType.I1)]
        public bool setNachname(string strNachname)
        {
            bool rVal = setNachname(strNachname, true);
            return rVal;
        }
        [return: MarshalAs(UnmanagedType.I1)]
        public bool setVorname(string strVorname)
        {
            bool rVal = setVorname(strVorname, true);
            return rVal;
        }
        [return: MarshalAs(UnmanagedType.I1)]
        public bool setKundenRefNr(string strKundenRefNr)
        {
            bool rVal = setKundenRefNr(strKundenRefNr, true);
            return rVal;
        }
        /// <summary>
        /// Any exception inside the try, whether from parsing, formatting or the constructor,
        /// produces an empty AI_Personal instead of propagating, so the result is never null.
        /// </summary>
        unsafe public static AI_Personal getObject(string strPersNr, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Personal rVal;
            int lNo;
            string strFormat = null;
            lNo = 0;

            try
            {
                // Convert.ToInt32 throws on non-numeric text and on values outside the int range.
                // A null string converts to 0.
                lNo = System.Convert.ToInt32(strPersNr);
                // The doubled braces survive as literal braces. With PersonalLen 6 the format
                // becomes {0:D06}, so lNo 42 is written as 000042. Leading zeros in strPersNr are
                // lost in the parse and restored here to the configured width.
                strFormat = string.Format("{{0:D0{0}}}", AI_Einstellungen.PersonalLen);
                rVal = new AI_Personal(string.Format(strFormat, lNo), true);
            }
            catch (System.Exception)
            {
                rVal = new AI_Personal();
            }
            return rVal;
        }
        public static AI_Personal getObject(string strPersNr)
        {
            AI_Personal rVal = getObject(strPersNr, false);
            return rVal;
        }
        /// <summary>
        /// Routes through the string overload so that numeric and text lookups share one padding
        /// rule. For example, 7 becomes "7" and then, with PersonalLen 4, "0007".
        /// </summary>
        unsafe public static AI_Personal getObject(int lNo, [MarshalAs(UnmanagedType.I1)] bool bRefresh)
        {
            AI_Personal rVal;
            int theVar = lNo;
            rVal = getObject(theVar.ToString(), bRefresh);
            return rVal;
        }
        public static AI_Personal getObject(int lNo)
        {
            AI_Personal rVal = getObject(lNo, false);
            return rVal;
        }
        public static string getText(int lNo)
        {
            string rVal = getText(lNo, false);
            return rVal;
        }
        unsafe protected override void init()
        {
            this.m_bPtrToDelete = true;
            this.m_pPersonal = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// In both branches the base Dispose sits in a finally block, so MDL_WrapperBase cleanup
        /// still happens if OnDispose or OnFinalize throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions()]
        unsafe protected override void Dispose([MarshalAs(UnmanagedType.I1)] bool b)
        {
            if (b)
            {
                try
                {
                    this.OnDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    this.OnFinalize();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
