/*
 * Exposes one PreisGrp record, loaded by loadPreisGrp from a string key and an int, through a
 * wrapper that derives from MDL_WrapperBase and holds a native pointer. Most members are short
 * overloads that fill in a default flag and forward to a matching overload with one more bool
 * parameter: getters pass false and setters pass true. The indexed accessors map a slot number
 * from 1 to 10 onto the numbered RabTxt, RabVon and RabProz members, so callers can loop over
 * discount slots instead of naming each one. Lifetime runs through init, which clears the pointer,
 * and Dispose, which runs jyt before handing off to the base class.
 */
namespace MiroRo.Artikel
{
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;
using Microsoft.VisualC;

public unsafe partial class AI_PreisGrp : MDL_WrapperBase
{
    /// <summary>
    /// Raw pointer to a CAI_PreisGrp, which is why the class is declared unsafe; init resets it to
    /// null, and the base class is never told about it.
    /// </summary>
    private CAI_PreisGrp* m_pPreisGrp;

    /// <summary>
    /// Cleanup used by Dispose(true); it calls the same jyt routine that the Dispose(false) branch
    /// calls directly, so both dispose paths run jyt once per call.
    /// </summary>
    private void disposeManaged()
    {
      jyt();
    }

    /// <summary>
    /// Loads with the third argument fixed to false and returns that overload's bool unchanged, so
    /// callers use it as the success flag of the load.
    /// </summary>
    public bool loadPreisGrp(string rfStrIArtNr, int iLfdNr)
    {
      return loadPreisGrp(rfStrIArtNr, iLfdNr, false);
    }

    /// <summary>
    /// Each parameterless getter passes false to its one-argument overload; the indexed getters
    /// further down forward a bRefresh flag in that same position, so these plain getters run with
    /// bRefresh false.
    /// </summary>
    public string getIArtNr()
    {
      return getIArtNr(false);
    }

    public string getGruppe()
    {
      return getGruppe(false);
    }

    public string getMandant()
    {
      return getMandant(false);
    }

    public int getGrAnf()
    {
      return getGrAnf(false);
    }

    public int getGrEnd()
    {
      return getGrEnd(false);
    }

    public int getGrVon()
    {
      return getGrVon(false);
    }

    public int getGrBis()
    {
      return getGrBis(false);
    }

    public double getEKPreis()
    {
      return getEKPreis(false);
    }

    public double getRabatt()
    {
      return getRabatt(false);
    }

    /// <summary>
    /// Two-argument form of the discount percentage; the trailing false is the same default the
    /// other getters use.
    /// </summary>
    public double getRabattProz(double dEKBrutto, bool bMitSkonto)
    {
      return getRabattProz(dEKBrutto, bMitSkonto, false);
    }

    /// <summary>
    /// Omitting bMitSkonto means true here, so getRabattProz(100.0) gives the same result as
    /// getRabattProz(100.0, true).
    /// </summary>
    public double getRabattProz(double dEKBrutto)
    {
      return getRabattProz(dEKBrutto, true, false);
    }

    /// <summary>
    /// This overload and getRabattProz(double) differ only in parameter type; an int argument such
    /// as getRabattProz(1) converts implicitly to double, not bool, and so binds to the dEKBrutto
    /// version.
    /// </summary>
    public double getRabattProz(bool bMitSkonto)
    {
      return getRabattProz(bMitSkonto, false);
    }

    public double getSkonto()
    {
      return getSkonto(false);
    }

    public int getSkontoTage()
    {
      return getSkontoTage(false);
    }

    public double getReklaRab()
    {
      return getReklaRab(false);
    }

    /// <summary>
    /// getRedSkonto has a dEKBrutto form and a plain form, and each adds only the false flag.
    /// </summary>
    public double getRedSkonto(double dEKBrutto)
    {
      return getRedSkonto(dEKBrutto, false);
    }

    public double getRedSkonto()
    {
      return getRedSkonto(false);
    }

    /// <summary>
    /// Four getEKNetto entry points reduce to two fuller overloads: with dEKBrutto they call the
    /// three-argument form, without it the two-argument form, and an omitted bMitSkonto becomes
    /// true. For example, getEKNetto(50.0) calls getEKNetto(50.0, true, false).
    /// </summary>
    public double getEKNetto(double dEKBrutto, bool bMitSkonto)
    {
      return getEKNetto(dEKBrutto, bMitSkonto, false);
    }

