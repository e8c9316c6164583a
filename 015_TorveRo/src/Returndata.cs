/// <summary>
/// Container for specifying the predefined rows on the search results
/// </summary>
public class Returndata
{
    /// <summary>
    /// Numeric return identifier, sent together with the store ids of the shipping and return
    /// channels.
    /// </summary>
    public int returnNumber { get; set; }
    public int shippingChannelStoreId { get; set; }
    public int returnChannelStoreId { get; set; }

    public Returndata() { }
}
