using System;
using System.Linq;
using System.Text;
using System.Data;
using System.Xml.Serialization;
using System.Collections.Generic;
using GarbeNix.Common;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysRoute
		: SysEntry
	{

		#region Members

		#region MemberData

		/// <summary>
		/// This member holds the value of the Name field.
		/// </summary>
		private string _name = string.Empty;

		/// <summary>
		/// This member holds the value of the RouteID field.
		/// </summary>
		private int _routeID;

		/// <summary>
		/// This member holds the value of the PrincipalID field.
		/// </summary>
		private int _principalID;

		/// <summary>
		/// This member holds the value of the RemoteServiceName field.
		/// </summary>
		private string _remoteServiceName = string.Empty;

		/// <summary>
		/// This member holds the value of the BrokerInstance field.
		/// </summary>
		private string _brokerInstance = string.Empty;

		/// <summary>
		/// This member holds the value of the Lifetime field.
		/// </summary>
		private DateTime _lifetime = System.DateTime.MinValue;

		/// <summary>
		/// This member holds the value of the Address field.
		/// </summary>
		private string _address = string.Empty;

		/// <summary>
		/// This member holds the value of the MirrorAddress field.
		/// </summary>
		private string _mirrorAddress = string.Empty;
		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the value of the Name field.
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the RouteID field.
		/// </summary>
		public int RouteID
		{
			get
			{
				return _routeID;
			}
			set
			{
				_routeID = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the PrincipalID field.
		/// </summary>
		public int PrincipalID
		{
			get
			{
				return _principalID;
			}
			set
			{
				_principalID = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the RemoteServiceName field.
		/// </summary>
		public string RemoteServiceName
		{
			get
			{
				return _remoteServiceName;
			}
			set
			{
				_remoteServiceName = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the BrokerInstance field.
		/// </summary>
		public string BrokerInstance
		{
			get
			{
				return _brokerInstance;
			}
			set
			{
				_brokerInstance = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the Lifetime field.
		/// </summary>
		public DateTime Lifetime
		{
			get
			{
				return _lifetime;
			}
			set
			{
				_lifetime = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the Address field.
		/// </summary>
		public string Address
		{
			get
			{
				return _address;
			}
			set
			{
				_address = value;
			}
		}

		/// <summary>
		/// Gets or sets the value of the MirrorAddress field.
		/// </summary>
		public string MirrorAddress
		{
			get
			{
				return _mirrorAddress;
			}
			set
			{
				_mirrorAddress = value;
			}
		}
		#endregion

		#endregion

		#region Constructors


		/// <summary>
		/// Initializes a new instance of the <see cref="SysRoute" /> class.
		/// </summary>
		public SysRoute ()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysRoute" /> class.
		/// </summary>
		/// <param name="SourceObject">Copies the properties from the supplied <see cref="SysRoute" /> object.</param>
		public SysRoute (SysRoute SourceObject)
		{
			this.Container = SourceObject.Container;
			this._name = SourceObject.Name;
			this._routeID = SourceObject.RouteID;
			this._principalID = SourceObject.PrincipalID;
			this._remoteServiceName = SourceObject.RemoteServiceName;
			this._brokerInstance = SourceObject.BrokerInstance;
			this._lifetime = SourceObject.Lifetime;
			this._address = SourceObject.Address;
			this._mirrorAddress = SourceObject.MirrorAddress;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysRoute" /> class.
		/// </summary>
		/// <param name="DataReader">Populates the class from the supplied <see cref="IDataReader" />.</param>
		private SysRoute (IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Populates this instance from an open <see cref="IDataReader" />.
		/// </summary>
		/// <param name="dataReader">The IDataReader to use to populate the class.</param>
		/// <returns><b>True</b> if the read is complete and the <see cref="IDataReader" /> was closed, otherwise <b>false</b>.</returns>
		public override bool FromDataReader (IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
			if (!dataReader.IsDBNull(1))
			{
				_routeID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2))
			{
				_principalID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3))
			{
				_remoteServiceName = dataReader.GetString(3);
			}
			if (!dataReader.IsDBNull(4))
			{
				_brokerInstance = dataReader.GetString(4);
			}
			if (!dataReader.IsDBNull(5))
			{
				_lifetime = dataReader.GetDateTime(5);
			}
			if (!dataReader.IsDBNull(6))
			{
				_address = dataReader.GetString(6);
			}
			if (!dataReader.IsDBNull(7))
			{
				_mirrorAddress = dataReader.GetString(7);
			}
			return !dataReader.Read();
		}
		#endregion

		#region Comparison

		/// <summary>
		/// Allows comparison of two different files to see if this entry is equal to the specified entry.
		/// </summary>
		/// <param name="entry">The other file entry.</param>
		/// <param name="options">The options which should be used during comparison.</param>
		/// <param name="additionalDifferences">Additional <see cref="SchemaDifference" /> entries that need to be checked for matches.</param>
		/// <param name="differenceFields">If not equal, this will provide a list of <see cref="SchemaDifferenceField" /> entries for each field that is not equal.</param>
		/// <returns><breturns>true</breturns> if the items are comparable, otherwise <b>false</b>.</returns>
		public override bool IsEqualTo (SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if ((entry as SysRoute) == null)
			{
				differenceFields = null;
				return false;
			}

			SysRoute comparisonEntry = entry as SysRoute;
			List<SchemaDifferenceField> fieldDifferences = null;
			bool isEqual = true;

			if (! options.IgnoreObjectPrincipals && _principalID != comparisonEntry._principalID)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", _principalID.ToString(), comparisonEntry._principalID.ToString(), FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._remoteServiceName, comparisonEntry._remoteServiceName, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("RemoteServiceName", "remote_service_name", _remoteServiceName, comparisonEntry._remoteServiceName, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (! options.IgnoreEventNotificationBrokerInstances &&  ! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._brokerInstance, comparisonEntry._brokerInstance, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("BrokerInstance", "broker_instance", _brokerInstance, comparisonEntry._brokerInstance, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (_lifetime != comparisonEntry._lifetime)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("Lifetime", "lifetime", _lifetime.ToString(), comparisonEntry._lifetime.ToString(), FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._address, comparisonEntry._address, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("Address", "address", _address, comparisonEntry._address, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._mirrorAddress, comparisonEntry._mirrorAddress, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("MirrorAddress", "mirror_address", _mirrorAddress, comparisonEntry._mirrorAddress, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			differenceFields = fieldDifferences;
			return isEqual;
		}
		#endregion

		#region Object Properties

		/// <summary>
		/// Gets a list of all of the objects referenced by this object.
		/// </summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> referencedObjects = new List<SysEntry>();
				SysEntry dependentObject = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (dependentObject != null)
				{
					referencedObjects.Add(dependentObject);
				}
				return referencedObjects;
			}
		}

		/// <summary>
		/// Gets the parent Schema object which "owns" this object, or null if there is none.
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return (null);
			}
		}

		/// <summary>
		/// Gets the value to use for identifying this object in the archive with a major identifier type, or zero if the major identification is not used.
		/// </summary>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return (_routeID);
			}
		}

		/// <summary>
		/// Gets the value to use for identifying this object in the archive with a minor identifier type, or zero if the minor identification is not used.
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return (0);
			}
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return (_name);
			}
		}

		/// <summary>
		/// Gets the value of the major Id for the parent of this object, if there is one.
		/// </summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return (0);
			}
		}

		/// <summary>
		/// Gets the Id of the schema that an object lives within, or zero if the object is not schema-bound.
		/// </summary>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return (0);
			}
		}

		/// <summary>
		/// Gets the Id of the principal that an object lives within, or zero if the object is not principal-bound.
		/// </summary>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return (_principalID);
			}
		}

		/// <summary>
		/// Gets a value which indicates the class of object this is, useful for categorization.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.Route;
			}
		}

		/// <summary>
		/// Gets a value which indicates the type of object this is, useful for categorization.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.Route;
			}
		}

		/// <summary>
		/// Gets the minimum compatibility level required for this object.
		/// </summary>
		/// <value>The minimum database server version.</value>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2005;
			}
		}

		/// <summary>
		/// Determines whether the object can be part of a transactable script.
		/// </summary>
		/// <param name="serverVersion">The version of the database server this object would be transacted into.</param>
		/// <returns>
		/// 	<b>true</b> if this instance is transactable; otherwise, <b>false</b>.
		/// </returns>
		public override Boolean IsTransactable (DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether or not this object requires dependency checking.
		/// </summary>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return (false);
			}
		}

		/// <summary>
		/// Gets the common name of this type of object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Route";
			}
		}

		/// <summary>
		/// Gets the common plural form of the name of this type of object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Routes";
			}
		}

		/// <summary>
		/// Gets an image which represents this object as an icon or thumbnail.
		/// </summary>
		/// <value>An <see cref="System.Drawing.Image" /> object, or <b>null</b> if there is no icon.</value>
		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return (Garvibex.SchemaEngine.Properties.Resources.SysRoute);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance can be compared.
		/// </summary>
		/// <value><b>true</b> if this instance can be compared; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return (true);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance has an owner.
		/// </summary>
		/// <value><b>true</b> if this instance has an owner; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return (true);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is schema scoped.
		/// </summary>
		/// <value><b>true</b> if this instance is schema scoped; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return (false);
			}
		}
		#endregion

		#region Scripting

		/// <summary>
		/// Scripts this instance.
		/// </summary>
		/// <param name="generationType">Type of the script.</param>
		/// <param name="options">The generation options used to configure the behavior of the generation.</param>
		/// <param name="serverVersion">The server version.</param>
		/// <returns>A <see cref="ScriptStorage" /> instance with the generated script.</returns>
		public override ScriptStorage Script (ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder scriptString = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{

				case ScriptGenerationType.Create :
				case ScriptGenerationType.CreatePostRestore :
					scriptString.Append("CREATE ROUTE ");
					scriptString.AppendLine(this._name.DelimitSqlIdentifier());
					string principal = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
					if (! String.IsNullOrEmpty(principal))
					{
						scriptString.Append("AUTHORIZATION ");
						scriptString.AppendLine(principal.DelimitSqlIdentifier());
					}
					scriptString.AppendLine("WITH");
					Boolean first = true;
					if (! String.IsNullOrEmpty(_remoteServiceName))
					{
						first = false;
						scriptString.Append("  SERVICE_NAME = N'");
						scriptString.Append(this._remoteServiceName.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					if (! String.IsNullOrEmpty(_brokerInstance))
					{
						if (! first)
						{
							scriptString.AppendLine(",");
						}
						else
						{
							first = false;
						}
						scriptString.Append("  BROKER_INSTANCE = N'");
						scriptString.Append(this._brokerInstance.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					if (_lifetime != System.DateTime.MinValue)
					{
						if (! first)
						{
							scriptString.AppendLine(",");
						}
						else
						{
							first = false;
						}
						scriptString.Append("  LIFETIME = ");
						scriptString.Append(SqlObjectFormatter.GetFormattedSql(this._lifetime, string.Empty, false));
					}
					if (! first)
					{
						scriptString.AppendLine(",");
					}
					scriptString.Append("  ADDRESS = N'");
					scriptString.Append(this._address.EscapeSqlQuotes());
					scriptString.Append("'");
					if (! String.IsNullOrEmpty(_mirrorAddress))
					{
						scriptString.AppendLine(",");
						scriptString.Append("  MIRROR_ADDRESS = N'");
						scriptString.Append(this._mirrorAddress.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					break;

				case ScriptGenerationType.Alter :
					scriptString.Append("ALTER ROUTE ");
					scriptString.AppendLine(this._name.DelimitSqlIdentifier());
					scriptString.AppendLine("WITH");
					Boolean firstAlter = true;
					if (! String.IsNullOrEmpty(_remoteServiceName))
					{
						firstAlter = false;
						scriptString.Append("  SERVICE_NAME = N'");
						scriptString.Append(this._remoteServiceName.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					if (! String.IsNullOrEmpty(_brokerInstance))
					{
						if (! firstAlter)
						{
							scriptString.AppendLine(",");
						}
						else
						{
							firstAlter = false;
						}
						scriptString.Append("  BROKER_INSTANCE = N'");
						scriptString.Append(this._brokerInstance.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					if (_lifetime != System.DateTime.MinValue)
					{
						if (! firstAlter)
						{
							scriptString.AppendLine(",");
						}
						else
						{
							firstAlter = false;
						}
						scriptString.Append("  LIFETIME = ");
						scriptString.Append(SqlObjectFormatter.GetFormattedSql(this._lifetime, string.Empty, false));
					}
					if (! firstAlter)
					{
						scriptString.AppendLine(",");
					}
					scriptString.Append("  ADDRESS = N'");
					scriptString.Append(this._address.EscapeSqlQuotes());
					scriptString.Append("'");
					if (! String.IsNullOrEmpty(_mirrorAddress))
					{
						scriptString.AppendLine(",");
						scriptString.Append("  MIRROR_ADDRESS = N'");
						scriptString.Append(this._mirrorAddress.EscapeSqlQuotes());
						scriptString.Append("'");
					}
					break;

				case ScriptGenerationType.Drop :
				case ScriptGenerationType.DropPostCreate :
					scriptString.Append("DROP ROUTE ");
					scriptString.Append(this._name.DelimitSqlIdentifier());
					break;
			}
			return new ScriptStorage(new[] { scriptString.ToString() }, warnings, this, serverVersion, generationType);
		}
		#endregion

		#region Server Functions

		/// <summary>
		/// Build the SQL string to run on the server to determine the presence of this object.
		/// </summary>
		/// <param name="serverVersion">The database version we are targeting with this script.</param>
		/// <returns>The SQL string that was built.</returns>
		public override String GetPresenceCheckSql (DatabaseServerVersion serverVersion)
		{
			StringBuilder sqlString = new StringBuilder(128);
			sqlString.Append("SELECT * FROM [sys].[routes] ");
			sqlString.Append("WHERE ");
			sqlString.Append("[name] = '");
			sqlString.Append(this._name.EscapeSqlQuotes());
			sqlString.Append("'");
			return (sqlString.ToString());
		}
		#endregion

		#region SchemaEntry Members
		/// <summary>
		/// Gets the compatibility level.
		/// </summary>
		/// <value>The compatibility level.</value>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return (DatabaseServerVersion.SqlServer2005);
			}
		}
		#endregion

		#region SysEntry Members
		/// <summary>
		/// Gets a value indicating whether this object can be transferred to Azure.
		/// </summary>
		/// <value><b>true</b> if this object is supported on Azure; otherwise, <b>false</b>.</value>
		public override Boolean IsSupportedOnAzure
		{
			get {
				return false;
			}
		}

		#endregion

		/// <summary>
		/// Verifies whether or not the specified objects can be altered.
		/// </summary>
		/// <param name="differenceFields">The difference fields.</param>
		/// <param name="direction">The synchronization direction.</param>
		/// <param name="alternateScriptGenerationType">Type of the alternate script generation.</param>
		/// <returns>The value indicating whether the two given objects can be altered.</returns>
		public override bool CanAlter (IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
		{
			alternateScriptGenerationType = ScriptGenerationType.Alter;
			return differenceFields.All(sdf => string.IsNullOrEmpty(sdf.LeftValue) == string.IsNullOrEmpty(sdf.RightValue));
		}

		/// <summary>
		/// Gets a value indicating whether this instance supports alter.
		/// </summary>
		/// <value><b>true</b> if this instance supports alter; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override AlterGenerationSupport SupportsAlter
		{
			get
			{
				return AlterGenerationSupport.Extended;
			}
		}
	}
}
