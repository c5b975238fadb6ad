/*
 * Base for entities that carry columns. Subclasses supply ColumnsInternal and an entity kind.
 * Columns caches that list the first time it is read, and GetColumn looks a column up by name.
 */
using ActiproSoftware.Text;
using GarbeNix.Common.Sql;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    public abstract class TabularEntity : EntityDeclaration
    {
        private IList<EntityColumn> _columns;

        protected abstract IList<EntityColumn> ColumnsInternal { get; }
        public abstract TabularEntityType EntityType { get; }

        protected TabularEntity(string name, int lineNumber, TextRange range)
            : base(name, lineNumber, range)
        {
        }

        public EntityColumn GetColumn(string name)
        {
            // Enclosing delimiters are removed first and the comparison ignores case, so [Id]
            // finds a column named id. When no column matches, the result is null.
            string lName = name.RemoveEnclosingDelimiters();
            return Columns.FirstOrDefault(vc => string.Equals(vc.Name, lName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Once cached, later reads return the same list object, even if ColumnsInternal would now
        /// return a different one.
        /// </summary>
        public IList<EntityColumn> Columns => _columns ?? (_columns = ColumnsInternal);

        public override bool HasColumns => true;
    }
}
