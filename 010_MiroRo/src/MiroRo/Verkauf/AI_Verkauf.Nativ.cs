using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Verkauf
{
	partial class AI_Verkauf
	{
		public unsafe void kbr()
		{
			Nativ.Freigeben(this.m_pVerkauf);
			this.m_pVerkauf = null;
		}
		public unsafe static int[] sucheVerkauf(string strIArtNr, int iGr, string strFil, System.DateTime dtDatum, string strKundNr, string strPersonal, double dPreis, bool bRefresh) => throw new NotImplementedException("AI_Verkauf.sucheVerkauf");
		public unsafe bool setKasse(string strKasse, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKasse");
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGPos");
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setRedGVorg");
		public unsafe bool setKlauserUrsprungsfiliale(string strKlauserUrsprungsfiliale, bool bWrite) => throw new NotImplementedException("AI_Verkauf.setKlauserUrsprungsfiliale");
		public unsafe bool setKundenNr(string strKundNr) => throw new NotImplementedException("AI_Verkauf.setKundenNr");
		public unsafe System.DateTime getDatumZeit() => throw new NotImplementedException("AI_Verkauf.getDatumZeit");
		public unsafe static string RABATT_ART_HIS => throw new NotImplementedException("AI_Verkauf.RABATT_ART_HIS");
		public unsafe System.DateTime getDatum() => throw new NotImplementedException("AI_Verkauf.getDatum");
		/// <summary>
		/// Records the sale in VERKAUF (ID one above the highest, the day split into TAG, MONAT,
		/// JAHR and ZEIT HHmmss, booked) and returns its ID; this object then stands on it.
		/// </summary>
		public unsafe string durchfuehren(MiroRo.Verkauf.AI_Verkauf.VERKAUF Verkauf1)
		{
			long lMax = 0;
			TaldeVik.DBDatei db = DBSatz.Oeffne("VERKAUF");
			try
			{
				db.select();
				for (int rc = db.HISTop(); rc == TaldeVik.DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					long l;
					if (long.TryParse(db.GetTrim("ID"), out l))
						lMax = Math.Max(lMax, l);
				}
				if (db.NeuAppend() != TaldeVik.DBCode.__r4success || !db.HISLock())
					return null;
				string strId = (lMax + 1).ToString().PadLeft(db.GetFeldLen("ID"), '0');
				System.DateTime dt = Verkauf1.m_dtDatumZeit;
				db.Put("ID", strId);
				db.Put("IARTNR", Verkauf1.m_strIArtNr ?? "");
				db.Put("GROESSE", Verkauf1.m_iGrosseInGG);
				db.Put("FILIALE", Verkauf1.m_strFiliale ?? "");
				db.Put("TAG", dt.Day);
				db.Put("MONAT", dt.Month);
				db.Put("JAHR", dt.Year);
				db.Put("ZEIT", dt.ToString("HHmmss"));
				db.Put("PREIS", Verkauf1.m_dPreis);
				db.Put("MPREIS", Verkauf1.m_dAktivPreis);
				db.Put("VERKAUFER", Verkauf1.m_strPersNr ?? "");
				db.Put("GEBUCHT", true);
				db.flush();
				db.unlock();
				if (this.m_pVerkauf != null)
					Nativ.Freigeben(this.m_pVerkauf);
				this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(DBSatz.Aus(db, "VERKAUF"));
				return strId;
			}
			finally
			{
				db.Dispose();
			}
		}
		public unsafe void setMeltatroUrsprungsfiliale(string m_strAlternativFiliale1) => throw new NotImplementedException("AI_Verkauf.setMeltatroUrsprungsfiliale");
		public AI_Verkauf(string strDatum, string strFiliale, MiroRo.Artikel.AI_Artikel Artikel, int iGGPos, double dVKPreis, string strPersonalnummer) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(string, string, AI_Artikel, int, double, string)");
		public AI_Verkauf(int iVerkaufNr) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(int)");
		public AI_Verkauf(long lVkId) => throw new NotImplementedException("AI_Verkauf.AI_Verkauf(long)");
		public AI_Verkauf()
		{
		}
	}
}
