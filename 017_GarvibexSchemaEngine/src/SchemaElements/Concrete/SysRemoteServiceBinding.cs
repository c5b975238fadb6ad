#region Using Directives

using System;
using System.Data;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using GarbeNix.Common;
using GarbeNix.Common.Sql;
using ArgumentException=System.ArgumentException;
using Image=System.Drawing.Image;

#endregion

namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysRemoteServiceBinding : SysEntry {

		#region Fields

		private String _name = String.Empty;
		private Int32 _remoteServiceBindingID;
		private Int32 _principalID;
		private String _remoteServiceName = String.Empty;
		private Int32 _remotePrincipalID;
		private Boolean _isAnonymousOn;

		#endregion

		#region Public Members

		[System.Xml.Serialization.XmlIgnore()]
		public override Garvibex.SchemaEngine.Enumerations.AlterGenerationSupport SupportsAlter {
			get {
				return Enumerations.AlterGenerationSupport.Extended;
			}
		}

		public override Boolean CanAlter(IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields, Garvibex.SchemaEngine.Enumerations.SynchronizationDirection direction, out Garvibex.SchemaEngine.Enumerations.ScriptGenerationType alternateScriptGenerationType) {
			alternateScriptGenerationType = Enumerations.ScriptGenerationType.Alter;
			return !differenceFields.Any(sdf => sdf.FieldName == "RemoteServiceName");
		}

		public String Name {
			get { return _name; }
			set { _name = value; }
		}
		public Int32 RemoteServiceBindingID {
			get { return _remoteServiceBindingID; }
			set { _remoteServiceBindingID = value; }
		}
		public Int32 PrincipalID {
			get { return _principalID; }
			set { _principalID = value; }
		}
		public String RemoteServiceName {
			get { return _remoteServiceName; }
			set { _remoteServiceName = value; }
		}
		public Int32 RemotePrincipalID {
			get { return _remotePrincipalID; }
			set { _remotePrincipalID = value; }
		}
		public Boolean IsAnonymousOn {
			get { return _isAnonymousOn; }
			set { _isAnonymousOn = value; }
		}
		public SysRemoteServiceBinding() {}

		public SysRemoteServiceBinding(SysRemoteServiceBinding SourceObject) {
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_remoteServiceBindingID = SourceObject.RemoteServiceBindingID;
			_principalID = SourceObject.PrincipalID;
			_remoteServiceName = SourceObject.RemoteServiceName;
			_remotePrincipalID = SourceObject.RemotePrincipalID;
			_isAnonymousOn = SourceObject.IsAnonymousOn;
		}		

		#endregion

		#region Private Constructors

		private SysRemoteServiceBinding(IDataReader DataReader) {
			FromDataReader(DataReader);
		}

		#endregion

		#region Comparison

		public override Boolean FromDataReader(IDataReader dataReader) {
			if (!dataReader.IsDBNull(0)) {
				_name = dataReader.GetString(0);
			}
			if (!dataReader.IsDBNull(1)) {
				_remoteServiceBindingID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2)) {
				_principalID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3)) {
				_remoteServiceName = dataReader.GetString(3);
			}
			if (!dataReader.IsDBNull(4)) {
				_remotePrincipalID = dataReader.GetInt32(4);
			}
			if (!dataReader.IsDBNull(5)) {
				_isAnonymousOn = dataReader.GetBoolean(5);
			}
			
			return !dataReader.Read();
		}

		public override Boolean IsEqualTo(SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields) {
			if (!(entry is SysRemoteServiceBinding)) {
				differenceFields = null;
				return false;
			}

			SysRemoteServiceBinding input = entry as SysRemoteServiceBinding;
			List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceList = null;
			Boolean identical = true;

			if (!options.IgnoreObjectPrincipals) {
				if (_principalID != input._principalID) {
					if (differenceList == null) {
						differenceList = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
					}
					differenceList.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("PrincipalID", "principal_id", _principalID.ToString(), input._principalID.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
					identical = false;
				}
			}

			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(_remoteServiceName, input._remoteServiceName, options.UseCaseSensitiveMatching)) {
				if (differenceList == null) {
					differenceList = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differenceList.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("RemoteServiceName", "remote_service_name", _remoteServiceName, input._remoteServiceName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				identical = false;
			}

			if (_remotePrincipalID != input._remotePrincipalID) {
				if (differenceList == null) {
					differenceList = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differenceList.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("RemotePrincipalID", "remote_principal_id", _remotePrincipalID.ToString(), input._remotePrincipalID.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				identical = false;
			}

			if (_isAnonymousOn != input._isAnonymousOn) {
				if (differenceList == null) {
					differenceList = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differenceList.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("IsAnonymousOn", "is_anonymous_on", _isAnonymousOn.ToString(), input._isAnonymousOn.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				identical = false;
			}

			differenceFields = differenceList;
			return identical;
		}

		[System.Xml.Serialization.XmlIgnore()]
		internal override List<SysEntry> ReferencedObjectsInternal {
			get {
				var result = new List<SysEntry>();

				SysEntry tmp00 = Container.GetClassedObject(Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (tmp00 != null) { result.Add(tmp00); }

				SysEntry tmp01 = Container.GetClassedObject(Enumerations.DatabaseObjectClass.DatabasePrincipal, _remotePrincipalID);
				if (tmp01 != null) { result.Add(tmp01); }

				return result;
			}
		}

		[System.Xml.Serialization.XmlIgnore()]
		internal override SysEntry ParentObjectInternal {
			get {
				return null;
			}
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Int32 ObjectMajorId {
			get { return _remoteServiceBindingID; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Int32 ObjectMinorId {
			get { return 0; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override String ObjectName {
			get { return _name; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Int32 ParentObjectMajorId {
			get { return 0; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Int32 ObjectSchemaId {
			get { return 0; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Int32 ObjectPrincipalId {
			get { return _principalID; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass ObjectClass {
			get { return Enumerations.DatabaseObjectClass.RemoteServiceBinding; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass {
			get { return Enumerations.DatabaseObjectSubClass.RemoteServiceBinding; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion MinimumCompatibilityLevel {
			get { return Enumerations.DatabaseServerVersion.SqlServer2005; }
		}

		public override Boolean IsTransactable(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
			return true;
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override bool RequiresDependencyChecking {
			get { return false; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override String RepresentativeNoun {
			get { return "Remote Service Binding"; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override String RepresentativePlural {
			get { return "Remote Service Bindings"; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Image Icon {
			get { return Properties.Resources.SysRemoteServiceBinding; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Boolean IsComparable {
			get { return true; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Boolean HasOwner {
			get { return true; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override Boolean IsSchemaScoped {
			get { return false; }
		}

		#endregion

		#region Scripting

		public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, Garvibex.SchemaEngine.Configuration.GenerationOptions options, Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
			if (options == null) {
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder sb = new StringBuilder(256);
			List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> warnings = new List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);
			switch (generationType) {
				case Enumerations.ScriptGenerationType.Drop:
				case Enumerations.ScriptGenerationType.DropPostCreate:
					sb.Append("DROP REMOTE SERVICE BINDING ");
					sb.Append(_name.DelimitSqlIdentifier());
					break;
				case Enumerations.ScriptGenerationType.Create:
				case Enumerations.ScriptGenerationType.CreatePostRestore:
					sb.Append("CREATE REMOTE SERVICE BINDING ");
					sb.AppendLine(_name.DelimitSqlIdentifier());
					
					string principalName = Container.GetClassedObjectName(Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
					if (!String.IsNullOrEmpty(principalName)) {
						sb.Append("AUTHORIZATION ");
						sb.AppendLine(principalName.DelimitSqlIdentifier());
					}
					
					sb.Append("TO SERVICE N'");
					sb.Append(_remoteServiceName.EscapeSqlQuotes());
					sb.AppendLine("'");
					sb.Append("WITH USER = ");
					sb.Append(Container.GetClassedObjectName(Enumerations.DatabaseObjectClass.DatabasePrincipal, _remotePrincipalID).DelimitSqlIdentifier());
					sb.Append(", ANONYMOUS = ");
					sb.Append(_isAnonymousOn ? "ON" : "OFF");
					break;
				case Enumerations.ScriptGenerationType.Alter:
					sb.Append("ALTER REMOTE SERVICE BINDING ");
					sb.AppendLine(_name.DelimitSqlIdentifier());
					sb.Append("WITH USER = ");
					sb.Append(Container.GetClassedObjectName(Enumerations.DatabaseObjectClass.DatabasePrincipal, _remotePrincipalID).DelimitSqlIdentifier());
					sb.Append(", ANONYMOUS = ");
					sb.Append(_isAnonymousOn ? "ON" : "OFF");
					break;
			}

			return new Garvibex.SchemaEngine.Generation.ScriptStorage(new[] {sb.ToString()}, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
			StringBuilder sb = new StringBuilder(128);
			sb.Append("SELECT * FROM [sys].[remote_service_bindings] ");
			sb.Append("WHERE ");
			sb.Append("[name] = '");
			sb.Append(_name.EscapeSqlQuotes());
			sb.Append("'");
			
			return sb.ToString();
		}

		#endregion

		#region Server Capabilities
		
		[System.Xml.Serialization.XmlIgnore()]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion CompatibilityLevel {
			get {
				return Enumerations.DatabaseServerVersion.SqlServer2005;
			}
		}

		public override Boolean IsSupportedOnAzure {
			get {
				return false;
			}
		}
		#endregion
	}
}
