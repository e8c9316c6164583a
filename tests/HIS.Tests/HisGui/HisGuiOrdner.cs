using HisUsr;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The data folder of a screen test (MiroRo's JobOrdner) with the user table of 017: user 1 of
	/// client 01, logged on as HIS /USER=1 does; system password n in the record SYSPASS_n.
	/// </summary>
	public abstract class HisGuiOrdner : global::HIS.Tests.MiroRo.JobOrdner
	{
		protected void Benutzer(string strSysPass4 = "")
		{
			Tabelle(m_strDbf + "BENUTZER", new[] { F("BENUTZNR", 'N', 4), F("NAME", 'C', 30), F("PERSNR", 'C', 6), F("PASSWORT", 'C', 20), F("MANDANT", 'C', 2), F("FILIALEN", 'C', 60) },
				t => { t.Put("BENUTZNR", 1); t.Put("NAME", "Verwaltung"); t.Put("MANDANT", "01"); t.Put("FILIALEN", "001"); },
				t => { t.Put("NAME", "SYSPASS_4"); t.Put("PASSWORT", strSysPass4); });
			Tabelle(m_strDbf + "BENUMAND", new[] { F("BENUTZER", 'N', 4), F("MANDANT", 'C', 2) });
			USR_HisMandant.Exemplar().Init(1);
		}

		/// <summary>
		/// Logs the user off again (no user -1), so no later test finds him logged on.
		/// </summary>
		public override void Dispose()
		{
			USR_HisMandant.Exemplar().Init(-1);
			base.Dispose();
		}
	}
}
