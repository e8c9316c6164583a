/*
 * Holds the static entry points for the module: Initialize, Terminate, and a set of INI read and
 * write helpers. The helpers come in three families that differ only in folder prefix: the user
 * path from the HisUsr user object, DBCode.GetUSER, or DBCode.GetARBEITSPLATZ. Each family appends
 * the name from getIniName to its prefix and passes the result to the base GetIni and SetIni
 * overloads. The value type of the default picks the overload: struct buffer, double, int or
 * string.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;
using System.IO;
using System.Runtime.InteropServices;

using TaldeVik;


using C = MiroRo;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Xml.XPath;

namespace MiroRo
{
	#pragma warning disable 1591

	public partial class MiroRoNET
	{
		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool Initialize()
		{
			// Forwards to the overload that takes one argument, passing null.
			return Initialize(null);
		}
		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool Terminate()
		{
			try
			{
				return true;
			}
			catch( Exception )
			{
				return false;
			}

		}

		//***********************************************************************************************
		// INI File
		//***********************************************************************************************
		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool GetIni( string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize,string rfStrIniDatei )
		{
			// The struct overload fills the boxed value of iSize bytes and returns success instead
			// of taking a default.
			return GetPrivateProfileStruct( rfStrSection, rfStrKey,ptr,iSize,rfStrIniDatei );
		}

		public static double GetIni( string rfStrSection, string rfStrKey, double dDefault, string rfStrIniDatei )
		{
			return GetProfileDouble( rfStrSection, rfStrKey,dDefault, rfStrIniDatei);
		}

		public static int GetIni( string rfStrSection, string rfStrKey, int lDefault,string rfStrIniDatei )
		{
			return GetProfileIntA( rfStrSection, rfStrKey,lDefault , rfStrIniDatei  );
		}

		public static string GetIni( string rfStrSection, string rfStrKey, string rfStrDefault,string rfStrIniDatei )
		{
			return GetPrivateProfileString( rfStrSection, rfStrKey,rfStrDefault , rfStrIniDatei  );
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool GetIniUserApp( string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize )
		{
			// The prefix and the file name are joined with no separator added, so the prefix must
			// already end in one for the file to sit inside that folder.
			return GetIni( rfStrSection, rfStrKey,ptr,iSize,((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName() );
		}

		public static double GetIniUserApp( string rfStrSection, string rfStrKey, double dDefault )
		{
			return GetIni( rfStrSection, rfStrKey,dDefault, ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName());
		}

		public static int GetIniUserApp( string rfStrSection, string rfStrKey, int lDefault)
		{
			return GetIni( rfStrSection, rfStrKey,lDefault , ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName()) ;
		}

		public static string GetIniUserApp( string rfStrSection, string rfStrKey, string rfStrDefault )
		{
			return GetIni( rfStrSection, rfStrKey,rfStrDefault , ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName())  ;
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniUserApp( System.ValueType ptr, int iSize, string rfStrSection, string rfStrKey)
		{
			// Set helpers take the value first and the section and key after it, which is the
			// reverse of the Get helpers.
			return SetIni( ptr,iSize,rfStrSection, rfStrKey,((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName());
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniUserApp( string rfStr, string rfStrSection, string rfStrKey)
		{
			return SetIni( rfStr,rfStrSection, rfStrKey,((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad() + getIniName());
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool GetIniApp( string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize )
		{
			// Same lookups as the user variant, but with the folder from DBCode.GetUSER.
			return GetIni( rfStrSection, rfStrKey,ptr,iSize,TaldeVik.DBCode.GetUSER() + getIniName() );
		}

		public static double GetIniApp( string rfStrSection, string rfStrKey, double dDefault )
		{
			return GetIni( rfStrSection, rfStrKey,dDefault, TaldeVik.DBCode.GetUSER() + getIniName());
		}

		public static int GetIniApp( string rfStrSection, string rfStrKey, int lDefault)
		{
			return GetIni( rfStrSection, rfStrKey,lDefault , TaldeVik.DBCode.GetUSER() + getIniName()) ;
		}

		public static string GetIniApp( string rfStrSection, string rfStrKey, string rfStrDefault )
		{
			return GetIni( rfStrSection, rfStrKey,rfStrDefault , TaldeVik.DBCode.GetUSER() + getIniName())  ;
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniApp( System.ValueType ptr, int iSize, string rfStrSection, string rfStrKey)
		{
			return SetIni( ptr,iSize,rfStrSection, rfStrKey,TaldeVik.DBCode.GetUSER() + getIniName());
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniApp( string rfStr, string rfStrSection, string rfStrKey)
		{
			return SetIni( rfStr,rfStrSection, rfStrKey,TaldeVik.DBCode.GetUSER() + getIniName());
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool GetIniArbApp( string rfStrSection, string rfStrKey, System.ValueType ptr, int iSize )
		{
			// Workstation variant, with the folder from DBCode.GetARBEITSPLATZ.
			return GetIni( rfStrSection, rfStrKey,ptr,iSize,TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName() );
		}

		public static double GetIniArbApp( string rfStrSection, string rfStrKey, double dDefault )
		{
			return GetIni( rfStrSection, rfStrKey,dDefault, TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName());
		}

		public static int GetIniArbApp( string rfStrSection, string rfStrKey, int lDefault)
		{
			return GetIni( rfStrSection, rfStrKey,lDefault , TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName()) ;
		}

		public static string GetIniArbApp( string rfStrSection, string rfStrKey, string rfStrDefault )
		{
			return GetIni( rfStrSection, rfStrKey,rfStrDefault , TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName())  ;
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniArbApp( System.ValueType ptr, int iSize, string rfStrSection, string rfStrKey)
		{
			return SetIni( ptr,iSize,rfStrSection, rfStrKey,TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName());
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public static bool SetIniArbApp( string rfStr, string rfStrSection, string rfStrKey)
		{
			return SetIni( rfStr,rfStrSection, rfStrKey,TaldeVik.DBCode.GetARBEITSPLATZ() + getIniName());
		}

		/// <summary>
		/// Builds the INI name from the running executable: the file name after the last backslash or slash,
		/// up to its first dot, plus ".ini". Example: "C:\Prog\Kasse.exe" gives start 8, dot at 13,
		/// length 5, so "Kasse.ini".
		/// </summary>
		protected static string getIniName()
		{
			// If no separator is found, the backward loop ends with this at -1, which skips the
			// name search below.
			int iStartName  = 0;
			int iLength		= 0;

			// Startpunkt findet man so :
			// wenn man von hinten nach dem ersten '\' (oder '/') sucht
			// den Startpunkt um 1 erhöhen !

			for( iStartName = Application.ExecutablePath.Length -1; iStartName >= 0; --iStartName  )
			{
				if(Application.ExecutablePath[iStartName] == '\\' || Application.ExecutablePath[iStartName] == '/' )
				{
					// If the path ends in a separator, the index stays on it. For "C:\Dir\" the
					// start is 6, no dot follows, and the result is "\.ini".
					if ( (iStartName + 1) < Application.ExecutablePath.Length)
					{
						iStartName += 1;
					}
					break;
				}
			}

			// Der Name soll jetzt ab der Startposition geholt werden
			// dabei ist die Endung .Exe zu entfernen.
			//
			// Deshalb muss man hier von vorne suchen bis der Punkt
			// kommt, für den Schluss verringert man ihn wieder um 1

			if( iStartName >= 0 )
			{
				iLength = iStartName;

				// Stops at the first dot after the start, so "Kasse.v2.exe" gives "Kasse.ini";
				// with no dot the loop ends at Length and the whole remainder is kept.
				for( ; iLength < Application.ExecutablePath.Length; iLength += 1 )
				{
					if( Application.ExecutablePath[iLength] == '.' )
					{
						break;
					}
				}

				// Moves back from the dot, or from Length, to the last character of the name.
				iLength = iLength -1;
				// This fails only when the dot is the first character of the name, which leaves a
				// length below one.
				if( iStartName <= iLength )
				{
					// Die Extension .Ini anhängen

					return ( Application.ExecutablePath.Substring( iStartName, ( iLength - iStartName ) + 1 ) + ".ini" );
				}

			}
			// Reached when the path has no separator or the name starts with a dot; callers then
			// get only the folder prefix as file path.
			return "";
		}
	} // class MiroRoNET
} // namespace MiroRo
