using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using GarbeNix.DataGeneration;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.DataSources;
using GarbeNix.DataGeneration.DefaultDataGenerator;
using GarbeNix.DataGeneration.DefaultDataGenerator.Settings;
using GarbeNix.DataGeneration.EventArguments;
using GarbeNix.DataGeneration.Models;
using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
using Xunit;

namespace GarbeNix.DataGeneration.Tests
{
    public class GenerateDataEngineTests
    {
        // GenerateData validates the "BIX" licence first, which is refused here; the tests start behind it, with the
        // engine's own table population step and a target that keeps the rows it is handed (no SQL Server here).
        private sealed class RecordingTarget : DataSourceBase
        {
            public readonly List<object[]> Rows = new List<object[]>();
            public int Inserts;

            public override long InsertData(DataTable dataTable, string connectionString, bool isIdentityInsert)
            {
                Inserts++;
                Rows.AddRange(dataTable.Rows.Cast<DataRow>().Select(r => r.ItemArray));
                return dataTable.Rows.Count;
            }

            public override void DetectDependencies(IEnumerable<IDataGenerationTable> dataGenerationTables, IList<IDataGenerationTable> universeOfTables, IList<KeyValuePair<IDataGenerationTable, IDataGenerationTable>> detectedDependencies) { }
            public override DataTable FillTableBySchemaTableAndColumns(string schemaName, string tableName, IEnumerable<string> columnNames, string connectionString) { return null; }
            public override void RemoveData(string tableName, string connectionString) { }
            public override XElement ToXElement() { return null; }
            public override void FromXElement(XElement element) { }
        }

        [Fact]
        public void GenerateDataNeverGetsPastTheLicenceCheck()
        {
            var engine = new GenerateDataEngine(new DataGenerationSolution { ConnectionString = "Data Source=127.0.0.1" });
            var reports = new List<string>();
            engine.ProgressReported += (sender, e) => reports.Add(e.StatusMessage);
            engine.Error += (sender, e) => reports.Add("error");

            engine.GenerateData();

            Assert.Equal(Properties.Strings.GenerateDataEngine_GenerateData_License_validation_starting___, reports.First());
            Assert.DoesNotContain(Properties.Strings.GenerateDataEngine_GenerateData_License_validation_complete__Thank_you_, reports);
            Assert.DoesNotContain(Properties.Strings.GenerateDataEngine_GenerateData_Validating_data_generation_solution_, reports);
        }

        private static DataGenerationColumn Column(DataGenerationTable table, string name, Type type, int ordinal, IDataGenerator generator)
        {
            return new DataGenerationColumn(table) { Name = name, InternalDataType = type, OrdinalPosition = ordinal, DataGenerator = generator };
        }

