/*
 * Wraps one MATERIAL record through a native pointer that the Satz property resolves for each
 * read. getObjList returns wrappers in number order. The static getText looks up one entry, reads
 * its text and disposes the wrapper before returning. OnFinalize frees the pointer only when owned
 * and then clears it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Material
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pMaterial);
		public unsafe AI_Material()
		{
			this.m_pMaterial = Nativ.Zeiger<CAI_Material>(new DBSatz("material"));
		}
		public unsafe void OnFinalize()
		{
			// Clears the pointer even when it is not freed, so later reads through Satz no longer
			// reach the record.
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pMaterial);
			this.m_pMaterial = null;
		}
		/// <summary>
		/// The entries of the catalogue table, by number.
		/// </summary>
		public unsafe static MiroRo.Basisdaten.AI_Material[] getObjList(bool bRefresh)
		{
			List<DBSatz> l = Module1.NachNummer(Module1.Materialien, "nummer", bRefresh);
			MiroRo.Basisdaten.AI_Material[] a = new MiroRo.Basisdaten.AI_Material[l.Count];
			for (int i = 0; i < l.Count; i++)
				a[i] = new MiroRo.Basisdaten.AI_Material(Nativ.Zeiger<CAI_Material>(l[i]));
			return a;
		}
		public unsafe string getText(bool bRefresh, int i1) => Satz.Text("text", bRefresh, i1);
		public unsafe static string getText(int lNo, bool bRefresh)
		{
			// Empty string when getObject finds no valid entry; the using block disposes the
			// wrapper before the text is returned.
			using (MiroRo.Basisdaten.AI_Material o = getObject(lNo, bRefresh))
				return o.istGueltig() ? o.getText(false) : "";
		}
		public unsafe System.Collections.Generic.List<int> getEASMaterial(bool bRefresh) => Satz.Zahlen("eas_mat", bRefresh);
		public unsafe bool istGueltig() => Satz != null && Satz.IstGueltig;
		/// <summary>
		/// Always reads without refresh, whatever state the table is in.
		/// </summary>
		public unsafe int getNr() => Satz.GetInt("nummer", false);
	}
}
