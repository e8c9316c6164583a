using System;
using System.Collections.Generic;
using System.Text;

namespace HisCloudLib.AIIntern.Umsatzmeldung
{
	/// <summary>
	/// From where a branch's sales (V) and returns (R) are to be reported: the next ID and the
	/// first day.
	/// </summary>
	public class Filiale
	{
		public string FilialNr { get; set; }
		public int Verkauf_IDVon { get; set; }
		public DateTime Verkauf_DatumVon { get; set; }
		public int Ruecknahme_IDVon { get; set; }
		public DateTime Ruecknahme_DatumVon { get; set; }
	}

	/// <summary>
	/// What the cloud wants reported: the branches, the most rows of one report (0 or less: no
	/// limit) and the report's timeout in seconds (0 or less: the standard).
	/// </summary>
	public class Basis_UmsatzParameter
	{
		public List<Filiale> ListeFilialen { get; set; }
		public int SendenAnzahlMax { get; set; }
		public int TimeOutSekundenMeldung { get; set; }

		public string toProtokollText()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("UmsatzParameter: SendenAnzahlMax {0}, TimeOutSekundenMeldung {1}", SendenAnzahlMax, TimeOutSekundenMeldung);
			if (ListeFilialen == null)
			{
				sb.Append(", ListeFilialen null");
			}
			else
			{
				foreach (Filiale oFiliale in ListeFilialen)
				{
					sb.AppendFormat("\r\n  Filiale {0}: Verkauf ab ID {1} / {2:dd.MM.yyyy}, Ruecknahme ab ID {3} / {4:dd.MM.yyyy}",
						oFiliale.FilialNr, oFiliale.Verkauf_IDVon, oFiliale.Verkauf_DatumVon, oFiliale.Ruecknahme_IDVon, oFiliale.Ruecknahme_DatumVon);
				}
			}
			return sb.ToString();
		}
	}

	/// <summary>
	/// Sales and returns rows, grouped by branch.
	/// </summary>
	public class Basis_Umsatz
	{
		public List<FilialUmsatz> ListeFilialUmsatz { get; set; }

		public class FilialUmsatz
		{
			public string FilialNr { get; set; }
			public List<Umsatz> ListeFilialUmsatz { get; set; } = new List<Umsatz>();

			public FilialUmsatz()
			{
			}

			public FilialUmsatz(string strFilialNr)
			{
				FilialNr = strFilialNr;
			}
		}

		/// <summary>
		/// One sales (Typ "V") or returns (Typ "R") row.
		/// </summary>
		public class Umsatz
		{
			public string Typ { get; set; }
			public int ID { get; set; }
			public DateTime DatumZeit { get; set; }
			public string IArtNr { get; set; }
			public string ArtikelNr { get; set; }
			public string GroessePosition { get; set; }
			public string GroesseText { get; set; }
			public decimal Preis { get; set; }
			public string Waehrung { get; set; }
			public string KundeName { get; set; }
			public string VSBestNr { get; set; }
			public string VSBestPos { get; set; }
		}
	}

	/// <summary>
	/// From which IDs on missing sales and returns rows count as cancelled.
	/// </summary>
	public class Basis_StornoParameter
	{
		public int Verkauf_StornoIDVon { get; set; }
		public int Ruecknahme_StornoIDVon { get; set; }
		public int TimeOutSekundenMeldung { get; set; }

		public string toProtokollText()
		{
			return string.Format("StornoParameter: Verkauf ab ID {0}, Ruecknahme ab ID {1}, TimeOutSekundenMeldung {2}",
				Verkauf_StornoIDVon, Ruecknahme_StornoIDVon, TimeOutSekundenMeldung);
		}
	}

	public class Basis_Storno
	{
		public List<Storno> ListeStorno { get; set; }

		/// <summary>
		/// A cancelled sales (Typ "V") or returns (Typ "R") row.
		/// </summary>
		public class Storno
		{
			public string Typ { get; set; }
			public int ID { get; set; }
		}
	}

	public class Request_ParameterUmsatz
	{
		public string AI_Kundenkennung { get; set; }
	}

	public class Response_ParameterUmsatz : Basis.Antwort
	{
		public Basis_UmsatzParameter UmsatzParameter { get; set; }
	}

	public class Request_MeldungUmsatz
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_Umsatz Umsatz { get; set; }
	}

	/// <summary>
	/// How many rows arrived, and how many of them were inserted or updated.
	/// </summary>
	public class Response_MeldungUmsatz : Basis.Antwort
	{
		public int AnzahlGesamt { get; set; }
		public int AnzahlInsert { get; set; }
		public int AnzahlUpdate { get; set; }

		public string toProtokollText()
		{
			return string.Format("MeldungUmsatz: errorcode {0}, AnzahlGesamt {1}, AnzahlInsert {2}, AnzahlUpdate {3}",
				errorcode, AnzahlGesamt, AnzahlInsert, AnzahlUpdate);
		}
	}

	public class Request_ParameterStorno
	{
		public string AI_Kundenkennung { get; set; }
	}

	public class Response_ParameterStorno : Basis.Antwort
	{
		public Basis_StornoParameter StornoParameter { get; set; }
	}

	public class Request_MeldungStorno
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_Storno Storno { get; set; }
	}

	/// <summary>
	/// How many cancellations arrived and how many of them matched a stored row.
	/// </summary>
	public class Response_MeldungStorno : Basis.Antwort
	{
		public int AnzahlGesamt { get; set; }
		public int AnzahlDelete { get; set; }

		public string toProtokollText()
		{
			return string.Format("MeldungStorno: errorcode {0}, AnzahlGesamt {1}, AnzahlDelete {2}",
				errorcode, AnzahlGesamt, AnzahlDelete);
		}
	}

	/// <summary>
	/// Asks a connector directly for the rows the parameters select.
	/// </summary>
	public class Request_AbrufUmsatz
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_UmsatzParameter UmsatzParameter { get; set; }
	}

	public class Response_AbrufUmsatz : Basis.Antwort
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_Umsatz Umsatz { get; set; }
	}

	public class Request_AbrufStorno
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_StornoParameter StornoParameter { get; set; }
	}

	public class Response_AbrufStorno : Basis.Antwort
	{
		public string AI_Kundenkennung { get; set; }
		public Basis_Storno Storno { get; set; }
	}
}