        [Fact]
        public void FillsTargetTableFromSequentialStaticGridAndRandomSources()
        {
            var sequential = new SequentialNumberDataSource { Seed = 10, Increment = 5 };
            var names = new DataTable();
            names.Columns.Add("Name", typeof(string));
            names.Rows.Add("Ann");
            names.Rows.Add("Bob");
            var staticGrid = new StaticGridDataSource();
            staticGrid.FillFromDataTable(names);
            var random = new RandomDataGenerator();
            random.LoadOutputs();

            var table = new DataGenerationTable { SchemaName = "dbo", TableName = "People", NumberOfRowsToGenerate = 5, BatchSize = 2 };
            var id = Column(table, "Id", typeof(int), 1, sequential);
            id.DataGeneratorOutput = sequential.Outputs[0];
            var name = Column(table, "Name", typeof(string), 2, staticGrid);
            name.DataGeneratorOutput = staticGrid.Outputs[0];
            var score = Column(table, "Score", typeof(int), 3, random);
            score.DataGeneratorOutput = random.DetectBestAvailableOutputForColumn(score);
            random.Outputs.Add(score.DataGeneratorOutput);
            table.AddColumns(new IDataGenerationColumn[] { id, name, score });

            var engine = new GenerateDataEngine(new DataGenerationSolution());
            var target = new RecordingTarget();
            typeof(GenerateDataEngine).GetMethod("LoadAndPopulateExternalDataSources", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { table.DataGenerators.ToList() });
            var args = new object[] { table, target, "Data Source=127.0.0.1", 5L, 0L };
            typeof(GenerateDataEngine).GetMethod("PopulateDataTable", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(engine, args);

            Assert.Equal(5L, (long)args[4]);
            Assert.Equal(3, target.Inserts);
            Assert.Equal(new object[] { 10, 15, 20, 25, 30 }, target.Rows.Select(r => r[0]));
            Assert.Equal(new object[] { "Ann", "Bob", "Ann", "Bob", "Ann" }, target.Rows.Select(r => r[1]));
            Assert.All(target.Rows, r => Assert.IsType<int>(r[2]));
        }

        [Fact]
        public void StoresAGeneratedZeroInAWholeNumberDecimalColumn()
        {
            var random = new RandomDataGenerator();
            var table = new DataGenerationTable { SchemaName = "dbo", TableName = "Prices", NumberOfRowsToGenerate = 1, BatchSize = 1 };
            var amount = Column(table, "Amount", typeof(decimal), 1, random);
            amount.NumericPrecision = 10;
            amount.DataGeneratorOutput = new DefaultDataGeneratorOutput("Amount", new DecimalSettings { IsUseExplicitValue = true, ExplicitValue = 0m });
            random.Outputs.Add(amount.DataGeneratorOutput);
            table.AddColumns(new IDataGenerationColumn[] { amount });

            var target = new RecordingTarget();
            var args = new object[] { table, target, "Data Source=127.0.0.1", 1L, 0L };
            typeof(GenerateDataEngine).GetMethod("PopulateDataTable", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(new GenerateDataEngine(new DataGenerationSolution()), args);

            Assert.Equal(0m, target.Rows.Single()[0]);
        }

        [Fact]
        public void GeneratesValuesForADecimalColumnOfThirtyEightDigits()
        {
            var column = new DataGenerationColumn { Name = "Total", InternalDataType = typeof(decimal), NumericPrecision = 38 };
            var settings = new DecimalSettings { DataGenerationColumn = column };

            Assert.InRange(settings.GenerateTypeOutput(), 0m, decimal.MaxValue);
        }

        [Fact]
        public void OrdersATableWhoseOnlyForeignKeyReferencesItself()
        {
            var employees = new DataGenerationTable { SchemaName = "dbo", TableName = "Employee" };
            var id = new DataGenerationColumn(employees) { Name = "Id", InternalDataType = typeof(int), OrdinalPosition = 1 };
            var manager = new DataGenerationColumn(employees) { Name = "ManagerId", InternalDataType = typeof(int), OrdinalPosition = 2 };
            employees.AddColumns(new IDataGenerationColumn[] { id, manager });
            employees.AddForeignKey(new DataGenerationForeignKey("FK_Employee_Manager", id, null, manager, 0));

            var ordered = (IList<KeyValuePair<IDataGenerationTable, int>>)typeof(GenerateDataEngine).GetMethod("CreateFlatListOfDataTablesFromRootToLeaves", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { new DataGenerationSolution { Tables = new[] { employees } } });

            Assert.Equal(new IDataGenerationTable[] { employees }, ordered.Select(x => x.Key));
        }

        [Fact]
        public void CharSettingsHoldingCodeZeroAreWrittenAsXmlAndReadBack()
        {
            var ascii = new AsciiCharSettings();
            ascii.FromXElement(XElement.Parse(new AsciiCharSettings { MinValue = (char)0 }.ToXElement().ToString()));
            var chars = new CharSettings { MinValue = 'A' };
            chars.FromXElement(XElement.Parse(new CharSettings().ToXElement().ToString()));

            Assert.Equal((char)0, ascii.MinValue);
            Assert.Equal((char)0, chars.MinValue);
        }
    }
}
