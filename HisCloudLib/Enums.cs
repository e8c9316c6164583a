namespace HisCloudLib
{
	/// <summary>
	/// Result of the AI-intern cloud functions on the calling side (connection, local checks and
	/// data, reading the answer).
	/// </summary>
	public enum AIIntern_Fehlercode
	{
		OK,
		UNBEKANNT,
		FEHLER,
		FEHLER_VERBINDUNG,
		FEHLER_DESERIALISIERUNG,
		FEHLER_AI_KUNDENKENNUNG,
		FEHLER_GLN,
		FEHLER_DBF,
		FEHLER_UMSATZMELDUNG_ERMITTLUNGDATEN
	}

	public static class Enums
	{
		/// <summary>
		/// Type of a query parameter's value (Abfrage_Parameter.Datentyp); sent as its number.
		/// </summary>
		public enum Abfrage_Parameter_Wert_Datentyp
		{
			STRING = 0,
			BOOL = 1
		}

		/// <summary>
		/// Kinds of a till's sales position (VERKTEMP ART).
		/// </summary>
		public enum Verkauf_Art
		{
			Verk = 1,
			Kassa = 7,
			VKInfo = 20
		}
	}
}
