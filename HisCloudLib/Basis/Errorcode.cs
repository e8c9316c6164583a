namespace HisCloudLib.Basis
{
	/// <summary>
	/// Result codes of the cloud services, the DZV order routing, the shipping papers and
	/// POSXChange. All values differ; 100, 101 and 104 are the numbers the DZV code casts. See
	/// README (HisCloudLib) for how the numbers were chosen.
	/// </summary>
	public enum Errorcode
	{
		// AI-intern cloud service: sent as int in "errorcode"; 0 is success.
		kKeinFehler = 0,
		kBearbeitungAbgebrochenAberKeinFehler = 1,
		kServiceNichtVorhanden = 2,
		kParameterNichtVorhanden = 3,
		kParameterNichtVollstaendig = 4,
		kDBKeineVerbindung = 5,
		kDBAbfrageFehler = 6,
		kKeineDatenFuerDieBeding_oNr_oSubNr = 23,
		kKeineDatenFuerDieBedingung = 24,

		// DZV order routing
		iTypConvert_Done = 30,
		iTypConvert_NotDone = 31,
		iTypConvert_Failed = 32,
		LockedFile = 33,
		Exception = 34,
		NOTOK_GENERIC = 35,
		ErrNone = 36,
		ErrCancel = 37,
		NotFound = 38,
		FileError = 39,
		InvalidState = 40,
		Unknown = 41,
		ALL_OK = 42,
		GENERAL_EXCEPTION = 43,
		CONNECTION_FAILED = 44,
		INVALID_REQUEST = 45,
		NOT_AVAILABLE = 46,

		// shipping papers
		ER_FEHLER_KEIN = 50,
		ER_BPSQL_DB_CONNECTION = 51,
		ER_VERSAND_HOLE_DOKU_DB = 52,
		ER_VERSAND_UPD_BEST_STATUS = 53,
		ER_VERSAND_LIEFERSCHEIN_ERZ = 54,
		ER_VERSAND_GETLABEL = 55,
		// as numbers in the DZV code: order records not found, locked or split; rejection
		// without the DZV database; invoice not made or printed
		ER_VERSAND_BEST_DATEN = 100,
		ER_VERSAND_ABLEHNEN_DB = 101,
		ER_VERSAND_RECHNUNG_ERZ = 104,

		// POSXChange
		ERR_NOT = 60,
		ERR_NO_DB_ERROR = 61,
		ERR_FOPEN = 62,
		ERR_KASSE_NICHT_GEFUNDEN = 63,
		ERR_ABFRAGE_PARAMETER = 64,
		ERR_FILIAL_ARTIKEL_GUELTIG = 65,
		ERR_UNBEKANNTER_FEHLER = 66
	}
}
