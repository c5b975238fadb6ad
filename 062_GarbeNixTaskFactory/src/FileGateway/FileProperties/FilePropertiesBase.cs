/*
 * Holds the file facts that validation rules test: size, header column count, row count and last
 * write time. LoadProperties fills them in a fixed order, first the size and date shared by every
 * file type, then the subclass's LoadFileProperties. Until it is called, all properties keep their
 * defaults.
 */
using System;
using System.Globalization;
using System.IO;

namespace GarbeNix.TaskFactory.FileGateway.FileProperties
{
    public abstract class FilePropertiesBase
    {
        protected readonly string FilePath;
        #region Properties
        public long FileSizeInKb { get; set; }
        public int HeaderColumnsCount { get; set; }
        public long NumberOfRows { get; set; }
        public DateTime ModifiedDate { get; set; }
        #endregion Properties

        #region Constructors

        protected FilePropertiesBase(string filePath)
        {
            FilePath = filePath;
        }

        #endregion //Constructors
        public void LoadProperties()
        {
            LoadDefaultProperties();

            LoadFileProperties();
        }

        private void LoadDefaultProperties()
        {
            var info = new FileInfo(FilePath);
            // Size is whole kilobytes by integer division: 2047 bytes gives 1, and 500 bytes gives
            // 0.
            FileSizeInKb = info.Length > 0 ? info.Length / 1024 : 0;
            ModifiedDate = info.LastWriteTime;
        }

        protected abstract void LoadFileProperties();

        public override string ToString()
        {
            // InvariantCulture fixes the number formatting; ModifiedDate comes from LastWriteTime
            // and so is local time.
            return string.Format(CultureInfo.InvariantCulture,
                                 "File Size In Kb: {0} - Number Of Rows {1} - Modified Date: {2} - Header Columns Count {3}",
                                 FileSizeInKb,
                                 NumberOfRows,
                                 ModifiedDate,
                                 HeaderColumnsCount);
        }
    }
}
