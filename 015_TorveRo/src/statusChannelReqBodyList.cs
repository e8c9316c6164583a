/*
 * Wraps an array of statusChannelReqBody entries in a property that has the same name as its
 * element type.
 */
namespace TorveRo
{
    public class statusChannelReqBodyList
    {

        public statusChannelReqBody[] statusChannelReqBody { get; set; }
    }
}
