/*
 * Base type for names declared inside a SQL script, such as scalar variables and table
 * definitions, that the editor offers in its completion list. Subclasses supply the title, the
 * image index and whether they have columns. This base strips delimiters from the name, records
 * the zero-based line and range, and builds the HTML info tip. It finds the type and column
 * sections by testing itself against ITypedEntity and TabularEntity. InsertableMemberListItem also
 * builds the text inserted after INSERT INTO. Equality and hashing look only at the stored name.
 */
namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    using System;
    using System.Globalization;
    using System.Text;
    using ActiproSoftware.Text;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
    using Garvibex.SchemaEngine.SchemaElements;
    using Common.Sql;
    using IntelliPrompt;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.SchemaHandling;

    public abstract class EntityDeclaration
    {
        public abstract bool HasColumns { get; }
        public abstract string TypeTitle { get; }
        /// <summary>
        /// Used both for the member list icon and for the image embedded at the start of the info
        /// tip.
        /// </summary>
        protected abstract int ImageIndex { get; }

        public string Name
        {
            get;
            private set;
        }

        public int LineNumber
        {
            get;
            private set;
        }

        public TextRange Range
        {
            get;
            private set;
        }

        public bool Used
        {
            get;
            set;
        }

        protected EntityDeclaration(string name, int lineNumber, TextRange range)
        {
            // The name is kept after RemoveEnclosingDelimiters, so Equals, GetHashCode and the
            // member list all work on that form. NameIsDelimited lets a subclass put delimiters
            // back for display.
            Name = name.RemoveEnclosingDelimiters();
            LineNumber = lineNumber;
            Range = range;
        }

        /// <summary>
        /// Builds the schema-qualified name shown for a resolved type, with each part passed
        /// through DelimitSqlIdentifier. The schema is left out when it is "sys", compared
        /// case-insensitively. So a built-in type shows as the bare type name, while a user type in
        /// schema dbo shows as dbo, a dot, then the type name.
        /// </summary>
        protected static string GetNaturalTypeName(SysEntry typeEntry)
        {
            if (typeEntry == null)
            {
                throw new ArgumentNullException("typeEntry");
            }

            StringBuilder sb = new StringBuilder(64);
            string schemaName = typeEntry.ObjectSchemaName;
            if (!string.Equals(schemaName, "sys", StringComparison.OrdinalIgnoreCase))
            {
                sb.Append(schemaName.DelimitSqlIdentifier());
                sb.Append(".");
            }
            sb.Append(typeEntry.ObjectName.DelimitSqlIdentifier());
            return sb.ToString();
        }

        /// <summary>
        /// When a subclass returns true, the info tip and insert text show the name re-delimited
        /// instead of as stored.
        /// </summary>
        protected virtual bool NameIsDelimited
        {
            get { return false; }
        }

        /// <summary>
        /// A new item is built on every read, with InfoTip as its description.
        /// </summary>
        public IntelliPromptMemberListItem MemberListItem
        {
            get
            {
                return new IntelliPromptMemberListItem(Name, ImageIndex, InfoTip, true);
            }
        }

        public string InfoTip
        {
            get
            {
                StringBuilder description = new StringBuilder(64);
                description.Append(IntelliPromptCache.Image(ImageIndex)).Append(" ");
                description.Append(IntelliPromptCache.Heading(TypeTitle));
                description.Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                description.Append(HtmlContentProvider.Escape(NameIsDelimited ? Name.DelimitSqlIdentifier() : Name));

                // Typed entities get a Type section. It uses the natural schema-qualified name
                // when Type was resolved, and otherwise the raw type text from the script.
                ITypedEntity typedEntity = this as ITypedEntity;
                if (typedEntity != null)
                {
                    ITypedEntity variableEntity = typedEntity;

                    description.Append("<br/><br/>");
                    description.Append(IntelliPromptCache.Heading("Type:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    description.Append(IntelliPromptCache.TypeDescription(variableEntity.Type != null ? GetNaturalTypeName(variableEntity.Type) : variableEntity.TypeName));
                }

                // Tabular entities list each column as its delimited name followed by its type
                // text.
                TabularEntity tabularEntity = this as TabularEntity;
                if (tabularEntity != null)
                {
                    TabularEntity _tabularEntity = tabularEntity;
                    description.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Columns:", false));

                    foreach (var column in _tabularEntity.Columns)
                    {
                        description.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(column.Name.DelimitSqlIdentifier()).Append(" ").Append(IntelliPromptCache.TypeDescription(column.TypeName));
                    }
                }

                description.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Declared:", false));
                int oneBasedLineNumber = LineNumber + 1;
                description.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append("Line ").Append(oneBasedLineNumber.ToString(CultureInfo.CurrentCulture));
                return description.ToString();
            }
        }

        // Return insertable member list item. This is being used only by "insert into" clause. 
        public IntelliPromptMemberListItem InsertableMemberListItem(bool keepIdentity)
        {
            // Only tabular entities can be insert targets. Every other entity yields null.
            TabularEntity tabularEntity = this as TabularEntity;
            if (tabularEntity != null)
            {
                TabularEntity _tabularEntity = tabularEntity;

                #region Info tip
                // Builds the same header and Type section as InfoTip. The Columns section is added
                // inside the loop below, together with the insert text.
                StringBuilder description = new StringBuilder(64);
                description.Append(IntelliPromptCache.Image(ImageIndex)).Append(" ");
                description.Append(IntelliPromptCache.Heading(TypeTitle));
                description.Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                description.Append(HtmlContentProvider.Escape(NameIsDelimited ? Name.DelimitSqlIdentifier() : Name));

                ITypedEntity typedEntity = this as ITypedEntity;
                if (typedEntity != null)
                {
                    ITypedEntity variableEntity = typedEntity;

                    description.Append("<br/><br/>");
                    description.Append(IntelliPromptCache.Heading("Type:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    description.Append(IntelliPromptCache.TypeDescription(variableEntity.Type != null ? GetNaturalTypeName(variableEntity.Type) : variableEntity.TypeName));
                }
                #endregion

                #region Insert text
                // Despite its name, sbNameForInfoTip becomes the inserted text: the escaped entity
                // name followed by either a column list or DEFAULT VALUES.
                StringBuilder sbNameForInfoTip = new StringBuilder(128);
                StringBuilder sbColumnNamesForinsert = new StringBuilder(128);

                sbNameForInfoTip.Append(HtmlContentProvider.Escape(NameIsDelimited ? Name.DelimitSqlIdentifier() : Name));

                description.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Columns:", false));
                int counter = 0;
                foreach (var column in _tabularEntity.Columns)
                {
                    description.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(column.Name.DelimitSqlIdentifier()).Append(" ").Append(IntelliPromptCache.TypeDescription(column.TypeName));

                    // Columns are classified only by their type text. Any "IDENTITY" marks an
                    // identity column, and " AS " marks a computed one. Computed columns are
                    // always left out, and identity columns are left out unless keepIdentity is
                    // true.
                    bool hasIdentity = column.TypeName.IndexOf("IDENTITY", StringComparison.OrdinalIgnoreCase) != -1;
                    bool isComputed = column.TypeName.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase) != -1;

                    if (keepIdentity || !hasIdentity)
                    {
                        if (!isComputed)
                        {
                            sbColumnNamesForinsert.Append(column.Name.DelimitSqlIdentifier());
                            sbColumnNamesForinsert.Append(", ");
                            counter++;
                        }
                    }
                }

                // Example: for #t with columns Id typed "int IDENTITY (1, 1)" and Name typed
                // "varchar (10)", and keepIdentity false, only Name is counted. The text becomes
                // #t, " (", the delimited Name, ")" and a line break. The Length cut removes the
                // trailing ", " left by the last appended column.
                if (counter > 0)
                {
                    sbNameForInfoTip.Append(" (");
                    sbColumnNamesForinsert.Length -= 2;
                    sbNameForInfoTip.Append(sbColumnNamesForinsert);
                    sbNameForInfoTip.AppendLine(")");
                }
                else
                {
                    // When no column qualifies, the insert uses the DEFAULT VALUES form.
                    sbNameForInfoTip.AppendLine(" DEFAULT VALUES");
                }
                #endregion

                // The display text is the plain name. The description and the built insert text
                // are passed separately.
                return new IntelliPromptMemberListItem(Name, ImageIndex, description.ToString(), sbNameForInfoTip.ToString(), string.Empty);
            }

            return null;
        }

        /// <summary>
        /// Hash code
        /// </summary>
        /// <returns>Hash code</returns>
        public override int GetHashCode()
        {
            // Hashing matches Equals. Both use the stored name with ordinal, case-sensitive
            // comparison. Any two EntityDeclaration instances with the same name are equal,
            // whatever their subclass.
            return Name.GetHashCode();
        }

        /// <summary>
        /// Is this object equal to supplied parameter
        /// </summary>
        public override bool Equals(object obj)
        {
            EntityDeclaration entityDeclaration = obj as EntityDeclaration;
            if (entityDeclaration == null)
            {
                return false;
            }

            return Name == entityDeclaration.Name;
        }
    }
}
