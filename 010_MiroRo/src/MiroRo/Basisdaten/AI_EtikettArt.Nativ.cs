/*
 * Wraps one ETIKART record behind the native handle m_pEtikettArt and reads its TEXT, NAME and
 * TYP. getObjList wraps each record that Module1.NachNummer returns for the nummer field, and the
 * static getText looks an entry up by number.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_EtikettArt
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pEtikettArt);
		public unsafe AI_EtikettArt()
		{
			this.m_pEtikettArt = Nativ.Zeiger<CAI_EtikettArt>(new DBSatz("etikart"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEtikettArt);
			this.m_pEtikettArt = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_EtikettArt[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.EtikettArten, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_EtikettArt[] a = new MiroRo.Basisdaten.AI_EtikettArt[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_EtikettArt(Nativ.Zeiger<CAI_EtikettArt>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("text", bRefresh);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			using (MiroRo.Basisdaten.AI_EtikettArt o = getObject(lNo, bRefresh))
				return o.Satz != null && o.Satz.IstGueltig ? o.getText(false) : "";
		}
		public unsafe string getName(bool bRefresh) => Satz.GetTrim("name", bRefresh);
		public unsafe sbyte getTyp(bool bRefresh) => (sbyte)Satz.GetInt("typ", bRefresh);
	}
}
