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
    public class SysFullTextPropertyListEntry : SysSubEntry, IComparable
    {
        bool _isValid;

        string _propertyName = String.Empty;
        Guid _propertySetGuid;
        int _propertyIntID;
        string _propertyDescription = String.Empty;

        /// <summary>
        /// Internal method to determine if this sub entry is valid or not
        /// </summary>
        [XmlIgnore]
        public bool IsValid
        {
            get { return _isValid; }
        }

        /// <summary>
        /// Gets or sets the name of the property being added to the full-text property list.
        /// </summary>
        public string PropertyName
        {
            get
            {
                return _propertyName;
            }
            set
            {

                _propertyName = value;
            }
        }

        /// <summary>
        /// Specifies the property set GUID. The user must specify the name of a property set
        /// GUID that is defined in the full-text property list. More than one property name
        /// can have the same property set GUID; the property name refers to the combination
        /// of the full-text property list ID, the property set GUID, and the ID of the integer
        /// property. The property name must be unique within the full-text property list
        /// specified.
        /// </summary>
        public Guid PropertySetGuid
        {
            get
            {
                return _propertySetGuid;
            }
            set
            {

                _propertySetGuid = value;
            }
        }

        /// <summary>
        /// Specifies the integer ID for the property. The user must specify the name of an
        /// integer value within the property set utilized. More than one property integer
        /// ID can be defined in the full-text property list for a single property set GUID;
        /// the property name refers to the combination of the full-text property list ID,
        /// the property set GUID, and the integer ID. The property name must be unique within
        /// the full-text property list specified.
        /// </summary>
        public int PropertyIntID
        {
            get
            {
                return _propertyIntID;
            }
            set
            {

                _propertyIntID = value;
            }
        }

        /// <summary>
        /// Specifies the description that is displayed on property-specific Search Pages.
        /// </summary>
        public string PropertyDescription
        {
            get
            {
                return _propertyDescription;
            }
            set
            {

                _propertyDescription = value;
            }
        }


        public SysFullTextPropertyListEntry()
        {
        }

        public SysFullTextPropertyListEntry(SysFullTextPropertyListEntry SourceObject)
        {
            _propertyName = SourceObject.PropertyName;
            _propertySetGuid = SourceObject.PropertySetGuid;
            _propertyIntID = SourceObject.PropertyIntID;
            _propertyDescription = SourceObject.PropertyDescription;
        }

        SysFullTextPropertyListEntry(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(3))
            {
                _propertyName = dataReader.GetString(3);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(4))
            {
                _propertySetGuid = dataReader.GetGuid(4);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(5))
            {
                _propertyIntID = dataReader.GetInt32(5);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(6))
            {
                _propertyDescription = dataReader.GetString(6);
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
            if (obj is SysFullTextPropertyListEntry)
            {
                SysFullTextPropertyListEntry CompareTo = obj as SysFullTextPropertyListEntry;
                return _propertyName.CompareTo(CompareTo._propertyName); ;
            }
            else
                throw new ArgumentException("Cannot compare an object of type SysFullTextPropertyListEntry with an object of a different type", "obj");
        }

        #endregion
    }
}
#pragma warning restore 1591
