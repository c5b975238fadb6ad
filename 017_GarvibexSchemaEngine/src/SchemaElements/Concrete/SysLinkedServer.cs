using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Text;
using System.Data;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using System.CodeDom.Compiler;
using System.Drawing;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public sealed class SysLinkedServer : SysEntry, IServerScopeEntry
    {
        private string _name = string.Empty;
        private int _serverID = 0;
        private string _dataSource = string.Empty;

        public SysLinkedServer()
        {
        }

        public SysLinkedServer(SysLinkedServer SourceObject)
        {
            this.Container = SourceObject.Container;

            _serverID = SourceObject.ServerID;
            _name = SourceObject.Name;
            _dataSource = SourceObject.DataSource;
        }

        private SysLinkedServer(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!(dataReader.IsDBNull(0))) _serverID = dataReader.GetInt32(0);
            if (!(dataReader.IsDBNull(1))) _name = dataReader.GetString(1);
            if (!(dataReader.IsDBNull(2))) _dataSource = dataReader.GetString(2);

            return !dataReader.Read();
        }

        #region Object properties
        public int ServerID
        {
            get { return _serverID; }
            set { _serverID = value; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string DataSource
        {
            get { return _dataSource; }
            set { _dataSource = value; }
        }
        #endregion

        #region Comparison

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysLinkedServer))
            {
                differenceFields = null;
                return false;
            }

            SysLinkedServer CompareObject = entry as SysLinkedServer;
            List<SchemaDifferenceField> differences = null;
            bool bEqual = true;

            if (!(ComparisonHelper.CompareString(_name, CompareObject._name, options.UseCaseSensitiveMatching)))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("Name", "name", _name, CompareObject._name, FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            differenceFields = differences;
            return bEqual;
        }

        #endregion

        #region Object methods

        [XmlIgnore()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> objRet = new List<SysEntry>();

                return objRet;
            }
        }

        [XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get { return null; }
        }

        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get { return _serverID; }
        }

        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override string ObjectName
        {
            get { return _name; }
        }

        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.None; }
        }

        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.LinkedServer; }
        }

        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get { return "Linked Server"; }
        }

        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get { return "Linked Servers"; }
        }

        [XmlIgnore()]
        public override Image Icon
        {
            get { return Resources.SysLinkedServer; }
        }

        [XmlIgnore()]
        public override bool IsComparable
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override bool HasOwner
        {
            get { return false; }
        }

        [XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            StringBuilder objSqlBuilder = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
        {
            break;
        }
                case ScriptGenerationType.Create:
        {
            break;
        }
                case ScriptGenerationType.CreatePostRestore:
        {
            break;
        }
            }

            return new ScriptStorage(new string[] { objSqlBuilder.ToString() }, warnings, this, serverVersion, generationType);
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            return string.Empty;
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }
        #endregion
    }
}
