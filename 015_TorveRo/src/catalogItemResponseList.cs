namespace TorveRo
{
    /// <summary>
    /// Wrapper; articles stays null when the JSON omits the key.
    /// </summary>
    public class catalogItemResponseList
    {
        public catalogItemResponse[] articles { get; set; }             // Article-level details comprising the Catalog
    }
}
