/*
 * Orders AI_IShopArtikel objects by FabrikArtikelNr, ignoring case.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
	public class AI_SortFabArtNr2 : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			// Arguments of another type make the cast throw.
			AI_IShopArtikel p1 = (AI_IShopArtikel)x ;
			AI_IShopArtikel p2 = (AI_IShopArtikel)y ;
			// A null FabrikArtikelNr sorts before any string.
			return (new  CaseInsensitiveComparer()).Compare( p1.FabrikArtikelNr, p2.FabrikArtikelNr );
		}
	}
}
