namespace NorveTor
{
    /// <summary>
    /// Result of every carrier call: isOK, the carrier's status code/text/messages, Value (shipment
    /// number) and Value2 (return shipment number).
    /// </summary>
    public class resultStructure
    {
        public bool isOK;
        public string StatusText;
        public string[] StatusMessage;
        public int StatusCode;
        public string Value;
        public string Value2;
    }
}
