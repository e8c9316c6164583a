namespace HisGui.Lagerverwaltung
{
	/// <summary>
	/// The stock-transfer screen's switches, as frmUmlagernOptionen reads them.
	/// </summary>
	public static class frmUmlagern
	{
		/// <summary>
		/// Whether a transfer may choose its source branch: [Umlagern] SelVonFil=1 in the
		/// workstation's application INI (read like the form's other switches, default off).
		/// </summary>
		public static bool SelVonFil
		{
			get { return MiroRo.MiroRoNET.GetIniArbApp("Umlagern", "SelVonFil", 0) != 0; }
		}
	}
}
