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
		public unsafe static MiroRo.Basisdaten.AI_ILNImport[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_ILNImport.getObjList");  // AI_ILNImport.cs:68 CS1501
		public unsafe static MiroRo.Basisdaten.AI_ILNImport getObject(string strILN, bool bRefresh) => throw new NotImplementedException("AI_ILNImport.getObject");  // AI_ILNImport.cs:77 CS1501
		public unsafe bool setILN(bool bDupKey, string strILN, bool bWrite) => throw new NotImplementedException("AI_ILNImport.setILN");  // AI_ILNImport.cs:83 CS1501
	}
}
