/*
 * Messenger payload holding a file path; receiving it selects the File location kind.
 */
namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    internal class SsrsFileLocationSelectedMessage
    {
        public SsrsFileLocationSelectedMessage(string path)
        {
            Path = path;
        }

        public string Path { get; private set; }
    }
}
