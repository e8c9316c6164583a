using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Preisaktion
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPreisaktion);
		public unsafe AI_Preisaktion()
		{
			this.m_pPreisaktion = Nativ.Zeiger<CAI_Preisaktion>(new DBSatz("preisakt"));
		}
		public unsafe void DisposeNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPreisaktion);
			this.m_pPreisaktion = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Preisaktion[] getObjList(MiroRo.Basisdaten.AI_Preisaktion.SortModus modus, bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getObjList");  // AI_Preisaktion.cs:60 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Preisaktion getObject(string strKurz, bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getObject");  // AI_Preisaktion.cs:65 CS1501
		public unsafe string getBezeich(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getBezeich");  // AI_Preisaktion.cs:70 CS1501
		public unsafe int getAlt_Preis(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getAlt_Preis");  // AI_Preisaktion.cs:75 CS1501
		public unsafe int getPreis(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getPreis");  // AI_Preisaktion.cs:80 CS1501
		public unsafe System.DateTime getStartdat(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getStartdat");  // AI_Preisaktion.cs:85 CS1501
		public unsafe System.DateTime getEnddat(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getEnddat");  // AI_Preisaktion.cs:90 CS1501
		public unsafe string getAktion(bool bRefresh) => throw new NotImplementedException("AI_Preisaktion.getAktion");  // AI_Preisaktion.cs:95 CS1501
		public unsafe bool istGueltig() => throw new NotImplementedException("AI_Preisaktion.istGueltig");  // AI_VKProtokoll.cs:588 CS1061
	}
}
