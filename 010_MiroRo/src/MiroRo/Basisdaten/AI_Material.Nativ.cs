using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Material
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMaterial);
		public AI_Material()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMaterial);
			this.m_pMaterial = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Material[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Material.getObjList");  // AI_Material.cs:52 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Material.getText");  // AI_Material.cs:83 CS1501
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Material.getText");  // AI_Material.cs:93 CS1501
		public unsafe System.Collections.Generic.List<int> getEASMaterial(bool bRefresh) => throw new NotImplementedException("AI_Material.getEASMaterial");  // AI_Material.cs:116 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Material.getNr");  // AI_ArtikelAttributeImport.cs:2001 CS1061
	}
}
