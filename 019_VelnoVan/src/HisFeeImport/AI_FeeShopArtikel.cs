/*
 * Holds one article record as strings, with parallel per-size arrays (STG_ID, GROESSE, VK, EANNR,
 * VKWEB) of fixed length 40 and INFO and BILD arrays of length 5. The constructor fills every slot
 * with an empty string, so reads never see null until a setter swaps in another array. Getters
 * hand out the internal arrays themselves, so callers fill slots by writing elements rather than
 * calling setters. ARTIKELNR4HIS is the only derived value; everything else is plain storage.
 */
using System.Collections.Generic;
using System.Security.Permissions;
using System.Runtime.InteropServices;

namespace HisFeeImport
{
	public class AI_FeeShopArtikel
	{
		/// <summary>
		/// These counts have no setters, so every instance gets arrays of these lengths; the static
		/// initialisers run before any instance field initialiser uses them.
		/// </summary>
		private static int 							m_iAnzSpalten_INFO				= 5;
		public static int AnzSpalten_INFO
		{
			get
			{
				return(m_iAnzSpalten_INFO);
			}
		}

		private static int 							m_iAnzSpalten_BILD				= 5;
		public static int AnzSpalten_BILD
		{
			get
			{
				return(m_iAnzSpalten_BILD);
			}
		}

		private static int 							m_iAnzGroessenMax				= 40;
		public static int AnzGroessenMax
		{
			get
			{
				return(m_iAnzGroessenMax);
			}
		}



		private string 								m_strSTA_ID						= "";
		/// <summary>
		/// Per-size arrays share one index: slot i of STG_ID, GROESSE, VK, EANNR and VKWEB
		/// describes the same size.
		/// </summary>
		private string[] 							m_vstrSTG_ID					= new string[m_iAnzGroessenMax];
		private string 								m_strARTIKELNR					= "";
		private string 								m_strFARBNR						= "";
		private string 								m_strLAENGE						= "";
		private string 								m_strLST_ID						= "";
		private string[] 							m_vstrGROESSE					= new string[m_iAnzGroessenMax];
		private string 								m_strSAI_ID						= "";
		private string 								m_strSAISON						= "";
		private string 								m_strWAR_ID						= "";
		/// <summary>
		/// Only the list is created here; each int[] value must be supplied by the caller, and its
		/// length is not checked.
		/// </summary>
		private SortedList<string, int[]>			m_slistSTUECK					= new SortedList<string, int[]>();
		private string[] 							m_vstrVK						= new string[m_iAnzGroessenMax];
		private string 								m_strLIEFERANT					= "";
		private string 								m_strSAISONBEZEICHNUNG			= "";
		private string 								m_strWARENGRUPPE				= "";
		private string 								m_strWARENGRUPPENBEZEICHNUNG	= "";
		private string 								m_strLIEFARTIKELBEZEICHNUNG		= "";
		private string 								m_strEIGENEARTIKELNR			= "";
		private string 								m_strKOLLEKTION					= "";
		private string[] 							m_vstrINFO						= new string[m_iAnzSpalten_INFO];
		private string[] 							m_vstrBILD						= new string[m_iAnzSpalten_BILD];
		
		private string[] 							m_vstrEANNR						= new string[m_iAnzGroessenMax];
		private string[] 							m_vstrVKWEB						= new string[m_iAnzGroessenMax];
		private string								m_strWAR_KURZBEZEICHNUNG		= "";
		private string								m_strLIEFNR						= "";
		private string								m_strFARBBEZEICHNUNG			= "";
		private string								m_strMATERIALBEZEICHNUNG		= "";

		/// <summary>
		/// The count of used size slots is stored separately and not derived from or checked
		/// against the arrays, so it can exceed 40 or disagree with the filled slots.
		/// </summary>
		private int									m_iAnzGroessen					= 0;

		/// <summary>
		/// Empty strings let callers concatenate or compare slots without null checks on untouched
		/// sizes.
		/// </summary>
		public AI_FeeShopArtikel()
		{
			int										i;

			for(i = 0; i < m_iAnzGroessenMax; i++)
			{
				m_vstrSTG_ID[i]				= "";
				m_vstrGROESSE[i]			= "";
				m_vstrVK[i]					= "";
				
				m_vstrEANNR[i]				= "";
				m_vstrVKWEB[i]				= "";
			}
			for(i = 0; i < m_iAnzSpalten_INFO; i++)
			{
				m_vstrINFO[i]				= "";
			}
			for(i = 0; i < m_iAnzSpalten_BILD; i++)
			{
				m_vstrBILD[i]				= "";
			}
		}
		public string STA_ID
		{
			get
			{
				return(m_strSTA_ID);
			}
			set
			{
				m_strSTA_ID = value;
			}
		}
		/// <summary>
		/// Assigning replaces the whole array by reference with no length check, so a shorter array
		/// breaks index loops that run to AnzGroessenMax.
		/// </summary>
		public string[] STG_ID
		{
			get
			{
				return(m_vstrSTG_ID);
			}
			set
			{
				m_vstrSTG_ID = value;
			}
		}
		public string ARTIKELNR
		{
			get
			{
				return(m_strARTIKELNR);
			}
			set
			{
				m_strARTIKELNR = value;
			}
		}
		public string FARBNR
		{
			get
			{
				return(m_strFARBNR);
			}
			set
			{
				m_strFARBNR = value;
			}
		}

		
		public string LAENGE
		{
			get
			{
				return(m_strLAENGE);
			}
			set
			{
				m_strLAENGE = value;
			}
		}
		
