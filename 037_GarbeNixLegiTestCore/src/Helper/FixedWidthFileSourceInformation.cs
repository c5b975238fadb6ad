/*
 * Holds the layout of a flat file for a file source: the header flag, lines to skip, the column
 * list and the FileType. It also records where the data comes from, a file name or in-memory
 * content, and the encoding and culture for reading it. Unlike DelimitedFileSourceInformation it
 * has no delimiter or quote.
 */
using System.Collections.Generic;
using System.Text;
using GarbeNix.Common.FileHandling;
using GarbeNix.Common.Helper;


namespace GarbeNix.LegiTest.Core.Helper
{
    // Contains both the details of the layout of a particular flat/delimited file
    // plus also the selected columns
    public class FixedWidthFileSourceInformation
    {
        private string _fileName;
        private string _fileContent;
        private Encoding _encoding;
        private System.Globalization.CultureInfo _culture;
        /// <summary>
        /// Created once and read-only; columns are added or removed through Columns, as
        /// FromFlatFileInformation does.
        /// </summary>
        private readonly System.Collections.Generic.IList<FlatFileColumn> _columns = new System.Collections.Generic.List<FlatFileColumn>();

        public FixedWidthFileSourceInformation() { }

        /// <summary>
        /// Copies the column references, header flag, lines to skip, FileType and the given file
        /// name. TreatEmptyAsNull, FileContent, Encoding and Culture keep their defaults.
        /// </summary>
        public static FixedWidthFileSourceInformation FromFlatFileInformation(FlatFileInformation information, string fileName)
        {
            if (information == null) throw new System.ArgumentNullException("information");
            var s = new FixedWidthFileSourceInformation();
            information.Columns.Each(s.Columns.Add);
            s.HasHeaders = information.HasHeaders;
            s.LinesToSkip = information.LinesToSkip;
            s.FileName = fileName;
            s.FileType = information.FileType;
            return s;
        }

        public System.Collections.Generic.IList<FlatFileColumn> Columns { get { return _columns; } }

        public bool HasHeaders { get; set; }

        public bool TreatEmptyAsNull { get; set; }

        public int LinesToSkip { get; set; }

        public string FileName
        {
            get { return _fileName; }
            set { _fileName = value; }
        }

        public string FileContent
        {
            get { return _fileContent; }
            set { _fileContent = value; }
        }

        public Encoding Encoding { get { return _encoding; } set { _encoding = value; } }

        public System.Globalization.CultureInfo Culture
        {
            get { return _culture; }
            set { _culture = value; }
        }

        public FlatFileType FileType { get; set; }
    }
}
