/*
 * Messenger payload holding a folder path; receiving it selects the Folder location kind.
 */
namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    public class SsrsDirectoryLocationSelectedMessage
    {
        public SsrsDirectoryLocationSelectedMessage(string path)
        {
            Path = path;
        }

        public string Path { get; private set; }
    }
}
