using System.Collections.Generic;

namespace HisCloudLib.MobileApp
{
	/// <summary>
	/// The app asks which services it may use; language "EN" gives English texts.
	/// </summary>
	public class Anfrage_APPSTATUS
	{
		public string language { get; set; }
	}

	/// <summary>
	/// An article by its number or barcode.
	/// </summary>
	public class Anfrage_ARTIKEL
	{
		public string artnr { get; set; }
	}

	/// <summary>
	/// An article's picture, by picture number (internal article number) or article number.
	/// </summary>
	public class Anfrage_BILDER
	{
		public string bildnr { get; set; }
		public string artnr { get; set; }
	}

	/// <summary>
	/// Turnover of a day (datum dd.MM.yyyy, optionally after a weekday and a blank) and branch.
	/// </summary>
	public class Anfrage_UMSATZ
	{
		public string datum { get; set; }
		public string filiale { get; set; }
	}

	public class Anfrage_BILDERUPLOAD
	{
		public List<Anfrage_BILDERUPLOAD_Bild> bilder { get; set; }
	}

	/// <summary>
	/// A picture (JPEG as Base64) for the article that nr names; nrmodus says how: "artnr",
	/// "internartnr" or "herstartnr".
	/// </summary>
	public class Anfrage_BILDERUPLOAD_Bild
	{
		public string nrmodus { get; set; }
		public string nr { get; set; }
		public string dateiname { get; set; }
		public string image { get; set; }
	}

	/// <summary>
	/// Goods to move from one branch to another.
	/// </summary>
	public class Anfrage_WARENVERSCHIEBUNGEN
	{
		public string vonfil { get; set; }
		public string anfil { get; set; }
		public List<Anfrage_WARENVERSCHIEBUNG> warenverschiebungen { get; set; }
	}

	/// <summary>
	/// A scanned barcode (article and size) and its quantity.
	/// </summary>
	public class Anfrage_WARENVERSCHIEBUNG
	{
		public string barcode { get; set; }
		public int anzahl { get; set; }
	}
}
