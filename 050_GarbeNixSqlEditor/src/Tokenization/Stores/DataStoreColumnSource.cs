/*
 * Describes one origin of a column: the store it is reached through, the store that first produced
 * it, and the text range of that origin. It can also hold either a schema column or a type
 * description and type name. All fields are readonly. The copy constructor changes only Store and
 * keeps OriginalStore and the rest, so columns passed through several stores still point back to
 * where they began.
 */
using System;
using ActiproSoftware.Text;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    public class DataStoreColumnSource
    {
        private readonly DataStore _store;
        private readonly DataStore _originalStore;
        private readonly TextRange _originalDataSourceRange;
        private readonly SysColumn _columnEntry;
        private readonly string _typeDescription;
        private readonly string _typeName;

        public DataStore Store
        {
            get { return _store; }
        }

        public DataStore OriginalStore
        {
            get { return _originalStore; }
        }

        public TextRange OriginalDataSourceRange
        {
            get { return _originalDataSourceRange; }
        }

        public SysColumn ColumnEntry
        {
            get { return _columnEntry; }
        }

        public string TypeDescription 
        { 
            get 
            { 
                return _typeDescription; 
            }
        }

        public string TypeName
        {
            get
            {
                return _typeName;
            }
        }

        /// <summary>
        /// True when there is no type description. That happens with the range-only constructor, a
        /// typed constructor given null, or a schema column whose description is null.
        /// </summary>
        public bool IsExpression
        {
            get
            {
                return TypeDescription == null;
            }
        }

        /// <summary>
        /// A null schema column throws. The type description is read from that column, and TypeName
        /// stays null.
        /// </summary>
        public DataStoreColumnSource(DataStore store, TextRange originalDataSourceRange, SysColumn columnEntry)
        {
            if (columnEntry == null)
            {
                throw new ArgumentNullException("columnEntry");
            }

            _originalStore = store;
            _store = store;
            _originalDataSourceRange = originalDataSourceRange;
            _columnEntry = columnEntry;
            _typeDescription = columnEntry.DataTypeDescription;
        }

        public DataStoreColumnSource(DataStore store, TextRange originalDataSourceRange, String typeDescription, String typeName)
        {
            _originalStore = store;
            _store = store;
            _originalDataSourceRange = originalDataSourceRange;
            _typeDescription = typeDescription;
            _typeName = typeName;
        }

        public DataStoreColumnSource(DataStore store, TextRange originalDataSourceRange)
        {
            _originalStore = store;
            _store = store;
            _originalDataSourceRange = originalDataSourceRange;
        }

        /// <summary>
        /// Copies every field from originalSource except Store, so OriginalStore keeps the first
        /// producing store.
        /// </summary>
        public DataStoreColumnSource(DataStore store, DataStoreColumnSource originalSource)
        {
            if (originalSource == null)
            {
                throw new ArgumentNullException("originalSource");
            }

            _originalStore = originalSource._originalStore;
            _store = store;
            _originalDataSourceRange = originalSource._originalDataSourceRange;
            _columnEntry = originalSource._columnEntry;
            _typeDescription = originalSource._typeDescription;
            _typeName = originalSource._typeName;
        }

    }
}
