/*
 * Represents a declared table variable as a tabular entity. The constructor copies the given
 * columns into a new list, which the base class exposes through Columns. The overrides give its
 * title, its image index and the TableVariable entity kind.
 */
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Helper;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    internal class TableVariableEntity : TabularEntity
    {
        protected override IList<EntityColumn> ColumnsInternal { get; }

        public TableVariableEntity(string name, int lineNumber, TextRange range, IEnumerable<EntityColumn> columns)
            : base(name, lineNumber, range)
        {
            ColumnsInternal = new List<EntityColumn>(columns);
        }

        public override string TypeTitle => "Table Variable";

        protected override int ImageIndex => SqlImageHelper.GetImageIndex(TokenWordType.TableVariable);
        public override TabularEntityType EntityType => TabularEntityType.TableVariable;
    }
}
