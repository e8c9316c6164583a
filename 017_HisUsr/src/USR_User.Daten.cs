using System;
using System.Collections.Generic;
using System.IO;
using TaldeVik;

namespace HisUsr
{
	/// <summary>
	/// The user's data: a record of the user table BENUTZER (BENUTZNR, NAME, PERSNR, MANDANT, the
	/// branches FILIALEN as a comma list) and his extra clients in BENUMAND (BENUTZER, MANDANT),
	/// both in the DBF folder of netz.mem; his folder is the USER folder of netz.mem.
	/// </summary>
	public partial class USR_User
	{
		protected bool m_bGeladen;
		private int m_iId;
		private string m_strName = "";
		private string m_strPersNr = "";
		private string m_strMandant = "";
		private string[] m_vstrFilialen = new string[0];
		private string[] m_vstrZusatzMandanten = new string[0];

		public USR_User()
		{
			initialize();
		}

		/// <summary>
		/// Loads user iBenutzer; false, with nothing loaded, when the table has no such user.
		/// </summary>
		public bool Init(int iBenutzer)
		{
			m_bGeladen = false;
			using (DBDatei dbBenutzer = new DBDatei("BENUTZER"))
			{
				if (!dbBenutzer.isValid() || dbBenutzer.select() != DBCode.__r4success)
					return false;
				for (dbBenutzer.HISTop(); !dbBenutzer.eof() && dbBenutzer.GetInt("BENUTZNR") != iBenutzer; dbBenutzer.HISSkip())
				{
				}
				if (dbBenutzer.eof())
					return false;
				m_iId = iBenutzer;
				m_strName = dbBenutzer.GetTrim("NAME");
				m_strPersNr = dbBenutzer.GetTrim("PERSNR");
				m_strMandant = dbBenutzer.GetTrim("MANDANT");
				m_vstrFilialen = dbBenutzer.GetTrim("FILIALEN").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
				for (int i = 0; i < m_vstrFilialen.Length; i++)
					m_vstrFilialen[i] = m_vstrFilialen[i].Trim();
				dbBenutzer.close();
			}
			List<string> listMandanten = new List<string>();
			using (DBDatei dbBenumand = new DBDatei("BENUMAND"))
			{
				if (dbBenumand.isValid() && dbBenumand.select() == DBCode.__r4success)
				{
					for (dbBenumand.HISTop(); !dbBenumand.eof(); dbBenumand.HISSkip())
						if (dbBenumand.GetInt("BENUTZER") == iBenutzer)
							listMandanten.Add(dbBenumand.GetTrim("MANDANT"));
					dbBenumand.close();
				}
			}
			m_vstrZusatzMandanten = listMandanten.ToArray();
			m_bGeladen = true;
			return true;
		}

		/// <summary>
		/// The user's folder, with its closing separator.
		/// </summary>
		public string GetPfad()
		{
			return DBCode.GetUSER();
		}

		/// <summary>
		/// The cores of the getters; the visible getters pass false, and what true does no caller
		/// shows.
		/// </summary>
		public int GetId(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return m_iId;
		}

		public string GetName(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return m_strName;
		}

		public string GetPersNr(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return m_strPersNr;
		}

		public string[] getFilialen(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return (string[])m_vstrFilialen.Clone();
		}

		public string getMandant(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return m_strMandant;
		}

		public string[] getZusatzMandanten(bool bNeu)
		{
			nichtGezeigt(bNeu);
			return (string[])m_vstrZusatzMandanten.Clone();
		}

		/// <summary>
		/// A new file name in the user's folder for passing data on (getTmpFile() passes true; what
		/// false does no caller shows).
		/// </summary>
		public string getTmpFile(bool bNeu)
		{
			if (!bNeu)
				throw new NotImplementedException();
			return GetPfad() + Path.ChangeExtension(Path.GetRandomFileName(), ".tmp");
		}

		private static void nichtGezeigt(bool bNeu)
		{
			if (bNeu)
				throw new NotImplementedException();
		}

		/// <summary>
		/// Releases the user object; the data stays readable until the next Init.
		/// </summary>
		private unsafe void ni()
		{
			m_pUser = null;
			m_bDisposed = true;
		}
	}

	/// <summary>
	/// The native half of the user object; the managed half above keeps the data itself.
	/// </summary>
	internal struct CUSR_User
	{
	}

	internal static class Module1
	{
		/// <summary>
		/// The XChangeMaster id: no caller shows where it comes from.
		/// </summary>
		internal static int ms()
		{
			throw new NotImplementedException();
		}
	}
}
