using System.Runtime.Serialization;

namespace HisCloudLib.Versand
{
	/// <summary>
	/// The papers of a shipped order: delivery note, invoice and label, each with its format.
	/// Fields, because they are filled as out arguments.
	/// </summary>
	[DataContract]
	public class DZVVersandPapiere
	{
		[DataMember] public bool m_bOK;
		[DataMember] public string m_strPDFLieferschein;
		[DataMember] public string m_strPDFRechnung;
		[DataMember] public string m_strPDFLabel;
		[DataMember] public string m_strFormatLieferschein;
		[DataMember] public string m_strFormatRechnung;
		[DataMember] public string m_strFormatLabel;
	}
}
