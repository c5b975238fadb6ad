/*
 * Message pairing a target string with a starting path, both stored unchecked. The constructor's
 * first argument is the target and its second is the starting path.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// BrowseRequestedMessage
    /// </summary>
    public class BrowseRequestedMessage
    {
        public BrowseRequestedMessage(string target, string startingPath)
        {
            this.StartingPath = startingPath;
            this.Target = target;
        }

        public string StartingPath { get; private set; }

        public string Target { get; private set; }
    }
}
