using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Misc
{
	partial class AI_GlobalFnkt
	{
		public unsafe static int SchreibeProtokollDBF(string rfStrIArtNr, string rfStrArtikelNr, string rfStrFil, string rfStrArt, string str4, string str5, string str6, string str7) => throw new NotImplementedException("AI_GlobalFnkt.SchreibeProtokollDBF");  // AI_GlobalFnkt.cs:46 CS1501
		public unsafe static string MakeTagToDekade(string sDekade) => throw new NotImplementedException("AI_GlobalFnkt.MakeTagToDekade");  // Sonderprogramme.4.cs:603 CS0117
		public unsafe static string AI_MakeUpper(string str0) => throw new NotImplementedException("AI_GlobalFnkt.AI_MakeUpper");  // UC_Dorrator_HAttri2Attri.cs:430 CS0117
	}
}