    public double getEKNetto(double dEKBrutto)
    {
      return getEKNetto(dEKBrutto, true, false);
    }

    public double getEKNetto(bool bMitSkonto)
    {
      return getEKNetto(bMitSkonto, false);
    }

    /// <summary>
    /// With no arguments both defaults apply, so this is getEKNetto(true, false).
    /// </summary>
    public double getEKNetto()
    {
      return getEKNetto(true, false);
    }

    public double getVK1()
    {
      return getVK1(false);
    }

    public double getVK2()
    {
      return getVK2(false);
    }

    public double getVK3()
    {
      return getVK3(false);
    }

    public double getPraemie()
    {
      return getPraemie(false);
    }

    public double getMischEKB()
    {
      return getMischEKB(false);
    }

    public double getMischEKN()
    {
      return getMischEKN(false);
    }

    public string getKat_Nr()
    {
      return getKat_Nr(false);
    }

    public string getPrAktiv()
    {
      return getPrAktiv(false);
    }

    public string getWaehrung()
    {
      return getWaehrung(false);
    }

    public double getWaehrKurs()
    {
      return getWaehrKurs(false);
    }

    public double getWaehrBet()
    {
      return getWaehrBet(false);
    }

    public DateTime getWaehrDat()
    {
      return getWaehrDat(false);
    }

    public int getMwSt()
    {
      return getMwSt(false);
    }

    public double getMwStProz()
    {
      return getMwStProz(false);
    }

    public double getMischEKBE()
    {
      return getMischEKBE(false);
    }

    public double getMischEKNE()
    {
      return getMischEKNE(false);
    }

    public int getAktivPreis()
    {
      return getAktivPreis(false);
    }

    public double getAktivPreisWert()
    {
      return getAktivPreisWert(false);
    }

    public string getMWaehrung()
    {
      return getMWaehrung(false);
    }

    public string getRabTxt1()
    {
      return getRabTxt1(false);
    }

    /// <summary>
    /// The RabTxt, RabVon and RabProz getters repeat for slots 1 to 10; the indexed getRabTxt,
    /// getRabVon and getRabProz below pick among them by number.
    /// </summary>
    public char getRabVon1()
    {
      return getRabVon1(false);
    }

    public double getRabProz1()
    {
      return getRabProz1(false);
    }

    public string getRabTxt2()
    {
      return getRabTxt2(false);
    }

    public char getRabVon2()
    {
      return getRabVon2(false);
    }

    public double getRabProz2()
    {
      return getRabProz2(false);
    }

    public string getRabTxt3()
    {
      return getRabTxt3(false);
    }

    public char getRabVon3()
    {
      return getRabVon3(false);
    }

    public double getRabProz3()
    {
      return getRabProz3(false);
    }

    public string getRabTxt4()
    {
      return getRabTxt4(false);
    }

    public char getRabVon4()
    {
      return getRabVon4(false);
    }

    public double getRabProz4()
    {
      return getRabProz4(false);
    }

    public string getRabTxt5()
    {
      return getRabTxt5(false);
    }

    public char getRabVon5()
    {
      return getRabVon5(false);
    }

    public double getRabProz5()
    {
      return getRabProz5(false);
    }

    public string getRabTxt6()
    {
      return getRabTxt6(false);
    }

    public char getRabVon6()
    {
      return getRabVon6(false);
    }

    public double getRabProz6()
    {
      return getRabProz6(false);
    }

    public string getRabTxt7()
    {
      return getRabTxt7(false);
    }

    public char getRabVon7()
    {
      return getRabVon7(false);
    }

    public double getRabProz7()
    {
      return getRabProz7(false);
    }

    public string getRabTxt8()
    {
      return getRabTxt8(false);
    }

    public char getRabVon8()
    {
      return getRabVon8(false);
    }

    public double getRabProz8()
    {
      return getRabProz8(false);
    }

    public string getRabTxt9()
    {
      return getRabTxt9(false);
    }

    public char getRabVon9()
    {
      return getRabVon9(false);
    }

    public double getRabProz9()
    {
      return getRabProz9(false);
    }

