namespace TaldeVik
{
	/// <summary>
	/// The helpers 012 takes from TaldeVik (Imports TaldeVik.globale_Funktionen).
	/// </summary>
	public static class globale_Funktionen
	{
		/// <summary>
		/// The number with leading zeros to iLaenge characters, e.g. StrZero(7, 3) = "007".
		/// </summary>
		public static string StrZero(int iZahl, int iLaenge)
		{
			return iZahl < 0 ? "-" + (-iZahl).ToString().PadLeft(iLaenge - 1, '0') : iZahl.ToString().PadLeft(iLaenge, '0');
		}
		/// <summary>
		/// The leading whole number of the text (after blanks and a sign), 0 when there is none.
		/// </summary>
		public static int HISValInt(string s)
		{
			s = (s ?? "").Trim();
			int i = s.StartsWith("-") || s.StartsWith("+") ? 1 : 0;
			long l = 0;
			while (i < s.Length && char.IsDigit(s[i]) && l <= int.MaxValue)
				l = l * 10 + (s[i++] - '0');
			l = s.StartsWith("-") ? -l : l;
			return l > int.MaxValue || l < int.MinValue ? 0 : (int)l;
		}
		public static int max(int a, int b) => a > b ? a : b;
		public static double max(double a, double b) => a > b ? a : b;
	}
}
