/*
 * Orders AI_IShopArtikel objects by ArtikelNr, ignoring case.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
	/// <summary>
	/// Summary description for SortArtikelnummer.
	/// </summary>
	public class AI_SortArtikelNr2 : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			// Any other type makes the cast throw; a null element throws NullReferenceException.
			AI_IShopArtikel p1 = (AI_IShopArtikel)x ;
			AI_IShopArtikel p2 = (AI_IShopArtikel)y ;
			// Uses the current culture's case rules.
			return (new  CaseInsensitiveComparer()).Compare( p1.ArtikelNr, p2.ArtikelNr );
		}
	}
}
