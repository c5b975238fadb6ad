/*
 * Message pairing a target string with a path. The constructor takes the target first and the path
 * second, even though it assigns Path first.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// BrowsePostedMessage
    /// </summary>
    public class BrowsePostedMessage
    {
        public BrowsePostedMessage(string target, string path)
        {
            this.Path = path;
            this.Target = target;
        }

        public string Path { get; private set; }

        public string Target { get; private set; }
    }
}
