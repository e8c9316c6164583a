using System;
using System.Collections;

namespace VelnoVan
{
	/// <summary>
	/// Summary description for AI_SortQuasavik. Sortiert AI-Artikel für IShop nach Hülsen gruppiert und jeweils
	/// dem ErfDatum nach.
	/// </summary>
	public class AI_SortQuasavik : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			VelnoVan.AI_IShopArtikel p1 = (VelnoVan.AI_IShopArtikel)x ;
			VelnoVan.AI_IShopArtikel p2 = (VelnoVan.AI_IShopArtikel)y ;
			int ergQuasavik,ergTime;
			// The first six characters of ArtikelNr (all of a shorter one) form the group key.
			ergQuasavik = (new  CaseInsensitiveComparer()).Compare(p1.ArtikelNr.Substring(0,Math.Min(6,p1.ArtikelNr.Length)), p2.ArtikelNr.Substring(0,Math.Min(6,p2.ArtikelNr.Length)));
			ergTime = (new  CaseInsensitiveComparer()).Compare(p1.Erfassungsdatum, p2.Erfassungsdatum);
			if (ergQuasavik != 0) {return ergQuasavik;}	// ArtikelNr nach Hülse unterschiedlich ( i.e. != 0)
			if (ergTime == 0) {return 0;}	// ArtikelNr nach Hülse gleich und Erfassungsdatum gleich

			// else ArtikelNr gleich und Erfassungsdatum unterschiedlich geht (sollte aber nicht passieren, da das 
			// Erfassungsdatum bei den AI-Artikeln sekundengenau gepflegt wird. Dennoch: absteigend sortieren d.h.
			// möglichst neue Erfassungsdaten zuerst:
			return ergTime * -1;
		}
	}

}
