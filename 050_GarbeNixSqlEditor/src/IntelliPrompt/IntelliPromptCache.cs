using System;
using System.Globalization;
using System.Linq;
using System.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using ActiproSoftware.Windows.Media;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.IntelliPrompt
{
	/// <summary>
	/// Cache for IntelliPrompt HTML strings
	/// </summary>
	public class IntelliPromptCache
	{
		/// <summary>
		/// Provides a constant for line break.
		/// </summary>
		public const string LineBreak = "<br/>";

		/// <summary>
		/// Provides a constant for multiple line breaks.
		/// </summary>
		public const string DoubleLineBreak = "<br/><br/>";

		/// <summary>
		/// Indentation provided via " " &amp;#160; elements.
		/// </summary>
		public const string Indent = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

		#region Properties

		/// <summary>
		/// The member list item cached.
		/// </summary>
		public IntelliPromptMemberListItem MemberListItem { get; private set; }

		/// <summary>
		/// The member list item cached.
		/// </summary>
		public IntelliPromptMemberListItem NonQualifiedMemberListItem { get; private set; }

		/// <summary>
		/// The quick info of tip cached.
		/// </summary>
		public string QuickInfoTip { get; private set; }

		/// <summary>
		/// The quick info of title cached.
		/// </summary>
		public string QuickInfoTitle { get; private set; }
		#endregion

		/// <summary>
		/// Written as a side effect by _workOutQualifiedName and, for built-in entries, overwritten
		/// by _getTitle, so the constructor must call them in that order before reading it.
		/// </summary>
		private string _fullyQualifiedName = string.Empty;

		#region Public Methods

		/// <summary>
		/// Initialises an instance of the <see cref="IntelliPromptCache"/> class.
		/// </summary>
		/// <param name="baseEntry">The base entry.</param>
		/// <param name="qualificationSettings">The qualification options.</param>
		/// <param name="completionOptions">The completion options.</param>
		/// <param name="resolver">The <see cref="IContainerResolver"/> required for resolution.</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.SqlEditor.IntelliPrompt.IntelliPromptMemberListItem.#ctor(System.String,System.Int32,System.String,System.String,System.String,System.Object,System.Boolean)", Justification = "Additions not localizable")]
		public IntelliPromptCache(SysEntry baseEntry, QualificationOptions qualificationSettings, CodeCompletionOptions completionOptions, IContainerResolver resolver)
		{
			if (!ReferenceEquals(baseEntry, null))
			{
				if (!ReferenceEquals(qualificationSettings, null))
				{
					if (!ReferenceEquals(completionOptions, null))
					{
						StringBuilder cacheOfHtml = new StringBuilder(128);
						string qualifyingPrefix = string.Empty;


						// Determine how the fully qualified name needs to be massaged.  We need to re-write the name according to our options,
						// appending the entry name plus any qualification prefix specified.  We also need to add any remarks on object sub-class
						SysEntry entry = baseEntry.GetResolvedSysEntry(resolver, completionOptions.UseSynonymResolution);
						// Must run before _getTitle because _getTitle may overwrite
						// _fullyQualifiedName for built-in entries; swapping the two calls would
						// let server and database qualifiers reach built-in names. This call also
						// leaves the builder empty, so the title HTML starts at position zero.
						IAssemblyMethod assemblyMethod = _workOutQualifiedName(qualificationSettings, cacheOfHtml, ref qualifyingPrefix, entry, completionOptions.OnlyDelimitWhenNecessary);
						int imageIndex = SqlImageHelper.GetImageIndex(entry.ObjectSubClass);
						string title = _getTitle(entry, completionOptions.OnlyDelimitWhenNecessary);


						// Define the title with image and remarks for the sub-class
						cacheOfHtml.Append(Image(imageIndex)).Append(" ").Append(Heading(title)).Append(Indent);
						// The flag is applied the other way round from GetVirtualEntryTooltip:
						// here the name is reconstituted only when delimiting on demand.
						cacheOfHtml.Append(completionOptions.OnlyDelimitWhenNecessary
							? HtmlContentProvider.Escape(_fullyQualifiedName.ReconstituteSqlIdentifier())
							: HtmlContentProvider.Escape(_fullyQualifiedName));
						QuickInfoTitle = cacheOfHtml.ToString();


						// Resolved Object ---------------------------
						if (entry is IResolvedObject resolvedObject)
							_appendResolvedObjectInfo(cacheOfHtml, resolvedObject);


						// Programmable Object -----------------
						if (entry is IProgrammableObject programmableObject)
							_appendProgrammableObjectInfo(cacheOfHtml, programmableObject);


						// Tabluar Object ------------------
						if (entry is ITabularObject tabularObject)
							_appendTabularObjectInfo(cacheOfHtml, tabularObject);

						
						// SysColumn ---------------
						if (entry is SysColumn sysColumnEntry)
							_appendSysColumnInfo(cacheOfHtml, sysColumnEntry);


						// CLR Info ----------------
						if (completionOptions.UseClrMemberReflection)
						{
							// Not null only when the resolved entry is itself an assembly method,
							// as returned by _workOutQualifiedName.
							if (assemblyMethod != null)
								_appendAssemblyMethodInfo(cacheOfHtml, assemblyMethod);


							if (entry is IAssemblyProperty assemblyProperty)
								_appendAssemblyPropertyInfo(cacheOfHtml, assemblyProperty);

							
							if (entry is IAssemblyMethodContainer assemblyMethodContainer)
								_appendAssemblyMethodContainerMethods(cacheOfHtml, assemblyMethodContainer);
							
							
							if (entry is IAssemblyPropertyContainer assemblyPropertyContainer)
								_appendAssemblyPropertyContainerProperties(cacheOfHtml, assemblyPropertyContainer);
						}


						// IIndexObject -----------------------------
						if (entry is IIndexObject indexObject)
							_appendIIndexObjectInfo(cacheOfHtml, qualifyingPrefix, indexObject);
						// SysDefinableConstraint --------------------
						else if (entry is SysDefinableConstraint)
							_appendDefinableConstraintInfo(cacheOfHtml, entry, qualifyingPrefix);
						// SysForeignKeyConstraint -------------
						else if (entry is SysForeignKeyConstraint foreignKeyConstraint)
							_appendForeignKeyConstraintInfo(cacheOfHtml, qualifyingPrefix, foreignKeyConstraint);
						// SysTableChildObject ------------------
						else if (entry is SysTableChildObject)
							_appendTableChildObjectInfo(cacheOfHtml, entry, qualifyingPrefix);
						// Synonym ---------------
						else if (entry is SysSynonym synonymEntry)
							_appendSynonymInfo(cacheOfHtml, synonymEntry);


						// Commit the tip
						string tip = cacheOfHtml.ToString();


						// Set our dynamic values
						QuickInfoTip = tip;


						// Set the member list item, adjusting display name if required (and dependent on member type)
						string displayTitle = entry.ObjectName;
						if (qualificationSettings.QualifyDatabase || qualificationSettings.QualifyServer)
						{
							// A prefix of one character or less carries no qualifier; otherwise
							// the trailing dot is cut off, so "Srv.Db." becomes the display
							// "Orders (Srv.Db)" for an object named Orders.
							if (qualifyingPrefix.Length > 1)
							{
								displayTitle += " (" + qualifyingPrefix.Substring(0, qualifyingPrefix.Length - 1) + ")";
							}
						}
						// Collations are inserted by their plain object name, never by the
						// qualified form.
						if (!(entry is SysCollation))
						{
							MemberListItem = new IntelliPromptMemberListItem(displayTitle, imageIndex, QuickInfoTip, _fullyQualifiedName, string.Empty, entry);
							string fullyQualifiedNameNonQualifed = entry.ObjectName.DelimitSqlIdentifier(completionOptions.OnlyDelimitWhenNecessary);
							// When qualification adds nothing the two items are the same instance,
							// so code comparing them by reference sees one item.
							NonQualifiedMemberListItem = string.Equals(_fullyQualifiedName, fullyQualifiedNameNonQualifed) ? MemberListItem : new IntelliPromptMemberListItem(displayTitle, imageIndex, QuickInfoTip, fullyQualifiedNameNonQualifed, string.Empty, entry);
						}
						else
						{
							MemberListItem = new IntelliPromptMemberListItem(displayTitle, imageIndex, QuickInfoTip, entry.ObjectName, string.Empty, entry);
							NonQualifiedMemberListItem = MemberListItem;
						}

						MemberListItem.Tag = entry;
						NonQualifiedMemberListItem.Tag = entry;



					}
					else
					{
						// nameof never yields null, so the first branch is always taken.
						throw new ArgumentNullException(!ReferenceEquals(nameof(completionOptions), null) ? nameof(completionOptions) : "completionOptions");
					}
				}
				else
				{
					throw new ArgumentNullException(!ReferenceEquals(nameof(qualificationSettings), null) ? nameof(qualificationSettings) : "qualificationSettings");
				}
			}
			else
			{
				throw new ArgumentNullException(!ReferenceEquals(nameof(baseEntry), null) ? nameof(baseEntry) : "baseEntry");
			}
		}

		#region GetVirtualEntryTooltip

		/// <summary>
		/// Gets the virtual entry tooltip.
		/// </summary>
		/// <param name="virtualTableName">Name of the virtual table.</param>
		/// <param name="entry">The entry.</param>
		/// <param name="onlyDelimitWhenNecessary">Determines if only delimit when necessary.</param>
		/// <returns>The virtual tool tip text.</returns>
		public static string GetVirtualEntryTooltip(string virtualTableName, SysEntry entry, bool onlyDelimitWhenNecessary)
		{
			if (entry == null)
				throw new ArgumentNullException(nameof(entry));

			StringBuilder cacheOfHtml = new StringBuilder(128);
			int imageIndex = SqlImageHelper.GetImageIndex(entry.ObjectSubClass);


			// Define the title with image and remarks for the sub-class
			cacheOfHtml.Append(Image(imageIndex)).Append(" ").Append(Heading("Virtual Table")).Append(Indent);
			// Opposite pairing of flag and reconstitution to the constructor; the virtual table
			// name arrives already formatted by the caller.
			cacheOfHtml.Append(onlyDelimitWhenNecessary
				? HtmlContentProvider.Escape(virtualTableName)
				: HtmlContentProvider.Escape(virtualTableName.ReconstituteSqlIdentifier()));


			if (entry is ITabularObject tabularObject)
				_appendTabularObjectInfo(cacheOfHtml, tabularObject);


			return cacheOfHtml.ToString();
		}
		#endregion
		#endregion

		#region Private Methods

		/// <summary>
		/// Besides choosing the heading noun, this replaces _fullyQualifiedName for built-in
		/// functions and types with the bare delimited object name, dropping any server or database
		/// prefix worked out just before. It must therefore run after _workOutQualifiedName.
		/// </summary>
		private string _getTitle(SysEntry entry, bool onlyDelimitWhenNecessary)
		{
			string title = entry.ObjectSubClass.GetNoun();


			// Comparable entries handle title and non-qualified names differently
			if (entry.IsComparable)
				return title;


			switch (entry.ObjectSubClass)
			{
				case DatabaseObjectSubClass.BuiltInScalar:
				case DatabaseObjectSubClass.BuiltInTableValued:
					title = "Built In " + title;
					_fullyQualifiedName = entry.ObjectName.DelimitSqlIdentifier(onlyDelimitWhenNecessary);
					break;

				case DatabaseObjectSubClass.BuiltInType:
					title = "Built In Type";
					_fullyQualifiedName = entry.ObjectName.DelimitSqlIdentifier(onlyDelimitWhenNecessary);
					break;

				case DatabaseObjectSubClass.BuiltInAssemblyType:
					title = "Built In Assembly Type";
					_fullyQualifiedName = entry.ObjectName.DelimitSqlIdentifier(onlyDelimitWhenNecessary);
					break;

				case DatabaseObjectSubClass.SystemTable:
				case DatabaseObjectSubClass.SystemView:
				case DatabaseObjectSubClass.SystemScalar:
				case DatabaseObjectSubClass.SystemTableValued:
				case DatabaseObjectSubClass.SystemStoredProcedure:
					title = "System " + title;
					break;
			}

			return title;
		}

		private IAssemblyMethod _workOutQualifiedName(QualificationOptions qualificationSettings, StringBuilder sb, ref string qualifyingPrefix, SysEntry entry, bool onlyDelimitWhenNecessary)
		{
			IAssemblyMethod assemblyMethod = entry as IAssemblyMethod;
			SysAssemblyClass sac = entry as SysAssemblyClass;
			if (assemblyMethod == null && sac == null)
			{
				// Columns, parameters and table child objects are never given server or database
				// qualifiers in their names; their prefix stays empty, so their parent-object
				// lines show no prefix either.
				if (!(entry is SysColumn) && !(entry is SysParameter) && !(entry is SysTableChildObject))
				{
					// A linked server is itself the server level, so the server name is not
					// prefixed onto it.
					if (qualificationSettings.QualifyServer && !(entry is SysLinkedServer))
						sb.Append(qualificationSettings.ServerName.DelimitSqlIdentifier(onlyDelimitWhenNecessary)).Append(".");


					// A database entry is itself the database level, so the database name is not
					// prefixed onto it.
					if (qualificationSettings.QualifyDatabase && !(entry is SysDatabaseEntry))
						sb.Append(qualificationSettings.DatabaseName.DelimitSqlIdentifier(onlyDelimitWhenNecessary)).Append(".");
				}


				// The prefix is captured before the object name is appended, so it holds only the
				// server and database parts, each followed by a dot, for example "Srv.Db." or an
				// empty string.
				qualifyingPrefix = sb.ToString();
				sb.Append(onlyDelimitWhenNecessary ? entry.PlainObjectQualifiedName : entry.ObjectQualifiedName);
				_fullyQualifiedName = sb.ToString();
				// Clears the builder so the caller can reuse it for the tooltip HTML; without this
				// the qualified name would prefix the title.
				sb.Length = 0;
			}
			else if (assemblyMethod != null)
				_fullyQualifiedName = assemblyMethod.QualifiedParentName + "." + entry.ObjectName.DelimitSqlIdentifier();
			else
				_fullyQualifiedName = sac.Assembly.Name.DelimitSqlIdentifier() + "." + sac.Name.DelimitSqlIdentifier();


			return assemblyMethod;
		}

		private static void _appendResolvedObjectInfo(StringBuilder sb, IResolvedObject iro)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Base Object:", false));
			sb.Append(LineBreak).Append(Indent);
			sb.Append(HtmlContentProvider.Escape(iro.BaseObjectName.ReconstituteSqlIdentifier()));
		}

		private static void _appendSysColumnInfo(StringBuilder sb, SysColumn scX)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Type:", false));
			sb.Append(LineBreak).Append(Indent).Append(TypeDescription(scX.DataTypeDescription));
		}

		private static void _appendTabularObjectInfo(StringBuilder sb, ITabularObject ito)
		{
			if (ito.Columns.Any())
			{
				sb.Append(DoubleLineBreak).Append(Heading("Columns:", false));
				foreach (SysColumn col in ito.Columns)
				{
					sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(col.Name.DelimitSqlIdentifier())).Append(" ").Append(TypeDescription(col.DataTypeDescription));
				}
			}
		}

		private static void _appendProgrammableObjectInfo(StringBuilder sb, IProgrammableObject ipo)
		{
			var parameters = ipo.Parameters.ToList();
			if (parameters.Count > 0)
			{
				// A parameter with ID 0 is treated as the return value; it is shown under Returns
				// and left out of the parameter list, which requires it to be first.
				if (parameters[0].ParameterID == 0)
				{
					sb.Append(DoubleLineBreak).Append(Heading("Returns:", false));
					sb.Append(LineBreak).Append(Indent).Append(TypeDescription(parameters[0].DataTypeDescriptionForReturn));
				}

				sb.Append(DoubleLineBreak).Append(Heading("Parameters:", false));
				bool haveParams = false;
				foreach (SysParameter param in parameters)
				{
					if (param.ParameterID > 0)
					{
						sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(param.Name)).Append(" ").Append(TypeDescription(param.DataTypeDescription));
						haveParams = true;
					}
				}
				// Reached when the only parameter is the return value, so the heading is still
				// followed by a line.
				if (!haveParams)
				{
					sb.Append(LineBreak).Append(Indent).Append("None");
				}
			}
		}

		private static void _appendAssemblyMethodInfo(StringBuilder sb, IAssemblyMethod assemblyMethod)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Returns:", false));
			sb.Append(LineBreak).Append(Indent).Append(TypeDescription(assemblyMethod.ReturnParameter == null ? "void" : assemblyMethod.ReturnParameter.TypeName));

			// Parameters.Count above zero means the loop always runs, so the None line is never
			// written here.
			if (assemblyMethod.Parameters.Count > 0)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Parameters:", false));
				bool haveParams = false;
				foreach (SysAssemblyMethodParameter param in assemblyMethod.Parameters)
				{
					haveParams = true;
					// Parameter names are appended without HTML escaping, unlike the method
					// listing in _appendAssemblyMethodContainerMethods.
					sb.Append(LineBreak).Append(Indent).Append(param.Name).Append(" ").Append(TypeDescription(param.TypeName));
				}
				if (!haveParams)
				{
					sb.Append(LineBreak).Append(Indent).Append("None");
				}
			}
		}

		private static void _appendAssemblyPropertyInfo(StringBuilder sb, IAssemblyProperty assemblyProperty)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Type:", false));
			sb.Append(LineBreak).Append(Indent).Append(TypeDescription(assemblyProperty.TypeName));

			sb.Append(DoubleLineBreak).Append(Heading("Accessibility:", false));
			sb.Append(LineBreak).Append(Indent);
			if (assemblyProperty.CanRead)
				sb.Append(assemblyProperty.CanWrite ? TypeDescription("get; set;") : TypeDescription("get;"));
			else if (assemblyProperty.CanWrite)
				sb.Append(TypeDescription("set;"));
			else
				sb.Append(InvalidTypeDescription("none;"));
		}

		private static void _appendSynonymInfo(StringBuilder sb, IResolvableObject ss)
		{
			// Reached only when synonym resolution left a SysSynonym, so the entry is flagged as
			// unresolved.
			sb.Append(DoubleLineBreak).Append(FailureHeading("Unresolved Synonym", false));
			sb.Append(DoubleLineBreak).Append(Heading("Base Object:", false));
			sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(ss.BaseObjectName.ReconstituteSqlIdentifier()));
		}

		private static void _appendTableChildObjectInfo(StringBuilder sb, SysEntry entry, string qualifyingPrefix)
		{
			SysEntry tableEntry = entry.ParentObject;


			// Include parent object name (if not null)
			if (tableEntry != null)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Parent Object:", false));
				// The parent name is given the constructor's prefix, which is empty for table
				// child objects, so only the name qualified by the entry itself appears.
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(qualifyingPrefix)).Append(HtmlContentProvider.Escape(tableEntry.ObjectQualifiedName));
			}
		}

		private static void _appendForeignKeyConstraintInfo(StringBuilder sb, string qualifyingPrefix, SysForeignKeyConstraint sfkc)
		{
			// The cast is needed to reach ParentObject and Container, which the constraint type
			// exposes only through SysEntry.
			SysEntry tableEntry = ((SysEntry)sfkc).ParentObject;


			// Include parent object name (if not null)
			if (tableEntry != null)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Parent Object:", false));
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(qualifyingPrefix)).Append(HtmlContentProvider.Escape(tableEntry.ObjectQualifiedName));
			}


			// Include referenced object name (if not null)
			tableEntry = ((SysEntry)sfkc).Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, sfkc.ReferencedObjectID);
			if (tableEntry != null)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Referenced Object:", false));
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(qualifyingPrefix)).Append(HtmlContentProvider.Escape(tableEntry.ObjectQualifiedName));
			}
		}

		private static void _appendDefinableConstraintInfo(StringBuilder sb, SysEntry entry, string qualifyingPrefix)
		{
			SysEntry tableEntry = entry.ParentObject;


			// Include parent object name (if not null)
			if (tableEntry != null)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Parent Object:", false));
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(qualifyingPrefix)).Append(HtmlContentProvider.Escape(tableEntry.ObjectQualifiedName));
			}


			// Include definition which is not null (if applicable)
			if (entry is SysDefinableConstraint sdc)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Definition:", false));
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(sdc.Definition.RemoveEqualisedBrackets()));
			}
		}

		private static void _appendIIndexObjectInfo(StringBuilder sb, string qualifyingPrefix, IIndexObject iio)
		{
			SysEntry entry = iio.ParentObject;


			// Include parent object name (if not null)
			if (entry != null)
			{
				sb.Append(DoubleLineBreak).Append(Heading("Parent Object:", false));
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(qualifyingPrefix)).Append(HtmlContentProvider.Escape(entry.ObjectQualifiedName));
			}


			// Include a list of columns (which is not null)
			sb.Append(DoubleLineBreak).Append(Heading("Columns:", false));
			foreach (SysColumn sysColumn in iio.IndexedObjectColumns)
			{
				// The type text is escaped here and then escaped again inside TypeDescription, so
				// characters such as & show as entity text.
				sb.Append(LineBreak).Append(Indent).Append(HtmlContentProvider.Escape(sysColumn.Name.DelimitSqlIdentifier())).Append(" ").Append(TypeDescription(HtmlContentProvider.Escape(sysColumn.DataTypeDescription)));
			}
		}

		private static void _appendAssemblyPropertyContainerProperties(StringBuilder sb, IAssemblyPropertyContainer iapc)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Properties:", false));
			foreach (IAssemblyProperty assemblyProperty in iapc.Properties)
			{
				string valueTypeName = assemblyProperty.IsStatic ? "static " + assemblyProperty.TypeName : assemblyProperty.TypeName;
				sb.Append(LineBreak).Append(Indent).Append(TypeDescription(valueTypeName)).Append(" ").Append(HtmlContentProvider.Escape(assemblyProperty.Name));
			}
		}

		private static void _appendAssemblyMethodContainerMethods(StringBuilder sb, IAssemblyMethodContainer iamc)
		{
			sb.Append(DoubleLineBreak).Append(Heading("Methods:", false));
			foreach (IAssemblyMethod assemblyMethod in iamc.Methods)
			{
				string returnTypeName = assemblyMethod.ReturnParameter == null ? "void" : assemblyMethod.ReturnParameter.TypeName;
				if (assemblyMethod.IsStatic)
					returnTypeName = "static " + returnTypeName;
				sb.Append(LineBreak).Append(Indent).Append(TypeDescription(returnTypeName)).Append(" ").Append(HtmlContentProvider.Escape(assemblyMethod.Name)).Append("(");
				bool first = true;
				foreach (SysAssemblyMethodParameter sysAssemblyMethodParameter in assemblyMethod.Parameters)
				{
					if (first)
					{
						first = false;
					}
					else
					{
						sb.Append(", ");
					}
					sb.Append(TypeDescription(sysAssemblyMethodParameter.TypeName)).Append(" ").Append(HtmlContentProvider.Escape(sysAssemblyMethodParameter.Name));
				}
				sb.Append(")");
			}
		}
		#endregion

		#region Public [static] Methods

		#region GetIntelliPromptMemberListItemForClrMember

		/// <summary>
		/// Gets the <see cref="IntelliPromptMemberListItem"/> for a clr member.
		/// </summary>
		/// <param name="member">The member.</param>
		/// <param name="onlyDelimitWhenNecessary">Determines if only delimit when necessary.</param>
		/// <returns>The member list item.</returns>
		public static IntelliPromptMemberListItem GetIntelliPromptMemberListItemForClrMember(ClrMemberSysEntry member, bool onlyDelimitWhenNecessary)
		{
			switch (member)
			{
				case SysAssemblyTypeMethod assemblyTypeMethod:
					// A lone CLR member is always shown as having one overload, so its full
					// signature appears.
					return GetIntelliPromptMemberListItemForAssemblyTypeMethod(assemblyTypeMethod, 1, onlyDelimitWhenNecessary);
				case SysAssemblyTypeProperty assemblyTypeProperty:
					return GetIntelliPromptMemberListItemForAssemblyTypeProperty(assemblyTypeProperty, onlyDelimitWhenNecessary);
				default:
					return null;
			}
		}
		#endregion

		#region GetIntelliPromptMemberListItemForAssemblyTypeMethod

		/// <summary>
		/// Gets the <see cref="IntelliPromptMemberListItem"/> for assembl method.
		/// </summary>
		/// <param name="assemblyTypeMethod">The <see cref="SysAssemblyTypeMethod"/> assembly entry.</param>
		/// <param name="overloadCount">The number of overloads.</param>
		/// <param name="onlyDelimitWhenNecessary">Determines if only delimit when necessary.</param>
		/// <returns>The <see cref="IntelliPromptMemberListItem"/> a cached member item.</returns>
		public static IntelliPromptMemberListItem GetIntelliPromptMemberListItemForAssemblyTypeMethod(SysAssemblyTypeMethod assemblyTypeMethod, int overloadCount, bool onlyDelimitWhenNecessary)
		{
			if (assemblyTypeMethod == null) return null;
			StringBuilder tip = new StringBuilder(64);
			int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.ClrMethod);
			

			// Construct the tip
			tip.Append(Image(imageIndex)).Append(" ").Append(Heading("Assembly Type Method"));
			tip.Append(Indent);
			tip.Append(HtmlContentProvider.Escape(assemblyTypeMethod.Name));

			// A single overload shows its signature; any other count, including zero, shows only
			// the number of overloads.
			if (overloadCount == 1)
			{
				tip.Append(DoubleLineBreak).Append(Heading("Returns:", false));
				tip.Append(LineBreak).Append(Indent);
				tip.Append(TypeDescription(assemblyTypeMethod.ReturnParameter == null ? "void" : assemblyTypeMethod.ReturnParameter.TypeName));

				// The Count check above means the loop always runs, so hasparms is always set.
				if (assemblyTypeMethod.Parameters.Count > 0)
				{
					tip.Append(DoubleLineBreak).Append(Heading("Parameters:", false));
					bool hasparms = false;
					foreach (SysAssemblyMethodParameter param in assemblyTypeMethod.Parameters)
					{
						hasparms = true;
						tip.Append(LineBreak).Append(Indent).Append(param.Name).Append(" ").Append(TypeDescription(param.TypeName));
					}
					if (!hasparms)
					{
						tip.Append(LineBreak).Append(Indent).Append("None");
					}
				}
			}
			else
			{
				tip.Append(DoubleLineBreak).Append(Heading("Overloaded:", false));
				tip.Append(LineBreak).Append(Indent).Append(overloadCount.ToString(CultureInfo.CurrentCulture)).Append(" overloads.");
			}

			string html = tip.ToString();
			return new IntelliPromptMemberListItem(assemblyTypeMethod.Name, imageIndex, html, assemblyTypeMethod.Name.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
		}
		#endregion

		#region GetIntelliPromptMemberListItemForAssemblyClassMethod

		/// <summary>
		/// Gets the <see cref="IntelliPromptMemberListItem"/> for assemblly class method.
		/// </summary>
		/// <param name="sacm">The <see cref="SysAssemblyClassMethod"/>.</param>
		/// <param name="overloadCount">The number of overloads.</param>
		/// <param name="onlyDelimitWhenNecessary">Determines if only delimit when necessary.</param>
		/// <returns>The <see cref="IntelliPromptMemberListItem"/>.</returns>
		internal static IntelliPromptMemberListItem GetIntelliPromptMemberListItemForAssemblyClassMethod(SysAssemblyClassMethod sacm, int overloadCount, bool onlyDelimitWhenNecessary)
		{
			if (sacm == null) return null;
			StringBuilder tip = new StringBuilder(64);
			int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.ClrClassMethod);


			// Construct the tip
			tip.Append(Image(imageIndex)).Append(" ").Append(Heading("Assembly Class Method"));
			tip.Append(Indent);
			tip.Append(HtmlContentProvider.Escape(sacm.Name));

			if (overloadCount == 1)
			{
				tip.Append(DoubleLineBreak).Append(Heading("Returns:", false));
				tip.Append(LineBreak).Append(Indent);
				tip.Append(TypeDescription(sacm.ReturnParameter == null ? "void" : sacm.ReturnParameter.TypeName));

				if (sacm.Parameters.Count > 0)
				{
					tip.Append(DoubleLineBreak).Append(Heading("Parameters:", false));
					bool hasparms = false;
					foreach (SysAssemblyMethodParameter param in sacm.Parameters)
					{
						hasparms = true;
						tip.Append(LineBreak).Append(Indent).Append(param.Name).Append(" ").Append(TypeDescription(param.TypeName));
					}
					if (!hasparms)
					{
						tip.Append(LineBreak).Append(Indent).Append("None");
					}
				}
			}
			else
			{
				tip.Append(DoubleLineBreak).Append(Heading("Overloaded:", false));
				tip.Append(LineBreak).Append(Indent).Append(overloadCount.ToString(CultureInfo.CurrentCulture)).Append(" overloads.");
			}

			string html = tip.ToString();
			return new IntelliPromptMemberListItem(sacm.Name, imageIndex, html, sacm.Name.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
		}
		#endregion

		#region GetIntelliPromptMemberListItemForAssemblyTypeProperty

		/// <summary>
		/// Gets the <see cref="IntelliPromptMemberListItem"/> for an assembly type property.
		/// </summary>
		/// <param name="assemblyTypeProperty">The <see cref="SysAssemblyTypeProperty"/> assembly property.</param>
		/// <param name="onlyDelimitWhenNecessary">Determines if only delimit when necessary.</param>
		/// <returns>The <see cref="IntelliPromptMemberListItem"/> a cached member item.</returns>
		public static IntelliPromptMemberListItem GetIntelliPromptMemberListItemForAssemblyTypeProperty(SysAssemblyTypeProperty assemblyTypeProperty, bool onlyDelimitWhenNecessary)
		{
			if (assemblyTypeProperty == null) return null;
			StringBuilder tip = new StringBuilder(64);
			int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.ClrProperty);


			// Construct the tip
			tip.Append(Image(imageIndex)).Append(" ").Append(Heading("Assembly Type Property"));
			tip.Append(Indent);
			tip.Append(HtmlContentProvider.Escape(assemblyTypeProperty.Name));

			tip.Append(DoubleLineBreak).Append(Heading("Type:", false));
			tip.Append(LineBreak).Append(Indent).Append(TypeDescription(assemblyTypeProperty.TypeName));

			tip.Append(DoubleLineBreak).Append(Heading("Accessibility:", false));
			tip.Append(LineBreak).Append(Indent);
			if (assemblyTypeProperty.CanRead)
				tip.Append(assemblyTypeProperty.CanWrite ? TypeDescription("get; set;") : TypeDescription("get;"));
			else if (assemblyTypeProperty.CanWrite)
				tip.Append(TypeDescription("set;"));
			else
				tip.Append(InvalidTypeDescription("none;"));

			string html = tip.ToString();
			return new IntelliPromptMemberListItem(assemblyTypeProperty.Name, imageIndex, html, assemblyTypeProperty.Name.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
		}
		#endregion

		#region GetIntelliPromptMemberListItemForAssemblyClass

		/// <summary>
		/// Gets the <see cref="IntelliPromptMemberListItem"/> for assembly class.
		/// </summary>
		/// <param name="sac">The <see cref="SysAssemblyClass"/> to get <see cref="IntelliPromptMemberListItem"/> for.</param>
		/// <returns>The <see cref="IntelliPromptMemberListItem"/>.</returns>
		internal static IntelliPromptMemberListItem GetIntelliPromptMemberListItemForAssemblyClass(SysAssemblyClass sac)
		{
			if (sac == null) return null;


			StringBuilder tip = new StringBuilder(64);
			int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.ClrClass );


			// Construct the tip
			tip.Append(Image(imageIndex)).Append(" ").Append(Heading("Assembly Class"));
			tip.Append(Indent);
			tip.Append(HtmlContentProvider.Escape(sac.Name));

			_appendAssemblyMethodContainerMethods(tip, sac);

			string html = tip.ToString();
			return new IntelliPromptMemberListItem(sac.Name, imageIndex, html, sac.Name.DelimitSqlIdentifier());
		}
		#endregion

		#region GetIntelliPromptCacheForEntry

		/// <summary>
		/// Gets or Creates an <see cref="IntelliPromptCache"/> for the supplied entry.
		/// </summary>
		/// <param name="entry">The entry to cache.</param>
		/// <param name="resolver">The <see cref="IContainerResolver"/> required for resolution.</param>
		public static IntelliPromptCache GetIntelliPromptCacheForEntry(SysEntry entry, IContainerResolver resolver)
		{
			if (entry == null) return null;

			// Return if the cache exists
			if (entry.Tag is IntelliPromptCache result) return result;
			
			// No cache exists - create one
			if (entry.Container.Tag is IntelliPromptCacheDetails container && container.QualificationSettings != null && container.CompletionOptions != null)
			{
				result = IntelliPromptMemberListTableItem.Create(entry, container.QualificationSettings, container.CompletionOptions, resolver);
				// With caching off a new instance is built on every call and nothing is stored on
				// the entry.
				if (container.CompletionOptions.CachingEnabled) entry.Tag = result;
				return result;
			}


			return null;
		}
		#endregion

		#region InvalidTypeDescription

		/// <summary>
		/// Provides a way of formatting text in type description color.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in type description color.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string InvalidTypeDescription(string description)
		{
			// Escapes the text and wraps it in a dark red span, the same color as FailureHeading.
			return "<span style=\"color:#800000;\">" + HtmlContentProvider.Escape(description) + "</span>";
		}
		#endregion

		#region TypeDescription

		/// <summary>
		/// Provides a way of formatting text in type description color.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in type description color.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string TypeDescription(string description)
		{
			return "<span style=\"color:#0000AA;\">" + HtmlContentProvider.Escape(description) + "</span>";
		}
		#endregion

		#region Heading

		/// <summary>
		/// Provides a way of formatting text heading.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in heading color.</param>
		/// <param name="lineBreak">Determines if a line break should be inserted.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string Heading(string description, bool lineBreak)
		{
			// The text is HTML-escaped here, so callers pass plain text; the line break goes after
			// the closing tag.
			return "<b style=\"color:#006600;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>");
		}


		/// <summary>
		/// Provides a way of formatting text heading.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in heading color.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string Heading(string description)
		{
			return Heading(description, true);
		}
		#endregion

		#region FailureHeading

		/// <summary>
		/// Provides a way of formatting failure text heading.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in heading color.</param>
		/// <param name="lineBreak">Determines if a line break should be inserted.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string FailureHeading(string description, bool lineBreak)
		{
			return "<b style=\"color:#800000;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>");
		}


		/// <summary>
		/// Provides a way of formatting failure text heading.
		/// </summary>
		/// <param name="description">The <see cref="string"/> to format in heading color.</param>
		/// <returns>The formated <see cref="string"/>.</returns>
		public static string FailureHeading(string description)
		{
			return FailureHeading(description, true);
		}
		#endregion

		#region Image

		/// <summary>
		/// Provides a way of creating an image tag for inclusion in HTML
		/// </summary>
		/// <param name="index">The indentifier denoting which image is required in the <see cref="GraphicCollection"/>.</param>
		public static string Image(int index)
		{
			// The index is written as the src, so the tooltip renderer must map a numeric src to
			// an image.
			return "<img src=\"" + index + "\"/>";
		}
		#endregion
		#endregion
	}
}
