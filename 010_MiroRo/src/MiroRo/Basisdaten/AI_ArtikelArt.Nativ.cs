using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_ArtikelArt
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pArtikelArt);
		public unsafe AI_ArtikelArt()
		{
			this.m_pArtikelArt = Nativ.Zeiger<CAI_ArtikelArt>(new DBSatz("arti_art"));
		}
		public unsafe void ReleaseNative()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pArtikelArt);
			this.m_pArtikelArt = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_ArtikelArt[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getObjList");  // AI_ArtikelArt.cs:46 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_ArtikelArt.getText");  // AI_ArtikelArt.cs:81 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getText");  // AI_ArtikelArt.cs:93 CS1501
		public unsafe int getMWST(bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getMWST");  // AI_ArtikelArt.cs:116 CS1501
		public unsafe int getEtArt(bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getEtArt");  // AI_ArtikelArt.cs:122 CS1501
		public unsafe double getAufschlag(bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getAufschlag");  // AI_ArtikelArt.cs:128 CS1501
		public unsafe char getBuchen(bool bRefresh) => throw new NotImplementedException("AI_ArtikelArt.getBuchen");  // AI_ArtikelArt.cs:134 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_ArtikelArt.getNr");  // AI_ArtikelAttributeImport.cs:2168 CS1061
	}
}
