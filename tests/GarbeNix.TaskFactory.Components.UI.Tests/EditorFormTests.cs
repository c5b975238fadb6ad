using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GarbeNix.TaskFactory.Components.Destinations.Xml;
using GarbeNix.TaskFactory.Components.Transforms.Hash;
using GarbeNix.TaskFactory.Components.Transforms.Xml;
using GarbeNix.TaskFactory.Components.UI.Destinations.Xml;
using GarbeNix.TaskFactory.Components.UI.Transforms.Hash;
using GarbeNix.TaskFactory.Components.UI.Transforms.Xml;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

// WinForms windows of two test classes opened at once on two threads crash Mono's text rendering: one class at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarbeNix.TaskFactory.Components.UI.Tests
{
    /// <summary>
    /// The WinForms editors opened as the designer opens them: on a component fed by an upstream output, the editor
    /// shows a saved setting, a field is changed, OK is clicked and the component holds the change.
    /// </summary>
    public class EditorFormTests
    {
        /// <summary>The component fed by an upstream output of text columns: CustomerName, then any others named.</summary>
        private static IDTSComponentMetaData100 AddComponent(Type componentType, out IDTSOutputColumn100 upstreamColumn, params string[] otherColumns)
        {
            var pipe = new MainPipeClass();
            var source = pipe.ComponentMetaDataCollection.New();
            var sourceOutput = source.OutputCollection.New();
            foreach (var name in new[] { "CustomerName" }.Concat(otherColumns))
            {
                var column = sourceOutput.OutputColumnCollection.New();
                column.Name = name;
                column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            }
            upstreamColumn = sourceOutput.OutputColumnCollection[0];

            var component = pipe.ComponentMetaDataCollection.New();
            component.ComponentClassID = componentType.AssemblyQualifiedName;
            component.Instantiate().ProvideComponentProperties();
            pipe.PathCollection.New().AttachPathAndPropagateNotifications(sourceOutput, component.InputCollection[0]);
            return component;
        }

        private static IDTSCustomProperty100 Property(IDTSCustomPropertyCollection100 properties, string name) =>
            properties.Cast<IDTSCustomProperty100>().Single(p => p.Name == name);

        private static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        private sealed class NoServices : IServiceProvider
        {
            public object GetService(Type serviceType) => null;
        }

        /// <summary>
        /// Opens the editor modally and, once it shows and no other box (e.g. the licence check's) is open, lets the
        /// user's part run on it; returns what Edit returns. Other boxes are closed so the test never hangs.
        /// </summary>
        private static bool RunEditor(IDtsComponentUI editor, IDTSComponentMetaData100 component, Package package, Action<Form> userPart, List<string> messages)
        {
            editor.Initialize(component, new NoServices());
            int ticks = 0;
            bool acted = false;
            Form editorForm = null;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    ticks++;
                    bool othersOpen = false;
                    foreach (Form open in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                    {
                        if (editorForm == null && open is BaseForm) editorForm = open;
                        else if (open != editorForm)
                        {
                            messages.Add(open.Text);
                            othersOpen |= open.Visible;
                            open.Close();
                        }
                    }
                    if (editorForm != null && !acted && !othersOpen)
                    {
                        acted = true;
                        var target = editorForm;
                        target.BeginInvoke(new MethodInvoker(() => userPart(target)));
                    }
                    else if (ticks > 50)
                    {
                        foreach (Form open in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList()) open.Close();
                    }
                };
                timer.Start();
                bool result = editor.Edit(null, package.Variables, package.Connections);
                timer.Stop();
                return result;
            }
        }

        [Fact]
        public void HashEditorLoadsTheSeparatorAndSavesAHashOfTheAddedColumnsInTheirOrder()
        {
            var component = AddComponent(typeof(HashTransform), out var upstreamColumn, "City");
            int cityLineageId = component.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection[1].LineageID;
            Property(component.CustomPropertyCollection, "Separator Character").Value = ";";
            string shownSeparator = null;
            var messages = new List<string>();

            bool saved = RunEditor(new HashTransformUI(), component, new Package(), form =>
            {
                shownSeparator = Find<TextEdit>(form, "SeparatorTextEdit").Text;
                Find<TextEdit>(form, "SeparatorTextEdit").Text = "-";
                Find<SimpleButton>(form, "AddOutputButton").PerformClick();
                Find<ComboBoxEdit>(form, "AlgorithmComboBox").SelectedItem = Hasher.HashType.Sha256;
                var available = Find<ListBoxControl>(form, "AvailableColumnsListBox");
                available.SelectedIndex = 1;
                Find<SimpleButton>(form, "AddInputButton").PerformClick();
                available.SelectedIndex = 0;
                Find<SimpleButton>(form, "AddInputButton").PerformClick();
                Find<SimpleButton>(form, "OKButton").PerformClick();
            }, messages);

            Assert.True(saved, string.Join("; ", messages));
            Assert.Equal(";", shownSeparator);
            Assert.Equal("-", Property(component.CustomPropertyCollection, "Separator Character").Value);
            var hash = component.OutputCollection[0].OutputColumnCollection[0];
            Assert.Equal((int)Hasher.HashType.Sha256, Property(hash.CustomPropertyCollection, "HashType").Value);
            Assert.Equal("#" + cityLineageId + ",#" + upstreamColumn.LineageID, Property(hash.CustomPropertyCollection, "InputIDs").Value);
            Assert.Equal(64, hash.Length);
            Assert.All(component.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>(), c => Assert.Equal(DTSUsageType.UT_READONLY, c.UsageType));
            Assert.Equal(2, component.InputCollection[0].InputColumnCollection.Count);
        }

        [Fact]
        public void XmlOutputEditorLoadsTheXsdAndSavesTheFileConnectionAndMappedColumn()
        {
            var component = AddComponent(typeof(XmlDestination2), out var upstreamColumn);
            string xsd = "<Customers><Customer><Name>#" + upstreamColumn.LineageID + "</Name></Customer></Customers>";
            Property(component.CustomPropertyCollection, "XSD").Value = xsd;
            var package = new Package();
            var file = package.Connections.Add("FILE");
            file.Name = "customers.xml";
            string shownXsd = null;
            var messages = new List<string>();

            bool saved = RunEditor(new XmlDestination2UI(), component, package, form =>
            {
                shownXsd = Find<MemoEdit>(form, "XsdMemoEdit").Text;
                Find<ComboBoxEdit>(form, "ConnectionComboBox").SelectedItem = "customers.xml";
                Find<CheckEdit>(form, "PrettyFormattingCheckEdit").Checked = false;
                Find<SimpleButton>(form, "OKButton").PerformClick();
            }, messages);

            Assert.True(saved, string.Join("; ", messages));
            Assert.Equal(xsd, shownXsd);
            Assert.Equal(file.ID, component.RuntimeConnectionCollection["XMLFILECONNECTION"].ConnectionManagerID);
            Assert.Equal(false, Property(component.CustomPropertyCollection, "Use Pretty Formatting").Value);
            Assert.Equal(upstreamColumn.LineageID, component.InputCollection[0].InputColumnCollection[0].LineageID);
        }

        [Fact]
        public void XmlGeneratorEditorLoadsTheRootElementAndSavesTheTemporaryFileSetting()
        {
            var component = AddComponent(typeof(XmlTransform), out var upstreamColumn);
            Property(component.CustomPropertyCollection, "RootElementName").Value = "Customers";
            string shownRoot = null;
            var messages = new List<string>();

            bool saved = RunEditor(new XmlGeneratorUI(), component, new Package(), form =>
            {
                shownRoot = Find<TextEdit>(form, "RootElementTextEdit").Text;
                Find<MemoEdit>(form, "XsdMemoEdit").Text = "<Customers><Name>#" + upstreamColumn.LineageID + "</Name></Customers>";
                Find<CheckEdit>(form, "UseTemporaryFileCheckEdit").Checked = true;
                Find<SimpleButton>(form, "OKButton").PerformClick();
            }, messages);

            Assert.True(saved, string.Join("; ", messages));
            Assert.Equal("Customers", shownRoot);
            Assert.Equal(true, Property(component.CustomPropertyCollection, "Use Temporary File").Value);
            Assert.Equal(upstreamColumn.LineageID, component.InputCollection[0].InputColumnCollection[0].LineageID);
        }
    }
}
