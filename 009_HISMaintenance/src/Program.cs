using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using HISForm.Tools;

namespace HISMaintenance
{
	/// <summary>
	/// The start of the maintenance programs in place of their absent menu: HISMaintenance program
	/// [arguments], from the folder that holds netz.mem. The program is a public static method of
	/// Sonderprogramme or Misc, its arguments are given in the order of its parameters (lists
	/// comma-separated, flags true/false or 1/0, dates dd.MM.yyyy); a parameter ref AI_WaitForm gets
	/// a shown wait window. What the method returns goes to the standard output. Exit code 0, -1
	/// without netz.mem, -2 without a program, with an unknown one or arguments that do not fit, -3
	/// when the program throws.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static int Main(string[] args)
		{
			if (!File.Exists("netz.mem"))
			{
				Console.Error.WriteLine("netz.mem fehlt im Startverzeichnis " + Environment.CurrentDirectory);
				return -1;
			}
			if (args.Length == 0)
			{
				Console.Error.WriteLine("Aufruf: HISMaintenance Programm [Argumente]");
				foreach (MethodInfo m in Programme())
					Console.Error.WriteLine("  " + m.Name + " " + string.Join(" ", Parameter(m).Select(p => p.Name)));
				return -2;
			}
			string[] vstrArgumente = args.Skip(1).ToArray();
			List<MethodInfo> listPassend = Programme().Where(m => string.Equals(m.Name, args[0], StringComparison.OrdinalIgnoreCase)).ToList();
			if (listPassend.Count == 0)
			{
				Console.Error.WriteLine("Unbekanntes Programm: " + args[0]);
				return -2;
			}
			foreach (MethodInfo m in listPassend.OrderBy(x => x.GetParameters().Length))
			{
				object[] vArgs;
				if (!Argumente(m, vstrArgumente, out vArgs))
					continue;
				Application.EnableVisualStyles();
				Application.SetCompatibleTextRenderingDefault(false);
				return Starte(m, vArgs);
			}
			Console.Error.WriteLine("Die Argumente passen nicht zu " + args[0] + ":");
			foreach (MethodInfo m in listPassend)
				Console.Error.WriteLine("  " + m.Name + " " + string.Join(" ", Parameter(m).Select(p => p.Name)));
			return -2;
		}

		private static readonly Type[] s_vTypen = { typeof(string), typeof(bool), typeof(int), typeof(DateTime), typeof(string[]), typeof(List<string>), typeof(List<int>) };

		/// <summary>
		/// The programs: the public static methods of Sonderprogramme and Misc whose parameters
		/// are a wait window or values the command line gives (not the helpers over open tables,
		/// not Misc.cloneDatei with a caller's ProgressBar).
		/// </summary>
		private static IEnumerable<MethodInfo> Programme()
		{
			return typeof(Sonderprogramme).GetMethods(BindingFlags.Public | BindingFlags.Static)
				.Concat(typeof(Misc).GetMethods(BindingFlags.Public | BindingFlags.Static))
				.Where(m => Parameter(m).All(p => s_vTypen.Contains(p.ParameterType)))
				.OrderBy(m => m.Name);
		}

		/// <summary>
		/// The parameters given on the command line: all but the wait window.
		/// </summary>
		private static IEnumerable<ParameterInfo> Parameter(MethodInfo m)
		{
			return m.GetParameters().Where(p => p.ParameterType.GetElementType() != typeof(AI_WaitForm));
		}

		private static bool Argumente(MethodInfo m, string[] vstrArgumente, out object[] vArgs)
		{
			ParameterInfo[] vParameter = m.GetParameters();
			vArgs = new object[vParameter.Length];
			int iArg = 0;
			for (int i = 0; i < vParameter.Length; i++)
			{
				ParameterInfo p = vParameter[i];
				if (p.ParameterType.GetElementType() == typeof(AI_WaitForm))
					vArgs[i] = null;
				else if (iArg < vstrArgumente.Length)
				{
					if (!Wandle(vstrArgumente[iArg++], p.ParameterType, out vArgs[i]))
						return false;
				}
				else if (p.IsOptional)
					vArgs[i] = p.DefaultValue;
				else
					return false;
			}
			return iArg == vstrArgumente.Length;
		}

		private static bool Wandle(string strWert, Type t, out object oWert)
		{
			oWert = null;
			string[] vstrListe = strWert == string.Empty ? new string[0] : strWert.Split(',');
			if (t == typeof(string))
				oWert = strWert;
			else if (t == typeof(bool))
			{
				if (strWert == "1" || strWert == "0")
					oWert = strWert == "1";
				else if (bool.TryParse(strWert, out bool b))
					oWert = b;
			}
			else if (t == typeof(int))
			{
				if (int.TryParse(strWert, out int iWert))
					oWert = iWert;
			}
			else if (t == typeof(DateTime))
			{
				if (DateTime.TryParseExact(strWert, new[] { "dd.MM.yyyy", "yyyy-MM-dd" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime dt))
					oWert = dt;
			}
			else if (t == typeof(string[]))
				oWert = vstrListe;
			else if (t == typeof(List<string>))
				oWert = vstrListe.ToList();
			else if (t == typeof(List<int>))
			{
				List<int> listWerte = new List<int>();
				foreach (string s in vstrListe)
				{
					if (!int.TryParse(s, out int iWert))
						return false;
					listWerte.Add(iWert);
				}
				oWert = listWerte;
			}
			return oWert != null;
		}

		private static int Starte(MethodInfo m, object[] vArgs)
		{
			AI_WaitForm wait = null;
			for (int i = 0; i < vArgs.Length; i++)
				if (m.GetParameters()[i].ParameterType.GetElementType() == typeof(AI_WaitForm))
				{
					wait = new AI_WaitForm();
					wait.Text = m.Name;
					wait.Show();
					vArgs[i] = wait;
				}
			object oErgebnis;
			try
			{
				oErgebnis = m.Invoke(null, vArgs);
			}
			catch (TargetInvocationException ex)
			{
				Console.Error.WriteLine(ex.InnerException);
				return -3;
			}
			finally
			{
				if (wait != null && !wait.IsDisposed)
				{
					wait.Close();
					wait.Dispose();
				}
			}
			if (oErgebnis is System.Collections.IDictionary dict)
				foreach (System.Collections.DictionaryEntry e in dict)
					Console.WriteLine(e.Key + " " + e.Value);
			else if (oErgebnis != null)
				Console.WriteLine(oErgebnis);
			return 0;
		}
	}
}
