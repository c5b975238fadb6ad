using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;
using ZENMEFEN.TaskFactory.DimensionMerge;
using Config = ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCDConfiguration;

namespace ZENMEFEN.TaskFactory.DimensionMerge.Tests
{
    /// <summary>
    /// Does the designer's and the data flow engine's part for Dimension Merge SCD: an existing
    /// dimension and a source system, the columns typed as the editor does, every output attached,
    /// and the rows run through PreExecute, PrimeOutput and ProcessInput. Validate, where the
    /// licence check sits, is not called: the tests start behind it.
    /// </summary>
    public class DimensionMergeTests
    {
        private static readonly DateTime Effective = new DateTime(2020, 1, 1);
        private static readonly DateTime Expiry = new DateTime(9999, 12, 31);

        private readonly MainPipeClass _pipe = new MainPipeClass();
        private readonly IDTSComponentMetaData100 _component;
        private readonly CManagedComponentWrapper _wrapper;
        private readonly IDTSOutput100 _existing;
        private readonly IDTSOutput100 _source;

        public DimensionMergeTests()
        {
            _existing = Source("Dimension", "BK", "Name", "City", "Eff", "Exp");
            _source = Source("Staging", "BK", "Name", "City");
            _component = _pipe.ComponentMetaDataCollection.New();
            _component.Name = "Dimension Merge";
            _component.ComponentClassID = typeof(DimensionMergeSCD).AssemblyQualifiedName;
            _wrapper = _component.Instantiate();
            _wrapper.ProvideComponentProperties();
            _pipe.PathCollection.New().AttachPathAndPropagateNotifications(_existing, Input(Config.Input_Type.Existing_Dimension));
            _pipe.PathCollection.New().AttachPathAndPropagateNotifications(_source, Input(Config.Input_Type.Source_System));
        }

        private IDTSOutput100 Source(string name, params string[] columns)
        {
            var source = _pipe.ComponentMetaDataCollection.New();
            source.Name = name;
            var output = source.OutputCollection.New();
            output.Name = name + " Output";
            foreach (string column in columns)
            {
                var c = output.OutputColumnCollection.New();
                c.Name = column;
                if (column == "BK") c.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);
                else if (column == "Eff" || column == "Exp") c.SetDataTypeProperties(DataType.DT_DBTIMESTAMP, 0, 0, 0, 0);
                else c.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            }
            return output;
        }

        private IDTSInput100 Input(Config.Input_Type type) =>
            _component.InputCollection.Cast<IDTSInput100>().Single(i => i.Name == SSISUtility.EnumEx.GetName(type));

        /// <summary>Types the columns and includes every column on every output, as the editor's Finish does.</summary>
        private void Configure(Dictionary<string, Config.SCDColumnType> types, bool memoryOptimized = false, Action<Config> adjust = null)
        {
            var config = new Config(_component);
            config.ReadProperties((IDTSVariableDispenser100)null);
            config.MemoryOptimized = memoryOptimized;
            foreach (Config.InputColumnDefinition icd in config.InputColumnDefinitions)
                icd.SCDColumnType = types[icd.ExistingDimensionColumnName];
            adjust?.Invoke(config);
            config.ReinitializeMetaData(null);
            foreach (Config.Output_Type type in new[] { Config.Output_Type.Unchanged, Config.Output_Type.Deleted })
                foreach (var definition in config.GetOutputColumnDefinitionList(type))
                    definition.IsWantedOnOutput = true;
            config.ConfigureComponent();
            var destination = _pipe.ComponentMetaDataCollection.New();
            destination.Name = "Destination";
            foreach (IDTSOutput100 output in _component.OutputCollection.Cast<IDTSOutput100>().Where(o => o.Name != "Auditing"))
                _pipe.PathCollection.New().AttachPathAndPropagateNotifications(output, destination.InputCollection.New());
        }

        /// <summary>Runs the rows through the component; returns each output's rows as name/value maps.</summary>
        private Dictionary<string, List<Dictionary<string, object>>> Run(object[][] existingRows, object[][] sourceRows)
        {
            _wrapper.PreExecute();
            var outputs = _component.OutputCollection.Cast<IDTSOutput100>().Where(o => o.IsAttached).ToList();
            var buffers = outputs.Select(o => _pipe.BufferManager.CreateBuffer(o.Buffer, _component)).ToArray();
            _wrapper.PrimeOutput(outputs.Count, outputs.Select(o => o.ID).ToArray(), buffers);
            Feed(Config.Input_Type.Existing_Dimension, existingRows);
            Feed(Config.Input_Type.Source_System, sourceRows);
            _wrapper.PostExecute();

            var result = new Dictionary<string, List<Dictionary<string, object>>>();
            for (int i = 0; i < outputs.Count; i++)
            {
                var rows = new List<Dictionary<string, object>>();
                for (int r = 0; r < buffers[i].RowCount; r++)
                    rows.Add(outputs[i].OutputColumnCollection.Cast<IDTSOutputColumn100>().ToDictionary(
                        c => c.Name, c => buffers[i].GetValue(r, _pipe.BufferManager.FindColumnByLineageID(outputs[i].Buffer, c.LineageID))));
                result[outputs[i].Name] = rows;
            }
            return result;
        }

