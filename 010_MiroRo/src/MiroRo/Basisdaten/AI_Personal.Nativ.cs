using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Personal
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pPersonal);
		public unsafe AI_Personal()
		{
			this.m_pPersonal = Nativ.Zeiger<CAI_Personal>(new DBSatz("personal"));
		}
		public unsafe void OnFinalize()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pPersonal);
			this.m_pPersonal = null;
		}
		public unsafe string getNummer(bool bRefresh) => throw new NotImplementedException("AI_Personal.getNummer");
		public unsafe string getMandant(bool bRefresh) => throw new NotImplementedException("AI_Personal.getMandant");
		public unsafe string getAnrede(bool bRefresh) => throw new NotImplementedException("AI_Personal.getAnrede");
		public unsafe string getNachname(bool bRefresh) => Satz.GetTrim("NACHNAME", bRefresh);
		public unsafe string getVorname(bool bRefresh) => Satz.GetTrim("VORNAME", bRefresh);
		public unsafe string getStrasse(bool bRefresh) => throw new NotImplementedException("AI_Personal.getStrasse");
		public unsafe string getLand(bool bRefresh) => throw new NotImplementedException("AI_Personal.getLand");
		public unsafe string getPLZ(bool bRefresh) => throw new NotImplementedException("AI_Personal.getPLZ");
		public unsafe string getOrt(bool bRefresh) => throw new NotImplementedException("AI_Personal.getOrt");
		public unsafe string getEMail(bool bRefresh) => throw new NotImplementedException("AI_Personal.getEMail");
		public unsafe string getTelefon(bool bRefresh) => throw new NotImplementedException("AI_Personal.getTelefon");
		public unsafe string getBeschreibung1(bool bRefresh) => throw new NotImplementedException("AI_Personal.getBeschreibung1");
		public unsafe System.DateTime getGeburtsdatum(bool bRefresh) => throw new NotImplementedException("AI_Personal.getGeburtsdatum");
		public unsafe System.DateTime getEintrittsdatum(bool bRefresh) => throw new NotImplementedException("AI_Personal.getEintrittsdatum");
		public unsafe System.DateTime getAustrittsdatum(bool bRefresh) => throw new NotImplementedException("AI_Personal.getAustrittsdatum");
		public unsafe string getKundenRefNr(bool bRefresh) => throw new NotImplementedException("AI_Personal.getKundenRefNr");
		public unsafe string getVWLKonto(bool bRefresh) => throw new NotImplementedException("AI_Personal.getVWLKonto");
		public unsafe bool setMandant(string strMandant, bool bWrite) => throw new NotImplementedException("AI_Personal.setMandant");
		public unsafe bool setNachname(string strNachname, bool bWrite) => Satz.Set("NACHNAME", strNachname, bWrite);
		public unsafe bool setVorname(string strVorname, bool bWrite) => Satz.Set("VORNAME", strVorname, bWrite);
		public unsafe bool setKundenRefNr(string strKundenRefNr, bool bWrite) => throw new NotImplementedException("AI_Personal.setKundenRefNr");
		public unsafe static string getText(int lNo, bool bRefresh) => throw new NotImplementedException("AI_Personal.getText");
		/// <summary>
		/// The staff member whose number (padded to the index key, as getObject formats it) the
		/// PERSONAL index finds; not found leaves an empty record.
		/// </summary>
		public unsafe AI_Personal(string strNummer, bool bRefresh)
		{
			this.m_pPersonal = Nativ.Zeiger<CAI_Personal>(DBSatz.SucheIndex("personal", "personal", strNummer) ?? new DBSatz("personal"));
		}
		public unsafe bool istGueltig() => throw new NotImplementedException("AI_Personal.istGueltig");
		public unsafe void insert(string strMandant, string strVerkaeuferNr) => throw new NotImplementedException("AI_Personal.insert");
		private static readonly DBSatzListe s_Personal = new DBSatzListe("personal");
		public unsafe static MiroRo.Basisdaten.AI_Personal[] getObjList()
		{
			List<DBSatz> l = s_Personal.Saetze(false);
			MiroRo.Basisdaten.AI_Personal[] a = new MiroRo.Basisdaten.AI_Personal[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Personal(Nativ.Zeiger<CAI_Personal>(l[i]));
			return a;
		}
	}
}
