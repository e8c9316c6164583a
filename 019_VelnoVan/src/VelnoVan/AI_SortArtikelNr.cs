/*
 * Orders AI_IShopCSVArtikel objects by ArtikelNr, ignoring case.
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
	public class AI_SortArtikelNr : System.Collections.IComparer
	{
		
		int IComparer.Compare( Object x, Object y )  
		{
			// Both arguments must be AI_IShopCSVArtikel, or the cast throws InvalidCastException.
			AI_IShopCSVArtikel p1 = (AI_IShopCSVArtikel)x ;
			AI_IShopCSVArtikel p2 = (AI_IShopCSVArtikel)y ;
			// "ab12" and "AB12" compare as equal.
			return (new  CaseInsensitiveComparer()).Compare( p1.ArtikelNr, p2.ArtikelNr );
		}
	}
}
