/*
 * Adds to the partial class a static Initialize entry that takes a path.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo
{
	partial class MiroRoNET
	{
		public unsafe static bool Initialize(string strPfad) => throw new NotImplementedException("MiroRoNET.Initialize");
	}
}