    public string getRabTxt10()
    {
      return getRabTxt10(false);
    }

    public char getRabVon10()
    {
      return getRabVon10(false);
    }

    public double getRabProz10()
    {
      return getRabProz10(false);
    }

    public int getValuta()
    {
      return getValuta(false);
    }

    public double getTransKost()
    {
      return getTransKost(false);
    }

    public double getZoll()
    {
      return getZoll(false);
    }

    /// <summary>
    /// Each single-value setter forwards with true as the last argument, the bWrite position in the
    /// indexed setters, and returns that overload's bool unchanged; call the two-argument form
    /// directly to pass false.
    /// </summary>
    public bool setIstEuro(bool bIstEuro)
    {
      return setIstEuro(bIstEuro, true);
    }

    /// <summary>
    /// Start and end are set together in one call; setGrVonBis below does the same for GrVon and
    /// GrBis, which also have separate setters.
    /// </summary>
    public bool setGrAnfEnd(int iGrAnf, int iGrEnd)
    {
      return setGrAnfEnd(iGrAnf, iGrEnd, true);
    }

    public bool setGrVonBis(int iGrVon, int iGrBis)
    {
      return setGrVonBis(iGrVon, iGrBis, true);
    }

    public bool setGrVon(int iGrVon)
    {
      return setGrVon(iGrVon, true);
    }

    public bool setGrBis(int iGrBis)
    {
      return setGrBis(iGrBis, true);
    }

    public bool setWaehrung(string rfWaehrung)
    {
      return setWaehrung(rfWaehrung, true);
    }

    /// <summary>
    /// setWaehrKurs is overloaded on string and double: a string argument selects this form, a
    /// numeric one the next, and both pass true.
    /// </summary>
    public bool setWaehrKurs(string rfWaehrung)
    {
      return setWaehrKurs(rfWaehrung, true);
    }

    public bool setWaehrKurs(double dWaehrKurs)
    {
      return setWaehrKurs(dWaehrKurs, true);
    }

    public bool setWaehrKursDat(string rfWaehrung)
    {
      return setWaehrKursDat(rfWaehrung, true);
    }

    public bool setWaehrBet(double dWaehrBet)
    {
      return setWaehrBet(dWaehrBet, true);
    }

    public bool setWaehrDat(DateTime dtDatum)
    {
      return setWaehrDat(dtDatum, true);
    }

    public bool setMwSt(int iMwStSatz)
    {
      return setMwSt(iMwStSatz, true);
    }

    public bool setEKPreis(double dEKPreis)
    {
      return setEKPreis(dEKPreis, true);
    }

    public bool setRedSkonto(double dRedSkonto)
    {
      return setRedSkonto(dRedSkonto, true);
    }

    public bool setRabatt(double dRabatt)
    {
      return setRabatt(dRabatt, true);
    }

    public bool setVK1(double dVK1)
    {
      return setVK1(dVK1, true);
    }

    public bool setVK2(double dVK2)
    {
      return setVK2(dVK2, true);
    }

    public bool setVK3(double dVK3)
    {
      return setVK3(dVK3, true);
    }

    public bool setPraemie(double p)
    {
      return setPraemie(p, true);
    }

    public bool setPrAktiv(string rfPrAktiv)
    {
      return setPrAktiv(rfPrAktiv, true);
    }

    public bool setRabTxt1(string strTxt)
    {
      return setRabTxt1(strTxt, true);
    }

    /// <summary>
    /// RabVon setters take a string, while getRabVon returns a single char.
    /// </summary>
    public bool setRabVon1(string strVon)
    {
      return setRabVon1(strVon, true);
    }

    public bool setRabProz1(double dProz)
    {
      return setRabProz1(dProz, true);
    }

    public bool setRabTxt2(string strTxt)
    {
      return setRabTxt2(strTxt, true);
    }

    public bool setRabVon2(string strVon)
    {
      return setRabVon2(strVon, true);
    }

    public bool setRabProz2(double dProz)
    {
      return setRabProz2(dProz, true);
    }

    public bool setRabTxt3(string strTxt)
    {
      return setRabTxt3(strTxt, true);
    }

    public bool setRabVon3(string strVon)
    {
      return setRabVon3(strVon, true);
    }

