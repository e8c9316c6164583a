using System.Xml.Serialization;
using System.Xml.Schema;

namespace VelnoVan
{
	/// <summary>
	/// Summary description for IShopCSVExport.
	/// </summary>
	public class AI_IShopCSVExport
	{
		/// <summary>
		/// Holds no state, so the constructor does nothing.
		/// </summary>
		public AI_IShopCSVExport()
		{
		}
	}
}
