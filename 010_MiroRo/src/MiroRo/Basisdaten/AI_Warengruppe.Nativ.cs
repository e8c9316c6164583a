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
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe[] getObjList(MiroRo.Basisdaten.AI_Warengruppe.SortModus modus, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getObjList");  // AI_Warengruppe.cs:55 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Warengruppe getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getObject");  // AI_Warengruppe.cs:67 CS1501
		public unsafe string getText(bool bRefresh, int i1) => throw new NotImplementedException("AI_Warengruppe.getText");  // AI_Warengruppe.cs:73 CS1501
		public unsafe static string getText(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getText");  // AI_Warengruppe.cs:83 CS1501
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getNummer");  // AI_Warengruppe.cs:106 CS1501
		public unsafe System.Collections.Generic.List<int> getEASWgrp(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getEASWgrp");  // AI_Warengruppe.cs:111 CS1501
		public unsafe int getEtArt(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getEtArt");  // AI_Warengruppe.cs:116 CS1501
		public unsafe int getArtiArt(bool bRefresh) => throw new NotImplementedException("AI_Warengruppe.getArtiArt");  // AI_Warengruppe.cs:121 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int LenNummer => throw new NotImplementedException("AI_Warengruppe.LenNummer");
		public unsafe static int getWGRPArtiArt(string strWGrp, string strLief) => throw new NotImplementedException("AI_Warengruppe.getWGRPArtiArt");  // Sonderprogramme.7.cs:80 CS0117
	}
}