    public bool setRabProz3(double dProz)
    {
      return setRabProz3(dProz, true);
    }

    public bool setRabTxt4(string strTxt)
    {
      return setRabTxt4(strTxt, true);
    }

    public bool setRabVon4(string strVon)
    {
      return setRabVon4(strVon, true);
    }

    public bool setRabProz4(double dProz)
    {
      return setRabProz4(dProz, true);
    }

    public bool setRabTxt5(string strTxt)
    {
      return setRabTxt5(strTxt, true);
    }

    public bool setRabVon5(string strVon)
    {
      return setRabVon5(strVon, true);
    }

    public bool setRabProz5(double dProz)
    {
      return setRabProz5(dProz, true);
    }

    public bool setRabTxt6(string strTxt)
    {
      return setRabTxt6(strTxt, true);
    }

    public bool setRabVon6(string strVon)
    {
      return setRabVon6(strVon, true);
    }

    public bool setRabProz6(double dProz)
    {
      return setRabProz6(dProz, true);
    }

    public bool setRabTxt7(string strTxt)
    {
      return setRabTxt7(strTxt, true);
    }

    public bool setRabVon7(string strVon)
    {
      return setRabVon7(strVon, true);
    }

    public bool setRabProz7(double dProz)
    {
      return setRabProz7(dProz, true);
    }

    public bool setRabTxt8(string strTxt)
    {
      return setRabTxt8(strTxt, true);
    }

    public bool setRabVon8(string strVon)
    {
      return setRabVon8(strVon, true);
    }

    public bool setRabProz8(double dProz)
    {
      return setRabProz8(dProz, true);
    }

    public bool setRabTxt9(string strTxt)
    {
      return setRabTxt9(strTxt, true);
    }

    public bool setRabVon9(string strVon)
    {
      return setRabVon9(strVon, true);
    }

    public bool setRabProz9(double dProz)
    {
      return setRabProz9(dProz, true);
    }

    public bool setRabTxt10(string strTxt)
    {
      return setRabTxt10(strTxt, true);
    }

    public bool setRabVon10(string strVon)
    {
      return setRabVon10(strVon, true);
    }

    public bool setRabProz10(double dProz)
    {
      return setRabProz10(dProz, true);
    }

    public bool setMandant(string rfMandant)
    {
      return setMandant(rfMandant, true);
    }

    /// <summary>
    /// Maps idx 1 to 10 onto getRabVon1 to getRabVon10 and passes bRefresh through. Any other
    /// index, including zero and negatives, returns a space instead of throwing, so callers that
    /// must detect a bad index have to check idx themselves.
    /// </summary>
    public char getRabVon(int idx, bool bRefresh)
    {
      char ret;

      switch (idx)
      {
        case 1:
          ret = getRabVon1(bRefresh);
          break;
        case 2:
          ret = getRabVon2(bRefresh);
          break;
        case 3:
          ret = getRabVon3(bRefresh);
          break;
        case 4:
          ret = getRabVon4(bRefresh);
          break;
        case 5:
          ret = getRabVon5(bRefresh);
          break;
        case 6:
          ret = getRabVon6(bRefresh);
          break;
        case 7:
          ret = getRabVon7(bRefresh);
          break;
        case 8:
          ret = getRabVon8(bRefresh);
          break;
        case 9:
          ret = getRabVon9(bRefresh);
          break;
        case 10:
          ret = getRabVon10(bRefresh);
          break;
        default:
          ret = ' ';
          break;
      }

      return ret;
    }

    /// <summary>
    /// Index form with bRefresh false, the same default as the numbered getters.
    /// </summary>
    public char getRabVon(int idx)
    {
      return getRabVon(idx, false);
    }

