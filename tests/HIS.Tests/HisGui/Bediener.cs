using System;
using System.Linq;
using System.Windows.Forms;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// Works a modal window from the test: a timer on the UI thread waits for the first visible
	/// open form that matches and hands it to the action (run inside the dialog's message loop).
	/// </summary>
	internal static class Bediener
	{
		public static void Bediene(Func<Form, bool> passt, Action<Form> aktion)
		{
			Timer t = new Timer { Interval = 100 };
			t.Tick += (s, e) =>
			{
				Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Visible && passt(x));
				if (f == null)
					return;
				t.Stop();
				t.Dispose();
				aktion(f);
			};
			t.Start();
		}

		public static T Control<T>(Control c, string strName) where T : Control => (T)c.Controls.Find(strName, true).Single();
	}
}
