/*
 * Wraps one MANDANT record: the instance holds a native pointer, and the Satz property turns it
 * back into the DBSatz that every instance getter and setter works on by field name. getObjList
 * and getObject build wrappers over records from Module1.Mandanten. When nothing matches,
 * getObject returns a wrapper over a fresh record rather than null, so callers test istGueltig.
 * DisposeNative clears the pointer that Satz depends on, so it must be the last call.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Mandant
	{
		/// <summary>
		/// Resolves m_pMandant on every access; nothing is cached.
		/// </summary>
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMandant);
		public unsafe AI_Mandant()
		{
			this.m_pMandant = Nativ.Zeiger<CAI_Mandant>(new DBSatz("mandant"));
		}
		public unsafe void DisposeNative()
		{
			// Frees only when this wrapper owns the native object, but clears the pointer either
			// way.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMandant);
			this.m_pMandant = null;
		}
		public unsafe static MiroRo.Basisdaten.AI_Mandant[] getObjList(MiroRo.Basisdaten.AI_Mandant.SortModus modus, bool bRefresh)
		{
			// Copies the records so that sorting by number reorders only this copy; any other mode
			// keeps the order Saetze gives.
			List<DBSatz> l = new List<DBSatz>(Module1.Mandanten.Saetze(bRefresh));
			if (modus == SortModus.sort_nr)
				l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "nummer"));
			MiroRo.Basisdaten.AI_Mandant[] a = new MiroRo.Basisdaten.AI_Mandant[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Mandant(Nativ.Zeiger<CAI_Mandant>(l[i]));
			return a;
		}
		public unsafe static MiroRo.Basisdaten.AI_Mandant getObject(string strNr, bool bRefresh)
		{
			DBSatz satz = Module1.Mandanten.SucheNrText("nummer", strNr, bRefresh);
			// Never returns null: an unmatched number yields a wrapper over a fresh MANDANT
			// record.
			return satz != null ? new MiroRo.Basisdaten.AI_Mandant(Nativ.Zeiger<CAI_Mandant>(satz)) : new MiroRo.Basisdaten.AI_Mandant();
		}
		public unsafe string getNummer(bool bRefresh) => Satz.GetTrim("nummer", bRefresh);
		public unsafe string getName(bool bRefresh) => Satz.GetTrim("name", bRefresh);
		public unsafe string getWaehrung(bool bRefresh) => Satz.GetTrim("waehrung", bRefresh);
		public unsafe string getSprache(bool bRefresh) => Satz.GetTrim("sprache", bRefresh);
		public unsafe string getAIKundNr(bool bRefresh) => Satz.GetTrim("aikundnr", bRefresh);
		public unsafe string getAIKundKenn(bool bRefresh) => Satz.GetTrim("aikundkenn", bRefresh);
		/// <summary>
		/// The client's VAT rates: MWST holds them separated by ";" (decimal point or comma), the standard
		/// rate first.
		/// </summary>
		public unsafe System.Collections.Generic.List<double> getMwSt(bool bRefresh)
		{
			List<double> l = new List<double>();
			foreach (string s in Satz.GetTrim("mwst", bRefresh).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				double d;
				// Commas become points and parsing uses the invariant culture, so "19;7,5" gives
				// 19 and 7.5 whatever the machine culture. Entries that still fail to parse are
				// skipped, and an empty field gives an empty list.
				if (double.TryParse(s.Trim().Replace(',', '.'), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d))
					l.Add(d);
			}
			return l;
		}
		public unsafe bool setNummer(bool bDupKey, string strNummer, bool bWrite) => Stammdaten.SetzeNummer(Satz, "nummer", bDupKey, strNummer, bWrite);
		public unsafe bool setName(string strName, bool bWrite) => Satz.Set("name", strName, bWrite);
		public unsafe bool setAIKundNr(string strAIKundNr, bool bWrite) => Satz.Set("aikundnr", strAIKundNr, bWrite);
		public unsafe bool setAIKundKenn(string strAIKundKenn, bool bWrite) => Satz.Set("aikundkenn", strAIKundKenn, bWrite);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// The numbers of the branches whose company belongs to the client, in branch-number order.
		/// </summary>
		public unsafe static string[] getFilialen(string strMandant)
		{
			List<string> l = new List<string>();
			// Loads all branches sorted by number without refresh and disposes each wrapper inside
			// the loop. GleicheNr decides the client match, and the branch-number order carries
			// over to the result.
			foreach (MiroRo.Basisdaten.AI_Filiale f in MiroRo.Basisdaten.AI_Filiale.getObjList(MiroRo.Basisdaten.AI_Filiale.SortModus.sort_nr, false, false))
			{
				using (f)
				{
					if (DBSatz.GleicheNr(f.getMandant(false), strMandant))
						l.Add(f.getNummer(false));
				}
			}
			return l.ToArray();
		}
	}
}
