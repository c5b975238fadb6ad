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
    public class SysForeignKeyConstraintColumn : SysSubEntry, IComparable
    {
        bool _isValid;

        int _constraintColumnID;
        int _parentColumnID;
        int _referencedColumnID;

        /// <summary>
        /// Internal method to determine if this sub entry is valid or not
        /// </summary>
        [XmlIgnore]
        public bool IsValid
        {
            get { return _isValid; }
        }

        /// <summary>
        /// Gets or sets the column ID of the constraint column
        /// </summary>
        public int ConstraintColumnID
        {
            get
            {
                return _constraintColumnID;
            }
            set
            {

                _constraintColumnID = value;
            }
        }

        /// <summary>
        /// Gets or sets the column ID of the parent column
        /// </summary>
        public int ParentColumnID
        {
            get
            {
                return _parentColumnID;
            }
            set
            {

                _parentColumnID = value;
            }
        }

        /// <summary>
        /// Gets or sets the column ID of the referenced column
        /// </summary>
        public int ReferencedColumnID
        {
            get
            {
                return _referencedColumnID;
            }
            set
            {

                _referencedColumnID = value;
            }
        }


        public SysForeignKeyConstraintColumn()
        {
        }

        public SysForeignKeyConstraintColumn(SysForeignKeyConstraintColumn SourceObject)
        {
            _constraintColumnID = SourceObject.ConstraintColumnID;
            _parentColumnID = SourceObject.ParentColumnID;
            _referencedColumnID = SourceObject.ReferencedColumnID;
        }

        SysForeignKeyConstraintColumn(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(10))
            {
                _constraintColumnID = dataReader.GetInt32(10);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(12))
            {
                _parentColumnID = dataReader.GetInt32(12);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(14))
            {
                _referencedColumnID = dataReader.GetInt32(14);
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
            if (obj is SysForeignKeyConstraintColumn)
            {
                SysForeignKeyConstraintColumn CompareTo = obj as SysForeignKeyConstraintColumn;
                return _constraintColumnID.CompareTo(CompareTo._constraintColumnID); ;
            }
            else
                throw new ArgumentException("Cannot compare an object of type SysForeignKeyConstraintColumn with an object of a different type", "obj");
        }

        #endregion
    }
}
#pragma warning restore 1591
