/*
 * Wraps one account record of the "konten" table, a DBSatz reached through the native pointer
 * m_pKonto, and reads its columns by name. New instances start with an empty record, getObjList
 * wraps each record of the account collection, and m_bPtrToDelete decides whether ZZZLL_Destroy
 * frees the pointer.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Konto
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pKonto);
		public unsafe AI_Konto()
		{
			this.m_pKonto = Nativ.Zeiger<CAI_Konto>(new DBSatz("konten"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pKonto);
			this.m_pKonto = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Konto[] getObjList(bool bRefresh)
		{
			// Copies the collection so the array gets one wrapper per record, in the same order;
			// no records gives an empty array.
			List<DBSatz> l = new List<DBSatz>(Module1.Liste(Module1.KontenColl(), bRefresh));
			MiroRo.Basisdaten.AI_Konto[] a = new MiroRo.Basisdaten.AI_Konto[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Konto(Nativ.Zeiger<CAI_Konto>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh) => Satz.GetTrim("text", bRefresh);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			// The wrapper is disposed when the block ends, and a missing or invalid record yields
			// "" instead of a read.
			using (MiroRo.Basisdaten.AI_Konto k = getObject(lNo, bRefresh))
				return k.Satz != null && k.Satz.IstGueltig ? k.getText(false) : "";
		}
		public unsafe int getABLZ(bool bRefresh) => Satz.GetInt("ablz", bRefresh);
		public unsafe string getAKto(bool bRefresh) => Satz.GetTrim("akto", bRefresh);
		public unsafe string getAName0(bool bRefresh) => Satz.GetTrim("aname0", bRefresh);
		public unsafe string getABank(bool bRefresh) => Satz.GetTrim("abank", bRefresh);
		public unsafe string getAOrt(bool bRefresh) => Satz.GetTrim("aort", bRefresh);
		public unsafe string getAName1(bool bRefresh) => Satz.GetTrim("aname1", bRefresh);
	}
}
