/*
 * Binds AI_Groessen to records of the groessen table, one size run per record, with positions
 * spread over numbered fields: GRn for size texts, GGDn for print texts, GGUn for norm sizes and
 * GGn for positions in the total run. Getters and setters build each field name from the position.
 * Position searches positions 1 to 40 for a text. getGesamtGroessenText maps a position through
 * GG_SUM into the groesges table.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Groessen
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pGroessen);
		public unsafe AI_Groessen()
		{
			this.m_pGroessen = Nativ.Zeiger<CAI_Groessen>(new DBSatz("groessen"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pGroessen);
			this.m_pGroessen = null;
		}
		/// <summary>
		/// Keeps the order of the cached collection; no sort is applied.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Groessen[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.GroessenColl(), bRefresh));
			MiroRo.Basisdaten.AI_Groessen[] a = new MiroRo.Basisdaten.AI_Groessen[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Groessen(Nativ.Zeiger<CAI_Groessen>(l[i]));
			return a;
		}
		public unsafe int getNr(bool bRefresh) => Satz.GetInt("gg", bRefresh);
		/// <summary>
		/// Position 3 reads field gr3; the position is not range-checked here.
		/// </summary>
		public unsafe string getGroesse(int lGroessePos, bool bRefresh) => Satz.GetTrim("gr" + lGroessePos, bRefresh);
		public unsafe int getGesamtGGNr(bool bRefresh) => Satz.GetInt("gg_sum", bRefresh);
		public unsafe bool setGesamtGGNr(int lGGSum, bool bWrite) => Satz.Set("gg_sum", lGGSum, bWrite);
		public unsafe int getGroesseGG(int iGrNr, bool bRefresh) => Satz.GetInt("gg" + iGrNr, bRefresh);
		public unsafe bool setGroesseGG(int iGrNr, int lGrGG, bool bWrite) => Satz.Set("gg" + iGrNr, lGrGG, bWrite);
		public unsafe bool setGroesse(int iGrNr, string strText, bool bWrite) => Satz.Set("gr" + iGrNr, strText, bWrite);
		public unsafe string getDruckText(int lGroessePos, bool bRefresh) => Satz.GetTrim("ggd" + lGroessePos, bRefresh);
		public unsafe bool setDruckText(int lGroessePos, string strText, bool bWrite) => Satz.Set("ggd" + lGroessePos, strText, bWrite);
		public unsafe string getGroesseNorm(int lGroessePos, bool bRefresh) => Satz.GetTrim("ggu" + lGroessePos, bRefresh);
		/// <summary>
		/// The position (1 to 40) of the size text among the sizes GRn, with bNorm among the norm sizes
		/// GGUn; -1 when none matches.
		/// </summary>
		public unsafe int getGroePos(string rfStrText, bool bIgnoreCase, bool bTrim, bool bNorm, bool bRefresh) => Position(bNorm ? "ggu" : "gr", rfStrText, bIgnoreCase, bTrim, bRefresh);
		public unsafe int getGroePosDruTxt(string rfStrText, bool bIgnoreCase, bool bRefresh) => Position("ggd", rfStrText, bIgnoreCase, true, bRefresh);
		public unsafe int getGroeNormPos(string rfStrText, bool bIgnoreCase, bool bRefresh) => Position("ggu", rfStrText, bIgnoreCase, true, bRefresh);
		/// <summary>
		/// Refreshes once, then reads all 40 fields without refresh. Example: the text " 38 " with
		/// bTrim becomes "38"; if gr1 to gr4 hold other sizes and gr5 holds "38", the result is 5.
		/// The first match wins, so a duplicate size reports the lower position.
		/// </summary>
		private unsafe int Position(string strFeld, string strText, bool bIgnoreCase, bool bTrim, bool bRefresh)
		{
			if (bRefresh)
				Satz.Aktualisiere();
			// A null text counts as empty, so it matches the first field that reads as empty.
			string s = bTrim ? (strText ?? "").Trim() : strText ?? "";
			for (int i = 1; i <= 40; i++)
			{
				string g = bTrim ? Satz.GetTrim(strFeld + i, false) : Satz.GetStr(strFeld + i, false);
				if (string.Equals(g, s, bIgnoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal))
					return i;
			}
			return -1;
		}


		public unsafe string getText(bool bRefresh) => Satz.GetTrim("txt", bRefresh);
		public unsafe bool setText(string Text, bool bWrite) => Satz.Set("txt", Text, bWrite);
		/// <summary>
		/// The size run lGG from the cached size table.
		/// </summary>
		public unsafe AI_Groessen(int lGG)
		{
			// Borrows a record from the cached size collection through Module1.edx; clearing
			// m_bPtrToDelete keeps ZZZLL_Destroy from freeing it.
			this.m_pGroessen = Module1.edx((GroessenCollection*)Module1.GroessenColl(), lGG, false);
			this.m_bPtrToDelete = false;
		}
		/// <summary>
		/// The text the total size run (GROESGES record number GG_SUM) gives the size at position i0,
		/// which stands at its position GGn there; empty when there is none.
		/// </summary>
		public unsafe string getGesamtGroessenText(int i0)
		{
			// Example: with GG_SUM 12 and GG3 7, getGesamtGroessenText(3) returns GR7 of the
			// groesges record whose SatzNr is 12. A zero or negative value in either field returns
			// an empty string without searching.
			int iGes = getGesamtGGNr(false), iPos = getGroesseGG(i0, false);
			if (iGes <= 0 || iPos <= 0)
				return "";
			DBSatz satz = DBSatz.Finde("groesges", s => s.SatzNr == iGes);
			return satz == null ? "" : satz.GetTrim("gr" + iPos, false);
		}
	}
}
