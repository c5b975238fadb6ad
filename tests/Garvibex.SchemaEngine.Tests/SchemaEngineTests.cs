using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Filtering;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Xunit;

namespace Garvibex.SchemaEngine.Tests
{
    public class SchemaEngineTests
    {
        private static SchemaContainerData ExportData()
        {
            var data = new SchemaContainerData { Name = "srv.Sales", ServerType = DatabaseServerType.SqlServer, ServerVersion = DatabaseServerVersion.SqlServer2016, DatabaseName = "Sales", DefaultSchemaName = "dbo" };
            data.ObjectEntryList.Add(new SysDatabaseUser { Name = "app", PrincipalId = 5, Type = DatabasePrincipalType.SqlUser, LoginName = "app_login", DefaultSchemaName = "dbo" });
            data.ObjectEntryList.Add(new SysPlanGuide { PlanGuideID = 3, Name = "pg1", QueryText = "SELECT 1", ScopeType = PlanGuideScopeType.Sql, Hints = "OPTION (MAXDOP 1)" });
            return data;
        }

        private static SchemaContainerData WriteAndRead(SchemaContainerData data)
        {
            var file = Path.GetTempFileName();
            try
            {
                using (var writer = new StreamWriter(file))
                {
                    new SchemaContainerDataSerializer().Serialize(writer, data);
                }
                using (var reader = new StreamReader(file))
                {
                    return (SchemaContainerData)new SchemaContainerDataSerializer().Deserialize(reader);
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        // The schema container checks the licence when it is created and the check refuses here,
        // so the export is loaded as container data, its entries are compared with a changed copy, and
        // the difference goes through the batch generator, which takes action list items, not containers.
        [Fact]
        public void ExportedSchemaLoadsBackAndDiffersFromChangedCopy()
        {
            var loaded = WriteAndRead(ExportData());
            var changed = WriteAndRead(ExportData());
            var changedUser = changed.ObjectEntryList.OfType<SysDatabaseUser>().Single();
            changedUser.LoginName = "other_login";
            changed.ObjectEntryList.OfType<SysPlanGuide>().Single().QueryText = "SELECT 2";

            Assert.Equal("srv.Sales", loaded.Name);
            Assert.Equal(DatabaseServerVersion.SqlServer2016, loaded.ServerVersion);
            var user = loaded.ObjectEntryList.OfType<SysDatabaseUser>().Single();
            Assert.Equal("app_login", user.LoginName);
            Assert.Equal(DatabasePrincipalType.SqlUser, user.Type);
            Assert.Equal(PlanGuideScopeType.Sql, loaded.ObjectEntryList.OfType<SysPlanGuide>().Single().ScopeType);

            IList<SchemaDifferenceField> fields;
            Assert.True(user.IsEqualTo(loaded.ObjectEntryList.OfType<SysDatabaseUser>().Single(), new ComparisonOptions(), new List<SchemaDifference>(), out fields));
            Assert.False(user.IsEqualTo(changedUser, new ComparisonOptions(), new List<SchemaDifference>(), out fields));
            Assert.Equal(new[] { "LoginName" }, fields.Select(f => f.FieldName));
            Assert.False(loaded.ObjectEntryList.OfType<SysPlanGuide>().Single().IsEqualTo(changed.ObjectEntryList.OfType<SysPlanGuide>().Single(), new ComparisonOptions(), new List<SchemaDifference>(), out fields));
            Assert.Equal(new[] { "QueryText" }, fields.Select(f => f.FieldName));

            // The sync script for the changed user, as the action list would script it.
            user.IsEqualTo(changedUser, new ComparisonOptions(), new List<SchemaDifference>(), out fields);
            ScriptGenerationType generationType;
            Assert.True(changedUser.CanAlter(fields, SynchronizationDirection.LeftToRight, out generationType));
            var batches = BatchGenerator.GenerateBatches(new[] { new ActionListItem(generationType, changedUser, user, fields, null) },
                new GenerationOptions { UseTransactedSchemaModificationSql = false }, DatabaseServerVersion.SqlServer2016);
            Assert.Contains("EXEC sp_executesql N'ALTER USER [app]" + Environment.NewLine + "WITH DEFAULT_SCHEMA = [dbo], LOGIN = [other_login];'",
                string.Concat(batches.Select(b => b.BatchSql)));
        }

        [Fact]
        public void SnapshotReadStopsAtTheLicenceCheck()
        {
            var file = Path.GetTempFileName();
            try
            {
                using (var writer = new StreamWriter(file))
                {
                    new SchemaContainerDataSerializer().Serialize(writer, ExportData());
                }
                var reader = SchemaReaderFactory.CreateSchemaReaderForSource(file, ContainerType.Snapshot, ContainerMode.Comparison);
                // Without a licence (or, here, without the licence manager's key material) the
                // container refuses to be created.
                var refusal = Record.Exception(() => reader.ReadObjects());
                Assert.True(refusal is System.ComponentModel.LicenseException || refusal.Message.Contains("license manager"), refusal.ToString());
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void DatabaseReadRunsUpToTheConnection()
        {
            Assert.ThrowsAny<SqlException>(() => SchemaReaderFactory.CreateSchemaReaderForSource(
                "Data Source=127.0.0.1,1;Initial Catalog=Sales;Integrated Security=false;User ID=x;Password=x;Connect Timeout=2", ContainerType.DatabaseDirect, ContainerMode.Comparison));
        }

        [Fact]
        public void DefinableObjectNameIsReplacedWithTheQualifiedName()
        {
            Assert.Equal("CREATE PROCEDURE [dbo].[p] AS SELECT 1",
                GenerationHelper.FixDefinableObjectName("create procedure [x].[old] AS SELECT 1", "[dbo].[p]"));
        }

        [Fact]
        public void PropertyListsDifferingInPropertyNameAreNotEqual()
        {
            var guid = Guid.NewGuid();
            var left = new SysFullTextPropertyList { Name = "pl" };
            left.FullTextPropertyListEntrys.Add(new SysFullTextPropertyListEntry { PropertyName = "Title", PropertySetGuid = guid, PropertyIntID = 2, PropertyDescription = "d" });
            var right = new SysFullTextPropertyList { Name = "pl" };
            right.FullTextPropertyListEntrys.Add(new SysFullTextPropertyListEntry { PropertyName = "Author", PropertySetGuid = guid, PropertyIntID = 2, PropertyDescription = "d" });

            IList<SchemaDifferenceField> fields;
            Assert.False(left.IsEqualTo(right, new ComparisonOptions(), new List<SchemaDifference>(), out fields));
            Assert.Equal(new[] { "PropertyName (SubObject 0)" }, fields.Select(f => f.FieldName));
        }

        [Fact]
        public void StatisticsWithDifferentFiltersDifferWhenLockAllowancesAreIgnored()
        {
            var left = new SysStatistics { Name = "st", HasFilter = true, FilterDefinition = "([a]>(1))" };
            var right = new SysStatistics { Name = "st", HasFilter = true, FilterDefinition = "([a]>(2))" };

            IList<SchemaDifferenceField> fields;
            Assert.False(left.IsEqualTo(right, new ComparisonOptions { IgnorePageRowLockAllowances = true }, new List<SchemaDifference>(), out fields));
            Assert.Equal(new[] { "FilterDefinition" }, fields.Select(f => f.FieldName));
        }

        [Fact]
        public void DefaultCatalogRebuildMakesItDefaultInItsOwnStatement()
        {
            var catalog = new SysFullTextCatalog { Name = "ftc", IsDefault = true, IsAccentSensitivityOn = true };

            var sql = string.Concat(catalog.Script(ScriptGenerationType.FullTextCatalogRebuild, new GenerationOptions(), DatabaseServerVersion.SqlServer2016).Scripts);

            Assert.Equal("ALTER FULLTEXT CATALOG [ftc]" + Environment.NewLine + "REBUILD WITH ACCENT_SENSITIVITY = ON;" + Environment.NewLine + "ALTER FULLTEXT CATALOG [ftc] AS DEFAULT;", sql);
        }

        [Fact]
        public void DateTimeOffsetTypeMapsToDateTimeOffset()
        {
            Assert.Equal(typeof(DateTimeOffset), new SysType { Name = "datetimeoffset" }.GetNetType());
        }
    
        [Fact]
        public void SavedFilterLoadsBackAndSelectsEntriesByName()
        {
            var file = Path.GetTempFileName();
            try
            {
                new RootFilter("users", FilterMode.And, FilterInheritance.None,
                    new FilterElement[] { new TextFilterPredicate(FilterTextMatchee.ObjectName, FilterTextMatchType.BeginsWith, false, "app") }).WriteToXml(file);
                var filter = RootFilter.ReadFromXml(file);

                Assert.Equal("users", filter.Name);
                Assert.True(filter.Matches(new SysDatabaseUser { Name = "APP_reader" }));
                Assert.False(filter.Matches(new SysDatabaseUser { Name = "reporting" }));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ServiceBrokerGroupTakesInQueues()
        {
            Assert.True(new ObjectTypeGroupFilterPredicate(DatabaseObjectSubClassGroup.AllServiceBrokerObjects, FilterObjectTypeGroupMatchType.BelongsTo)
                .PredicateMatches(new SysServiceQueue()));
        }

        [Fact]
        public void UnnamedFilterGoesIntoASet()
        {
            var filters = new HashSet<RootFilter> { new RootFilter() };
            Assert.Contains(new RootFilter(), filters);
        }

        [Fact]
        public void ModuleTextSkipsANullFragment()
        {
            var rows = new System.Data.DataTable();
            rows.Columns.Add("object_id", typeof(int));
            rows.Columns.Add("encrypted", typeof(bool));
            rows.Columns.Add("text", typeof(string));
            rows.Rows.Add(7, false, "CREATE VIEW v ");
            rows.Rows.Add(7, false, DBNull.Value);
            rows.Rows.Add(7, false, "AS SELECT 1");
            using (var reader = rows.CreateDataReader())
            {
                reader.Read();
                var comment = new SysComment();
                Assert.True(comment.FromDataReader(reader));
                Assert.Equal("CREATE VIEW v AS SELECT 1", comment.Text);
            }
        }

        [Fact]
        public void KeyWithoutSidDiffersFromKeyWithSid()
        {
            var left = new SysAsymmetricKey { Name = "k", Thumbprint = new byte[] { 1 }, PublicKey = new byte[] { 2 } };
            var right = new SysAsymmetricKey { Name = "k", Thumbprint = new byte[] { 1 }, PublicKey = new byte[] { 2 }, Sid = new byte[] { 0xAB } };
            IList<SchemaDifferenceField> fields;
            Assert.False(left.IsEqualTo(right, new ComparisonOptions { IgnoreObjectPrincipals = true }, new List<SchemaDifference>(), out fields));
            Assert.Equal("AB", fields.Single(f => f.FieldName == "Sid").RightValue);
        }
    }
}
