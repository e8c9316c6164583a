using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Fedas
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWarengruppe);
		public unsafe AI_Fedas()
		{
			this.m_pWarengruppe = Nativ.Zeiger<CAI_Fedas>(new DBSatz("fedas"));
		}
		/// <summary>
		/// Wraps a record of the cached FEDAS table (released with the table, not here).
		/// </summary>
		private unsafe AI_Fedas(CAI_Fedas* pFedas)
		{
			this.m_pWarengruppe = pFedas;
		}
		public unsafe void ReleaseNative()
		{
			Nativ.Freigeben(this.m_pWarengruppe);
			this.m_pWarengruppe = null;
		}
		/// <summary>
		/// The FEDAS product groups, in the order of their numbers.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Fedas[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(Module1.Fedas.Saetze(bRefresh));
			l.Sort((x, y) => Nummer(x).CompareTo(Nummer(y)));
			MiroRo.Basisdaten.AI_Fedas[] a = new MiroRo.Basisdaten.AI_Fedas[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Fedas(Nativ.Zeiger<CAI_Fedas>(l[i]));
			return a;
		}

		/// <summary>
		/// The FEDAS number: the levels KAT, ERLEB, WHG and WARGRP one after another.
		/// </summary>
		private static int Nummer(DBSatz s)
		{
			int i;
			return int.TryParse((s.GetStr("kat", false) + s.GetStr("erleb", false) + s.GetStr("whg", false) + s.GetStr("wargrp", false)).Replace(" ", ""), out i) ? i : 0;
		}
		public unsafe static MiroRo.Basisdaten.AI_Fedas getObject(int lNr, bool bRefresh)
		{
			DBSatz satz = Module1.Fedas.Suche(s => Nummer(s) == lNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Fedas(Nativ.Zeiger<CAI_Fedas>(satz)) : new MiroRo.Basisdaten.AI_Fedas();
		}
		public unsafe static string getText(int lNr, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_Fedas f = getObject(lNr, bRefresh))
				return f.Satz.IstGueltig ? f.getFedasText(false) : "";
		}
		public unsafe int getFedasNr(bool bRefresh)
		{
			if (bRefresh)
				Satz.Aktualisiere();
			return Nummer(Satz);
		}
		/// <summary>
		/// The text of the deepest level the record fills (WARGRPTEXT, WHGTEXT, ERLEBTEXT, KATTEXT).
		/// </summary>
		public unsafe string getFedasText(bool bRefresh)
		{
			if (bRefresh)
				Satz.Aktualisiere();
			foreach (string strEbene in new[] { "wargrp", "whg", "erleb", "kat" })
			{
				if (Satz.GetTrim(strEbene, false) != "")
					return Satz.GetTrim(strEbene + "text", false);
			}
			return "";
		}
		public unsafe string[] getEASWgrp(bool bRefresh) => Satz.GetTrim("eas_wgrp", bRefresh).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
	}
}
