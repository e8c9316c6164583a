using System.Collections.Generic;

namespace HisCloudLib.AIIntern.InstallInfo
{
	/// <summary>
	/// An installation report: who sends it, from which computer, and the files. Each kind of
	/// installation sends its own subclass.
	/// </summary>
	public class Request_Meldung
	{
		public string AI_Kundenkennung { get; set; }
		public string AI_Kundennummer { get; set; }
		public string ClientName { get; set; }
		public List<Datei> Liste_Dateien { get; set; }
	}

	public class Request_Meldung_HIS_WIN : Request_Meldung
	{
	}

	public class Request_Meldung_HIS_Notebook : Request_Meldung
	{
	}

	public class Request_Meldung_QUABETRA_InvAufNotebook : Request_Meldung
	{
	}

	public class Request_Meldung_MELDEZA_InvAufNotebook : Request_Meldung
	{
	}

	public class Response_Meldung : Basis.Antwort
	{
	}
}
