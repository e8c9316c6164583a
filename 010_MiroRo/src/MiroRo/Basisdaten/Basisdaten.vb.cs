/*
 * Wraps native CAI_Filiale and CAI_Firma records in the managed classes AI_Filiale and AI_Firma,
 * both built on MDL_WrapperBase. Pointer-backed instances come from static factories: for example,
 * getObject on AI_Filiale looks a pointer up through Module1.hca on Module1.FilialenColl() and
 * hands it to a private constructor. That constructor runs init first, then stores a non-null
 * pointer and clears m_bPtrToDelete. Most public members are short overloads that fill in default
 * arguments and forward to a fuller overload, so the defaults chosen here define what callers of
 * the short forms get. Teardown goes through Dispose(bool), which calls jxb or jxd before handing
 * over to MDL_WrapperBase.Dispose inside a finally block.
 */
using System;

namespace MiroRo.Basisdaten
{
    public partial class AI_Filiale : MDL_WrapperBase, IDisposable
    {
        /// <summary>
        /// NOTHING = -1 is the type value the four-argument getObjList forwards when the caller
        /// gives no type.
        /// </summary>
        public enum enumFILIALTYP
        {
            ONLINE = 1,
            STATIONAER = 0,
            NOTHING = -1
        }

        /// <summary>
        /// Has the same member names and values as AI_Firma.SortModus but is a distinct type, so
        /// one cannot be passed where the other is expected without a cast.
        /// </summary>
        public enum SortModus
        {
            sort_anzeige = 2,
            sort_nr = 1,
            sort_null = 0
        }

        /// <summary>
        /// Set to true by init and cleared only when the constructor receives a non-null pointer,
        /// so a wrapper built from null keeps true.
        /// </summary>
        protected bool m_bPtrToDelete;
        /// <summary>
        /// Null after init, and it stays null when the constructor is given null.
        /// </summary>
        private unsafe CAI_Filiale* m_pFiliale;

        /// <summary>
        /// Private, so pointer-based instances can only be created from inside the class, as
        /// getObject does.
        /// </summary>
        private unsafe AI_Filiale(CAI_Filiale* pFil)
        {
            // Stays false until the body completes, so any exception in init or later reaches the
            // finally block with false.
            bool bInitOk = false;
            try
            {
                // Runs first, so both fields hold known values (flag true, pointer null) before
                // the null check.
                init();
                // A null pointer is not treated as an error: the object keeps the init values and
                // counts as successfully initialised.
                if (pFil == null)
                {
                    bInitOk = true;
                    return;
                }
                m_pFiliale = pFil;
                // Cleared for a pointer handed in from outside, in contrast to the true that init
                // leaves.
                m_bPtrToDelete = false;
                bInitOk = true;
            }
            finally
            {
                // Calls MDL_WrapperBase.Dispose(true) directly rather than this class's override,
                // so jxb is not run after a failed construction; the exception still propagates.
                if (!bInitOk) { base.Dispose(true); }
            }
        }

