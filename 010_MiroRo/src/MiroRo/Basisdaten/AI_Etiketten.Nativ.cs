using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Basisdaten
{
	partial class AI_Etiketten
	{
		public unsafe void FinalizeExec()
		{
			if (this.m_bPtrToDelete) Nativ.Freigeben(this.m_pEtiketten);
			this.m_pEtiketten = null;
		}
		public unsafe int ErzeugeEtiketten(string rfstrIArtNr, string rfstrFil, System.Collections.ArrayList aSorti, sbyte dummy_001, bool dummy_002) => throw new NotImplementedException("AI_Etiketten.ErzeugeEtiketten");
		public unsafe int ErzeugeTempEtiketten(string rfstrIArtNr, string rfstrFil, System.Collections.ArrayList aSorti, sbyte cArtEing, bool bDruckEtiFuerEAN, bool bRefresh) => throw new NotImplementedException("AI_Etiketten.ErzeugeTempEtiketten");
	}
}
