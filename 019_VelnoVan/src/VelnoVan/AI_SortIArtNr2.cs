/*
 * Orders AI_IShopArtikel objects by BildNr, ignoring case.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
	public class AI_SortIArtNr2 : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			// Both arguments must be AI_IShopArtikel, or the cast throws.
			AI_IShopArtikel p1 = (AI_IShopArtikel)x ;
			AI_IShopArtikel p2 = (AI_IShopArtikel)y ;
			// BildNr compares as text, so "10" sorts before "9".
			return (new  CaseInsensitiveComparer()).Compare( p1.BildNr, p2.BildNr );
		}
	}
}
