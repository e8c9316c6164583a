/// <summary>
/// Grund bzw. Information zu Ausnahme
/// </summary>
public class Reason
{
    /// <summary>
    /// Numeric identifier of the reason; the text is carried separately in reasonText.
    /// </summary>
    public int reasonId { get; set; }

    public string reasonText { get; set; }

    public Reason() { }
}
