#pragma warning disable 1591
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Data.Common;
    using System.CodeDom.Compiler;
    using System.Text;
    using System.Data;
    using GarbeNix.Common.Sql;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Enumerations;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysFullTextStopWord : SysSubEntry, IComparable
    {
        bool _isValid;

        string _stopword = String.Empty;
        int _languageID;

        /// <summary>
        /// Internal method to determine if this sub entry is valid or not
        /// </summary>
        [XmlIgnore]
        public bool IsValid
        {
            get { return _isValid; }
        }

        /// <summary>
        /// Gets or sets the stopword string. The stoplist_id refers to the full-text stoplist
        /// in which the stopword will appear.
        /// </summary>
        public string Stopword
        {
            get
            {
                return _stopword;
            }
            set
            {

                _stopword = value;
            }
        }

        /// <summary>
        /// Gets or sets the ID of the language that the stopword is associated with
        /// </summary>
        public int LanguageID
        {
            get
            {
                return _languageID;
            }
            set
            {

                _languageID = value;
            }
        }


        public SysFullTextStopWord()
        {
        }

        public SysFullTextStopWord(SysFullTextStopWord SourceObject)
        {
            _stopword = SourceObject.Stopword;
            _languageID = SourceObject.LanguageID;
        }

        SysFullTextStopWord(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(3))
            {
                _stopword = dataReader.GetString(3);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(4))
            {
                _languageID = dataReader.GetInt32(4);
                _isValid = true;
            }

            return false;

        }
        #region IComparable Members

        /// <summary>
        /// Method that allows collections to be sorted
        /// </summary>
        /// <param name="obj">Object To Compare</param>
        /// <returns>Equality/In-Equality</returns>
        public int CompareTo(object obj)
        {
            if (obj is SysFullTextStopWord)
            {
                SysFullTextStopWord CompareTo = obj as SysFullTextStopWord;
                int firstCompare = _stopword.CompareTo(CompareTo._stopword);
                if (firstCompare != 0) return firstCompare;
                return _languageID.CompareTo(CompareTo._languageID); ;
            }
            else
                throw new ArgumentException("Cannot compare an object of type SysFullTextStopWord with an object of a different type", "obj");
        }

        #endregion
    }
}
#pragma warning restore 1591
