using System.Collections.Generic;

namespace HisCloudLib.Fotobox
{
	/// <summary>
	/// The photo box asks for the articles of a scanned barcode.
	/// </summary>
	public class Anfrage_Barcode
	{
		public string barcode { get; set; }
	}

	public class Antwort_Barcode
	{
		public List<ArtikelInfo> Artikel { get; set; }
	}

	public class ArtikelInfo
	{
		public string ArtNr { get; set; }
		public string IntArtNr { get; set; }
		public string Hersteller { get; set; }
		public string HerstellerArtNr { get; set; }
		public string Bezeichnung { get; set; }
		public string Saison { get; set; }
	}
}
