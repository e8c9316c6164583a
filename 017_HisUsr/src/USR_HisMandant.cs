namespace HisUsr
{
	/// <summary>
	/// The user logged on to the program and his client, one for the whole program. Init(int)
	/// logs a user on; Init() reads the logged-on user's data again.
	/// </summary>
	public class USR_HisMandant : USR_User
	{
		private static USR_HisMandant s_Exemplar;

		private USR_HisMandant()
		{
		}

		public static USR_HisMandant Exemplar()
		{
			if (s_Exemplar == null)
				s_Exemplar = new USR_HisMandant();
			return s_Exemplar;
		}

		/// <summary>
		/// false while no user is logged on or when his record is gone.
		/// </summary>
		public bool Init()
		{
			return m_bGeladen && Init(GetId());
		}

		public bool isValid()
		{
			return m_bGeladen;
		}
	}
}
