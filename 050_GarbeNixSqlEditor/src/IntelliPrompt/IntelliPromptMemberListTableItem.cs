using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.IntelliPrompt
{
    /// <summary>
    /// The cache of a tabular object (table, external table, table-valued function) that also
    /// holds the member list items of its columns, in their plain, alias-dot and alias-equals forms.
    /// </summary>
    public class IntelliPromptMemberListTableItem : IntelliPromptCache
    {
        public IntelliPromptMemberListTableItem(SysEntry entry, QualificationOptions qualificationSettings, CodeCompletionOptions completionOptions, IContainerResolver resolver)
            : base(entry, qualificationSettings, completionOptions, resolver)
        {
            var tabular = entry as ITabularObject;
            ChildItems = tabular == null
                ? null
                : tabular.Columns.Select(c => new IntelliPromptMemberListColumnItem(entry, c, completionOptions.OnlyDelimitWhenNecessary)).ToList();
        }

        /// <summary>The column items; null for an entry without columns.</summary>
        public IList<IntelliPromptMemberListColumnItem> ChildItems { get; private set; }

        /// <summary>The cache for an entry: a view or tabular item for entries with columns, else a plain cache.</summary>
        internal static IntelliPromptCache Create(SysEntry entry, QualificationOptions qualificationSettings, CodeCompletionOptions completionOptions, IContainerResolver resolver)
        {
            if (entry is SysView)
                return new IntelliPromptMemberListViewItem(entry, qualificationSettings, completionOptions, resolver);
            if (entry is ITabularObject)
                return new IntelliPromptMemberListTableItem(entry, qualificationSettings, completionOptions, resolver);
            return new IntelliPromptCache(entry, qualificationSettings, completionOptions, resolver);
        }
    }

    /// <summary>The cache of a view with its column items.</summary>
    public class IntelliPromptMemberListViewItem : IntelliPromptMemberListTableItem
    {
        public IntelliPromptMemberListViewItem(SysEntry entry, QualificationOptions qualificationSettings, CodeCompletionOptions completionOptions, IContainerResolver resolver)
            : base(entry, qualificationSettings, completionOptions, resolver)
        {
        }
    }

    /// <summary>
    /// The member list items of one column: the plain form inserts "object.column" (or the bare
    /// column when not qualified), the alias-dot form the column alone (after "alias."), and the
    /// alias-equals form "column = " (as in SET or "name = column" lists).
    /// </summary>
    public class IntelliPromptMemberListColumnItem
    {
        public IntelliPromptMemberListColumnItem(SysEntry owner, SysColumn column, bool onlyDelimitWhenNecessary)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(column.ObjectSubClass);
            string name = column.ObjectName.DelimitSqlIdentifier(onlyDelimitWhenNecessary);
            string qualified = owner.ObjectName.DelimitSqlIdentifier(onlyDelimitWhenNecessary) + "." + name;

            MemberListItem = new IntelliPromptMemberListItem(column.ObjectName, imageIndex, null, qualified);
            NonQualifiedMemberListItem = new IntelliPromptMemberListItem(column.ObjectName, imageIndex, null, name);
            DotMemberListItem = new IntelliPromptMemberListItem(column.ObjectName, imageIndex, null, name);
            NonQualifiedDotMemberListItem = DotMemberListItem;
            EqualsMemberListItem = new IntelliPromptMemberListItem(column.ObjectName, imageIndex, null, qualified + " = ");
            NonQualifiedEqualsMemberListItem = new IntelliPromptMemberListItem(column.ObjectName, imageIndex, null, name + " = ");
        }

        public IntelliPromptMemberListItem MemberListItem { get; private set; }
        public IntelliPromptMemberListItem NonQualifiedMemberListItem { get; private set; }
        public IntelliPromptMemberListItem DotMemberListItem { get; private set; }
        public IntelliPromptMemberListItem NonQualifiedDotMemberListItem { get; private set; }
        public IntelliPromptMemberListItem EqualsMemberListItem { get; private set; }
        public IntelliPromptMemberListItem NonQualifiedEqualsMemberListItem { get; private set; }
    }
}
