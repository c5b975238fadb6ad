using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysPermission : SysAttachableProperty {
		#region Fields

		#pragma warning disable 169

		private string
			_permissionName = string.Empty;

		#pragma warning restore 169

		private DatabaseObjectClass
			_class;

		private int
			_majorID;

		private int
			_minorID;

		private int
			_granteePrincipalID;

		private DatabasePermissionState
			_state;
		#endregion // Fields

		#region Constructors

		public SysPermission() {

		}

		public SysPermission(SysPermission SourceObject) {
			this.Container = SourceObject.Container;

			// ID
			this._class = SourceObject.Class;
			this._majorID = SourceObject.MajorID;
			this._minorID = SourceObject.MinorID;
			this._granteePrincipalID = SourceObject.GranteePrincipalID;

			this._permissionName = SourceObject.PermissionName;

			// Traits
			this._state = SourceObject.State;

		}

		private SysPermission(System.Data.IDataReader DataReader) {
			this.FromDataReader(DataReader);
		}

		#endregion // Constructors

		#region Methods

		public override bool FromDataReader(System.Data.IDataReader dataReader) {
			if (!dataReader.IsDBNull(0)) {
				this._class = (DatabaseObjectClass)dataReader.GetByte(0);
			}
			if (!dataReader.IsDBNull(1)) {
				this._majorID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2)) {
				this._minorID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3)) {
				this._granteePrincipalID = dataReader.GetInt32(3);
			}

			if (!dataReader.IsDBNull(4)) {
				this._permissionName = dataReader.GetString(4);
			}


			if (!dataReader.IsDBNull(5)) {
				this._state = (DatabasePermissionState)dataReader.GetByte(5);
			}


			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields) {
			if (!(entry is SysPermission)) {
				differenceFields = null;
				return false;
			}

			var otherObject = entry as SysPermission;

			List<SchemaDifferenceField> differences = null;
			var isEqual = true;

			if (this._state != otherObject._state) {
				if (differences == null) {
					differences = new List<SchemaDifferenceField>();
				}
					differences.Add(new SchemaDifferenceField(@"State", @"state", this._state.ToString(), otherObject._state.ToString(), FieldDifferenceType.MainEntry));
				isEqual = false;
			}

			differenceFields = differences;

			return isEqual;
		}

		internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options) {
			var target = (this.ObjectMinorId > 0) ? this.Container.GetMinorIdObject(this.PropertyClass, this.ObjectMajorId, this.ObjectMinorId) : this.Container.GetClassedObject(this.PropertyClass, this.ObjectMajorId);
			var grantee = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
			if (target == null || grantee == null) {
				return null;
			}

			var equivalentTarget = target.GetObjectByEquivalent(container, options);
			var equivalentGrantee = grantee.GetObjectByEquivalent(container, options);
			if (equivalentTarget == null || equivalentGrantee == null) {
				return null;
			}

			var candidates = container.GetPropertiesForObject(equivalentTarget);

			var permissionName = this.PropertyName;
			var objectName = this.Container.GetMinorIdObjectName(this.ObjectClass, this.ObjectMajorId, this.ObjectMinorId);
			var granteeName = grantee.ObjectName;
			var comparison = options.UseCaseSensitiveMatching ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;

			foreach (var candidate in candidates.OfType<SysPermission>()) {
				var candidatePermissionName = candidate.PropertyName;
				var candidateObjectName = candidate.Container.GetMinorIdObjectName(candidate.ObjectClass, candidate.ObjectMajorId, candidate.ObjectMinorId);
				var candidateGranteeName = candidate.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, candidate._granteePrincipalID);

				if (string.Equals(objectName, candidateObjectName, comparison) && string.Equals(permissionName, candidatePermissionName, comparison) && string.Equals(granteeName, candidateGranteeName, comparison)) {
					return candidate;
				}
			}

			return null;
		}

		#endregion // Methods

		#region Properties

		#region Relationships

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal {
			get {
				var result = new List<SysEntry>();

				var target = (this._minorID == 0) ? Container.GetClassedObject(this._class, this._majorID) : this.Container.GetMinorIdObject(this._class, this._majorID, this._minorID);
				if (target != null) {
					result.Add(target);
				}

				var grantee = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
				if (grantee != null) {
					result.Add(grantee);
				}


				return result;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal {
			get {

				return (this._minorID == 0) ? this.Container.GetClassedObject(this._class, this._majorID) : this.Container.GetMinorIdObject(this._class, this._majorID, this._minorID);
			}
		}

		[XmlIgnore]
		public override string PropertyName {
			get { return this._permissionName; }
		}
		
		[XmlIgnore]
		public override string PropertyUserName {
			get { return Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID); }
		}

		[XmlIgnore]
		public override DatabaseObjectClass PropertyClass {
			get { return this._class; }
		}


		#endregion

		#region Items

		[XmlIgnore]
		public override int ObjectMajorId {
			get { return this._majorID; }
		}

		[XmlIgnore]
		public override int ObjectMinorId {
			get { return this._minorID; }
		}

		[XmlIgnore]
		public override string ObjectName {
			get { return this._permissionName; }
		}

		[XmlIgnore]
		public override string ObjectDesriptiveName {
			get {
				var objectTarget = (this._minorID > 0) ? this.Container.GetMinorIdObject(this._class, this._majorID, this._minorID) : this.Container.GetClassedObject(this._class, this._majorID);
				var desriptiveTarget = string.Empty;

				if (objectTarget != null) {
					desriptiveTarget = objectTarget.ObjectDesriptiveName;
				}

				var objectGrantee = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
				
				return string.Format(CultureInfo.CurrentCulture, Properties.Strings.SysPermission__0__permission_on__1__for_user__2_, new object[] { this._permissionName, desriptiveTarget, objectGrantee });
			}
		}


		[XmlIgnore]
		public override int ParentObjectMajorId {
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectSchemaId {
			// never scoped by schema
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectPrincipalId {
			get { return 0; }
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass {
			get { return DatabaseObjectClass.Permission; }
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass {
			get { return DatabaseObjectSubClass.Permission; }
		}


		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel {
			// permissions really have a compatibility level in terms of which of their properties are used
			get { return DatabaseServerVersion.SqlServer2000; }
		}
		
		public override bool IsTransactable(DatabaseServerVersion serverVersion) {
			return true;
		}



		#endregion // Items

		#region Traits

		public DatabaseObjectClass Class {
			get { return this._class; }
			set { this._class = value; }
		}

		public int MajorID {
			get { return this._majorID; }
			set { this._majorID = value; }
		}

		public int MinorID {
			get { return this._minorID; }
			set { this._minorID = value; }
		}

		public int GranteePrincipalID {
			get { return this._granteePrincipalID; }
			set { this._granteePrincipalID = value; }
		}
		
		public string PermissionName {
			get { return this._permissionName; }
			set { this._permissionName = value; }
		}

		public DatabasePermissionState State {
			get { return this._state; }
			set { this._state = value; }
		}

		#endregion // Traits

		[XmlIgnore]
		public override bool RequiresDependencyChecking {
			get { return false; }
		}

		#region Facts

		[XmlIgnore]
		public override string RepresentativeNoun {
			get {
				return @"Database Permission";
			}
		}

		[XmlIgnore]
		public override string RepresentativePlural {
			get {
				return @"Database Permissions";
			}
		}

		[XmlIgnore]
		public override Image Icon {
			get { return Properties.Resources.SysPermission; }
		}

		[XmlIgnore]
		public override bool IsComparable {
			get {
				return ParentObject != null && ParentObject.IsComparable;
			}
		}

		[XmlIgnore]
		public override bool HasOwner {
			get { return false; }
		}

		#endregion // Facts

		[XmlIgnore]
		public override bool IsSchemaScoped {
			get { return false; }
		}
		
		[Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion) {
			if (options == null)
				throw new ArgumentException(@"Options must be a valid GenerationOptions structure", @"options");

			var ddlBuilder = new StringBuilder(256);
			var generationWarnings = new List<ScriptGenerationWarning>(0);


			if (serverVersion == DatabaseServerVersion.SqlServer2000) {
				ddlBuilder.Append(Get2000PermissionString(generationType, generationWarnings));
			}
			else {

				switch (generationType) {
					case ScriptGenerationType.Drop:
					case ScriptGenerationType.DropPostCreate:
						ddlBuilder.Append((this._state == DatabasePermissionState.GrantWithGrantOption) ? "REVOKE GRANT OPTION FOR " : "REVOKE ");
						ddlBuilder.AppendLine(this._permissionName);

						GenerationHelper.EmitObjectClause(ddlBuilder, this._class, this._majorID, this._minorID, this.Container);

						var grantee = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
						if (!string.IsNullOrEmpty(grantee)) {
							ddlBuilder.Append(@"FROM ");
							ddlBuilder.Append(grantee.DelimitSqlIdentifier());
						}

						if (this._state == DatabasePermissionState.GrantWithGrantOption) {
							ddlBuilder.AppendLine();
							ddlBuilder.Append(@"CASCADE;");
						}
						else {
							ddlBuilder.Append(@";");
						}
						break;
					case ScriptGenerationType.Create:
					case ScriptGenerationType.CreatePostRestore:
						switch (this._state) {
							case DatabasePermissionState.Deny:
								ddlBuilder.Append(@"DENY ");
								break;
							case DatabasePermissionState.Grant:
							case DatabasePermissionState.GrantWithGrantOption:
								ddlBuilder.Append(@"GRANT ");
								break;
						}
						ddlBuilder.AppendLine(this._permissionName);

						GenerationHelper.EmitObjectClause(ddlBuilder, this._class, this._majorID, this._minorID, this.Container);

						var granteeName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
						if (!string.IsNullOrEmpty(granteeName)) {
							ddlBuilder.Append(@"TO ");
							ddlBuilder.Append(granteeName.DelimitSqlIdentifier());
						}


						if (this._state == DatabasePermissionState.GrantWithGrantOption) {
							ddlBuilder.AppendLine();
							ddlBuilder.Append( @" WITH GRANT OPTION;");
						}
						else {
							ddlBuilder.Append( @";");
						}
						break;
				}
			}

			return new ScriptStorage(new[] { ddlBuilder.ToString() }, generationWarnings, this, serverVersion, generationType);
		}


		[Localizable(false)]
		private string Get2000PermissionString(ScriptGenerationType generationType, ICollection<ScriptGenerationWarning> warnings) {
			var ddlBuilder = new StringBuilder();
			if (this._class != DatabaseObjectClass.Database && this._class != DatabaseObjectClass.ObjectOrColumn) {
				warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, Garvibex.SchemaEngine.Properties.Strings.SysPermission_Cannot_modify_a_permission_that_is_not_a_database_or_object_column_permission_on_SQL_Server_2000, this));
			}
			else {
				if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate) {
					ddlBuilder.Append((this._state == DatabasePermissionState.GrantWithGrantOption) ? "REVOKE GRANT OPTION FOR " : "REVOKE ");
				}
				else {
					switch (this._state) {
						case DatabasePermissionState.Deny:
							ddlBuilder.Append(@"DENY ");
							break;
						case DatabasePermissionState.Grant:
						case DatabasePermissionState.GrantWithGrantOption:
							ddlBuilder.Append(@"GRANT ");
							break;
					}
				}

				ddlBuilder.AppendLine(this._permissionName);


				if (this._class == DatabaseObjectClass.ObjectOrColumn) {
					var targetObject = Container.GetClassedObject(this._class, this._majorID);
					if (targetObject != null) {
						ddlBuilder.Append(@" ON ");
						ddlBuilder.Append(targetObject.ObjectQualifiedName);

						if (this._minorID > 0) {
							var columnName = Container.GetColumnName(this._majorID, this._minorID);
							if (!string.IsNullOrEmpty(columnName)) {
								ddlBuilder.Append(@" (");
								ddlBuilder.Append(columnName.DelimitSqlIdentifier());
								ddlBuilder.Append(@")");
							}

						}
					}

					ddlBuilder.AppendLine();
				}


				var grantee = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._granteePrincipalID);
				if (!string.IsNullOrEmpty(grantee)) {
					if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate) {
						ddlBuilder.Append(@"FROM ");
					}
					else {
						ddlBuilder.Append(@"TO ");
					}

					ddlBuilder.Append(grantee.DelimitSqlIdentifier());
				}

				if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate) {
					if (this._state == DatabasePermissionState.GrantWithGrantOption) {
						ddlBuilder.AppendLine();
						ddlBuilder.Append(@"CASCADE;");
						return ddlBuilder.ToString();
					}
				}

				if (this._state == DatabasePermissionState.GrantWithGrantOption) {
					ddlBuilder.AppendLine();
					ddlBuilder.Append( @" WITH GRANT OPTION;");
				}
				else {
					ddlBuilder.Append( @";");
				}

			}

			return ddlBuilder.ToString();
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion) {
			return string.Empty;
		}

		[XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel {
			get {
				if (this._class > DatabaseObjectClass.DatabasePrincipal || 
					this._class == DatabaseObjectClass.Assembly ||
					this._class == DatabaseObjectClass.Schema) {
					return DatabaseServerVersion.SqlServer2005;
				}
				return DatabaseServerVersion.SqlServer2000;
			}
		}
		#endregion
	}
}
