/*
 * Orders AI_IShopCSVArtikel objects by FabrikArtikelNr, ignoring case.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
	public class AI_SortFabArtNr : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			// An argument of another type makes the cast throw InvalidCastException.
			AI_IShopCSVArtikel p1 = (AI_IShopCSVArtikel)x ;
			AI_IShopCSVArtikel p2 = (AI_IShopCSVArtikel)y ;
			// "x7" and "X7" compare as equal.
			return (new  CaseInsensitiveComparer()).Compare( p1.FabrikArtikelNr, p2.FabrikArtikelNr );
		}
	}
}
