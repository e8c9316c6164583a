namespace HisCloudLib.MobileApp
{
	/// <summary>
	/// What the app's set-up QR code holds (as JSON): the connector's system id and key, the
	/// service number, an FTP user and password, and the app user and password.
	/// </summary>
	public class AppSetting_QRCode
	{
		public string si { get; set; }
		public string sk { get; set; }
		public string sn { get; set; }
		public string fu { get; set; }
		public string fp { get; set; }
		public string au { get; set; }
		public string ap { get; set; }
	}
}
