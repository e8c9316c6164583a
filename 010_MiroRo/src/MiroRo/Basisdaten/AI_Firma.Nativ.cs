using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Firma
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pFirma);
		public unsafe AI_Firma()
		{
			this.m_pFirma = Nativ.Zeiger<CAI_Firma>(new DBSatz("firmen"));
		}
		public unsafe void jxd()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pFirma);
			this.m_pFirma = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Firma[] getObjList(MiroRo.Basisdaten.AI_Firma.SortModus modus, bool bRefresh)
		{
			List<DBSatz> l = new List<DBSatz>(s_Firmen.Saetze(bRefresh));
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			MiroRo.Basisdaten.AI_Firma[] a = new MiroRo.Basisdaten.AI_Firma[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Firma(Nativ.Zeiger<CAI_Firma>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Firma getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = s_Firmen.SucheNrText("nummer", strNr, bRefresh);
			return satz != null ? new MiroRo.Basisdaten.AI_Firma(Nativ.Zeiger<CAI_Firma>(satz)) : new MiroRo.Basisdaten.AI_Firma();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getName1(bool bRefresh) => Satz.GetTrim("name1", bRefresh);
		public unsafe string getName2(bool bRefresh) => Satz.GetTrim("name2", bRefresh);
		public unsafe string getLand(bool bRefresh) => Satz.GetTrim("land", bRefresh);
		public unsafe string getPLZ(bool bRefresh) => Satz.GetTrim("plz", bRefresh);
		public unsafe string getOrt(bool bRefresh) => Satz.GetTrim("ort", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => Satz.GetTrim("strasse", bRefresh);
		public unsafe string getTelefon(bool bRefresh) => Satz.GetTrim("telefon", bRefresh);
		public unsafe string getILN(bool bRefresh) => Satz.GetTrim("iln", bRefresh);
		public unsafe string getEV_Nr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getEV_Nr");
		public unsafe string getUStID(bool bRefresh) => throw new NotImplementedException("AI_Firma.getUStID");
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe int getDHL_Id(bool bRefresh) => throw new NotImplementedException("AI_Firma.getDHL_Id");
		public unsafe int getVersandXMLExport(bool bRefresh) => throw new NotImplementedException("AI_Firma.getVersandXMLExport");
		public unsafe string getECC_ID(bool bRefresh) => throw new NotImplementedException("AI_Firma.getECC_ID");
		public unsafe string getECC_Passwort(bool bRefresh) => throw new NotImplementedException("AI_Firma.getECC_Passwort");
		public unsafe int getRechtsForm(bool bRefresh) => Satz.GetInt("rechtsform", bRefresh);
		public unsafe string getRechtsFormText(bool bRefresh) => getRechtsFormText(getRechtsForm(bRefresh));
		public unsafe string getW_IdNr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getW_IdNr");
		public unsafe string getElsterSteuerNr(bool bRefresh) => Satz.GetTrim("el_stnr", bRefresh);
		public unsafe bool getIstNatuerlichePerson(bool bRefresh) => Satz.GetBool("nat_pers", bRefresh);
		public unsafe string getNatPersIdNr(bool bRefresh) => Satz.GetTrim("np_idnr", bRefresh);
		public unsafe int getNatPersAnrede(bool bRefresh) => Satz.GetInt("np_anrede", bRefresh);
		/// <summary>
		/// The salutation as the ELSTER export names codes 1 to 3; other codes have no text.
		/// </summary>
		public unsafe string getNatPersAnredeText(bool bRefresh)
		{
			switch (getNatPersAnrede(bRefresh))
			{
				case 1: return "Herr";
				case 2: return "Frau";
				case 3: return "Divers";
			}
			return "";
		}
		public unsafe string getNatPersVorname(bool bRefresh) => Satz.GetTrim("np_vorname", bRefresh);
		public unsafe string getNatPersNachname(bool bRefresh) => Satz.GetTrim("np_nachnam", bRefresh);
		public unsafe string getNatPersNamenszusatz(bool bRefresh) => Satz.GetTrim("np_namzus", bRefresh);
		public unsafe System.DateTime getNatPersGeburtsdatum(bool bRefresh) => Satz.GetDatum("np_gebdat", bRefresh);
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Firma.setNummer");
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setILN(string strILN, bool bWrite) => Satz.Set("iln", strILN, bWrite);
		public unsafe bool setEV_NR(string strEV_NR, bool bWrite) => throw new NotImplementedException("AI_Firma.setEV_NR");
		public unsafe bool setMandant(string strMandant, bool bWrite) => Satz.Set("mandant", strMandant, bWrite);
		public unsafe bool setECC_ID(string strECC_ID, bool bWrite) => throw new NotImplementedException("AI_Firma.setECC_ID");
		public unsafe bool setECC_Passwort(string strECC_Passwort, bool bWrite) => throw new NotImplementedException("AI_Firma.setECC_Passwort");
		public unsafe bool setRechtsForm(int lRechtsForm, bool bWrite) => Satz.Set("rechtsform", lRechtsForm, bWrite);
		public unsafe bool setW_IdNr(string strW_IdNr, bool bWrite) => throw new NotImplementedException("AI_Firma.setW_IdNr");
		public unsafe bool setElsterSteuerNr(string strElsterSteuerNr, bool bWrite) => Satz.Set("el_stnr", strElsterSteuerNr, bWrite);
		public unsafe bool setIstNatuerlichePerson(bool bIstNatuerlichePerson, bool bWrite) => Satz.Set("nat_pers", bIstNatuerlichePerson, bWrite);
		public unsafe bool setNatPersIdNr(string strNatPersIdNr, bool bWrite) => Satz.Set("np_idnr", strNatPersIdNr, bWrite);
		public unsafe bool setNatPersAnrede(int iNatPersAnrede, bool bWrite) => Satz.Set("np_anrede", iNatPersAnrede, bWrite);
		public unsafe bool setNatPersVorname(string strNatPersVorname, bool bWrite) => Satz.Set("np_vorname", strNatPersVorname, bWrite);
		public unsafe bool setNatPersNachname(string strNatPersNachname, bool bWrite) => Satz.Set("np_nachnam", strNatPersNachname, bWrite);
		public unsafe bool setNatPersNamenszusatz(string strNatPersNamenszusatz, bool bWrite) => Satz.Set("np_namzus", strNatPersNamenszusatz, bWrite);
		public unsafe bool setNatPersGeburtsdatum(System.DateTime dtNatPersGeburtsdatum, bool bWrite) => Satz.Set("np_gebdat", dtNatPersGeburtsdatum, bWrite);
		public unsafe bool checkSteuerNummern(bool bRefresh) => throw new NotImplementedException("AI_Firma.checkSteuerNummern");
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int getLenNummer() => throw new NotImplementedException("AI_Firma.getLenNummer");
		private static readonly DBSatzListe s_Firmen = new DBSatzListe("firmen");
	}
}
