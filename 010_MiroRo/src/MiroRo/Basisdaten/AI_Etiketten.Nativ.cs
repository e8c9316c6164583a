using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	/// <summary>
	/// Label data: a record of ETIKETT per article, branch and size to label (IARTNR, ARTIKEL_NR,
	/// GROESSE, FILIALE, ANZAHL labels, EAN, ART the occasion, e.g. "E" goods receipt, TEMP for
	/// labels to print at once, ERF_DAT): the data a label print reads.
	/// </summary>
	partial class AI_Etiketten
	{
		public unsafe void FinalizeExec()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEtiketten);
			this.m_pEtiketten = null;
		}

		/// <summary>
		/// Labels for the quantities per size (aSorti, index 0 is size 1) of the article at the
		/// branch; returns the number of labels, -1 for an unknown article, -2 for an unknown branch.
		/// </summary>
		public unsafe int ErzeugeEtiketten(string rfstrIArtNr, string rfstrFil, System.Collections.ArrayList aSorti, sbyte cArtEing, bool bDruckEtiFuerEAN)
		{
			return Erzeuge(rfstrIArtNr, rfstrFil, aSorti, cArtEing, bDruckEtiFuerEAN, false);
		}

		/// <summary>
		/// The same as labels to print at once (TEMP).
		/// </summary>
		public unsafe int ErzeugeTempEtiketten(string rfstrIArtNr, string rfstrFil, System.Collections.ArrayList aSorti, sbyte cArtEing, bool bDruckEtiFuerEAN, bool bRefresh)
		{
			return Erzeuge(rfstrIArtNr, rfstrFil, aSorti, cArtEing, bDruckEtiFuerEAN, true);
		}

		private static int Erzeuge(string strIArtNr, string strFil, ArrayList aSorti, sbyte cArtEing, bool bEAN, bool bTemp)
		{
			DBSatz artikel = DBSatz.Finde("artikel", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr));
			if (artikel == null)
				return -1;
			string strFilNr = Saetze.FilialNr(strFil);
			if (strFilNr == null)
				return -2;
			strIArtNr = artikel.GetTrim("iartnr", false);
			List<DBSatz> ean = bEAN ? EanCodes(strIArtNr) : null;
			int iAnzahl = 0;
			for (int i = 0; aSorti != null && i < aSorti.Count; i++)
			{
				int iMenge = Convert.ToInt32(aSorti[i]);
				if (iMenge <= 0)
					continue;
				DBSatz eti = new DBSatz("etikett");
				eti.Set("iartnr", strIArtNr, false);
				eti.Set("artikel_nr", artikel.GetTrim("artikel_nr", false), false);
				eti.Set("groesse", (i + 1).ToString("D2"), false);
				eti.Set("filiale", strFilNr, false);
				eti.Set("anzahl", iMenge, false);
				eti.Set("art", ((char)cArtEing).ToString(), false);
				eti.Set("temp", bTemp, false);
				eti.Set("erf_dat", DateTime.Today, false);
				DBSatz code = ean == null ? null : ean.Find(s => s.GetInt("groesse", false) == i + 1);
				if (code != null)
					eti.Set("ean", code.GetTrim("code", false), false);
				if (!eti.Einfuegen())
					return iAnzahl;
				iAnzahl += iMenge;
			}
			return iAnzahl;
		}

		/// <summary>
		/// The article's EAN codes (EAN_CODE: IARTNR, GROESSE, CODE); none when there is no table.
		/// </summary>
		private static List<DBSatz> EanCodes(string strIArtNr)
		{
			try
			{
				return Saetze.Alle("ean_code", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr));
			}
			catch (ApplicationException)
			{
				return new List<DBSatz>();
			}
		}
	}
}
