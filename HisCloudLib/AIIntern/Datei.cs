namespace HisCloudLib.AIIntern
{
	/// <summary>
	/// A file sent to the AI-intern cloud: its name, its content as Base64 and its last write
	/// time (yyyyMMddHHmmss, empty for zip files).
	/// </summary>
	public class Datei
	{
		public string Dateiname { get; set; }
		public string Dateiinhalt_Base64 { get; set; }
		public string TimeStamp { get; set; }
	}
}
