using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Disposition
{
	partial class DIS_Disposition
	{
		public unsafe void ReleaseDispo()
		{
			Nativ.Freigeben(this.m_pDispo);
			this.m_pDispo = null;
		}
		public unsafe bool getFirstLastDispoTermin(out string strFil, out string strDekade, out string strMonat, out string strJahr4, bool bFirst, string str5) => throw new NotImplementedException("DIS_Disposition.getFirstLastDispoTermin");
		public unsafe int DispoLoeschen(string strAufNrIntern, string strFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, bool bNeu, int i7) => throw new NotImplementedException("DIS_Disposition.DispoLoeschen");
		public unsafe int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, bool bDispoErweitern, bool bIgnoreDruckdat, string strOrderTyp, string strAuftragsNummer, string strAuftragsDatum) => throw new NotImplementedException("DIS_Disposition.erzeugeDispo");
		public unsafe MiroRo.Disposition.DIS_Disposition.SDIS_Disposition[] getDispoArray(string str0) => throw new NotImplementedException("DIS_Disposition.getDispoArray");
		public unsafe bool istGueltig() => throw new NotImplementedException("DIS_Disposition.istGueltig");
		public unsafe static int erzeugeSAPDispoDaten(string strDatum, string Server_DateiExportSAPDispo) => throw new NotImplementedException("DIS_Disposition.erzeugeSAPDispoDaten");
		public DIS_Disposition()
		{
		}
		public DIS_Disposition(MiroRo.Artikel.AI_Artikel Artikel) => throw new NotImplementedException("DIS_Disposition.DIS_Disposition(AI_Artikel)");
	}
}
