using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_ILNImport
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pILNImport);
		public AI_ILNImport()
		{
		}
		public unsafe void ZZZLL_Destroy()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pILNImport);
			this.m_pILNImport = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_ILNImport[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_ILNImport.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_ILNImport getObject(string strILN, bool bRefresh) => throw new NotImplementedException("AI_ILNImport.getObject");
		public unsafe bool setILN(bool bDupKey, string strILN, bool bWrite) => throw new NotImplementedException("AI_ILNImport.setILN");
	}
}
