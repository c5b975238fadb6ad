using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for objects in sys.objects whose body is a SQL definition (procedures, views,
	/// functions, standalone defaults and rules). They are scripted from their definition.
	/// </summary>
	public abstract class SysDefinableObject : SysObject, IDefinableObject
	{
		/// <summary>
		/// Gets whether the definition needs the ANSI_NULLS and QUOTED_IDENTIFIER settings scripted.
		/// </summary>
		[XmlIgnore]
		public abstract bool RequiresAnsiNullQuotedIdentifierSettings { get; }

		/// <summary>
		/// The SQL definition of the object.
		/// </summary>
		public abstract string Definition { get; set; }

		/// <summary>
		/// Whether the object was created with ANSI_NULLS on.
		/// </summary>
		public abstract bool UsesAnsiNulls { get; set; }

		/// <summary>
		/// Whether the object was created with QUOTED_IDENTIFIER on.
		/// </summary>
		public abstract bool UsesQuotedIdentifier { get; set; }

		/// <summary>
		/// Whether the object is schema bound.
		/// </summary>
		public abstract bool IsSchemaBound { get; set; }

		/// <summary>
		/// The object keyword of the CREATE statement (VIEW, PROCEDURE, FUNCTION...).
		/// </summary>
		[XmlIgnore]
		public abstract string CreateClause { get; }

		/// <summary>
		/// Whether the definition references a full-text index (set by dependency scanning).
		/// </summary>
		public bool ContainsFullTextIndexReference { get; set; }

		/// <summary>
		/// Scripts the object: DROP by name, CREATE from its definition, ALTER from its definition
		/// with CREATE changed to ALTER.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			List<string> lines = new List<string>();
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					lines.Add("DROP " + CreateClause + " " + ObjectQualifiedName);
					return new ScriptStorage(lines, warnings, this, serverVersion, generationType);
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				case ScriptGenerationType.Alter:
					CheckDefinitionIsLoaded(options.AlwaysLoadDefinableObjectsDirectFromServer);
					string definition = generationType == ScriptGenerationType.Alter ? GenerationHelper.ChangeCreateToAlter(Definition) : Definition;
					lines.Add(options.FixObjectNamesInDefinableObjects ? GenerationHelper.FixDefinableObjectName(definition, this) : definition);
					break;
			}

			return RequiresAnsiNullQuotedIdentifierSettings
				? new ScriptStorage(lines, warnings, this, serverVersion, generationType, UsesQuotedIdentifier, UsesAnsiNulls)
				: new ScriptStorage(lines, warnings, this, serverVersion, generationType);
		}

		/// <summary>
		/// Loads the definition from the server when it was left to be read on demand.
		/// </summary>
		private void CheckDefinitionIsLoaded(bool alwaysLoad)
		{
			if (alwaysLoad || string.IsNullOrEmpty(Definition) ||
				string.Equals(Definition, "!LAZY", StringComparison.OrdinalIgnoreCase) ||
				string.Equals(Definition, "!LOOKUP", StringComparison.OrdinalIgnoreCase))
				Container.LoadObjectDefinition(this);
		}
	}
}
