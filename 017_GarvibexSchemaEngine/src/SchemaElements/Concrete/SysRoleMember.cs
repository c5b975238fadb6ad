using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using System.Globalization;
using System.Drawing;
using System.Linq;
using System.Xml.Serialization;

using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using StringResources = Garvibex.SchemaEngine.Properties.Strings;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Represents a role membership in a database (SQL Server 2000 and above)
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysRoleMember : SysEntry, IAttachableScopeEntry
    {
        #region properties

        /// <summary>
        /// A user-friendly string representation of the contents of this object
        /// </summary>
        [XmlIgnore]
        public override String ObjectDesriptiveName
        {
            get
            {
                return String.Format(CultureInfo.CurrentCulture, StringResources.SysRoleMember__0__as_member_of__1_,
                                    Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID),
                                    Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID));
            }
        }

        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
        {
            //get the name of this principal
            String leftMember = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID);
            String leftRole = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID);

            //try to find an entry with an identical name to our name
            SysEntry rightUser = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.DatabasePrincipal, 0, leftMember, options);
            SysEntry rightRole = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.DatabasePrincipal, 0, leftRole, options);

            //if this user exists on both sides, then
            if ((rightUser != null) && (rightRole != null))
            {
                //return the equivalent user, possibly will be null
                return container.GetMembershipsForPrincipal(rightUser.ObjectMajorId).FirstOrDefault(srm => srm.RolePrincipalID == rightRole.ObjectMajorId);
            }

            //if we didn't find an identical name, or the principal that we found didn't match a user
            return null;
        }

        /// <summary>
        /// ID of the member principal
        /// </summary>
        public int MemberPrincipalID
        {
            get
            {
                return _memberPrincipalID;
            }
            set
            {
                _memberPrincipalID = value;
            }
        }
        private int _memberPrincipalID;

        /// <summary>
        /// ID of the role principal
        /// </summary>
        public int RolePrincipalID
        {
            get
            {
                return _rolePrincipalID;
            }
            set
            {
                _rolePrincipalID = value;
            }
        }
        private int _rolePrincipalID;

        #endregion

        #region constructors
        /// <summary>
        /// Default constructor for SysRoleMember
        /// </summary>
        public SysRoleMember() : base() { }

        /// <summary>
        /// Creates a copy of the specified SysRoleMember object
        /// </summary>
        /// <param name="SourceObject">SourceObject to copy</param>
        public SysRoleMember(SysRoleMember SourceObject) : base()
        {
            this.Container = SourceObject.Container;

            _memberPrincipalID = SourceObject.MemberPrincipalID;
            _rolePrincipalID = SourceObject.RolePrincipalID;
        }

        /// <summary>
        /// Creates and returns an object built from the specified DataReader
        /// </summary>
        /// <param name="DataReader">IDbDataReader in a valid state positioned at the entry to build</param>
        private SysRoleMember(IDataReader DataReader) : base()
        {
            FromDataReader(DataReader);
        }

        /// <summary>
        /// Fills this object from a data source, leaving contained objects alone
        /// </summary>
        /// <param name="dataReader">IDataReader in a valid state positioned at the entry to build</param>
        /// <returns>True if the data reader has no more results</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0))
            {
                _memberPrincipalID = dataReader.GetInt32(0);
            }
        
            if (!dataReader.IsDBNull(1))
            {
                _rolePrincipalID = dataReader.GetInt32(1);
            }
        
            return (!dataReader.Read());
        }

        /// <summary>
        /// Determines if the specified entry is equal to this instance
        /// </summary>
        /// <param name="entry">Object to compare to this instance</param>
        /// <param name="options">ComparisonOptions to use during the comparison</param>
        /// <param name="differenceFields">If the objects are not equal, this parameter will contain a list of differences</param>
        /// <returns>True if the two objects have identical values OR are two instances of the same object, False if they mismatch</returns>
        /// <remarks>Does not attempt to match the object instance</remarks>
        public override bool IsEqualTo(SysEntry entry, SchemaEngine.Configuration.ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (entry is SysRoleMember == false)
            {
                differenceFields = null;
                return false;
            }

            SysRoleMember rightEntry = (entry as SysRoleMember);
            List<SchemaDifferenceField> differences = null;
            bool returnValue = true;

            //compare the name of the principal that assumes membership
            String leftPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID);
            String rightPrincipalName = rightEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, rightEntry._memberPrincipalID);
            if (!ComparisonHelper.CompareString(leftPrincipalName, rightPrincipalName, options.UseCaseSensitiveMatching))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("MemberPrincipalID", "member_principal_id", leftPrincipalName, rightPrincipalName, FieldDifferenceType.MainEntry));

                returnValue = false;
            }

            //the names of the roles
            String leftRoleName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID);
            String rightRoleName = rightEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, rightEntry._rolePrincipalID);
            if (!ComparisonHelper.CompareString(leftRoleName, rightRoleName, options.UseCaseSensitiveMatching))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("RolePrincipalID", "role_principal_id", leftRoleName, rightRoleName, FieldDifferenceType.MainEntry));

                returnValue = false;
            }

            //assign our differences
            differenceFields = differences;

            //return the value
            return returnValue;
        }
        #endregion

        /// <summary>
        /// Gets the other objects that this object references
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> retValue = new List<SysEntry>();

                SysEntry memberPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID);
                if (memberPrincipal != null) retValue.Add(memberPrincipal);

                SysEntry rolePrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID);
                if (rolePrincipal != null) retValue.Add(rolePrincipal);

                return retValue;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID);
            }
        }

        /// <summary>
        /// If applicable to the object type, this property gets the principal id that this object is related to
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId { get { return _memberPrincipalID; } }

        /// <summary>
        /// If applicable to the object type, this property gets the principal's container id that this object is related to
        /// </summary>
        [XmlIgnore]
        public override int ObjectMinorId { get { return 0; } }

        /// <summary>
        /// Gets the name for this object (this property always returns string.Empty for this type)
        /// </summary>
        [XmlIgnore]
        public override String ObjectName { get { return String.Empty; } }

        /// <summary>
        /// Gets the parent object's major id (this property always returns 0 for this type)
        /// </summary>
        [XmlIgnore]
        public override int ParentObjectMajorId { get { return 0; } }

        /// <summary>
        /// If applicable to the object type, this property gets the schema's id that this object is related to
        /// (this property always returns 0 for this type)
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId { get { return 0; } }

        /// <summary>
        /// If applicable to the object type, this property gets the principal's id that this object is related to
        /// (this property always returns 0 for this type)
        /// </summary>
        [XmlIgnore]
        public override int ObjectPrincipalId { get { return 0; } }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.RoleMember;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.RoleMember;
            }
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Role Member";
            }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Role Members";
            }
        }

        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysRoleMember;
            }
        }

        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }

        [XmlIgnore]
        public override bool HasOwner
        {
            get
            {
                return false;
            }
        }

        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, SchemaEngine.Configuration.GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder scriptText = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            //get the principal name of the two principals
            String rolePrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID);
            String memberPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID);

            //both of the principals must be valid
            if (!String.IsNullOrEmpty(rolePrincipalName) && !String.IsNullOrEmpty(memberPrincipalName))
            {
                switch (generationType)
                {
                    case ScriptGenerationType.Drop:
                    case ScriptGenerationType.DropPostCreate:
                        scriptText.Append("sp_droprolemember @rolename = '");
                        scriptText.Append(rolePrincipalName.EscapeSqlQuotes());
                        scriptText.Append("' , @membername = '");
                        scriptText.Append(memberPrincipalName.EscapeSqlQuotes());
                        scriptText.Append("'");
                        break;
                    case ScriptGenerationType.Create:
                    case ScriptGenerationType.CreatePostRestore:
                        scriptText.Append("sp_addrolemember @rolename = '");
                        scriptText.Append(rolePrincipalName.EscapeSqlQuotes());
                        scriptText.Append("' , @membername = '");
                        scriptText.Append(memberPrincipalName.EscapeSqlQuotes());
                        scriptText.Append("'");
                        break;
                }
            }

            //add the scriptcollection
            return new ScriptStorage(new string[1] { scriptText.ToString() }, warnings, this, serverVersion, generationType);
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder script = new StringBuilder(128);
            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                script.Append("SELECT * FROM [sysmembers] ");
                script.Append("WHERE ");
                script.Append("[memberuid] = (SELECT [uid] from [sysusers] WHERE [name] = '");
                script.Append(Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID).EscapeSqlQuotes());
                script.Append("')");
                script.Append(" AND ");
                script.Append("[groupuid] = (SELECT [uid] from [sysusers] WHERE [name] = '");
                script.Append(Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID).EscapeSqlQuotes());
                script.Append("')");
            }
            else
            {
                script.Append("SELECT * FROM [sys].[database_role_members] ");
                script.Append("WHERE ");
                script.Append("[member_principal_id] = (SELECT [principal_id] from [sys].[database_principals] WHERE [name] = '");
                script.Append(Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _memberPrincipalID).EscapeSqlQuotes());
                script.Append("')");
                script.Append(" AND ");
                script.Append("[role_principal_id] = (SELECT [principal_id] from [sys].[database_principals] WHERE [name] = '");
                script.Append(Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _rolePrincipalID).EscapeSqlQuotes());
                script.Append("')");
            }

            return script.ToString();
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }

    }
}
