/*
 * Gives the AI_DispoPreisGrp wrapper its convenience surface over a native CAI_DispoPreisGrp
 * object held by pointer. Most members are short overloads that forward to a fuller variant of the
 * same name with a fixed trailing argument: getters pass false as their refresh flag, setters pass
 * true as their write flag, and loadPreisGrp passes 1. Three indexed getters and three indexed
 * setters route an index from 1 to 10 to the matching numbered slot method, so callers can loop
 * over the ten slots instead of naming each one. init clears the pointer after base
 * initialization, and Dispose reaches kca on both the disposing and non-disposing paths before
 * handing over to the base class.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;

namespace MiroRo.Disposition
{
    public partial class AI_DispoPreisGrp : MDL_WrapperBase
    {
        /// <summary>
        /// Raw pointer to the native CAI_DispoPreisGrp instance; init resets it to null after the
        /// base class has initialized.
        /// </summary>
        unsafe private CAI_DispoPreisGrp* m_pDispoPreisGrp;

        /// <summary>
        /// Teardown used by Dispose(true). It only calls kca, the same call the non-disposing
        /// branch makes directly, so both paths release through one routine.
        /// </summary>
        private void destruct() { kca(); }
        /// <summary>
        /// Forwards with 1 as the fourth argument and returns the full overload's result unchanged,
        /// so a false from it reaches the caller as is.
        /// </summary>
        public bool loadPreisGrp(string strAuftragsnummerIntern, string strMandant, string strFil) { bool b = loadPreisGrp(strAuftragsnummerIntern,strMandant,strFil,1); return b; }
        /// <summary>
        /// Each parameterless getter from here on forwards to its one-flag overload with false for
        /// that flag. This is the same position the indexed getters below fill with bRefresh.
        /// </summary>
        public string getIArtNr() { string b = getIArtNr(false); return b; }
        public string getGruppe() { string b = getGruppe(false); return b; }
        public Int32 getGrAnf() { Int32 b = getGrAnf(false); return b; }
        public Int32 getGrEnd() { Int32 b = getGrEnd(false); return b; }
        public Int32 getGrVon() { Int32 b = getGrVon(false); return b; }
        public Int32 getGrBis() { Int32 b = getGrBis(false); return b; }
        public Double getEKPreis() { Double b = getEKPreis(false); return b; }
        public Double getRabatt() { Double b = getRabatt(false); return b; }
        /// <summary>
        /// Forms of getRabattProz that take arguments pass false as the last flag. The form taking
        /// only dEKBrutto also fixes bMitSkonto to true, so getRabattProz(x) gives the same result
        /// as getRabattProz(x, true).
        /// </summary>
        public Double getRabattProz(Double dEKBrutto, bool bMitSkonto) { Double b = getRabattProz(dEKBrutto,bMitSkonto,false); return b; }
        public Double getRabattProz(Double dEKBrutto) { Double b = getRabattProz(dEKBrutto,true,false); return b; }
        /// <summary>
        /// Unlike the forms above, no dEKBrutto is passed here; it forwards to the (bool, bool)
        /// overload with false last.
        /// </summary>
        public Double getRabattProz(bool bMitSkonto) { Double b = getRabattProz(bMitSkonto,false); return b; }
        public Double getSkonto() { Double b = getSkonto(false); return b; }
        public Int32 getSkontoTage() { Int32 b = getSkontoTage(false); return b; }
        public Double getReklaRab() { Double b = getReklaRab(false); return b; }
        public Double getTransKost() { Double b = getTransKost(false); return b; }
        public Int32 getValuta() { Int32 b = getValuta(false); return b; }
        /// <summary>
        /// Both getRedSkonto forms append false, but they reach different full overloads: one with
        /// dEKBrutto and one without.
        /// </summary>
        public Double getRedSkonto(Double dEKBrutto) { Double b = getRedSkonto(dEKBrutto,false); return b; }
        public Double getRedSkonto() { Double b = getRedSkonto(false); return b; }
        /// <summary>
        /// The getEKNetto forms set bMitSkonto to true when it is omitted. For example,
        /// getEKNetto() becomes getEKNetto(true, false), and getEKNetto(d) becomes getEKNetto(d,
        /// true, false).
        /// </summary>
        public Double getEKNetto(Double dEKBrutto, bool bMitSkonto) { Double b = getEKNetto(dEKBrutto,bMitSkonto,false); return b; }
        public Double getEKNetto(Double dEKBrutto) { Double b = getEKNetto(dEKBrutto,true,false); return b; }
        public Double getEKNetto(bool bMitSkonto) { Double b = getEKNetto(bMitSkonto,false); return b; }
        public Double getEKNetto() { Double b = getEKNetto(true,false); return b; }
        public Double getVK1() { Double b = getVK1(false); return b; }
        public Double getVK2() { Double b = getVK2(false); return b; }
        public Double getVK3() { Double b = getVK3(false); return b; }
        public Double getPraemie() { Double b = getPraemie(false); return b; }
        public string getKat_Nr() { string b = getKat_Nr(false); return b; }
        public string getPrAktiv() { string b = getPrAktiv(false); return b; }
        public string getWaehrung() { string b = getWaehrung(false); return b; }
        public Double getWaehrKurs() { Double b = getWaehrKurs(false); return b; }
        public Double getWaehrBet() { Double b = getWaehrBet(false); return b; }
        public Int32 getAktivPreis() { Int32 b = getAktivPreis(false); return b; }
        /// <summary>
        /// Maps idx 1 to 10 onto getRabTxt1 through getRabTxt10 and passes bRefresh through
        /// unchanged. Any other idx, including 0 and negatives, returns an empty string without
        /// calling a slot getter.
        /// </summary>
        public string getRabTxt(Int32 idx, bool bRefresh)
        {
            String rv = "";
            switch (idx)
            {
            case 1:
                { rv = getRabTxt1(bRefresh); break; }
            case 2:
                { rv = getRabTxt2(bRefresh); break; }
            case 3:
                { rv = getRabTxt3(bRefresh); break; }
            case 4:
                { rv = getRabTxt4(bRefresh); break; }
            case 5:
                { rv = getRabTxt5(bRefresh); break; }
            case 6:
                { rv = getRabTxt6(bRefresh); break; }
            case 7:
                { rv = getRabTxt7(bRefresh); break; }
            case 8:
                { rv = getRabTxt8(bRefresh); break; }
            case 9:
                { rv = getRabTxt9(bRefresh); break; }
            case 10:
                { rv = getRabTxt10(bRefresh); break; }
            // Out-of-range index: no slot method is called and the empty string is returned.
            default:
                { rv = ""; break; }
            }
            return rv;
        }
        /// <summary>
        /// Example: getRabTxt(3) becomes getRabTxt(3, false) and then getRabTxt3(false).
        /// </summary>
        public string getRabTxt(Int32 idx) { string b = getRabTxt(idx,false); return b; }
        /// <summary>
        /// Same 1 to 10 dispatch for the Von slots. An invalid idx yields a single space character
        /// rather than throwing.
        /// </summary>
        public char getRabVon(Int32 idx, bool bRefresh)
        {
            char rv = ' ';
            switch (idx)
            {
            case 1:
                { rv = getRabVon1(bRefresh); break; }
            case 2:
                { rv = getRabVon2(bRefresh); break; }
            case 3:
                { rv = getRabVon3(bRefresh); break; }
            case 4:
                { rv = getRabVon4(bRefresh); break; }
            case 5:
                { rv = getRabVon5(bRefresh); break; }
            case 6:
                { rv = getRabVon6(bRefresh); break; }
            case 7:
                { rv = getRabVon7(bRefresh); break; }
            case 8:
                { rv = getRabVon8(bRefresh); break; }
            case 9:
                { rv = getRabVon9(bRefresh); break; }
            case 10:
                { rv = getRabVon10(bRefresh); break; }
            default:
                { rv = ' '; break; }
            }
            return rv;
        }
        public char getRabVon(Int32 idx) { char b = getRabVon(idx,false); return b; }
        /// <summary>
        /// Percent slots follow the same pattern. An invalid idx gives 0.0, which is the same value
        /// a slot holding 0.0 would return.
        /// </summary>
        public Double getRabProz(Int32 idx, bool bRefresh)
        {
            Double rv = 0.0;
            switch (idx)
            {
            case 1:
                { rv = getRabProz1(bRefresh); break; }
            case 2:
                { rv = getRabProz2(bRefresh); break; }
            case 3:
                { rv = getRabProz3(bRefresh); break; }
            case 4:
                { rv = getRabProz4(bRefresh); break; }
            case 5:
                { rv = getRabProz5(bRefresh); break; }
            case 6:
                { rv = getRabProz6(bRefresh); break; }
            case 7:
                { rv = getRabProz7(bRefresh); break; }
            case 8:
                { rv = getRabProz8(bRefresh); break; }
            case 9:
                { rv = getRabProz9(bRefresh); break; }
            case 10:
                { rv = getRabProz10(bRefresh); break; }
            default:
                { rv = 0.0; break; }
            }
            return rv;
        }
        /// <summary>
        /// Example: getRabProz(11) takes the default branch and returns 0.0, while getRabProz(10)
        /// ends in getRabProz10(false).
        /// </summary>
        public Double getRabProz(Int32 idx) { Double b = getRabProz(idx,false); return b; }
        /// <summary>
        /// Numbered per-slot getters, three per slot for ten slots, each forwarding with false. The
        /// indexed getters above call the one-flag forms directly rather than these.
        /// </summary>
        public string getRabTxt1() { string b = getRabTxt1(false); return b; }
        public char getRabVon1() { char b = getRabVon1(false); return b; }
        public Double getRabProz1() { Double b = getRabProz1(false); return b; }
        public string getRabTxt2() { string b = getRabTxt2(false); return b; }
        public char getRabVon2() { char b = getRabVon2(false); return b; }
        public Double getRabProz2() { Double b = getRabProz2(false); return b; }
        public string getRabTxt3() { string b = getRabTxt3(false); return b; }
        public char getRabVon3() { char b = getRabVon3(false); return b; }
        public Double getRabProz3() { Double b = getRabProz3(false); return b; }
        public string getRabTxt4() { string b = getRabTxt4(false); return b; }
        public char getRabVon4() { char b = getRabVon4(false); return b; }
        public Double getRabProz4() { Double b = getRabProz4(false); return b; }
        public string getRabTxt5() { string b = getRabTxt5(false); return b; }
        public char getRabVon5() { char b = getRabVon5(false); return b; }
        public Double getRabProz5() { Double b = getRabProz5(false); return b; }
        public string getRabTxt6() { string b = getRabTxt6(false); return b; }
        public char getRabVon6() { char b = getRabVon6(false); return b; }
        public Double getRabProz6() { Double b = getRabProz6(false); return b; }
        public string getRabTxt7() { string b = getRabTxt7(false); return b; }
        public char getRabVon7() { char b = getRabVon7(false); return b; }
        public Double getRabProz7() { Double b = getRabProz7(false); return b; }
        public string getRabTxt8() { string b = getRabTxt8(false); return b; }
        public char getRabVon8() { char b = getRabVon8(false); return b; }
        public Double getRabProz8() { Double b = getRabProz8(false); return b; }
        public string getRabTxt9() { string b = getRabTxt9(false); return b; }
        public char getRabVon9() { char b = getRabVon9(false); return b; }
        public Double getRabProz9() { Double b = getRabProz9(false); return b; }
        public string getRabTxt10() { string b = getRabTxt10(false); return b; }
        public char getRabVon10() { char b = getRabVon10(false); return b; }
        public Double getRabProz10() { Double b = getRabProz10(false); return b; }
        /// <summary>
        /// From here the single-value setters forward with true as their trailing flag. This is the
        /// position the indexed setters below fill with bWrite, and each returns the full
        /// overload's bool unchanged.
        /// </summary>
        public bool setGrAnfEnd(Int32 iGrAnf, Int32 iGrEnd) { bool b = setGrAnfEnd(iGrAnf, iGrEnd, true); return b; }
        public bool setGrVonBis(Int32 iGrVon, Int32 iGrBis) { bool b = setGrVonBis(iGrVon, iGrBis, true); return b; }
        public bool setGrAnf(Int32 iGrAnf) { bool b = setGrAnf(iGrAnf, true); return b; }
        public bool setGrEnd(Int32 iGrEnd) { bool b = setGrEnd(iGrEnd, true); return b; }
        public bool setGrVon(Int32 iGrVon) { bool b = setGrVon(iGrVon, true); return b; }
        public bool setGrBis(Int32 iGrBis) { bool b = setGrBis(iGrBis, true); return b; }
        public bool setWaehrung(string rfWaehrung) { bool b = setWaehrung(rfWaehrung, true); return b; }
        /// <summary>
        /// setWaehrKurs has a string overload and a double overload, and the argument's static type
        /// picks between them; for example, a double literal selects the next one.
        /// </summary>
        public bool setWaehrKurs(string rfWaehrung) { bool b = setWaehrKurs(rfWaehrung, true); return b; }
        public bool setWaehrKurs(double dWaehrKurs) { bool b = setWaehrKurs(dWaehrKurs, true); return b; }
        public bool setWaehrKursDat(string rfWaehrung) { bool b = setWaehrKursDat(rfWaehrung, true); return b; }
        public bool setWaehrBet(double dWaehrBet) { bool b = setWaehrBet(dWaehrBet, true); return b; }
        public bool setWaehrDat(System.DateTime dtDatum) { bool b = setWaehrDat(dtDatum, true); return b; }
        public bool setEKPreis(double dEKPreis) { bool b = setEKPreis(dEKPreis, true); return b; }
        public bool setRedSkonto(double dRedSkonto) { bool b = setRedSkonto(dRedSkonto, true); return b; }
        public bool setRabatt(double dRabatt) { bool b = setRabatt(dRabatt, true); return b; }
        public bool setVK1(double dVK1) { bool b = setVK1(dVK1, true); return b; }
        public bool setVK2(double dVK2) { bool b = setVK2(dVK2, true); return b; }
        public bool setVK3(double dVK3) { bool b = setVK3(dVK3, true); return b; }
        public bool setPrAktiv(string rfPrAktiv) { bool b = setPrAktiv(rfPrAktiv, true); return b; }
        public bool setKat_Nr(string rfKat_Nr) { bool b = setKat_Nr(rfKat_Nr, true); return b; }
        public bool setPraemie(double dPraemie) { bool b = setPraemie(dPraemie, true); return b; }
        /// <summary>
        /// Indexed setter: idx 1 to 10 selects setRabTxt1 through setRabTxt10, with strTxt and
        /// bWrite passed through. Any other idx returns false and calls no slot setter, so a false
        /// result alone does not show whether idx was out of range.
        /// </summary>
        public bool setRabTxt(Int32 idx, string strTxt, bool bWrite)
        {
            bool b = false;
            switch (idx)
            {
            case 1:
                { b = setRabTxt1(strTxt, bWrite); break; }
            case 2:
                { b = setRabTxt2(strTxt, bWrite); break; }
            case 3:
                { b = setRabTxt3(strTxt, bWrite); break; }
            case 4:
                { b = setRabTxt4(strTxt, bWrite); break; }
            case 5:
                { b = setRabTxt5(strTxt, bWrite); break; }
            case 6:
                { b = setRabTxt6(strTxt, bWrite); break; }
            case 7:
                { b = setRabTxt7(strTxt, bWrite); break; }
            case 8:
                { b = setRabTxt8(strTxt, bWrite); break; }
            case 9:
                { b = setRabTxt9(strTxt, bWrite); break; }
            case 10:
                { b = setRabTxt10(strTxt, bWrite); break; }
            default:
                { b = false; break; }
            }
            return b;
        }
        /// <summary>
        /// The two-argument form fixes bWrite to true. Use the three-argument form to pass false.
        /// </summary>
        public bool setRabTxt(Int32 idx, string strTxt) { bool b = setRabTxt(idx, strTxt, true); return b; }
        /// <summary>
        /// Takes the Von value as a string, although getRabVon returns a char. The string reaches
        /// setRabVon1 through setRabVon10 as is, and an idx outside 1 to 10 returns false.
        /// </summary>
        public bool setRabVon(Int32 idx, string strVon, bool bWrite)
        {
            bool b = false;
            switch (idx)
            {
            case 1:
                { b = setRabVon1(strVon, bWrite); break; }
            case 2:
                { b = setRabVon2(strVon, bWrite); break; }
            case 3:
                { b = setRabVon3(strVon, bWrite); break; }
            case 4:
                { b = setRabVon4(strVon, bWrite); break; }
            case 5:
                { b = setRabVon5(strVon, bWrite); break; }
            case 6:
                { b = setRabVon6(strVon, bWrite); break; }
            case 7:
                { b = setRabVon7(strVon, bWrite); break; }
            case 8:
                { b = setRabVon8(strVon, bWrite); break; }
            case 9:
                { b = setRabVon9(strVon, bWrite); break; }
            case 10:
                { b = setRabVon10(strVon, bWrite); break; }
            default:
                { b = false; break; }
            }
            return b;
        }
        public bool setRabVon(Int32 idx, string strVon) { bool b = setRabVon(idx, strVon, true); return b; }
        /// <summary>
        /// Percent slots use the same dispatch. dProz is passed through with no range check at this
        /// level, so values such as negatives or amounts above 100 go to the slot setter unchanged.
        /// </summary>
        public bool setRabProz(Int32 idx, Double dProz, bool bWrite)
        {
            bool b = false;
            switch (idx)
            {
            case 1:
                { b = setRabProz1(dProz, bWrite); break; }
            case 2:
                { b = setRabProz2(dProz, bWrite); break; }
            case 3:
                { b = setRabProz3(dProz, bWrite); break; }
            case 4:
                { b = setRabProz4(dProz, bWrite); break; }
            case 5:
                { b = setRabProz5(dProz, bWrite); break; }
            case 6:
                { b = setRabProz6(dProz, bWrite); break; }
            case 7:
                { b = setRabProz7(dProz, bWrite); break; }
            case 8:
                { b = setRabProz8(dProz, bWrite); break; }
            case 9:
                { b = setRabProz9(dProz, bWrite); break; }
            case 10:
                { b = setRabProz10(dProz, bWrite); break; }
            default:
                { b = false; break; }
            }
            return b;
        }
        /// <summary>
        /// Example: setRabProz(2, 5.0) becomes setRabProz(2, 5.0, true) and then setRabProz2(5.0,
        /// true).
        /// </summary>
        public bool setRabProz(Int32 idx, Double dProz) { bool b = setRabProz(idx, dProz, true); return b; }
        /// <summary>
        /// Numbered per-slot setters, each forwarding with true. The indexed setters above call the
        /// two-argument forms directly rather than these.
        /// </summary>
        public bool setRabTxt1(string strTxt) { bool b = setRabTxt1(strTxt, true); return b; }
        public bool setRabVon1(string strVon) { bool b = setRabVon1(strVon, true); return b; }
        public bool setRabProz1(Double dProz) { bool b = setRabProz1(dProz, true); return b; }
        public bool setRabTxt2(string strTxt) { bool b = setRabTxt2(strTxt, true); return b; }
        public bool setRabVon2(string strVon) { bool b = setRabVon2(strVon, true); return b; }
        public bool setRabProz2(Double dProz) { bool b = setRabProz2(dProz, true); return b; }
        public bool setRabTxt3(string strTxt) { bool b = setRabTxt3(strTxt, true); return b; }
        public bool setRabVon3(string strVon) { bool b = setRabVon3(strVon, true); return b; }
        public bool setRabProz3(Double dProz) { bool b = setRabProz3(dProz, true); return b; }
        public bool setRabTxt4(string strTxt) { bool b = setRabTxt4(strTxt, true); return b; }
        public bool setRabVon4(string strVon) { bool b = setRabVon4(strVon, true); return b; }
        public bool setRabProz4(Double dProz) { bool b = setRabProz4(dProz, true); return b; }
        public bool setRabTxt5(string strTxt) { bool b = setRabTxt5(strTxt, true); return b; }
        public bool setRabVon5(string strVon) { bool b = setRabVon5(strVon, true); return b; }
        public bool setRabProz5(Double dProz) { bool b = setRabProz5(dProz, true); return b; }
        public bool setRabTxt6(string strTxt) { bool b = setRabTxt6(strTxt, true); return b; }
        public bool setRabVon6(string strVon) { bool b = setRabVon6(strVon, true); return b; }
        public bool setRabProz6(Double dProz) { bool b = setRabProz6(dProz, true); return b; }
        public bool setRabTxt7(string strTxt) { bool b = setRabTxt7(strTxt, true); return b; }
        public bool setRabVon7(string strVon) { bool b = setRabVon7(strVon, true); return b; }
        public bool setRabProz7(Double dProz) { bool b = setRabProz7(dProz, true); return b; }
        public bool setRabTxt8(string strTxt) { bool b = setRabTxt8(strTxt, true); return b; }
        public bool setRabVon8(string strVon) { bool b = setRabVon8(strVon, true); return b; }
        public bool setRabProz8(Double dProz) { bool b = setRabProz8(dProz, true); return b; }
        public bool setRabTxt9(string strTxt) { bool b = setRabTxt9(strTxt, true); return b; }
        public bool setRabVon9(string strVon) { bool b = setRabVon9(strVon, true); return b; }
        public bool setRabProz9(Double dProz) { bool b = setRabProz9(dProz, true); return b; }
        public bool setRabTxt10(string strTxt) { bool b = setRabTxt10(strTxt, true); return b; }
        public bool setRabVon10(string strVon) { bool b = setRabVon10(strVon, true); return b; }
        public bool setRabProz10(Double dProz) { bool b = setRabProz10(dProz, true); return b; }
        public bool setSkonto(double dSkonto) { bool b = setSkonto(dSkonto, true); return b; }
        public bool setSkontoTage(Int32 iSkonto) { bool b = setSkontoTage(iSkonto, true); return b; }
        public bool setReklaRab(double dReklRab) { bool b = setReklaRab(dReklRab, true); return b; }
        public bool setTransKost(double dTrans_Kost) { bool b = setTransKost(dTrans_Kost, true); return b; }
        public bool setZins(double dZins) { bool b = setZins(dZins, true); return b; }
        public bool setValuta(Int32 lValuta) { bool b = setValuta(lValuta, true); return b; }
        public bool setMwSt(Int32 iMwSt) { bool b = setMwSt(iMwSt, true); return b; }
        /// <summary>
        /// setPreisKopie takes an unsigned value, so a negative number cannot be passed without an
        /// explicit cast.
        /// </summary>
        public bool setPreisKopie(UInt32 iPreisKopie) { bool b = setPreisKopie(iPreisKopie, true); return b; }

        /// <summary>
        /// Validity is read straight from the base's IstPersistent. The property adds no check of
        /// its own, for instance on m_pDispoPreisGrp.
        /// </summary>
        public bool istGueltig { get { bool b = IstPersistent; return b; } }

        /// <summary>
        /// base.init runs first and the pointer is cleared afterwards, so the object starts with no
        /// native instance attached.
        /// </summary>
        protected override unsafe void init()
        {
            base.init();
            m_pDispoPreisGrp = null;
        }
        protected void checkPtr()
        {
        }
        /// <summary>
        /// On .NET Framework, this attribute lets the try/finally blocks below still run their
        /// finally parts when the native call raises a corrupted-state exception such as an access
        /// violation.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool b) 
        { 
            // The disposing path goes through destruct, while the non-disposing path calls kca
            // directly. Both end in kca, and each passes its own flag on to the base.
            if (b) 
            { 
                // The finally guarantees base.Dispose(true) runs even if destruct throws. The
                // exception then continues on to the caller.
                try { destruct(); } 
                finally { base.Dispose(true); } 
            } 
            else 
            { 
                // Non-disposing path: kca runs without destruct, then base.Dispose(false) runs in
                // the finally, so base cleanup still happens if kca throws.
                try { kca(); } 
                finally { base.Dispose(false); } 
            } 
        }
    }
}
