using System;
using System.Windows.Forms;

namespace HisExc
{
	/// <summary>
	/// A fault of the program's own data handling; the catching code shows it with DoMessageBox.
	/// </summary>
	public class HISException : Exception
	{
		public string getBeschr()
		{
			return Message;
		}

		public void DoMessageBox()
		{
			MessageBox.Show(Message, "HIS", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}

	/// <summary>
	/// A fault of the table layer (TaldeVik) as the catching code tells it apart.
	/// </summary>
	public class TALDEVIKException : HISException
	{
	}
}
