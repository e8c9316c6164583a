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
		public unsafe static MiroRo.Basisdaten.AI_Material[] getObjList(bool bRefresh) => throw new NotImplementedException("AI_Material.getObjList");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Material.getText");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Material.getText");
		public unsafe System.Collections.Generic.List<int> getEASMaterial(bool bRefresh) => throw new NotImplementedException("AI_Material.getEASMaterial");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe int getNr() => throw new NotImplementedException("AI_Material.getNr");
	}
}
