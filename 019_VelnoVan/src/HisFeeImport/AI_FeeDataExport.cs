/*
 * Holds one export's state: a flag and two sorted lists, one from row number to AI_FeeShopArtikel
 * and one from string key to row number. Nothing here keeps the two lists in step, so whoever
 * fills one must fill the other.
 */
using System.Collections.Generic;
using System.Security.Permissions;


namespace HisFeeImport
{
	public class AI_FeeDataExport
	{
		private bool 														m_bUpdate										= false;

		public bool Update
		{
			get
			{
				return(m_bUpdate);
			}
			set
			{
				m_bUpdate = value;
			}
		}

		// Liste der neu anzulegenden ShopArtikel, nach ZeileNr sortiert
		private SortedList<int, AI_FeeShopArtikel> m_slistShopArtikel				= new SortedList<int, AI_FeeShopArtikel>();
		public SortedList<int, AI_FeeShopArtikel> ListeZeilenNrShopArtikel
		{
			get
			{
				return(m_slistShopArtikel);
			}
			set
			{
				m_slistShopArtikel = value;
			}
		}

		/// <summary>
		/// SortedList.Add throws on a duplicate key, so each string key maps to exactly one row.
		/// </summary>
		private SortedList<string, int> m_slistArtikelNrZeilenNr					= new SortedList<string, int>();
		public SortedList<string, int> ListeArtikelNrZeilenNr
		{
			get
			{
				return(m_slistArtikelNrZeilenNr);
			}
			set
			{
				m_slistArtikelNrZeilenNr = value;
			}
		}
	}
}
