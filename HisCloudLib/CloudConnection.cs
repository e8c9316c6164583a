using Newtonsoft.Json.Linq;

namespace HisCloudLib
{
	/// <summary>
	/// Where and as whom a cloud request is sent. url, sysid, syssubid and syskey are fields
	/// because the settings are written into them by reference.
	/// </summary>
	public class CloudConnection
	{
		public string url;
		public string sysid;
		public string syssubid;
		public string syskey;

		public string BenutzerName { get; set; }
		public string BenutzerKennwort { get; set; }
	}

	/// <summary>
	/// The JSON body of a request to the cloud: the system's access data, the customer and the
	/// wanted service with its parameters.
	/// </summary>
	public class Anfrage
	{
		public string sysid { get; set; }
		public string syssubid { get; set; }
		public string syskey { get; set; }
		public string user { get; set; }
		public string pass { get; set; }
		public string cname { get; set; }
		public string cversion { get; set; }
		public string service { get; set; }
		public JObject @params { get; set; }
	}

	/// <summary>
	/// A request the cloud hands on to a connector: the action asked for and its parameters.
	/// </summary>
	public class AnfrageCloud
	{
		public string reqestid { get; set; }
		public string action { get; set; }
		public JToken parameter { get; set; }
	}

	/// <summary>
	/// The connector's answer to an AnfrageCloud, under the request's id.
	/// </summary>
	public class AnwortCloud
	{
		public string reqestid { get; set; }
		public bool success { get; set; }
		public string message { get; set; }
		public JObject data { get; set; }
	}
}