        private void Feed(Config.Input_Type type, object[][] rows)
        {
            var input = Input(type);
            var buffer = _pipe.BufferManager.CreateBuffer(input.Buffer, _component);
            foreach (var row in rows)
            {
                int index = buffer.AddRow();
                for (int i = 0; i < row.Length; i++) buffer.SetValue(index, i, row[i]);
            }
            buffer.SetEndOfRowset();
            _wrapper.ProcessInput(input.ID, buffer);
        }

        [Fact]
        public void ClassifiesEachBusinessKey()
        {
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD2 },
                { "Eff", Config.SCDColumnType.SCD2EffectiveDate }, { "Exp", Config.SCDColumnType.SCD2ExpiryDate },
            });

            var outputs = Run(
                new[]
                {
                    new object[] { 1, "Ann", "Oslo", Effective, Expiry },
                    new object[] { 2, "Bob", "Rome", Effective, Expiry },
                    new object[] { 3, "Cy", "Paris", Effective, Expiry },
                    new object[] { 4, "Dee", "Kiev", Effective, Expiry },
                },
                new[]
                {
                    new object[] { 1, "Ann", "Oslo" },
                    new object[] { 2, "Bobby", "Rome" },
                    new object[] { 3, "Cy", "Lyon" },
                    new object[] { 5, "Eve", "Bern" },
                });

            Assert.Equal(new object[] { 1 }, outputs["Unchanged"].Select(r => r["BK"]));
            Assert.Equal("Bobby", outputs["Updated SCD1"].Single()["Name"]);
            Assert.Equal(3, outputs["Expired SCD2 with SCD1 Changes"].Single()["BK"]);
            Assert.Equal("Paris", outputs["Expired SCD2 with SCD1 Changes"].Single()["City"]);
            Assert.Equal("Lyon", outputs["New SCD2"].Single()["City"]);
            Assert.Equal(Expiry.Year, ((DateTime)outputs["New SCD2"].Single()["Exp"]).Year);
            Assert.Equal(new object[] { 4 }, outputs["Deleted"].Select(r => r["BK"]));
            Assert.Equal("Eve", outputs["New"].Single()["Name"]);
        }

        [Fact]
        public void RoutesADuplicateSourceKeyToInvalidInput()
        {
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD1 },
                { "Eff", Config.SCDColumnType.NotUsed }, { "Exp", Config.SCDColumnType.NotUsed },
            });

            var outputs = Run(
                new[] { new object[] { 1, "Ann", "Oslo", null, null } },
                new[] { new object[] { 1, "Ann", "Oslo" }, new object[] { 1, "Anne", "Oslo" } });

            Assert.Equal(new object[] { 1 }, outputs["Unchanged"].Select(r => r["BK"]));
            var invalid = outputs["Invalid Input"].Single();
            Assert.Equal("Anne", invalid["Name"]);
            Assert.StartsWith("Duplicate Business Key", (string)invalid["Invalid Input Error Description"]);
        }

        [Fact]
        public void RoutesANewRowWithoutItsMappedSurrogateKeyToInvalidInputOnly()
        {
            foreach (var output in new[] { _existing, _source })
            {
                var sk = output.OutputColumnCollection.New();
                sk.Name = "SK";
                sk.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);
            }
            _wrapper.ReinitializeMetaData();
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD1 },
                { "Eff", Config.SCDColumnType.NotUsed }, { "Exp", Config.SCDColumnType.NotUsed }, { "SK", Config.SCDColumnType.SurrogateKey },
            }, adjust: config => config.InputColumnDefinitions.GetItemByExistingDimension("SK").AllowNulls = true);

            var outputs = Run(
                new[] { new object[] { 1, "Ann", "Oslo", null, null, 100 } },
                new[] { new object[] { 1, "Ann", "Oslo", 100 }, new object[] { 2, "Bob", "Rome", null } });

            Assert.Empty(outputs["New"]);
            var invalid = outputs["Invalid Input"].Single();
            Assert.Equal(2, invalid["BK"]);
            Assert.Equal("Surrogate Key not supplied", invalid["Invalid Input Error Description"]);
        }

        [Fact]
        public void ValidatesWhenTheExpiryColumnIsGoneUpstream()
        {
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD2 },
                { "Eff", Config.SCDColumnType.SCD2EffectiveDate }, { "Exp", Config.SCDColumnType.SCD2ExpiryDate },
            });
            _existing.OutputColumnCollection.RemoveObjectByID(_existing.OutputColumnCollection["Exp"].ID);

            var config = new Config(_component);
            config.ReadProperties((IDTSVariableDispenser100)null);

            Assert.NotEqual(DTSValidationStatus.VS_ISVALID, config.Validate((IDTSVariableDispenser100)null));
        }

        [Fact]
        public void MergesSortedInputsAsTheyStreamIn()
        {
            foreach (var output in new[] { _existing, _source })
            {
                output.IsSorted = true;
                output.OutputColumnCollection["BK"].SortKeyPosition = 1;
            }
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD1 },
                { "Eff", Config.SCDColumnType.NotUsed }, { "Exp", Config.SCDColumnType.NotUsed },
            }, memoryOptimized: true);

            var outputs = Run(
                new[] { new object[] { 1, "Ann", "Oslo", null, null }, new object[] { 2, "Bob", "Rome", null, null }, new object[] { 4, "Dee", "Kiev", null, null } },
                new[] { new object[] { 1, "Ann", "Oslo" }, new object[] { 2, "Bob", "Nice" }, new object[] { 3, "Cy", "Lyon" } });

            Assert.Equal(new object[] { 1 }, outputs["Unchanged"].Select(r => r["BK"]));
            Assert.Equal("Nice", outputs["Updated SCD1"].Single()["City"]);
            Assert.Equal(new object[] { 3 }, outputs["New"].Select(r => r["BK"]));
            Assert.Equal(new object[] { 4 }, outputs["Deleted"].Select(r => r["BK"]));
        }

        [Fact]
        public void UpgradeFromVersion5KeepsTheSpecialMembersMapping()
        {
            var members = Source("Members", "MemberKey");
            _pipe.PathCollection.New().AttachPathAndPropagateNotifications(members, Input(Config.Input_Type.Special_Members));
            int dimensionBK = _existing.OutputColumnCollection["BK"].LineageID, sourceBK = _source.OutputColumnCollection["BK"].LineageID, memberKey = members.OutputColumnCollection["MemberKey"].LineageID;
            SSISUtility.CustomProperty.Save(_component, "Existing Dimension Columns", "BK*" + dimensionBK + "*Business Key*DT_I4*0*False");
            SSISUtility.CustomProperty.Save(_component, "Source System Columns", "BK*" + sourceBK + "*" + dimensionBK);
            SSISUtility.CustomProperty.Save(_component, "Special Members Columns", "MemberKey*" + memberKey + "*" + dimensionBK);
            foreach (string output in new[] { "Unchanged", "New", "Updated SCD1", "Expired SCD2", "Invalid Input", "Auditing" })
                SSISUtility.CustomProperty.Save(_component, output + " Output Columns", "");

            new Config(_component).PerformUpgrade(5, null);

            Assert.Equal(new[] { memberKey }, Input(Config.Input_Type.Special_Members).InputColumnCollection.Cast<IDTSInputColumn100>().Select(c => c.LineageID));
        }

        /// <summary>
        /// Opens the editor from the component's UITypeName class, ticks "Allow Nulls" for City and
        /// presses Finish; the column definitions stored on the component then allow nulls for City.
        /// A dialog the editor's base form shows (the licence refuses here) is closed on the way.
        /// </summary>
        [Fact]
        public void EditorSavesAChangedColumnSettingBackToTheComponent()
        {
            Configure(new Dictionary<string, Config.SCDColumnType>
            {
                { "BK", Config.SCDColumnType.BusinessKey }, { "Name", Config.SCDColumnType.SCD1 }, { "City", Config.SCDColumnType.SCD1 },
                { "Eff", Config.SCDColumnType.NotUsed }, { "Exp", Config.SCDColumnType.NotUsed },
            });
            var ui = (Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI)Activator.CreateInstance(typeof(DimensionMergeSCD).Assembly.GetType("ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCDInterface"));
            ui.Initialize(_component, null);
            var timer = new Timer { Interval = 500 };
            int ticks = 0;
            timer.Tick += (s, e) =>
            {
                var editor = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "DimensionMergeSCDEditor");
                foreach (var other in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f != editor).ToList())
                    other.Close();
                if (editor == null || ++ticks < 3 || !editor.Visible) return;
                timer.Stop();
                var grid = (DataGridView)Field(editor, "dgvExistingDimensionInputColumnDefinitions");
                grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["ExistingDimensionColumnName"].Value == "City").Cells["AllowNulls"].Value = true;
                ((Button)Field(editor, "btnFinish")).PerformClick();
            };
            timer.Start();

            Assert.True(ui.Edit(null, null, null));

            var config = new Config(_component);
            config.ReadProperties((IDTSVariableDispenser100)null);
            Assert.True(config.InputColumnDefinitions.GetItemByExistingDimension("City").AllowNulls);
            Assert.False(config.InputColumnDefinitions.GetItemByExistingDimension("Name").AllowNulls);
        }

        /// <summary>Arrival orders 1, 5 and 10 are held; the window 6 to 8 holds none of them.</summary>
        [Fact]
        public void KeysOfAnArrivalOrderWindowHoldingNoKeyAreNone()
        {
            var list = new OrderedHashList<string, int>();
            list.Add("a", 0, 1);
            list.Add("b", 0, 5);
            list.Add("c", 0, 10);

            Assert.Empty(list.GetKeys(6, 8));
        }

        private static object Field(object owner, string name) =>
            owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
    }
}
