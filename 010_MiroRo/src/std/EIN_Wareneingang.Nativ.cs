using System;

namespace MiroRo.Wareneingang
{
	partial class EIN_Wareneingang
	{
		public unsafe void kbx()
		{
			Nativ.Freigeben(this.m_pWareneingang);
			this.m_pWareneingang = null;
		}
		public unsafe bool istGueltig() => throw new NotImplementedException("EIN_Wareneingang.istGueltig");
	}
}
