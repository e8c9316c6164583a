using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Misc
{
	partial class AI_GlobalFnkt
	{
		public unsafe static int SchreibeProtokollDBF(string rfStrIArtNr, string rfStrArtikelNr, string rfStrFil, string rfStrArt, string str4, string str5, string str6, string str7) => throw new NotImplementedException("AI_GlobalFnkt.SchreibeProtokollDBF");  // AI_GlobalFnkt.cs:46 CS1501
	}
}
