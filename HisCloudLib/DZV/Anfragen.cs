using System.Collections.Generic;
using System.Runtime.Serialization;

namespace HisCloudLib.DZV
{
	/// <summary>
	/// One order position with the quantity ordered (mengesoll) and the quantity the branch can
	/// deliver (mengeist).
	/// </summary>
	[DataContract]
	public class AnnahmePosition
	{
		[DataMember] public int position { get; set; }
		[DataMember] public int mengesoll { get; set; }
		[DataMember] public int mengeist { get; set; }
	}

	/// <summary>
	/// One order position to refuse or cancel: mengeist below mengesoll.
	/// </summary>
	[DataContract]
	public class StornoPosition
	{
		[DataMember] public int position { get; set; }
		[DataMember] public int mengesoll { get; set; }
		[DataMember] public int mengeist { get; set; }
	}

	[DataContract]
	public class AnfrageBestellungAnnehmen
	{
		[DataMember] public string bestellnummer { get; set; }
		[DataMember] public List<AnnahmePosition> positionen { get; set; }
	}

	[DataContract]
	public class AnfrageBestellungAblehnen
	{
		[DataMember] public string bestellnummer { get; set; }
		[DataMember] public List<StornoPosition> positionen { get; set; }
	}

	[DataContract]
	public class AnfrageBestellungStornieren
	{
		[DataMember] public string bestellnummer { get; set; }
		[DataMember] public List<StornoPosition> positionen { get; set; }
	}

	[DataContract]
	public class AnfrageBestellungBestätigen
	{
		[DataMember] public string bestellnummer { get; set; }
		[DataMember] public List<AnnahmePosition> positionen { get; set; }
	}

	/// <summary>
	/// Asks for the papers of an order, by its database id.
	/// </summary>
	[DataContract]
	public class AnfrageDokumente
	{
		[DataMember] public string id { get; set; }
	}
}
