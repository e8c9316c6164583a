using System.Collections.Generic;

namespace HisCloudLib.AIIntern.ECCZugang
{
	/// <summary>
	/// Asks for the ECC access data of a customer, optionally for one location number (GLN).
	/// </summary>
	public class Request_ECCZugang
	{
		public string AI_Kundenkennung { get; set; }
		public string GLN { get; set; }
	}

	public class Response_ECCZugang : Basis.Antwort
	{
		public List<Response_ECCZugang_GLN> ListeECCZugangGLN { get; set; }
	}

	/// <summary>
	/// The FTP and web service access of one location number.
	/// </summary>
	public class Response_ECCZugang_GLN
	{
		public string GLN { get; set; }
		public string FTP_SERVER_URL { get; set; }
		public string FTP_SERVER_USERNAME { get; set; }
		public string FTP_SERVER_PASSWORD { get; set; }
		public string WS_URL { get; set; }
		public string WS_APIKEY { get; set; }
		public string WS_USERNAME_ECC { get; set; }
		public string WS_USERNAME_GLOBALSTOCK { get; set; }
		public string WS_PASSWORD { get; set; }
		public string WS_RETAILERID { get; set; }
	}
}
