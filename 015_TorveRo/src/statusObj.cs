/*
 * Pairs an active status id with its status text.
 */
namespace TorveRo
{
    public class statusObj
    {
    public int activeStatusId { get; set; }
    public string activeStatusText { get; set; }
    }

}
