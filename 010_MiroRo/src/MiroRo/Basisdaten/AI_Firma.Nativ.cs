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
		public unsafe string getILN(bool bRefresh) => throw new NotImplementedException("AI_Firma.getILN");  // Basisdaten.vb.cs:554 CS1501
		public unsafe string getEV_Nr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getEV_Nr");  // Basisdaten.vb.cs:558 CS1501
		public unsafe string getUStID(bool bRefresh) => throw new NotImplementedException("AI_Firma.getUStID");  // Basisdaten.vb.cs:562 CS1501
		public unsafe string getMandant(bool bRefresh) => Satz.GetTrim("mandant", bRefresh);
		public unsafe int getDHL_Id(bool bRefresh) => throw new NotImplementedException("AI_Firma.getDHL_Id");  // Basisdaten.vb.cs:570 CS1501
		public unsafe int getVersandXMLExport(bool bRefresh) => throw new NotImplementedException("AI_Firma.getVersandXMLExport");  // Basisdaten.vb.cs:574 CS1501
		public unsafe string getECC_ID(bool bRefresh) => throw new NotImplementedException("AI_Firma.getECC_ID");  // Basisdaten.vb.cs:578 CS1501
		public unsafe string getECC_Passwort(bool bRefresh) => throw new NotImplementedException("AI_Firma.getECC_Passwort");  // Basisdaten.vb.cs:582 CS1501
		public unsafe int getRechtsForm(bool bRefresh) => throw new NotImplementedException("AI_Firma.getRechtsForm");  // Basisdaten.vb.cs:586 CS1501
		public unsafe string getRechtsFormText(bool bRefresh) => throw new NotImplementedException("AI_Firma.getRechtsFormText");  // Basisdaten.vb.cs:598 CS1503
		public unsafe string getW_IdNr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getW_IdNr");  // Basisdaten.vb.cs:603 CS1501
		public unsafe string getElsterSteuerNr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getElsterSteuerNr");  // Basisdaten.vb.cs:607 CS1501
		public unsafe bool getIstNatuerlichePerson(bool bRefresh) => throw new NotImplementedException("AI_Firma.getIstNatuerlichePerson");  // Basisdaten.vb.cs:611 CS1501
		public unsafe string getNatPersIdNr(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersIdNr");  // Basisdaten.vb.cs:615 CS1501
		public unsafe int getNatPersAnrede(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersAnrede");  // Basisdaten.vb.cs:619 CS1501
		public unsafe string getNatPersAnredeText(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersAnredeText");  // Basisdaten.vb.cs:623 CS1501
		public unsafe string getNatPersVorname(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersVorname");  // Basisdaten.vb.cs:627 CS1501
		public unsafe string getNatPersNachname(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersNachname");  // Basisdaten.vb.cs:631 CS1501
		public unsafe string getNatPersNamenszusatz(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersNamenszusatz");  // Basisdaten.vb.cs:635 CS1501
		public unsafe System.DateTime getNatPersGeburtsdatum(bool bRefresh) => throw new NotImplementedException("AI_Firma.getNatPersGeburtsdatum");  // Basisdaten.vb.cs:639 CS1501
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => throw new NotImplementedException("AI_Firma.setNummer");  // Basisdaten.vb.cs:643 CS1501
		public unsafe bool setName1(string strName1, bool bWrite) => Satz.Set("name1", strName1, bWrite);
		public unsafe bool setName2(string strName2, bool bWrite) => Satz.Set("name2", strName2, bWrite);
		public unsafe bool setStrasse(string strStrasse, bool bWrite) => Satz.Set("strasse", strStrasse, bWrite);
		public unsafe bool setPLZ(string strPLZ, bool bWrite) => Satz.Set("plz", strPLZ, bWrite);
		public unsafe bool setOrt(string strOrt, bool bWrite) => Satz.Set("ort", strOrt, bWrite);
		public unsafe bool setILN(string strILN, bool bWrite) => throw new NotImplementedException("AI_Firma.setILN");  // Basisdaten.vb.cs:667 CS1501
		public unsafe bool setEV_NR(string strEV_NR, bool bWrite) => throw new NotImplementedException("AI_Firma.setEV_NR");  // Basisdaten.vb.cs:671 CS1501
		public unsafe bool setMandant(string strMandant, bool bWrite) => Satz.Set("mandant", strMandant, bWrite);
		public unsafe bool setECC_ID(string strECC_ID, bool bWrite) => throw new NotImplementedException("AI_Firma.setECC_ID");  // Basisdaten.vb.cs:680 CS1501
		public unsafe bool setECC_Passwort(string strECC_Passwort, bool bWrite) => throw new NotImplementedException("AI_Firma.setECC_Passwort");  // Basisdaten.vb.cs:684 CS1501
		public unsafe bool setRechtsForm(int lRechtsForm, bool bWrite) => throw new NotImplementedException("AI_Firma.setRechtsForm");  // Basisdaten.vb.cs:692 CS1501
		public unsafe bool setW_IdNr(string strW_IdNr, bool bWrite) => throw new NotImplementedException("AI_Firma.setW_IdNr");  // Basisdaten.vb.cs:696 CS1501
		public unsafe bool setElsterSteuerNr(string strElsterSteuerNr, bool bWrite) => throw new NotImplementedException("AI_Firma.setElsterSteuerNr");  // Basisdaten.vb.cs:700 CS1501
		public unsafe bool setIstNatuerlichePerson(bool bIstNatuerlichePerson, bool bWrite) => throw new NotImplementedException("AI_Firma.setIstNatuerlichePerson");  // Basisdaten.vb.cs:704 CS1501
		public unsafe bool setNatPersIdNr(string strNatPersIdNr, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersIdNr");  // Basisdaten.vb.cs:708 CS1501
		public unsafe bool setNatPersAnrede(int iNatPersAnrede, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersAnrede");  // Basisdaten.vb.cs:712 CS1501
		public unsafe bool setNatPersVorname(string strNatPersVorname, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersVorname");  // Basisdaten.vb.cs:717 CS1501
		public unsafe bool setNatPersNachname(string strNatPersNachname, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersNachname");  // Basisdaten.vb.cs:721 CS1501
		public unsafe bool setNatPersNamenszusatz(string strNatPersNamenszusatz, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersNamenszusatz");  // Basisdaten.vb.cs:725 CS1501
		public unsafe bool setNatPersGeburtsdatum(System.DateTime dtNatPersGeburtsdatum, bool bWrite) => throw new NotImplementedException("AI_Firma.setNatPersGeburtsdatum");  // Basisdaten.vb.cs:729 CS1501
		public unsafe bool checkSteuerNummern(bool bRefresh) => throw new NotImplementedException("AI_Firma.checkSteuerNummern");  // Basisdaten.vb.cs:736 CS1501
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		public unsafe static int getLenNummer() => throw new NotImplementedException("AI_Firma.getLenNummer");  // AI_VersandBestellungCS.10.cs:414 CS0117
		private static readonly DBSatzListe s_Firmen = new DBSatzListe("firmen");
	}
}
