/*
 * Binds AI_ILNImport to records of the ilnimprt table through m_pILNImport. getObjList and
 * getObject work on the cached Module1.ILNImporte, and setILN writes the key field ILN.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_ILNImport
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pILNImport);
		public unsafe AI_ILNImport()
		{
			this.m_pILNImport = Nativ.Zeiger<CAI_ILNImport>(new DBSatz("ilnimprt"));
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pILNImport);
			this.m_pILNImport = null;
		}
		/// <summary>
		/// The ILNs whose data is imported (table ILNIMPRT, field ILN), in table order.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_ILNImport[] getObjList(bool bRefresh)
		{
			// Used as returned, without a copy, because nothing here reorders it.
			List<DBSatz> l = Module1.ILNImporte.Saetze(bRefresh);
			MiroRo.Basisdaten.AI_ILNImport[] a = new MiroRo.Basisdaten.AI_ILNImport[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_ILNImport(Nativ.Zeiger<CAI_ILNImport>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_ILNImport getObject(string strILN, bool bRefresh)
		{
			// A miss yields a wrapper on a new ilnimprt record rather than null.
			DBSatz satz = Module1.ILNImporte.SucheText("iln", strILN, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_ILNImport(Nativ.Zeiger<CAI_ILNImport>(satz)) : new MiroRo.Basisdaten.AI_ILNImport();
		}
		/// <summary>
		/// ILN is the key, so it goes through Stammdaten.SetzeNummer together with bDupKey instead
		/// of Satz.Set.
		/// </summary>
		public unsafe bool setILN(bool bDupKey, string strILN, bool bWrite) => Stammdaten.SetzeNummer(Satz, "iln", bDupKey, strILN, bWrite);
	}
}
