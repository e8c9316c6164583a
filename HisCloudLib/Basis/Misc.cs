namespace HisCloudLib.Basis
{
	public static class Misc
	{
		/// <summary>
		/// Key with which the connector's access key (syskey_crypt) is encrypted.
		/// </summary>
		public const string CryptoKey = "CRYPTO_KEY_HISCLOUDLIB";
	}
}
