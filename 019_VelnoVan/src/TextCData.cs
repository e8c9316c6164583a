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
    /// XML serializes only MyTextCDATA, so the text goes out there as a CDATA section; JSON,
    /// which has no CDATA, takes this plain string.
    /// </summary>
    [XmlIgnore()]
    public string MyText { get; set; }

    /// <summary>
    /// Write the content as an XmlCDataSection children.
    /// </summary>
    [XmlElement("TextCData")]
    [JsonIgnore]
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
