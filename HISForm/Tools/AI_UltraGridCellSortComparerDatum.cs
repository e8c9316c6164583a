using System;
using System.Collections;
using System.Globalization;
using Infragistics.Win.UltraWinGrid;

namespace HISForm.Tools
{
	/// <summary>
	/// Sorts grid cells that show dates as "dd.MM.yyyy" text by date, not by text; a cell that
	/// holds no date sorts first.
	/// </summary>
	public class AI_UltraGridCellSortComparerDatum : IComparer
	{
		public int Compare(object x, object y)
		{
			return datum(x).CompareTo(datum(y));
		}

		private static DateTime datum(object o)
		{
			UltraGridCell cell = o as UltraGridCell;
			object wert = cell != null ? cell.Value : o;
			if (wert is DateTime)
				return (DateTime)wert;
			DateTime dt;
			return DateTime.TryParseExact(Convert.ToString(wert).Trim(), "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) ? dt : DateTime.MinValue;
		}
	}
}
