using System;

namespace MiroRo.Wareneingang
{
	partial class EIN_Wareneingang
	{
		public unsafe void kbx()
		{
			Nativ.Freigeben(this.m_pWareneingang);
			this.m_pWareneingang = null;
		}
		public unsafe bool istGueltig() => throw new NotImplementedException("EIN_Wareneingang.istGueltig");
		public unsafe static int schreibeCydetecMDEWareneingang(string strARTIKELNR, string m_strFiliale, string m_strDatum, string m_strNummer, int[] aiMengen, out string[] strLS, int WE_TageUeberschreitungLT) => throw new NotImplementedException("EIN_Wareneingang.schreibeCydetecMDEWareneingang");
		public unsafe static int schreibeWareneingangZentral(string strARTIKELNR, string m_strFiliale, string str2, int[] aiMengen, out string[] strLS, string str5, string m_strAuftragsNrKunde, string strAUFTRAGNR, bool bRefresh, bool bRefresh9, string m_strLieferscheinNr, string str11, string str12, string str13, string str14, string str15, string str16, string str17, string str18, bool bRefresh19) => throw new NotImplementedException("EIN_Wareneingang.schreibeWareneingangZentral");
		public unsafe static int erzeugeSAPWEDaten(string strDatum, string Server_DateiExportSAPWE) => throw new NotImplementedException("EIN_Wareneingang.erzeugeSAPWEDaten");
	}
}
