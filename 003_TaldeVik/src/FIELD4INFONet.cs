namespace TaldeVik
{
	/// <summary>
	/// One field for HISCreate: name, type letter (C, N, D, L, M), width, decimals, nulls.
	/// </summary>
	public class FIELD4INFONet
	{
		public string name;
		public char type;
		public int len;
		public int dec;
		public int nulls;
		public FIELD4INFONet(string name, char type, int len, int dec, int nulls)
		{
			this.name = name;
			this.type = type;
			this.len = len;
			this.dec = dec;
			this.nulls = nulls;
		}
	}
}
