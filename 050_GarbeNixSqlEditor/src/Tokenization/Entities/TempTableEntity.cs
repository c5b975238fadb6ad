/*
 * Represents a declared temporary table as a tabular entity, built like the table-variable entity.
 * The constructor copies the columns into a new list, and the overrides give its title, image
 * index and TemporaryTable kind.
 */
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Helper;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    internal class TempTableEntity : TabularEntity
    {
        protected override IList<EntityColumn> ColumnsInternal { get; }

        public TempTableEntity(string name, int lineNumber, TextRange range, IEnumerable<EntityColumn> columns)
            : base(name, lineNumber, range)
        {
            ColumnsInternal = new List<EntityColumn>(columns);
        }

        public override string TypeTitle => "Temporary Table";

        protected override int ImageIndex => SqlImageHelper.GetImageIndex(TokenWordType.TempTable);

        /// <summary>
        /// Unlike the table-variable entity, this entity reports its name as delimited.
        /// </summary>
        protected override bool NameIsDelimited => true;
        public override TabularEntityType EntityType => TabularEntityType.TemporaryTable;
    }
}