    /// <summary>
    /// Same dispatch as getRabVon but for percentages; an out-of-range index returns 0d, so
    /// getRabProz(11) is 0 and no numbered getter is called.
    /// </summary>
    public double getRabProz(int idx, bool bRefresh)
    {
      double ret;

      switch (idx)
      {
        case 1:
          ret = getRabProz1(bRefresh);
          break;
        case 2:
          ret = getRabProz2(bRefresh);
          break;
        case 3:
          ret = getRabProz3(bRefresh);
          break;
        case 4:
          ret = getRabProz4(bRefresh);
          break;
        case 5:
          ret = getRabProz5(bRefresh);
          break;
        case 6:
          ret = getRabProz6(bRefresh);
          break;
        case 7:
          ret = getRabProz7(bRefresh);
          break;
        case 8:
          ret = getRabProz8(bRefresh);
          break;
        case 9:
          ret = getRabProz9(bRefresh);
          break;
        case 10:
          ret = getRabProz10(bRefresh);
          break;
        default:
          ret = 0d;
          break;
      }

      return ret;
    }

    public double getRabProz(int idx)
    {
      return getRabProz(idx, false);
    }

    /// <summary>
    /// Text lookup by slot; an index outside 1 to 10 returns an empty string rather than null.
    /// </summary>
    public string getRabTxt(int idx, bool bRefresh)
    {
      string ret;

      switch (idx)
      {
        case 1:
          ret = getRabTxt1(bRefresh);
          break;
        case 2:
          ret = getRabTxt2(bRefresh);
          break;
        case 3:
          ret = getRabTxt3(bRefresh);
          break;
        case 4:
          ret = getRabTxt4(bRefresh);
          break;
        case 5:
          ret = getRabTxt5(bRefresh);
          break;
        case 6:
          ret = getRabTxt6(bRefresh);
          break;
        case 7:
          ret = getRabTxt7(bRefresh);
          break;
        case 8:
          ret = getRabTxt8(bRefresh);
          break;
        case 9:
          ret = getRabTxt9(bRefresh);
          break;
        case 10:
          ret = getRabTxt10(bRefresh);
          break;
        default:
          ret = "";
          break;
      }

      return ret;
    }

    public string getRabTxt(int idx)
    {
      return getRabTxt(idx, false);
    }

    /// <summary>
    /// Sets the text of slot idx through setRabTxtN with the caller's bWrite; an index outside 1 to
    /// 10 calls no setter and returns false, the same value a numbered setter can return, so false
    /// alone does not tell the two cases apart.
    /// </summary>
    public bool setRabTxt(int idx, string strTxt, bool bWrite)
    {
      bool ret;

      switch (idx)
      {
        case 1:
          ret = setRabTxt1(strTxt, bWrite);
          break;
        case 2:
          ret = setRabTxt2(strTxt, bWrite);
          break;
        case 3:
          ret = setRabTxt3(strTxt, bWrite);
          break;
        case 4:
          ret = setRabTxt4(strTxt, bWrite);
          break;
        case 5:
          ret = setRabTxt5(strTxt, bWrite);
          break;
        case 6:
          ret = setRabTxt6(strTxt, bWrite);
          break;
        case 7:
          ret = setRabTxt7(strTxt, bWrite);
          break;
        case 8:
          ret = setRabTxt8(strTxt, bWrite);
          break;
        case 9:
          ret = setRabTxt9(strTxt, bWrite);
          break;
        case 10:
          ret = setRabTxt10(strTxt, bWrite);
          break;
        default:
          ret = false;
          break;
      }

      return ret;
    }

    /// <summary>
    /// Two-argument form sets bWrite to true, matching the single-value setters.
    /// </summary>
    public bool setRabTxt(int idx, string strTxt)
    {
      return setRabTxt(idx, strTxt, true);
    }

    /// <summary>
    /// Same slot dispatch for RabVon: the string goes unchanged to setRabVonN, and an unknown idx
    /// returns false.
    /// </summary>
    public bool setRabVon(int idx, string strVon, bool bWrite)
    {
      bool ret;

      switch (idx)
      {
        case 1:
          ret = setRabVon1(strVon, bWrite);
          break;
        case 2:
          ret = setRabVon2(strVon, bWrite);
          break;
        case 3:
          ret = setRabVon3(strVon, bWrite);
          break;
        case 4:
          ret = setRabVon4(strVon, bWrite);
          break;
        case 5:
          ret = setRabVon5(strVon, bWrite);
          break;
        case 6:
          ret = setRabVon6(strVon, bWrite);
          break;
        case 7:
          ret = setRabVon7(strVon, bWrite);
          break;
        case 8:
          ret = setRabVon8(strVon, bWrite);
          break;
        case 9:
          ret = setRabVon9(strVon, bWrite);
          break;
        case 10:
          ret = setRabVon10(strVon, bWrite);
          break;
        default:
          ret = false;
          break;
      }

      return ret;
    }

