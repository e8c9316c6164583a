/*
 * Maps a processing-report XML document, rooted at an AmazonEnvelope element, onto plain classes
 * that XmlSerializer fills. The envelope holds a header, a message type and repeated Message
 * elements. Each Message carries one ProcessingReport, and each report holds a summary of counts
 * and repeated Result entries, each with an optional SKU. Every mapped member is a public field
 * with an unqualified element name, so child elements are matched only when they are in no
 * namespace. All values, counts included, stay text.
 */
using System.Xml.Serialization;

namespace MiroRo.DrareFen
{
    #region Read Product Processing Response
    /// <summary>
    /// No Namespace is given here, so XmlSerializer expects AmazonEnvelope in no namespace and
    /// throws when the root declares a default namespace.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute(ElementName = "AmazonEnvelope")]
    public class AI_AmazonEnvelope
    {
        [XmlElement("Header", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_Header Header;

        [XmlElement("MessageType", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessageType;

        /// <summary>
        /// An array marked with XmlElement maps repeated Message siblings placed directly under the
        /// envelope, with no wrapper element; each sibling becomes one entry in document order.
        /// </summary>
        [XmlElement("Message", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_Message[] Message;
    }

    public class AI_AmazonEnvelope_Header
    {
        [XmlElement("DocumentVersion", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string DocumentVersion;

        [XmlElement("MerchantIdentifier", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MerchantIdentifier;
    }

    public class AI_AmazonEnvelope_Message
    {
        [XmlElement("MessageID", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessageID;

        [XmlElement("ProcessingReport", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_ProcessingReport ProcessingReport;
    }

    public class AI_AmazonEnvelope_ProcessingReport
    {
        [XmlElement("DocumentTransactionID", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string DocumentTransactionID;

        [XmlElement("StatusCode", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string StatusCode;
        
        [XmlElement("ProcessingSummary", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_ProcessingSummary ProcessingSummary;

        /// <summary>
        /// Result, like Message, repeats inline under ProcessingReport, so a report with three
        /// Result children yields a three-entry array.
        /// </summary>
        [XmlElement("Result", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_Result[] Result;
    }

    public class AI_AmazonEnvelope_ProcessingSummary
    {
        /// <summary>
        /// Counts are kept as strings, so a caller wanting arithmetic must parse them, for example
        /// turning "3" into 3.
        /// </summary>
        [XmlElement("MessagesProcessed", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessagesProcessed;

        [XmlElement("MessagesSuccessful", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessagesSuccessful;

        [XmlElement("MessagesWithError", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessagesWithError;

        [XmlElement("MessagesWithWarning", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessagesWithWarning;
    }

    public class AI_AmazonEnvelope_Result
    {
        [XmlElement("MessageID", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string MessageID;

        [XmlElement("ResultCode", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ResultCode;

        [XmlElement("ResultMessageCode", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ResultMessageCode;

        [XmlElement("ResultDescription", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string ResultDescription;

        [XmlElement("AdditionalInfo", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public AI_AmazonEnvelope_Result_AdditionalInfo AdditionalInfo;
    }

    /// <summary>
    /// Only SKU is mapped, and XmlSerializer skips any other child elements of AdditionalInfo
    /// rather than failing on them.
    /// </summary>
    public class AI_AmazonEnvelope_Result_AdditionalInfo
    {
        [XmlElement("SKU", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public string SKU;
    }
    #endregion
}
