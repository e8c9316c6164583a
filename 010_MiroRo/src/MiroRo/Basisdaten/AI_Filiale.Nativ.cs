using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Filiale
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFiliale);
		public unsafe AI_Filiale()
		{
			this.m_pFiliale = Nativ.Zeiger<CAI_Filiale>(new DBSatz("filialen"));
		}
		public unsafe void jxb()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFiliale);
			this.m_pFiliale = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Filiale[] getObjList(MiroRo.Basisdaten.AI_Filiale.SortModus modus, bool bRefresh, bool bNurLager, bool bNurBenutzerFil, MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP NOTHING) => throw new NotImplementedException("AI_Filiale.getObjList");  // Basisdaten.vb.cs:102 CS1501
		public unsafe static MiroRo.Basisdaten.AI_Filiale getObject(string strNr, bool bRefresh) => throw new NotImplementedException("AI_Filiale.getObject");  // Basisdaten.vb.cs:144 CS1503
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getNummer");  // Basisdaten.vb.cs:149 CS1501
		public unsafe MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP getFilTyp(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getFilTyp");  // Basisdaten.vb.cs:153 CS1501
		public unsafe string getKurz(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getKurz");  // Basisdaten.vb.cs:157 CS1501
		public unsafe string getName1(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getName1");  // Basisdaten.vb.cs:161 CS1501
		public unsafe string getName2(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getName2");  // Basisdaten.vb.cs:165 CS1501
		public unsafe string getLand(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getLand");  // Basisdaten.vb.cs:169 CS1501
		public unsafe string getPLZ(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getPLZ");  // Basisdaten.vb.cs:173 CS1501
		public unsafe string getOrt(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getOrt");  // Basisdaten.vb.cs:177 CS1501
		public unsafe string getStrasse(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getStrasse");  // Basisdaten.vb.cs:181 CS1501
		public unsafe string getTelefon(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getTelefon");  // Basisdaten.vb.cs:185 CS1501
		public unsafe string getEMail(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getEMail");  // Basisdaten.vb.cs:189 CS1501
		public unsafe int getTyp(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getTyp");  // Basisdaten.vb.cs:193 CS1501
		public unsafe int getKontoLs(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getKontoLs");  // Basisdaten.vb.cs:197 CS1501
		public unsafe string getILN(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getILN");  // Basisdaten.vb.cs:201 CS1501
		public unsafe string getFirma(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getFirma");  // Basisdaten.vb.cs:205 CS1501
		public unsafe string getAnzPos(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getAnzPos");  // Basisdaten.vb.cs:209 CS1501
		public unsafe bool getIst_Lager(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getIst_Lager");  // Basisdaten.vb.cs:225 CS1501
		public unsafe string getEV_Nr(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getEV_Nr");  // Basisdaten.vb.cs:230 CS1501
		public unsafe string getEV_Nr2(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getEV_Nr2");  // Basisdaten.vb.cs:234 CS1501
		public unsafe string getEV_Passwort(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getEV_Passwort");  // Basisdaten.vb.cs:240 CS1501
		public unsafe string getEV_Passwort2(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getEV_Passwort2");  // Basisdaten.vb.cs:244 CS1501
		public unsafe bool getIst_EAN(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getIst_EAN");  // Basisdaten.vb.cs:249 CS1501
		public unsafe string getWaehrung(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getWaehrung");  // Basisdaten.vb.cs:253 CS1501
		public unsafe string getMandWaehrung(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getMandWaehrung");  // Basisdaten.vb.cs:257 CS1501
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getMandant");  // Basisdaten.vb.cs:261 CS1501
		public unsafe int getOrModus(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getOrModus");  // Basisdaten.vb.cs:299 CS1501
		public unsafe string getOrHaendlerFiliale(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getOrHaendlerFiliale");  // Basisdaten.vb.cs:303 CS1501
		public unsafe bool getInaktiv(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getInaktiv");  // Basisdaten.vb.cs:307 CS1501
		public unsafe bool getIst_WortmannWSTN(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getIst_WortmannWSTN");  // Basisdaten.vb.cs:319 CS1501
		public unsafe string getSchliessungsDatumISO(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getSchliessungsDatumISO");  // Basisdaten.vb.cs:323 CS1501
		public unsafe string getW_IdNr(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getW_IdNr");  // Basisdaten.vb.cs:328 CS1501
		public unsafe System.DateTime getLetztesVerkaufsdatum(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getLetztesVerkaufsdatum");  // Basisdaten.vb.cs:332 CS1501
		public unsafe System.DateTime getLetztesRuecknahmedatum(bool bRefresh) => throw new NotImplementedException("AI_Filiale.getLetztesRuecknahmedatum");  // Basisdaten.vb.cs:336 CS1501
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Filiale.setNummer");  // Basisdaten.vb.cs:344 CS1501
		public unsafe bool setFilTyp(MiroRo.Basisdaten.AI_Filiale.enumFILIALTYP ftyp, bool bWrite) => throw new NotImplementedException("AI_Filiale.setFilTyp");  // Basisdaten.vb.cs:352 CS1501
		public unsafe bool setName1(string strName1, bool bWrite) => throw new NotImplementedException("AI_Filiale.setName1");  // Basisdaten.vb.cs:356 CS1501
		public unsafe bool setName2(string strName2, bool bWrite) => throw new NotImplementedException("AI_Filiale.setName2");  // Basisdaten.vb.cs:360 CS1501
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => throw new NotImplementedException("AI_Filiale.setStrasse");  // Basisdaten.vb.cs:364 CS1501
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => throw new NotImplementedException("AI_Filiale.setPLZ");  // Basisdaten.vb.cs:368 CS1501
		public unsafe bool setOrt(string strOrt, bool bWrite) => throw new NotImplementedException("AI_Filiale.setOrt");  // Basisdaten.vb.cs:372 CS1501
		public unsafe bool setILN(string strILN, bool bWrite) => throw new NotImplementedException("AI_Filiale.setILN");  // Basisdaten.vb.cs:376 CS1501
		public unsafe bool setEV_Nr(string strEV_Nr, bool bWrite) => throw new NotImplementedException("AI_Filiale.setEV_Nr");  // Basisdaten.vb.cs:380 CS1501
		public unsafe bool setEV_Nr2(string strEV_Nr2, bool bWrite) => throw new NotImplementedException("AI_Filiale.setEV_Nr2");  // Basisdaten.vb.cs:384 CS1501
		public unsafe bool setEV_Passwort(string strEV_Passwort, bool bWrite) => throw new NotImplementedException("AI_Filiale.setEV_Passwort");  // Basisdaten.vb.cs:388 CS1501
		public unsafe bool setEV_Passwort2(string strEV_Passwort2, bool bWrite) => throw new NotImplementedException("AI_Filiale.setEV_Passwort2");  // Basisdaten.vb.cs:392 CS1501
		public unsafe bool setIst_EAN(bool bIst_EAN, bool bFeldVorhanden, bool bWrite) => throw new NotImplementedException("AI_Filiale.setIst_EAN");  // Basisdaten.vb.cs:401 CS1501
		public unsafe bool setInaktiv(bool bInaktiv, bool bWrite) => throw new NotImplementedException("AI_Filiale.setInaktiv");  // Basisdaten.vb.cs:407 CS1501
		public unsafe bool setIst_WortmannWSTN(bool bIst_WortmannWSTN, bool bWrite) => throw new NotImplementedException("AI_Filiale.setIst_WortmannWSTN");  // Basisdaten.vb.cs:411 CS1501
		public unsafe bool setSchliessungsDatumISO(string strSchliessDatISO, bool bWrite) => throw new NotImplementedException("AI_Filiale.setSchliessungsDatumISO");  // Basisdaten.vb.cs:415 CS1501
		public unsafe bool setW_IdNr(string strW_IdNr, bool bWrite) => throw new NotImplementedException("AI_Filiale.setW_IdNr");  // Basisdaten.vb.cs:419 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static string getFilialeAusOrHaendlerFil(string str0, string strUmlagerFiliale) => throw new NotImplementedException("AI_Filiale.getFilialeAusOrHaendlerFil");  // AI_VersandBestellung.5.cs:182 CS0117
		/// <summary>
		/// The numbers of all branches, in the order of the branch table.
		/// </summary>
		public static unsafe string[] getStringVector()
		{
			List<string> l = new List<string>();
			foreach (DBSatz s in Module1.Liste(Module1.FilialenColl(), false))
				l.Add(s.GetTrim("nummer", false));
			return l.ToArray();
		}
		public unsafe static int getLenNummer() => throw new NotImplementedException("AI_Filiale.getLenNummer");  // AI_dorraTor.cs:417 CS0117
		public unsafe bool loadWithILN(string strBranch) => throw new NotImplementedException("AI_Filiale.loadWithILN");  // AI_dorraTor.cs:1395 CS1061
		public unsafe bool load(string Key) => throw new NotImplementedException("AI_Filiale.load");  // AI_IShopExport1.0.cs:656 CS1061
	}
}
