/*
 * Holds the layout of a delimited text file together with where its data comes from and how to
 * read it. The layout is the delimiter, quote character, header flag, lines to skip and column
 * list. The source is a file name or in-memory content, plus an encoding and a culture.
 * DelimitedFileSourceInformationSerializer turns it into bytes and back. DelimitedFileSourceLoader
 * reads it into a grid, using FileName when it is not blank and FileContent otherwise.
 */
using System.Text;
using GarbeNix.Common.FileHandling;
using GarbeNix.Common.Helper;
using DelimitedFileInformation = GarbeNix.Common.FileHandling.DelimitedFileInformation;


namespace GarbeNix.LegiTest.Core.Helper
{
    // Contains both the details of the layout of a particular flat/delimited file
    // plus also the selected columns
    public class DelimitedFileSourceInformation
    {
        private string _fileName;
        private string _fileContent;
        private Encoding _encoding;
        private System.Globalization.CultureInfo _culture;
        /// <summary>
        /// Created once and never replaced; callers fill or change the column set through Columns.
        /// </summary>
        private readonly System.Collections.Generic.IList<FlatFileColumn> _columns = new System.Collections.Generic.List<FlatFileColumn>();

        public DelimitedFileSourceInformation() { }

        /// <summary>
        /// Copies the column references, delimiter, quote, header flag, lines to skip and the given
        /// file name. TreatEmptyAsNull, FileContent, Encoding and Culture keep their defaults of
        /// false and null.
        /// </summary>
        public static DelimitedFileSourceInformation FromDelimitedFileInformation(DelimitedFileInformation information, string fileName)
        {
            if (information == null) throw new System.ArgumentNullException("information");
            var s = new DelimitedFileSourceInformation();
            information.Columns.Each(s.Columns.Add);
            s.Delimiter = information.Delimiter;
            s.Quote = information.Quote;
            s.HasHeaders = information.HasHeaders;
            s.LinesToSkip = information.LinesToSkip;
            s.FileName = fileName;
            return s;
        }

        public System.Collections.Generic.IList<FlatFileColumn> Columns { get { return _columns; } }

        public char Delimiter { get; set; }

        public char Quote { get; set; }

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
    }

}
