using System;
using System.Xml.Serialization;
using Newtonsoft.Json;

[Serializable]
public class TextCData
{
    public TextCData()
    {
    }

    /// <summary>
    /// Only MyTextCDATA is serialized, so the text always goes out as a CDATA section; both
    /// serializers skip the plain string.
    /// </summary>
    [XmlIgnore()]
    [JsonIgnore]
    public string MyText { get; set; }

    /// <summary>
    /// Write the content as an XmlCDataSection children.
    /// </summary>
    [XmlElement("TextCData")]
	public System.Xml.XmlCDataSection MyTextCDATA
	{
		get 
		{ 
			System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
			// A new XmlDocument on every read serves only as factory for the CDATA node.
			return doc.CreateCDataSection(MyText); 
        }

        set { MyText = value.Value; }
    }
}
