#pragma warning disable 1591
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Data.Common;
    using System.CodeDom.Compiler;
    using System.Data;
    using GarbeNix.Common.Sql;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Enumerations;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysFullTextIndexColumn : SysSubEntry, IComparable
    {
        bool _isValid;

        int _columnID;
        int _typeColumnID;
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
        /// Gets or sets the column ID of the column that comprises part of the full-text index, or 0 if all columns are part of the full-text index
        /// </summary>
        public int ColumnID
        {
            get
            {
                return _columnID;
            }
            set
            {

                _columnID = value;
            }
        }

        /// <summary>
        /// Gets or sets the column ID for the optional type column used to store document types for each row of the index
        /// </summary>
        public int TypeColumnID
        {
            get
            {
                return _typeColumnID;
            }
            set
            {

                _typeColumnID = value;
            }
        }

        /// <summary>
        /// Gets or sets the ID of the language used for language-specific word breaking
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


        public SysFullTextIndexColumn()
        {
        }

        public SysFullTextIndexColumn(SysFullTextIndexColumn SourceObject)
        {
            _columnID = SourceObject.ColumnID;
            _typeColumnID = SourceObject.TypeColumnID;
            _languageID = SourceObject.LanguageID;
        }

        SysFullTextIndexColumn(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(8))
            {
                _columnID = dataReader.GetInt32(8);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(9))
            {
                _typeColumnID = dataReader.GetInt32(9);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(10))
            {
                _languageID = dataReader.GetInt32(10);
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
            if (obj is SysFullTextIndexColumn)
            {
                SysFullTextIndexColumn CompareTo = obj as SysFullTextIndexColumn;
                return _columnID.CompareTo(CompareTo._columnID); ;
            }
            else
                throw new ArgumentException("Cannot compare an object of type SysFullTextIndexColumn with an object of a different type", "obj");
        }

        #endregion
    }
}
#pragma warning restore 1591
