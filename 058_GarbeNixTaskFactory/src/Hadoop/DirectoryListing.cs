using System.Collections.Generic;
using System.Linq;
using GarbeNix.TaskFactory.Hadoop.FilesContracts;

namespace GarbeNix.TaskFactory.Hadoop
{
    /// <summary>
    /// The entries of one HDFS directory (the answer of the WebHDFS LISTSTATUS operation).
    /// </summary>
    public class DirectoryListing
    {
        public DirectoryListing(string path, IEnumerable<FileStatus> entries)
        {
            Path = path;
            Entries = entries.ToList();
        }

        public string Path { get; private set; }

        public IList<FileStatus> Entries { get; private set; }

        public IEnumerable<FileStatus> Directories
        {
            get { return Entries.Where(e => e.Type == "DIRECTORY"); }
        }

        public IEnumerable<FileStatus> Files
        {
            get { return Entries.Where(e => e.Type == "FILE"); }
        }
    }
}
