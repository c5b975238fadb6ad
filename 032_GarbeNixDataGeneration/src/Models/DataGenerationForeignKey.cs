/*
 * Represents one foreign-key link, a child column pointing at a parent column, and moves it to and
 * from a ForeignKey XML element. An instance is either built directly with validated columns, or
 * created empty and filled by FromXElement. The one-argument FromXElement keeps the schema, table
 * and column names of both sides in private fields. The two-argument overload then looks those
 * names up in a solution's Tables to set ChildColumn and ParentColumn. ToXElement writes the names
 * back from the resolved columns, not from the stored fields.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models
{
    /// <summary>
    /// Foreign Key object class
    /// </summary>
    [SuppressMessage("ReSharper", "CSharpWarnings::CS1591", Justification = "Performance over documentation")]
    public sealed class DataGenerationForeignKey : IDataGenerationForeignKey
    {
        /// <summary>
        /// FromXElement reads these attribute names and ToXElement writes them, so renaming one
        /// changes the XML format on both sides.
        /// </summary>
        private const string ColumnNameAttributeName         = "ColumnName";
        private const string ForeignKeyElementName           = "ForeignKey";
        private const string NameAttributeName               = "Name";
        private const string OrdinalPositionAttributeName    = "OrdinalPosition";
        private const string ParentColumnNameAttributeName   = "ParentColumnName";
        private const string ParentConstraintNameAttributeName = "ParentConstraintName";
        private const string ParentSchemaNameAttributeName   = "ParentSchemaName";
        private const string ParentTableNameAttributeName    = "ParentTableName";
        private const string SchemaNameAttributeName         = "SchemaName";
        private const string TableNameAttributeName          = "TableName";

        /// <summary>
        /// These are names read from XML, kept only so the two-argument FromXElement can find the
        /// matching columns; ToXElement never reads them.
        /// </summary>
        private string _columnName;
        private string _parentColumnName;
        private string _parentSchemaName;
        private string _parentTableName;
        private string _schemaName;
        private string _tableName;

        /// <summary>
        /// Builds a fully resolved key. The name must contain non-whitespace text, both columns
        /// must be non-null and ordinalPosition must be zero or more. parentConstraintName is
        /// stored as given, null included.
        /// </summary>
        public DataGenerationForeignKey(string name, IDataGenerationColumn parentColumn, string parentConstraintName, IDataGenerationColumn childColumn, int ordinalPosition)
        {
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentException(Strings.InvalidParameterValue, "name");
            }

            if (parentColumn == null)
            {
                throw new ArgumentNullException("parentColumn");
            }

            if (childColumn == null)
            {
                throw new ArgumentNullException("childColumn");
            }

            if (ordinalPosition < 0)
            {
                throw new ArgumentOutOfRangeException("ordinalPosition");
            }

            Name                  = name;
            ParentColumn          = parentColumn;
            ParentConstraintName  = parentConstraintName;
            ChildColumn           = childColumn;
            OrdinalPosition       = ordinalPosition;
        }

        /// <summary>
        /// Leaves every property at its default (null columns, null names, OrdinalPosition 0) for
        /// FromXElement to fill.
        /// </summary>
        internal DataGenerationForeignKey()
        {
        }

        /// <summary>
        /// Set by the public constructor or by the two-argument FromXElement. It becomes null there
        /// when the child table is found but no column in it matches.
        /// </summary>
        public IDataGenerationColumn ChildColumn { get; private set; }

        public string Name { get; private set; }

        public int OrdinalPosition { get; private set; }
        
        public IDataGenerationColumn ParentColumn { get; private set; }
        
        public string ParentConstraintName { get; private set; }

        /// <summary>
        /// Sets properties from XElement provided
        /// </summary>
        /// <exception cref="ArgumentException">element.Name</exception>
        /// <exception cref="ArgumentNullException">element</exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Only the local name is compared, so a ForeignKey element in any XML namespace is
            // accepted.
            if (element.Name == null || element.Name.LocalName != ForeignKeyElementName)
            {
                throw new ArgumentException("element.Name");
            }

            // Overwrites Name and ParentConstraintName but does not touch the columns, so calling
            // only this overload keeps whatever columns the instance already had.
            Name                 = element.GetChildAttributeValue(NameAttributeName);
            ParentConstraintName = element.GetChildAttributeValue(ParentConstraintNameAttributeName);
            // The parser assigns OrdinalPosition through the callback rather than returning a
            // value.
            element.ParseChildAttribute(OrdinalPositionAttributeName, XAttributeParsers.Int32(x => OrdinalPosition = x));

            // Stores the six location names that the two-argument overload needs for its lookups.
            _schemaName          = element.GetChildAttributeValue(SchemaNameAttributeName);
            _tableName           = element.GetChildAttributeValue(TableNameAttributeName);
            _columnName          = element.GetChildAttributeValue(ColumnNameAttributeName);
            _parentSchemaName    = element.GetChildAttributeValue(ParentSchemaNameAttributeName);
            _parentTableName     = element.GetChildAttributeValue(ParentTableNameAttributeName);
            _parentColumnName    = element.GetChildAttributeValue(ParentColumnNameAttributeName);
        }

        /// <summary>
        /// Sets properties from element provided along with Child and Parent Columns from Data Source
        /// </summary>
        /// <exception cref="ArgumentNullException">element</exception>
        public void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution)
        {
            // Reads the attributes first, so the private name fields are filled before any lookup
            // below.
            FromXElement(element);

            // With no solution, or a solution with no tables, the key keeps only its names and the
            // columns stay as they were.
            if (dataGenerationSolution == null || dataGenerationSolution.Tables == null)
            {
                return;
            }

            // The child side is looked up only when all three names are non-null. Schema and table
            // match ordinally, ignoring case: schema dbo and table Orders match DBO and ORDERS.
            // The first match wins.
            if (_schemaName != null && _tableName != null && _columnName != null)
            {
                var childTable = dataGenerationSolution.Tables.FirstOrDefault(x => string.Compare(x.SchemaName, _schemaName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.TableName, _tableName, StringComparison.OrdinalIgnoreCase) == 0);
                // If no table matches, ChildColumn is left unchanged. If the table matches but no
                // column does, FirstOrDefault sets ChildColumn to null.
                if (childTable != null)
                {
                    ChildColumn = childTable.Columns.FirstOrDefault(x => string.Compare(x.Name, _columnName, StringComparison.OrdinalIgnoreCase) == 0);
                }
            }

            // The parent side gets the same lookup, whether or not the child side resolved.
            if (_parentSchemaName != null && _parentTableName != null && _parentColumnName != null)
            {
                var parentTable = dataGenerationSolution.Tables.FirstOrDefault(x => string.Compare(x.SchemaName, _parentSchemaName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.TableName, _parentTableName, StringComparison.OrdinalIgnoreCase) == 0);
                if (parentTable != null)
                {
                    ParentColumn  = parentTable.Columns.FirstOrDefault(x => string.Compare(x.Name, _parentColumnName, StringComparison.OrdinalIgnoreCase) == 0);
                }
            }
        }

        /// <summary>
        /// Creates an Xml Element representation of properties from this object
        /// </summary>
        public XElement ToXElement()
        {
            // The location attributes come from the resolved columns and their ParentTable, and
            // any missing link in that chain writes an empty string. For example, a key with a
            // null ChildColumn writes SchemaName, TableName and ColumnName as empty strings. On
            // reload those empty names pass the non-null checks and are looked up like any other
            // names.
            return new XElement
            (
                ForeignKeyElementName,
                Name.ToXAttribute(NameAttributeName),
                OrdinalPosition.ToXAttribute(OrdinalPositionAttributeName),
                ChildColumn == null || ChildColumn.ParentTable == null || ChildColumn.ParentTable.SchemaName == null ? string.Empty.ToXAttribute(SchemaNameAttributeName) : ChildColumn.ParentTable.SchemaName.ToXAttribute(SchemaNameAttributeName),
                ChildColumn == null || ChildColumn.ParentTable == null || ChildColumn.ParentTable.TableName == null ? string.Empty.ToXAttribute(TableNameAttributeName) : ChildColumn.ParentTable.TableName.ToXAttribute(TableNameAttributeName),
                ChildColumn == null || ChildColumn.Name == null ? string.Empty.ToXAttribute(ColumnNameAttributeName) : ChildColumn.Name.ToXAttribute(ColumnNameAttributeName),
                ParentConstraintName.ToXAttribute(ParentConstraintNameAttributeName),
                ParentColumn == null || ParentColumn.ParentTable == null || ParentColumn.ParentTable.SchemaName == null ? string.Empty.ToXAttribute(ParentSchemaNameAttributeName) : ParentColumn.ParentTable.SchemaName.ToXAttribute(ParentSchemaNameAttributeName),
                ParentColumn == null || ParentColumn.ParentTable == null || ParentColumn.ParentTable.TableName == null ? string.Empty.ToXAttribute(ParentTableNameAttributeName) : ParentColumn.ParentTable.TableName.ToXAttribute(ParentTableNameAttributeName),
                ParentColumn == null || ParentColumn.Name == null ? string.Empty.ToXAttribute(ParentColumnNameAttributeName) : ParentColumn.Name.ToXAttribute(ParentColumnNameAttributeName)
            );
        }
    }
}