        /// <summary>
        /// Each branch calls jxb exactly once and then MDL_WrapperBase.Dispose with the same flag;
        /// the true branch reaches jxb through DisposeManaged.
        /// </summary>
        protected override void Dispose(bool b)
        {
            if (b)
            {
                //getrennt aufrufen, damit das MDL_WrapperBase sicher
                //die Freigabe durchführen kann!
                try
                {
                    DisposeManaged();
                }
                finally
                {
                    // Runs in finally, so the base release still happens when DisposeManaged
                    // throws, and the exception continues afterwards.
                    base.Dispose(b);
                }
            }
            else
            {
                // Same ordering as the true branch: jxb first, base release guaranteed by the
                // finally.
                try
                {
                    jxb();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        /// <summary>
        /// Only calls jxb, the same step that the false branch of Dispose runs inline.
        /// </summary>
        private void DisposeManaged()
        {                       
            jxb();
        }

        /// <summary>
        /// The shortened overloads form a chain: getObjList() becomes (sort_nr, false, false), then
        /// (sort_nr, false, false, false), and finally the five-argument form with
        /// enumFILIALTYP.NOTHING. Every short form therefore ends with NOTHING as its type.
        /// </summary>
        public static AI_Filiale[] getObjList(SortModus modus,bool bRefresh,bool bNurLager,bool bNurBenutzerFil)
        {
            return getObjList(modus, bRefresh, bNurLager, bNurBenutzerFil, enumFILIALTYP.NOTHING);
        }
        public static AI_Filiale[] getObjList(SortModus modus, bool bRefresh, bool bNurLager)
        {
            return getObjList(modus, bRefresh, bNurLager, false);
        }
        public static AI_Filiale[] getObjList(SortModus modus,bool bRefresh)
        {
            return getObjList(modus, bRefresh, false);
        }
        public static AI_Filiale[] getObjList(SortModus modus)
        {
            // bRefresh and bNurLager default to false here, and bNurBenutzerFil is set to false
            // one step further down.
            return getObjList(modus, false, false);
        }
        public static AI_Filiale[] getObjList()
        {
            return getObjList(SortModus.sort_nr, false, false);
        }
        
        /// <summary>
        /// Looks up iNr in the collection that Module1.FilialenColl() returns, via Module1.hca, and
        /// forwards bRefresh to it; a non-null result is wrapped by the private constructor.
        /// </summary>
        public static unsafe AI_Filiale getObject(int iNr,bool bRefresh)
        {
            CAI_Filiale* pFil = Module1.hca(Module1.FilialenColl(), iNr,bRefresh);
            if (pFil != null)
            {
                return new AI_Filiale(pFil);
            }
            // When hca yields null, the caller still gets a new object from the parameterless
            // constructor. The result is never null, so a null comparison cannot detect a failed
            // lookup.
            return new AI_Filiale();
        }
        /// <summary>
        /// Passes false for bRefresh.
        /// </summary>
        public static AI_Filiale getObject(int iNr)
        {
            return(getObject(iNr, false));
        }
        
        public static AI_Filiale getObject(String strNr)
        {
            return(getObject(strNr, false));
        }

        /// <summary>
        /// Every parameterless getter in this class forwards to its one-argument overload with
        /// false. The setters below do not share one default, so check the flag before copying a
        /// setter.
        /// </summary>
        public String getNummer() 
        {
            return(getNummer(false));
        }
        public enumFILIALTYP getFilTyp() 
        {
            return(getFilTyp(false));
        }
        public String getKurz() 
        {
            return(getKurz(false));
        }
        public String getName1()
        {
            return(getName1(false));
        }
        public String getName2() 
        {
            return(getName2(false));
        }
        public String getLand() 
        {
            return(getLand(false));
        }
        public String getPLZ() 
        {
            return(getPLZ(false));
        }
        public String getOrt() 
        {
            return(getOrt(false));
        }
        public String getStrasse() 
        {
            return(getStrasse(false));
        }
        public String getTelefon() 
        {
            return(getTelefon(false));
        }
        public String getEMail() 
        {
            return(getEMail(false));
        }
        public int getTyp() 
        {
            return(getTyp(false));
        }
        public int getKontoLs() 
        {
            return(getKontoLs(false));
        }
        public String getILN() 
        {
            return(getILN(false));
        }
        public String getFirma() 
        {
            return(getFirma(false));
        }
        public String getAnzPos() 
        {
            return(getAnzPos(false));
        }
        
        /// <summary>
        /// Property form of getIst_Lager(), which forwards with false in turn.
        /// </summary>
        public bool IstLager 
        {
            get
            {
	            return(getIst_Lager());
            }
        }

        public bool getIst_Lager() 
        {
            return(getIst_Lager(false));
        }
        
        public String getEV_Nr() 
        {
            return(getEV_Nr(false));
        }
        public String getEV_Nr2() 
        {
            return(getEV_Nr2(false));
        }

        
        public String getEV_Passwort() 
        {
            return(getEV_Passwort(false));
        }
        public String getEV_Passwort2() 
        {
            return(getEV_Passwort2(false));
        }

        public bool getIst_EAN() 
        {
            return(getIst_EAN(false));
        }
        public String getWaehrung() 
        {
            return(getWaehrung(false));
        }
        public String getMandWaehrung() 
        {
            return(getMandWaehrung(false));
        }
        public String getMandant() 
        {
            return(getMandant(false));
        }
        
        /// <summary>
        /// These four static properties read their Module1 field on every access; the wrapper
        /// caches nothing.
        /// </summary>
        public static int DZV_Modus_Manuell
        {
	        get
	        {
		        return(Module1.bax);
	        }
        }
        public static int DZV_Modus_DZV
        {
            get
            {
                return (Module1.baw);
            }
        }
        public static int DZV_Modus_Mail
        {
            get
            {
                return (Module1.bav);
            }
        }
        public static int DZV_Modus_Stockmanager
        {
            get
            {
                return (Module1.bau);
            }
        }
        
        public int getOrModus() 
        {
            return(getOrModus(false));
        }
        public String getOrHaendlerFiliale() 
        {
            return(getOrHaendlerFiliale(false));
        }
        public bool getInaktiv() 
        {
            return(getInaktiv(false));
        }
        public bool IstWortmannWSTN
        {
            get
            {
                return (getIst_WortmannWSTN());
            }
        }

        public bool getIst_WortmannWSTN() 
        {
            return(getIst_WortmannWSTN(false));
        }
        public String getSchliessungsDatumISO() 
        {
            return(getSchliessungsDatumISO(false));
        }

        public String getW_IdNr() 
        {
            return( getW_IdNr(false));
        }
        public DateTime getLetztesVerkaufsdatum()
        {
            return(getLetztesVerkaufsdatum(false));
        }
        public DateTime getLetztesRuecknahmedatum()
        {
            return(getLetztesRuecknahmedatum(false));        
        }
        /// <summary>
        /// bDupKey is passed through unchanged, and the trailing flag is false.
        /// </summary>
        public bool setNummer(bool bDupKey, String strNummer)
        {
            return setNummer(bDupKey, strNummer, false);
        }
        /// <summary>
        /// Unlike most setters here, this one forwards true as its trailing flag, as do setInaktiv,
        /// setSchliessungsDatumISO and setW_IdNr. Changing one of these defaults changes the
        /// behaviour for every caller of the short form.
        /// </summary>
        public bool setFilTyp(enumFILIALTYP ftyp)
        {
            return setFilTyp(ftyp,true);
        }
        public bool setName1(String strName1) 
        {
            return setName1(strName1, false);
        }
        public bool setName2(String strName2) 
        {
            return(setName2(strName2, false));
        }
        public bool setStrasse(String strStrasse) 
        {
            return(setStrasse(strStrasse, false));
        }
        public bool setPLZ(String strPLZ) 
        {
            return setPLZ(strPLZ, false);
        }
        public bool setOrt(String strOrt) 
        {
            return(setOrt(strOrt, false));
        }
        public bool setILN(String strILN) 
        {
            return setILN(strILN, false);
        }
        public bool setEV_Nr(String strEV_Nr) 
        {
            return setEV_Nr(strEV_Nr, false);
        }
        public bool setEV_Nr2(String strEV_Nr2) 
        {
            return(setEV_Nr2(strEV_Nr2, false));
        }
        public bool setEV_Passwort(String strEV_Passwort) 
        {
            return setEV_Passwort(strEV_Passwort, false);
        }
        public bool setEV_Passwort2(String strEV_Passwort2) 
        {
            return(setEV_Passwort2(strEV_Passwort2, false));
        }
        #region "ermoeglicht EAN()"
        /// <summary>
        /// Both the value and bFeldVorhanden are forwarded; only the trailing flag is fixed, to
        /// false.
        /// </summary>
        public bool setIst_EAN(bool bIst_EAN,bool bFeldVorhanden) 
        {
            return setIst_EAN(bIst_EAN, bFeldVorhanden, false);
        }
        #endregion
        
        public bool setInaktiv(bool bInaktiv) 
        {
            return setInaktiv(bInaktiv, true);
        }
        public bool setIst_WortmannWSTN(bool bIst_WortmannWSTN) 
        {
            return(setIst_WortmannWSTN(bIst_WortmannWSTN, false));
        }
        public bool setSchliessungsDatumISO(String strSchliessDatISO) 
        {
            return setSchliessungsDatumISO(strSchliessDatISO, true);
        }
        public bool setW_IdNr(String strW_IdNr) 
        {
            return(setW_IdNr(strW_IdNr, true));
        }
        /// <summary>
        /// IstPersistent and isValid both return istGueltig(), so the two always agree.
        /// </summary>
        public bool IstPersistent()
        {
            return istGueltig();
        }
        public bool isValid() 
        {
             return(istGueltig());
        }

        /// <summary>
        /// Called at the start of the private constructor; a null pointer leaves these defaults in
        /// place.
        /// </summary>
        protected unsafe override void init()
        {
            m_bPtrToDelete = true;
            m_pFiliale = null;
        }

        protected void checkPtr()
        {
        }
    }

    public partial class AI_Firma : MDL_WrapperBase, IDisposable
    {
        #region "Enumeration SortModus"
        /// <summary>
        /// Same names and values as AI_Filiale.SortModus, but a separate type.
        /// </summary>
        public enum SortModus
        {
            sort_anzeige = 2,
            sort_nr = 1,
            sort_null = 0
        }
        #endregion

        /// <summary>
        /// Set to true by init and cleared by the pointer constructor when it stores a non-null
        /// pointer.
        /// </summary>
        protected bool m_bPtrToDelete;
        /// <summary>
        /// Null after init, and it stays null when the constructor is given null.
        /// </summary>
        private unsafe CAI_Firma* m_pFirma;

        /// <summary>
        /// Follows the same pattern as AI_Filiale.Dispose, with jxd in place of jxb: one call to
        /// jxd, then the base release with the same flag inside a finally.
        /// </summary>
        protected override void Dispose(bool b)
        {
            if (b)
            {
                //getrennt aufrufen, damit das MDL_WrapperBase sicher
                //die Freigabe durchführen kann!
                try
                {
                    DisposeManaged();
                }
                finally
                {
                    base.Dispose(b);
                }
            }
            else
            {
                try
                {
                    jxd();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        /// <summary>
        /// Only calls jxd, matching what the false branch of Dispose does inline.
        /// </summary>
        private void DisposeManaged()
        {                       
            jxd();
        }
        /// <summary>
        /// getObjList() uses sort_nr, and both short forms end at the two-argument overload with
        /// false as its second argument.
        /// </summary>
        public static AI_Firma[] getObjList(SortModus modus)
        {
            return (getObjList(modus, false));
        }
        public static AI_Firma[] getObjList()
        {
            return (getObjList(AI_Firma.SortModus.sort_nr));
        }
        /// <summary>
        /// Forwards the number string with false as the second argument.
        /// </summary>
        public static AI_Firma getObject(String strNr)
        {
            return (getObject(strNr, false));
        }

        /// <summary>
        /// As in AI_Filiale, every parameterless getter forwards to its one-argument overload with
        /// false.
        /// </summary>
        public String getNummer() 
        {
            return(getNummer(false));
        }

        public String getName1() 
        {
            return(getName1(false));
        }
        public String getName2() 
        {
            return(getName2(false));
        }
        public String getLand() 
        {
            return(getLand(false));
        }
        public String getPLZ() 
        {
            return(getPLZ(false));
        }
        public String getOrt() 
        {
            return(getOrt(false));
        }
        public String getStrasse() 
        {
            return(getStrasse(false));
        }
        public String getTelefon() 
        {
            return(getTelefon(false));
        }
        public String getILN() 
        {
            return(getILN(false));
        }
        public String getEV_Nr() 
        {
            return(getEV_Nr(false));
        }
        public String getUStID() 
        {
            return(getUStID(false));
        }
        public String getMandant() 
        {
            return(getMandant(false));
        }
        public int getDHL_Id() 
        {
            return(getDHL_Id(false));
        }
        public int getVersandXMLExport() 
        {
            return(getVersandXMLExport(false));
        }
        public String getECC_ID() 
        {
            return(getECC_ID(false));
        }
        public String getECC_Passwort() 
        {
            return(getECC_Passwort(false));
        }
        public int getRechtsForm() 
        {
            return(getRechtsForm(false));
        }
        /// <summary>
        /// Static, so it needs no instance. Module1.gza maps iRechtsForm to a pointer, which goes
        /// through glu, and the String constructor builds a managed string from the pointer glu
        /// returns.
        /// </summary>
        public static unsafe String getRechtsFormText(int iRechtsForm)
        {
            return new String(Module1.glu((NativeChar*)Module1.gza(iRechtsForm)));
        }
        /// <summary>
        /// Instance overload that forwards to getRechtsFormText(false); overload resolution keeps
        /// it apart from the static int version because the argument types differ.
        /// </summary>
        public String getRechtsFormText()
        {
            return(this.getRechtsFormText(false));
        }
  
        public String getW_IdNr() 
        {
            return(getW_IdNr(false));
        }
        public String getElsterSteuerNr() 
        {
            return(getElsterSteuerNr(false));
        }
        public bool getIstNatuerlichePerson() 
        {
            return(getIstNatuerlichePerson(false));
        }
        public String getNatPersIdNr() 
        {
            return(getNatPersIdNr(false));
        }
        public int getNatPersAnrede() 
        {
            return(getNatPersAnrede(false));
        }
        public String getNatPersAnredeText() 
        {
            return(getNatPersAnredeText(false));
        }
        public String getNatPersVorname() 
        {
            return(getNatPersVorname(false));
        }
        public String getNatPersNachname() 
        {
            return(getNatPersNachname(false));
        }
        public String getNatPersNamenszusatz() 
        {
            return(getNatPersNamenszusatz(false));
        }
        public DateTime getNatPersGeburtsdatum() 
        {
            return(getNatPersGeburtsdatum(false));
        }
        /// <summary>
        /// Forwards bDupKey unchanged, with false as the trailing flag.
        /// </summary>
        public bool setNummer(bool bDupKey, String strNummer)
        {
           return  setNummer(bDupKey, strNummer, false);
        }
        public bool setName1(String strName1) 
        {
            return(setName1(strName1, false));
        }
        public bool setName2(String strName2) 
        {
           return setName2(strName2, false);
        }
        public bool setStrasse(String strStrasse) 
        {
            return setStrasse(strStrasse, false);
        }
        public bool setPLZ(String strPLZ) 
        {
            return(setPLZ(strPLZ, false));
        }
        public bool setOrt(String strOrt) 
        {
            return(setOrt(strOrt, false));
        }
        public bool setILN(String strILN) 
        {
            return(setILN(strILN, false));
        }
        public bool setEV_NR(String strEV_NR) 
        {
            return(setEV_NR(strEV_NR, false));
        }

        public bool setMandant(String strMandant) 
        {
            return(setMandant(strMandant, false));
        }
        public bool setECC_ID(String strECC_ID) 
        {
            return(setECC_ID(strECC_ID, false));
        }
        public bool setECC_Passwort(String strECC_Passwort) 
        {
            return(setECC_Passwort(strECC_Passwort, false));
        }
        /// <summary>
        /// From here on, most setters pass true as the trailing flag: setRechtsForm, setW_IdNr,
        /// setIstNatuerlichePerson and every setNatPers setter. setElsterSteuerNr and the setters
        /// above this one pass false.
        /// </summary>
        public bool setRechtsForm(int lRechtsForm) 
        {
            return(setRechtsForm(lRechtsForm, true));
        }
        public bool setW_IdNr(String strW_IdNr) 
        {
            return(setW_IdNr(strW_IdNr, true));
        }
        public bool setElsterSteuerNr(String strElsterSteuerNr) 
        {
            return(setElsterSteuerNr(strElsterSteuerNr, false));
        }
        public bool setIstNatuerlichePerson(bool bIstNatuerlichePerson) 
        {
            return(setIstNatuerlichePerson(bIstNatuerlichePerson, true));
        }
        public bool setNatPersIdNr(String strNatPersIdNr) 
        {
            return(setNatPersIdNr(strNatPersIdNr, true));
        }
        public bool setNatPersAnrede(int iNatPersAnrede) 
        {
            return(setNatPersAnrede(iNatPersAnrede, true));
        }
        
        public bool setNatPersVorname(String strNatPersVorname) 
        {
            return(setNatPersVorname(strNatPersVorname, true));
        }
        public bool setNatPersNachname(String strNatPersNachname) 
        {
            return(setNatPersNachname(strNatPersNachname, true));
        }
        public bool setNatPersNamenszusatz(String strNatPersNamenszusatz) 
        {
            return(setNatPersNamenszusatz(strNatPersNamenszusatz, true));
        }
        public bool setNatPersGeburtsdatum(DateTime dtNatPersGeburtsdatum) 
        {
            return(setNatPersGeburtsdatum(dtNatPersGeburtsdatum, true));
        }
        /// <summary>
        /// Forwards with false.
        /// </summary>
        public bool checkSteuerNummern()
        {
            return(this.checkSteuerNummern(false));
        }
        /// <summary>
        /// IstPersistent and isValid both return istGueltig(), so they always agree.
        /// </summary>
        public bool IstPersistent()
        {
            return istGueltig();
        }
        public bool isValid() 
        {
             return(istGueltig());
        }
        /// <summary>
        /// Defaults applied first by the private constructor; they remain when it receives a null
        /// pointer.
        /// </summary>
        protected unsafe override void init()
        {
            m_bPtrToDelete = true;
            m_pFirma= null;
        }

        protected void checkPtr()
        {
        }
        /// <summary>
        /// Follows the AI_Filiale pointer constructor: init runs first, a null pointer leaves the
        /// defaults, and a non-null one is stored with m_bPtrToDelete cleared.
        /// </summary>
        private unsafe AI_Firma(CAI_Firma* pFirma)
        {
            // If anything throws before this becomes true, the finally block calls
            // MDL_WrapperBase.Dispose(true) directly, bypassing this class's override and thus
            // jxd, and the exception propagates.
            bool bInitOk = false;
            try
            {
                init();
                if (pFirma == null)
                {
                    bInitOk = true;
                    return;
                }
                m_pFirma = pFirma;
                m_bPtrToDelete = false;
                bInitOk = true;
            }
            finally
            {
                if (!bInitOk) { base.Dispose(true); }
            }
        }
    }
}
