namespace HisGui
{
	public partial class AI_SucheArtikelDlg
	{
		/// <summary>
		/// Releases the native dialog; the wrapper holds none, so only the handle is cleared.
		/// </summary>
		unsafe private void _ManagedDispose()
		{
			m_pSucheArtikelDlg = null;
		}
	}
}
