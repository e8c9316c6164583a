using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Warengruppe
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pWarengruppe);
		public AI_Warengruppe()
		{
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pWarengruppe);
			this.m_pWarengruppe = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe[] getObjList(MiroRo.Basisdaten.AI_Warengruppe.SortModus modus, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getObjList");
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getObject");
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Warengruppe.getText");
		public unsafe static string getText(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getText");
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getNummer");
		public unsafe System.Collections.Generic.List<int> getEASWgrp(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getEASWgrp");
		public unsafe int getEtArt(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getEtArt");
		public unsafe int getArtiArt(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getArtiArt");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int LenNummer => throw new NotImplementedException("AI_Warengruppe.LenNummer");
		public unsafe static int getWGRPArtiArt(string strWGrp, string strLief) => throw new NotImplementedException("AI_Warengruppe.getWGRPArtiArt");
	}
}