		public string LST_ID
		{
			get
			{
				return(m_strLST_ID);
			}
			set
			{
				m_strLST_ID = value;
			}
		}
		public string[] GROESSE
		{
			get
			{
				return(m_vstrGROESSE);
			}
			set
			{
				m_vstrGROESSE = value;
			}
		}
		public string SAI_ID
		{
			get
			{
				return(m_strSAI_ID);
			}
			set
			{
				m_strSAI_ID = value;
			}
		}
		public string SAISON
		{
			get
			{
				return(m_strSAISON);
			}
			set
			{
				m_strSAISON = value;
			}
		}
		public string WAR_ID
		{
			get
			{
				return(m_strWAR_ID);
			}
			set
			{
				m_strWAR_ID = value;
			}
		}
		public SortedList<string, int[]> ListeSTUECK
		{
			get
			{
				return(m_slistSTUECK);
			}
			set
			{
				m_slistSTUECK = value;
			}
		}
		
		public string[] VK
		{
			get
			{
				return(m_vstrVK);
			}
			set
			{
				m_vstrVK = value;
			}
		}
		


		
		public string LIEFERANT
		{
			get
			{
				return(m_strLIEFERANT);
			}
			set
			{
				m_strLIEFERANT = value;
			}
		}
		
		public string SAISONBEZEICHNUNG
		{
			get
			{
				return(m_strSAISONBEZEICHNUNG);
			}
			set
			{
				m_strSAISONBEZEICHNUNG = value;
			}
		}
		public string WARENGRUPPE
		{
			get
			{
				return(m_strWARENGRUPPE);
			}
			set
			{
				m_strWARENGRUPPE = value;
			}
		}
		public string WARENGRUPPENBEZEICHNUNG
		{
			get
			{
				return(m_strWARENGRUPPENBEZEICHNUNG);
			}
			set
			{
				m_strWARENGRUPPENBEZEICHNUNG = value;
			}
		}
		public string LIEFARTIKELBEZEICHNUNG
		{
			get
			{
				return(m_strLIEFARTIKELBEZEICHNUNG);
			}
			set
			{
				m_strLIEFARTIKELBEZEICHNUNG = value;
			}
		}
		public string EIGENEARTIKELNR
		{
			get
			{
				return(m_strEIGENEARTIKELNR);
			}
			set
			{
				m_strEIGENEARTIKELNR = value;
			}
		}
		
		public string KOLLEKTION
		{
			get
			{
				return(m_strKOLLEKTION);
			}
			set
			{
				m_strKOLLEKTION = value;
			}
		}


		

		
		public string[] INFO
		{
			get
			{
				return(m_vstrINFO);
			}
			set
			{
				m_vstrINFO = value;
			}
		}

		
		public string[] BILD
		{
			get
			{
				return(m_vstrBILD);
			}
			set
			{
				m_vstrBILD = value;
			}
		}

		public string[] EANNR
		{
			get
			{
				return(m_vstrEANNR);
			}
			set
			{
				m_vstrEANNR = value;
			}
		}

		public string[] VKWEB
		{
			get
			{
				return(m_vstrVKWEB);
			}
			set
			{
				m_vstrVKWEB = value;
			}
		}
		
		public string WAR_KURZBEZEICHNUNG
		{
			get
			{
				return(m_strWAR_KURZBEZEICHNUNG);
			}
			set
			{
				m_strWAR_KURZBEZEICHNUNG = value;
			}
		}
		
		public string LIEFNR
		{
			get
			{
				return(m_strLIEFNR);
			}
			set
			{
				m_strLIEFNR = value;
			}
		}
		
		/// <summary>
		/// Joins LIEFNR, ARTIKELNR and FARBNR with underscores and appends "_" plus LAENGE only
		/// when LAENGE is non-empty; for example "12", "A7", "300" with LAENGE "" give "12_A7_300",
		/// and with LAENGE "32" give "12_A7_300_32". A null part is concatenated as empty, so a
		/// null ARTIKELNR gives "12__300".
		/// </summary>
		public string ARTIKELNR4HIS
		{
			get
			{
				return(m_strLIEFNR + "_" + m_strARTIKELNR + "_" + m_strFARBNR + (m_strLAENGE != null && m_strLAENGE != string.Empty ? "_" + m_strLAENGE : ""));
			}
		}

		public string FARBBEZEICHNUNG
		{
			get
			{
				return(m_strFARBBEZEICHNUNG);
			}
			set
			{
				m_strFARBBEZEICHNUNG = value;
			}
		}
		
		public string MATERIALBEZEICHNUNG
		{
			get
			{
				return(m_strMATERIALBEZEICHNUNG);
			}
			set
			{
				m_strMATERIALBEZEICHNUNG = value;
			}
		}

		/// <summary>
		/// Defaults to 0 and is never updated by this class; whoever fills the size arrays must set
		/// it to match.
		/// </summary>
		public int AnzahlGroessen
		{
			get
			{
				return(m_iAnzGroessen);
			}
			set
			{
				m_iAnzGroessen = value;
			}
		}
	}
}
