/*
 * Finds the number of the AI_Groessen record whose sizes cover every non-empty size string in an
 * input collection. It also turns size strings into a padded numeric form used for comparison.
 * ErmittleHisGG tries candidate records first in the caller's preferred orders and then across the
 * whole array. It compares raw sizes first and, failing that, MakeNorm output against each
 * record's normalized sizes. A match must agree with the input on whether half sizes appear, and
 * its normalized sizes must ascend, unless its number is in listGGOhneSort; for some import types
 * a half-size match is kept as a fallback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Timers;
using System.Collections.Specialized;
using MiroRo.Basisdaten;
using MiroRo;
using RestSharp;
using RestSharp.Serializers;

namespace WelbeRen
{
  public partial class AI_dorraTorExport : AI_Modell
  {
    /// <summary>
    /// Returns 0 when every input string is empty, when no record qualifies, or when any candidate
    /// check throws. A null is appended to listListGG if absent, which changes the caller's list.
    /// </summary>
    private int ErmittleHisGG(StringCollection colstrGrNorm, AI_Groessen[] aGroessen, int iImportTyp, List<List<int>> listListGG, List<int> listGGOhneSort)
    {
      int iTreffer;
      int iLeer = 0;
      int iGG = 0;
      int iGGHalbe = 0;
      string strGroesse = "";
      bool bHalbeGG = false;
      bool bHalbeNorm = false;
      // Only import types 1, 3 and 4 may fall back to a record with half sizes when the input has
      // none.
      bool bHalbeErlaubt = iImportTyp == 1 || iImportTyp == 3 || iImportTyp == 4;
      // Array indexes already examined, so a record listed in several orders, or again in the full
      // scan, is checked once.
      List<int> listGeprueft = new List<int>();
      StringEnumerator enumerator = colstrGrNorm.GetEnumerator();
      while (enumerator.MoveNext())
      {
        strGroesse = enumerator.Current;
        if (strGroesse.Length == 0)
        {
          iLeer++;
        }
      }
      // An empty collection also returns here, since 0 empty entries equal a count of 0.
      if (iLeer == colstrGrNorm.Count)
      {
        return iGG;
      }
      enumerator.Reset();
      while (enumerator.MoveNext())
      {
        strGroesse = enumerator.Current;
        strGroesse = strGroesse.Trim().ToUpper();
        // The input counts as having half sizes if any entry is three characters with '0' in the
        // middle and '5' last, or contains ',5', '.5' or '½' after its first character; the first
        // such entry stops the scan.
        if (strGroesse.Trim().Length == 3 && strGroesse.Substring(1, 1) == "0" && strGroesse.Trim().Substring(strGroesse.Trim().Length - 1) == "5")
        {
          bHalbeNorm = true;
          break;
        }
        if (strGroesse.Trim().Length >= 2)
        {
          if (strGroesse.LastIndexOf(",5") > 0 || strGroesse.LastIndexOf(".5") > 0 || strGroesse.LastIndexOf("½") > 0)
          {
            bHalbeNorm = true;
            break;
          }
        }
      }
      // The null entry stands for the whole array in its own order and sits after the caller's
      // lists, so those are tried first.
      if (!listListGG.Contains(null))
      {
        listListGG.Add(null);
      }
      foreach (List<int> listGG in listListGG)
      {
        int iAnzahl = (listGG != null ? listGG.Count : aGroessen.GetLength(0));
        for (int iPos = 0; iPos < iAnzahl; iPos++)
        {
          try
          {
            iGG = 0;
            bHalbeGG = false;
            // A listed number is first looked for at index number − 1 (number 5 at index 4); if
            // that slot holds another number, a linear search by getNr follows, and unknown
            // numbers are skipped.
            int iIndex = (listGG != null ? listGG[iPos] - 1 : iPos);
            if (listGG != null && (iIndex < 0 || iIndex >= aGroessen.GetLength(0) || aGroessen[iIndex].getNr() != listGG[iPos]))
            {
              iIndex = -1;
              for (int iSuche = 0; iSuche < aGroessen.GetLength(0); iSuche++)
              {
                if (aGroessen[iSuche].getNr() == listGG[iPos])
                {
                  iIndex = iSuche;
                  break;
                }
              }
              if (iIndex < 0)
              {
                continue;
              }
            }
            if (listGeprueft.Contains(iIndex))
            {
              continue;
            }
            listGeprueft.Add(iIndex);
            // Records with empty text are never candidates.
            if (aGroessen[iIndex].getText().Trim().Length == 0)
            {
              continue;
            }
            // Same half-size test as for the input, over positions 1 to m_iMaxGroesse of this
            // record.
            for (int iGr = 1; iGr <= this.m_iMaxGroesse; iGr++)
            {
              strGroesse = aGroessen[iIndex].getGroesse(iGr);
              strGroesse = strGroesse.Trim().ToUpper();
              if (strGroesse.Trim().Length == 3 && strGroesse.Substring(1, 1) == "0" && strGroesse.Trim().Substring(strGroesse.Trim().Length - 1) == "5")
              {
                bHalbeGG = true;
                break;
              }
              if (strGroesse.Trim().Length >= 2)
              {
                if (strGroesse.LastIndexOf(",5") > 0 || strGroesse.LastIndexOf(".5") > 0 || strGroesse.LastIndexOf("½") > 0)
                {
                  bHalbeGG = true;
                  break;
                }
              }
            }
            // Counts input entries found among the record's sizes, each at most once. With input
            // {"38", "40", ""} one entry is empty, so two hits are needed.
            iTreffer = 0;
            enumerator.Reset();
            while (enumerator.MoveNext())
            {
              strGroesse = enumerator.Current;
              strGroesse = strGroesse.Trim().ToUpper();
              for (int iGr = 1; iGr <= this.m_iMaxGroesse; iGr++)
              {
                if (aGroessen[iIndex].getGroesse(iGr).Trim().ToUpper() == strGroesse && strGroesse.Length != 0)
                {
                  iTreffer++;
                  break;
                }
              }
            }
            // If the raw comparison falls short, the count restarts on MakeNorm forms against the
            // record's normalized sizes, so "38" can match "380".
            if (iTreffer != colstrGrNorm.Count - iLeer)
            {
              iTreffer = 0;
              enumerator.Reset();
              while (enumerator.MoveNext())
              {
                strGroesse = enumerator.Current;
                strGroesse = strGroesse.Trim().ToUpper();
                this.MakeNorm(ref strGroesse);
                for (int iGr = 1; iGr <= this.m_iMaxGroesse; iGr++)
                {
                  if (aGroessen[iIndex].getGroesseNorm(iGr).Trim().ToUpper() == strGroesse && strGroesse.Length != 0)
                  {
                    iTreffer++;
                    break;
                  }
                }
              }
            }
            if (iTreffer == colstrGrNorm.Count - iLeer)
            {
              // && binds tighter than ||: accepted when both or neither have half sizes, or when
              // the record number is in listGGOhneSort.
              if (bHalbeGG && bHalbeNorm || !bHalbeGG && !bHalbeNorm || listGGOhneSort != null && listGGOhneSort.Contains(aGroessen[iIndex].getNr()))
              {
                iGG = aGroessen[iIndex].getNr();
                bool bSortiert = true;
                if (listGGOhneSort == null || !listGGOhneSort.Contains(iGG))
                {
                  // Each filled normalized size must be strictly smaller than the next; pairs that
                  // Convert.ToInt32 rejects are ignored by the empty catch. Example: 380, 385, 400
                  // passes; 400, 380 fails and the record is dropped.
                  for (int iGr = 1; iGr < this.m_iMaxGroesse; iGr++)
                  {
                    if (aGroessen[iIndex].getGroesseNorm(iGr).Trim().Length != 0)
                    {
                      try
                      {
                        int iWert = Convert.ToInt32(aGroessen[iIndex].getGroesseNorm(iGr));
                        if (iWert >= Convert.ToInt32(aGroessen[iIndex].getGroesseNorm(iGr + 1)))
                        {
                          bSortiert = false;
                          break;
                        }
                      }
                      catch
                      {
                      }
                    }
                  }
                }
                if (bSortiert)
                {
                  // Leaves the inner loop with iGG set; the check after that loop then ends the
                  // outer one.
                  break;
                }
                iGG = 0;
              }
            }
            // Remembers the first fully matching record that has half sizes while the input has
            // none, used only if no regular match is found.
            if (bHalbeErlaubt && iGGHalbe == 0 && iTreffer == colstrGrNorm.Count - iLeer && bHalbeGG && !bHalbeNorm)
            {
              iGGHalbe = aGroessen[iIndex].getNr();
              iGG = 0;
            }
          }
          catch (Exception)
          {
            // Any exception ends the search with 0 and skips the disposal below.
            return 0;
          }
        }
        if (iGG > 0)
        {
          break;
        }
      }
      // Entries from index 1 onward are disposed here, after both search loops are done with them.
      for (int i = 1; i < aGroessen.Length; i++)
      {
        aGroessen[i].Dispose();
      }
      // The half-size fallback applies only when no regular match was found.
      if (bHalbeErlaubt && iGG == 0 && iGGHalbe > 0)
      {
        iGG = iGGHalbe;
      }
      return iGG;
    }

    /// <summary>
    /// Trims the string in place and, if the character scan treats it as numeric, rewrites it to
    /// the padded form: whole sizes get a trailing 0 and halves a trailing 5, e.g. "7" → "070",
    /// "38" → "380", "7.5" → "075", "38,5" → "385", "½" → "005". Returns whether it was treated as
    /// numeric; "ohne größe" in any letter case becomes "-" and returns true, an empty string
    /// returns false.
    /// </summary>
    public bool MakeNorm(ref string strGroesse)
    {
      int iPos;
      bool bNumerisch = false;
      strGroesse = strGroesse.TrimStart();
      strGroesse = strGroesse.TrimEnd();
      if (strGroesse.Length == 0)
      {
        return bNumerisch;
      }
      if (strGroesse.ToLower() == "ohne größe")
      {
        strGroesse = "-";
        return true;
      }

      // The only characters the numeric check accepts.
      char[] strArray = "0123456789,.-+½".ToCharArray();
      bNumerisch = true;
      iPos = 0;
      while (iPos < strGroesse.Length)
      {
        if (strGroesse.Substring(iPos).IndexOfAny(strArray) >= 0)
        {
          iPos++;
        }
        else
        {
          bNumerisch = false;
          break;
        }
      }
      if (bNumerisch)
      {
        int length = strGroesse.Length;
        if (length == 1)
        {
          if (strGroesse == "½")
          {
            strGroesse = "005";
          }
          else if (strGroesse != "-")
          {
            strGroesse = ("0" + strGroesse + "0");
          }
        }
        else if (length != 2)
        {
          // Three-character values matching none of the half patterns, such as "100", stay as they
          // are; the tests run in sequence on the updated string.
          if (length == 3)
          {
            if (strGroesse.Substring(strGroesse.Length - 1, 1) == "½")
            {
              string strGanzzahl = strGroesse.Substring(0, 2);
              strGroesse = (strGanzzahl + "5");
            }
            if (strGroesse.Substring(1, 1) == "½")
            {
              string strGanzzahl = strGroesse.Substring(0, 1);
              strGroesse = ("0" + strGanzzahl + "50");
            }
            if (strGroesse.Substring(1, 2) == ".5" || strGroesse.Substring(1, 2) == ",5")
            {
              string strGanzzahl = strGroesse.Substring(0, 1);
              strGroesse = ("0" + strGanzzahl + "5");
            }
          }
          else if (length == 4)
          {
            if (strGroesse.Substring(1, 1) == "½")
            {
              string strGanzzahl = strGroesse.Substring(0, 1);
              string strNachHalb = strGroesse.Substring(2, 1);
              strGroesse = ("0" + strGanzzahl + "5" + strNachHalb);
            }
            if (strGroesse.Substring(2, 1) == "½")
            {
              string strGanzzahl = strGroesse.Substring(0, 2);
              string strNachHalb = strGroesse.Substring(3, 1);
              strGroesse = (strGanzzahl + "5" + strNachHalb);
            }
            // At length 4 a decimal half such as "38.5" or "38,5" drops its separator to give
            // "385".
            if (strGroesse.Substring(2, 2) == ".5")
            {
              string strGanzzahl = strGroesse.Substring(0, 2);
              strGroesse = (strGanzzahl + "5");
            }
            else if (strGroesse.Substring(2, 2) == ",5")
            {
              string strGanzzahl = strGroesse.Substring(0, 2);
              strGroesse = (strGanzzahl + "5");
            }
          }
        }
        else if (strGroesse.Substring(1, 1) == "½")
        {
          string strGanzzahl = strGroesse.Substring(0, 1);
          strGroesse = ("0" + strGanzzahl + "5");
        }
        else
        {
          strGroesse = (strGroesse + "0");
        }
      }
      return bNumerisch;
    }
    /// <summary>
    /// Returns its argument unchanged.
    /// </summary>
    public string MakeSpezialGr(string strGroesse)
    {
      return strGroesse;
    }
  }
}