    public bool setRabVon(int idx, string strVon)
    {
      return setRabVon(idx, strVon, true);
    }

    /// <summary>
    /// Percentage by slot; for example setRabProz(3, 2.5) calls setRabProz3(2.5, true) through the
    /// two-argument form, while setRabProz(0, 2.5) returns false without calling any setter.
    /// </summary>
    public bool setRabProz(int idx, double dProz, bool bWrite)
    {
      bool ret;

      switch (idx)
      {
        case 1:
          ret = setRabProz1(dProz, bWrite);
          break;
        case 2:
          ret = setRabProz2(dProz, bWrite);
          break;
        case 3:
          ret = setRabProz3(dProz, bWrite);
          break;
        case 4:
          ret = setRabProz4(dProz, bWrite);
          break;
        case 5:
          ret = setRabProz5(dProz, bWrite);
          break;
        case 6:
          ret = setRabProz6(dProz, bWrite);
          break;
        case 7:
          ret = setRabProz7(dProz, bWrite);
          break;
        case 8:
          ret = setRabProz8(dProz, bWrite);
          break;
        case 9:
          ret = setRabProz9(dProz, bWrite);
          break;
        case 10:
          ret = setRabProz10(dProz, bWrite);
          break;
        default:
          ret = false;
          break;
      }

      return ret;
    }

    public bool setRabProz(int idx, double dProz)
    {
      return setRabProz(idx, dProz, true);
    }

    /// <summary>
    /// The remaining setters keep the same pattern: the value plus true for the write flag, with
    /// the bool result passed back as is.
    /// </summary>
    public bool setSkonto(double dSkonto)
    {
      return setSkonto(dSkonto, true);
    }

    public bool setSkontoTage(int iSkonto)
    {
      return setSkontoTage(iSkonto, true);
    }

    public bool setReklaRab(double dReklRab)
    {
      return setReklaRab(dReklRab, true);
    }

    public bool setReklRabVon(string strVon)
    {
      return setReklRabVon(strVon, true);
    }

    public bool setTrans_Kost(double dTrans_Kost)
    {
      return setTrans_Kost(dTrans_Kost, true);
    }

    public bool setZoll(double dZoll)
    {
      return setZoll(dZoll, true);
    }

    public bool setZins(double dZins)
    {
      return setZins(dZins, true);
    }

    public bool setValuta(int lValuta)
    {
      return setValuta(lValuta, true);
    }

    public bool setKat_Nr(string strKat_Nr)
    {
      return setKat_Nr(strKat_Nr, true);
    }

    /// <summary>
    /// getZins stands apart from the other getters but keeps the same false default.
    /// </summary>
    public double getZins()
    {
      return getZins(false);
    }

    /// <summary>
    /// Read-only flag taken straight from IstPersistent, so it is true exactly when that property
    /// is true and adds no check of its own.
    /// </summary>
    public bool istGueltig
    {
      get
      {
        return IstPersistent;
      }
    }

    #region Overrides

    /// <summary>
    /// Base initialisation runs first and then the pointer is cleared, so once init returns the
    /// object holds no native pointer whatever value the field held before.
    /// </summary>
    protected override void init()
    {
      base.init();

      m_pPreisGrp = null;
    }

    protected void checkPtr()
    {
      // NOP
    }

    /// <summary>
    /// Follows the Dispose(bool) pattern: with b true the managed path runs disposeManaged,
    /// otherwise jyt is called directly. Both branches end in base.Dispose with the same flag,
    /// placed in finally so that the base still disposes when the cleanup throws.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose(bool b)
    {
      if (b)
      {
        try
        {
          disposeManaged();
        }
        finally
        {
          // Runs even if disposeManaged throws; the exception then still leaves this method after
          // the base has been disposed.
          base.Dispose(true);
        }
      }
      else
      {
        try
        {
          jyt();
        }
        finally
        {
          // Passing false tells the base, as in the standard pattern, that the call did not come
          // from Dispose() and that other managed objects must not be touched.
          base.Dispose(false);
        }
      }

    }

    #endregion
  }
}
