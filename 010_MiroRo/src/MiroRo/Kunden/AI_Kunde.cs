/*
 * Managed wrapper around a native CAI_Kunde object. Static getObject overloads build a new wrapper
 * on every call. The many parameterless getters and one-argument setters forward to fuller
 * overloads that take an extra bool, passing false for reads and true for writes; getMerkmal is
 * the one getter that passes true. Duplicate lookups, a static extended-database check and
 * GetExtendDatabase, which opens the file named by IsInThisExtendDatabase, complete the class.
 * init and the private pointer constructor set the pointer and its flag, and Dispose sends both
 * disposal paths through FinalizeExec.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Microsoft.VisualC;

namespace MiroRo.Kunden
{	public partial class AI_Kunde : MDL_WrapperBase
	{
        /// <summary>
        /// Plain value record with public fields; as a struct it is copied on assignment, so
        /// editing a copy leaves the original untouched.
        /// </summary>
        public struct STRUCT_BV
        {
            public Int32 lBVNr;
            public string strKund_Nr;
            public string strKontoNr;
            public string strBLZ;
            public string strKreditInstitut;
            public string strKontoInhaber;
            public string strBIC;             /*!< der Business Identifier Code, internationale Bankadresse */
            public string strIBAN;            /*!< International Bank Account Number, IBAN (SEPA) */
            public string strAnschrift1;      /*!< Anschrift zeile 1 */
            public string strAnschrift2;      /*!< Anschrift zeile 2 */
            public string strBemerkung1;      /*!< Bemerkung zeile 1 */
            public string strBemerkung2;      /*!< Bemerkung zeile 2 */
            public string strBemerkung3;      /*!< Bemerkung zeile 3 */
            public string strBemerkung4;      /*!< Bemerkung zeile 4 */
            public string strBemerkung5;      /*!< Bemerkung zeile 5 */
            public string strMandant;         /*!< Mandanten-Nummer */
            public Int32 lKaufAnzahl;     /*!< Anzahl der Kaeufe */
            public double dKaufBetrag;       /*!< Umsatz des Kunden */
        };

        /// <summary>
        /// Value record of fourteen string fields; none is typed as bool or number, so any parsing
        /// is left to the code that reads it.
        /// </summary>
        public struct STRUCT_DSGVO
        {
            public string strFirma;
            public string strMandant;
            public string strKund_Nr;
            public string strZugestimmt;
            public string strEmail;
            public string strTelefon;
            public string strPost;
            public string strSMS;
            public string strUserDef1;
            public string strUserDef2;
            public string strUserDef3;
            public string strUserDef4;
            public string strUserDef5;
            public string strUserDef6;
        };

        #region KonstruktorenUndDestruktor 
        /// <summary>
        /// True after init, which is the default; false once the private constructor has stored a
        /// pointer that was handed in.
        /// </summary>
        protected bool m_bPtrToDelete;
        /// <summary>
        /// Native object that the instance accessors act on; null after init, and still null when
        /// the pointer constructor receives null.
        /// </summary>
        unsafe private CAI_Kunde* m_pKunde;

        /// <summary>
        /// init runs first, so a null argument returns early and keeps the default state, while a
        /// non-null pointer is stored with m_bPtrToDelete cleared. If init throws, fInitializing
        /// stays false and the finally block disposes the base before the exception leaves.
        /// </summary>
        unsafe private AI_Kunde(CAI_Kunde* pKund)
        {
            bool fInitializing = false;
            try
            {
                init();
                if(pKund==null)
                {
                    fInitializing = true;
                    return;
                }
                m_pKunde = pKund;
                m_bPtrToDelete = false;
                fInitializing = true;
            }
            finally
            {
                if(!fInitializing)
                    base.Dispose(true);
            }
        }

        [HandleProcessCorruptedStateExceptions]
        unsafe protected override void Dispose(bool b)
        {
            // Explicit disposal (b true) runs DisposeExec and finalization runs FinalizeExec;
            // either way, the finally makes the base Dispose run even when the local step throws.
            if (b)
            {
                try
                {
                    DisposeExec();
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
                    FinalizeExec();
                }
                finally
                {
                    base.
                                      Dispose(false);
                }
            }
        }
        #endregion

        /// <summary>
        /// Explicit disposal reuses the finalizer's work, so both paths release the object the same
        /// way.
        /// </summary>
        unsafe private void DisposeExec()
        {
            {
                FinalizeExec();
            }
        }
        
      	/// <summary>
      	/// Mind the argument order: the constructor receives the Mandant first and the customer
      	/// number second, the reverse of this method's parameters. Nothing is cached here, so two
      	/// calls with the same numbers give two distinct objects.
      	/// </summary>
      	public static AI_Kunde getObject(string strKundNr,string strMandantNr,[MarshalAs(UnmanagedType.U1)]bool bRefresh)
      	{
					AI_Kunde retObj = null;
					bRefresh = bRefresh;
					retObj = new AI_Kunde(strMandantNr,strKundNr);
					return retObj;
      	}

      	public static AI_Kunde getObject(string strKundNr,string strMandantNr)
      	{
					return getObject(strKundNr,strMandantNr,false);
      	}

      	/// <summary>
      	/// Builds the wrapper from the customer number alone through the one-string constructor,
      	/// again as a fresh object on each call.
      	/// </summary>
      	public static AI_Kunde getObject(string strKundNr,[MarshalAs(UnmanagedType.U1)]bool bRefresh)
      	{
					AI_Kunde retObj = null;
					bRefresh = bRefresh;
					retObj = new AI_Kunde(strKundNr);
					return retObj;
      	}

      	public static AI_Kunde getObject(string strKundNr)
      	{
					return getObject(strKundNr,false);
      	}
      	/// <summary>
      	/// Widens the number to long, turns it into decimal text (1234 becomes "1234") and lets the
      	/// string overload do the loading, so both forms share one lookup path.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool load(string strMandant,int iNr)
				{
					bool retb = false;
					long dummy_001 = (long)iNr;
					retb = load(strMandant,System.Convert.ToString(dummy_001));
					return retb;
				}
    	
      	/// <summary>
      	/// Same conversion without a Mandant: 7 becomes "7" and is handed to load(string).
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool load(int iNr)
				{
					bool retb = false;
					long dummy_001 = (long)iNr;
					retb = load(System.Convert.ToString(dummy_001));
					return retb;
				}
                                                                                  
      	/// <summary>
      	/// Each parameterless getter from here on forwards to an overload that takes a bool and
      	/// always passes false; the L-suffixed variants follow the same rule.
      	/// </summary>
      	public string getMandant()
      	{
					return getMandant(false);
      	}
      	
      	public string getNummer()
      	{
					return getNummer(false);
      	}
      	
      	public string getTitel()
      	{
					return getTitel(false);
      	}
      	
      	public string getFirma()
      	{
					return getFirma(false);
      	}
      	
      	public string getAnrede()
      	{
					return getAnrede(false);
      	}
      	
      	public string getAnredeSie()
      	{
					return getAnredeSie(false);
      	}
      	
      	public string getAnredeDu()
      	{
					return getAnredeDu(false);
      	}
      	
      	public string getAnredeIhr()
      	{
					return getAnredeIhr(false);
      	}
      	
      	public string getName1()
      	{
					return getName1(false);
      	}
      	
      	public string getName2()
      	{
					return getName2(false);
      	}
      	
      	public string getZusatz()
      	{
					return getZusatz(false);
      	}
      	
      	public string getLand()
      	{
					return getLand(false);
      	}
      	
      	public string getPLZ()
      	{
					return getPLZ(false);
      	}
      	
      	public string getOrt()
      	{
					return getOrt(false);
      	}
      	
      	public string getStrasse()
      	{
					return getStrasse(false);
      	}
      	
      	/// <summary>
      	/// Reads one numbered Bemerk line; the parameterless getBemerk below reads without a line
      	/// index.
      	/// </summary>
      	public string getBemerk(int iZeile)
      	{
					return getBemerk(iZeile,false);
      	}
      	
      	public string getBemerk()
      	{
					return getBemerk(false);
      	}
      	
      	public string getTelefon1()
      	{
					return getTelefon1(false);
      	}
      	
      	public string getTelefon1L()
      	{
					return getTelefon1L(false);
      	}
      	
      	public string getGroesse()
      	{
					return getGroesse(false);
      	}
      	
      	public string getWeite()
      	{
					return getWeite(false);
      	}
      	
      	public string getAbsatz()
      	{
					return getAbsatz(false);
      	}
            /// <summary>
            /// Forwards to getAbsatz(false), so it returns the same value as getAbsatz; setPLZ_Auto
            /// likewise writes through setAbsatz.
            /// </summary>
            public string getPLZ_Auto()
            {
                return getAbsatz(false);
            }
      	
      	/// <summary>
      	/// Returns a double rather than text, one of the few getters here that is not a string.
      	/// </summary>
      	public double getRabatt()
      	{
					return getRabatt(false);
      	}
      	
      	public string getRabattArt()
      	{
					return getRabattArt(false);
      	}
      	
      	/// <summary>
      	/// The U1 attribute gives the boolean a one-byte interop size, as on the other bool
      	/// parameters and returns in this class.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool getGesperrt()
      	{
					return getGesperrt(false);
      	}
      	
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool getKundenKarte()
      	{
					return getKundenKarte(false);
      	}
      	
      	public string getMobilTel()
      	{
					return getMobilTel(false);
      	}
      	
      	public string getMobilTelL()
      	{
					return getMobilTelL(false);
      	}
      	
      	public string getEmail()
      	{
					return getEmail(false);
      	}
      	
      	public string getEmailL()
      	{
					return getEmailL(false);
      	}
      	
      	public string getTelefax()
      	{
					return getTelefax(false);
      	}
      	
      	public string getTelefaxL()
      	{
					return getTelefaxL(false);
      	}
      	
      	public string getGeschlecht()
      	{
					return getGeschlecht(false);
      	}
      	
      	/// <summary>
      	/// The birth date comes back as a string, while setGebDatum also accepts a DateTime.
      	/// </summary>
      	public string getGebDatum()
      	{
					return getGebDatum(false);
      	}
                                                              
      	public string getFirmaL()
      	{
					return getFirmaL(false);
      	}
      	
      	public string getAnredeL()
      	{
					return getAnredeL(false);
      	}
      	
      	public string getAnredeDuL()
      	{
					return getAnredeDuL(false);
      	}
      	
      	public string getAnredeSieL()
      	{
					return getAnredeSieL(false);
      	}
      	
      	public string getName1L()
      	{
					return getName1L(false);
      	}
      	
      	public string getName2L()
      	{
					return getName2L(false);
      	}
      	
      	public string getZusatzL()
      	{
					return getZusatzL(false);
      	}
      	
      	public string getLandL()
      	{
					return getLandL(false);
      	}
      	
      	public string getPLZL()
      	{
					return getPLZL(false);
      	}
      	
      	public string getOrtL()
      	{
					return getOrtL(false);
      	}
      	
      	public string getStrasseL()
      	{
					return getStrasseL(false);
      	}
      	
      	public string getLeitcode()
      	{
					return getLeitcode(false);
      	}
      	
      	public string getUSTID()
      	{
					return getUSTID(false);
      	}
      	
      	public string getRefNummer()
      	{
					return getRefNummer(false);
      	}

      	/// <summary>
      	/// Each single-argument setter from here on passes true as the extra bool to its
      	/// two-argument overload and returns that overload's success flag.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTitel(string strTitel)
      	{
					return setTitel(strTitel,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTitelL(string strTitel)
      	{
					return setTitelL(strTitel,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setFirma(string strFirma)
      	{
					return setFirma(strFirma,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnrede(string strAnrede)
      	{
					return setAnrede(strAnrede,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeSie(string strAnredeSie)
      	{
					return setAnredeSie(strAnredeSie,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeIhr(string strAnredeIhr)
      	{
					return setAnredeIhr(strAnredeIhr,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeDu(string strAnredeDu)
      	{
					return setAnredeDu(strAnredeDu,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setName1(string strName1)
      	{
					return setName1(strName1,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setName2(string strName2)
      	{
					return setName2(strName2,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setZusatz(string strZusatz)
      	{
					return setZusatz(strZusatz,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setLand(string strLand)
      	{
					return setLand(strLand,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setPLZ(string strPLZ)
      	{
					return setPLZ(strPLZ,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setOrt(string strOrt)
      	{
					return setOrt(strOrt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setStrasse(string strStrasse)
      	{
					return setStrasse(strStrasse,true);
      	}
      	
      
      	/// <summary>
      	/// Writes one numbered Bemerk line; the string-only overload below writes without a line
      	/// index.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setBemerk(int iZeile,string strBemerk)
      	{
					return setBemerk(iZeile,strBemerk,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setBemerk(string strBemerk)
      	{
					return setBemerk(strBemerk,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setLeitcode(string strLeitcode)
      	{
					return setLeitcode(strLeitcode,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTelefon1(string strTelefon1)
      	{
					return setTelefon1(strTelefon1,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTelefon1L(string strTelefon1L)
      	{
					return setTelefon1L(strTelefon1L,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setGroesse(string strGroesse)
      	{
					return setGroesse(strGroesse,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setWeite(string strWeite)
      	{
					return setWeite(strWeite,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAbrDatum(string Value)
      	{
					return setAbrDatum(Value,true);
      	}
      	
      
      	/// <summary>
      	/// The amount is handed on unchanged as a double, as setRabatt does with its value.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAbrSumme(double Value)
      	{
					return setAbrSumme(Value,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAbsatz(string strAbsatz)
      	{
					return setAbsatz(strAbsatz,true);
      	}

            /// <summary>
            /// Writes through setAbsatz, so it changes the same value that setAbsatz changes and
            /// that getAbsatz and getPLZ_Auto read.
            /// </summary>
            [return: MarshalAs(UnmanagedType.U1)]
            public bool setPLZ_Auto(string strPLZ_Auto)
            {
                return setAbsatz(strPLZ_Auto, true);
            }
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setRabatt(double dRabatt)
      	{
					return setRabatt(dRabatt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setRabattArt(string strRabattArt)
      	{
					return setRabattArt(strRabattArt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setGesperrt([MarshalAs(UnmanagedType.U1)]bool bGesperrt)
      	{
					return setGesperrt(bGesperrt,true);
      	}
      	
      
      	/// <summary>
      	/// The parameter is named bGesperrt but goes to setKundenKarte, not to setGesperrt.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setKundenKarte([MarshalAs(UnmanagedType.U1)]bool bGesperrt)
      	{
					return setKundenKarte(bGesperrt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTelefax(string strTelefax)
      	{
					return setTelefax(strTelefax,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setTelefaxL(string strTelefaxL)
      	{
					return setTelefaxL(strTelefaxL,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setMobilTel(string strMobilTel)
      	{
					return setMobilTel(strMobilTel,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setMobilTelL(string strMobilTel)
      	{
					return setMobilTelL(strMobilTel,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setDatumKarte(string strText)
      	{
					return setDatumKarte(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setFamNummer(string strText)
      	{
					return setFamNummer(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setEmail(string strEmail)
      	{
					return setEmail(strEmail,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setEmailL(string strEmailL)
      	{
					return setEmailL(strEmailL,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setGeschlecht(string strGeschlecht)
      	{
					return setGeschlecht(strGeschlecht,true);
      	}
      	
      
      	/// <summary>
      	/// The birth date can be set from a DateTime or from text; both overloads pass true onward.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setGebDatum(DateTime dt)
      	{
					return setGebDatum(dt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setGebDatum(string strDatum)
      	{
					return setGebDatum(strDatum,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setKred_Inst(string strKred_Inst)
      	{
					return setKred_Inst(strKred_Inst,true);
      	}
      	
      
      	/// <summary>
      	/// The BLZ is an int here and in getBLZ, while the account number and holder are passed as
      	/// strings.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setBLZ(int lBLZ)
      	{
					return setBLZ(lBLZ,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setKontoStr(string strKontoStr)
      	{
					return setKontoStr(strKontoStr,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setKontoInh(string strKontoStr)
      	{
					return setKontoInh(strKontoStr,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setFreiText(string strText)
      	{
					return setFreiText(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setRefNummer(string strText)
      	{
					return setRefNummer(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setDupName1(string strText)
      	{
					return setDupName1(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setDupName2(string strText)
      	{
					return setDupName2(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setDupOrt(string strText)
      	{
					return setDupOrt(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setDupStrasse(string strText)
      	{
					return setDupStrasse(strText,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setUSTID(string strUSTID)
      	{
					return setUSTID(strUSTID,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setFirmaL(string strFirmaL)
      	{
					return setFirmaL(strFirmaL,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeL(string strAnrede)
      	{
					return setAnredeL(strAnrede,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeDuL(string strAnrede)
      	{
					return setAnredeDuL(strAnrede,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeSieL(string strAnrede)
      	{
					return setAnredeSieL(strAnrede,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setAnredeIhrL(string strAnrede)
      	{
					return setAnredeIhrL(strAnrede,true);
      	}

      	/// <summary>
      	/// Unlike every other getter here, this one passes true as the extra argument, not false.
      	/// </summary>
      	public int getMerkmal(int iMerkmal)
      	{
					return getMerkmal(iMerkmal,true);
      	}

      	/// <summary>
      	/// Both ints are passed on unchanged, followed by true.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setMerkmal(int iZeile,int iMerkmal)
      	{
					return setMerkmal(iZeile,iMerkmal,true);
      	}
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setName1L(string strName1)
      	{
					return setName1L(strName1,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setName2L(string strName2)
      	{
					return setName2L(strName2,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setZusatzL(string strZusatz)
      	{
					return setZusatzL(strZusatz,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setLandL(string strLand)
      	{
					return setLandL(strLand,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setPLZL(string strPLZ)
      	{
					return setPLZL(strPLZ,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setOrtL(string strOrt)
      	{
					return setOrtL(strOrt,true);
      	}
      	
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setStrasseL(string strStrasse)
      	{
					return setStrasseL(strStrasse,true);
      	}

      	/// <summary>
      	/// Both Leitcode helpers pass false to their one-argument overloads.
      	/// </summary>
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool LeitCodeErmittelbar()
      	{
					return LeitCodeErmittelbar(false);
      	}
      		
      	
      	public string ErmittleLeitCode()
      	{
					return ErmittleLeitCode(false);
      	}

      	/// <summary>
      	/// In the static chain, leaving out strOhneKund_Nr passes an empty string, and the
      	/// six-string form then adds false as the final bool before reaching the seven-argument
      	/// version.
      	/// </summary>
      	public static int[] getDubletten(string strMandant,string strVorname,string strNachname,string strOrt,string strStrasse,string strOhneKund_Nr)
      	{
					return getDubletten(strMandant,strVorname,strNachname,strOrt,strStrasse,strOhneKund_Nr,false);
      	}

      	public static int[] getDubletten(string strMandant,string strVorname,string strNachname,string strOrt,string strStrasse)
      	{
					return getDubletten(strMandant,strVorname,strNachname,strOrt,strStrasse,"");
      	}

      	/// <summary>
      	/// Lookup by customer number: bExklusive defaults to false, and these forwarders always
      	/// pass false as the final bool.
      	/// </summary>
      	public static int[] getDubletten(string strMandant,string strKund_Nr,[MarshalAs(UnmanagedType.U1)]bool bExklusive)
      	{
					return getDubletten(strMandant,strKund_Nr,bExklusive,false);
      	}

      	public static int[] getDubletten(string strMandant,string strKund_Nr)
      	{
					return getDubletten(strMandant,strKund_Nr,false);
      	}

      	/// <summary>
      	/// The instance forms take the number as an int or use this object alone, and fill each
      	/// trailing bool with false; getDubletten() therefore ends up as getDubletten(false,
      	/// false).
      	/// </summary>
      	public int[] getDubletten(string strMandant,int iKund_Nr,[MarshalAs(UnmanagedType.U1)]bool bExklusive)
      	{
					return this.getDubletten(strMandant,iKund_Nr,bExklusive,false);
      	}

      	public int[] getDubletten(string strMandant,int iKund_Nr)
      	{
					return this.getDubletten(strMandant,iKund_Nr,false);
      	}
      	
      	public int[] getDubletten([MarshalAs(UnmanagedType.U1)]bool bExklusive)
      	{
					return this.getDubletten(bExklusive,false);
      	}
      	
      	public int[] getDubletten()
      	{
					return this.getDubletten(false);
      	}
      	
      	/// <summary>
      	/// Static native call with no arguments; it uses no state of any wrapper instance.
      	/// </summary>
      	public static void FuelleDupFelder()
      	{
					NativeMethods.FuelleDupFelder();
      	}

      	public string getKred_Inst()
      	{
					return getKred_Inst(false);
      	}
      	
      
      	public int getBLZ()
      	{
					return getBLZ(false);
      	}
      	
      
      	public string getKontoStr()
      	{
					return getKontoStr(false);
      	}
      	
      
      	public string getKontoInhaber()
      	{
					return getKontoInhaber(false);
      	}
      	
      	public string getBIC()
      	{
					return getBIC(false);
      	}
      	
      	public string getIBAN()
      	{
					return getIBAN(false);
      	}
      	
      	/// <summary>
      	/// getZuElDatVer, getVergessen and their setters follow the same rule: false for reads,
      	/// true for writes.
      	/// </summary>
      	public string getZuElDatVer()
      	{
					return getZuElDatVer(false);
      	}
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setZuElDatVer(string strZuElDatVer)
      	{
					return setZuElDatVer(strZuElDatVer,true);
      	}
      	public string getVergessen()
      	{
					return getVergessen(false);
      	}
      
      	[return: MarshalAs(UnmanagedType.U1)]
      	public bool setVergessen(string strVergessen)
      	{
					return setVergessen(strVergessen,true);
      	}
      	
      	/// <summary>
      	/// Asks native code on every access; the property caches nothing.
      	/// </summary>
      	public static bool IsExtendDatabase
      	{
      		[return: MarshalAs(UnmanagedType.U1)]
      		get
      		{
						return NativeMethods.IsExtendDatabase();

      		}
      		
      	}

      
      	/// <summary>
      	/// Forwards with true; GetExtendDatabase treats the result as a file path, blank when there
      	/// is none.
      	/// </summary>
      	public static string IsInThisExtendDatabase(string strMandant,string strKundNr)
      	{
					return IsInThisExtendDatabase(strMandant,strKundNr,true);
      	}
		
        /// <summary>
        /// Returns an open DBDatei only when IsInThisExtendDatabase yields a non-blank path and the
        /// file reports isValid, and null otherwise. A returned object is IDisposable and is not
        /// disposed here, so disposing it falls to the caller.
        /// </summary>
        public TaldeVik.DBDatei GetExtendDatabase (string strMandant, string strKundNr)
        { 
					string strDBFile;
					IDisposable typewrap_T0 = null;
					TaldeVik.DBDatei dbfile = null;
					dbfile = null;
					strDBFile = null;
					dbfile = null;
					strDBFile = IsInThisExtendDatabase(strMandant,strKundNr);
					// Whitespace counts as no path: "  " trims to length 0, so no file is opened.
					if(strDBFile.Trim().Length > 0)
					{
						dbfile = new TaldeVik.DBDatei(strDBFile);
						// An invalid file is disposed at once, which frees its resources before
						// null is returned.
						if(! dbfile.isValid() )
						{
							typewrap_T0 = dbfile;
							if (typewrap_T0 != null) { typewrap_T0.Dispose();}
							dbfile = null;
						}
					}
                    return dbfile; 
        }

    	/// <summary>
    	/// Runs first in the pointer constructor, which overrides both values when given a non-null
    	/// pointer.
    	/// </summary>
    	unsafe protected override void init()
    	{
				m_bPtrToDelete = true;
				m_pKunde = null;
    	}

      	protected void checkPtr()
      	{
      	}
	}
}
