using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Misc
{
	partial class AI_GlobalFnkt
	{
		public unsafe static int SchreibeProtokollDBF(string rfStrIArtNr, string rfStrArtikelNr, string rfStrFil, string rfStrArt, string str4, string str5, string str6, string str7) => throw new NotImplementedException("AI_GlobalFnkt.SchreibeProtokollDBF");
		public unsafe static string MakeTagToDekade(string sDekade) => throw new NotImplementedException("AI_GlobalFnkt.MakeTagToDekade");
		public unsafe static string AI_MakeUpper(string str0) => throw new NotImplementedException("AI_GlobalFnkt.AI_MakeUpper");
	}
}
