/*
 * Holds properties of a file that filters can test, filled by LoadProperties. Size and modified
 * time come from the file system first, then format-specific values come from the subclass's
 * LoadFileProperties.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.FileGateway.FileProperties
{
    public abstract class FilePropertiesBase
    {
        protected readonly string FilePath;

        public long FileSizeInKb { get; set; }
        public int HeaderColumnsCount { get; set; }
        public long NumberOfRows { get; set; }
        public DateTime ModifiedDate { get; set; }

        protected FilePropertiesBase(string filePath)
        {
            FilePath = filePath;
        }

        public void LoadProperties()
        {
            LoadBasicProperties();
            LoadFileProperties();
        }

        private void LoadBasicProperties()
        {
            var fi = new FileInfo(FilePath);
            // Integer division truncates, so a 1,500-byte file reports 1 KB and anything under
            // 1,024 bytes reports 0.
            FileSizeInKb = fi.Length > 0 ? fi.Length / 1024 : 0;
            ModifiedDate = fi.LastWriteTime;
        }

        protected abstract void LoadFileProperties();

        /// <summary>
        /// ModifiedDate is formatted with the invariant culture.
        /// </summary>
        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "File Size In Kb: {0} - Number Of Rows {1} - Modified Date: {2} - Header Columns Count {3}", 
                    FileSizeInKb, 
                    NumberOfRows,                    
                    ModifiedDate,
                    HeaderColumnsCount);
        }
    }
}
