using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.TaskFactory.Components.Sources.FileGateway;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.UI;
using GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.UI.Tests
{
    /// <summary>
    /// The editors' view models over a component the pipeline stand-in creates, as the designer hands it to the
    /// editor; no window is opened.
    /// </summary>
    public class EditorViewModelTests
    {
        private static IDTSComponentMetaData100 NewComponent(Type componentType)
        {
            var component = new MainPipeClass().ComponentMetaDataCollection.New();
            component.ComponentClassID = componentType.AssemblyQualifiedName;
            component.Instantiate().ProvideComponentProperties();
            return component;
        }

        private static string Property(IEnumerable<CustomProperty> properties, string name)
        {
            return (string)properties.First(p => p.Name == name).Value;
        }

        private class Dialogs : ITfDialogService
        {
            public readonly List<string> Messages = new List<string>();
            public string FileToOpen = string.Empty;
            public DialogResult ShowMessage(string message, string title) { Messages.Add(title + ": " + message); return DialogResult.OK; }
            public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons) => ShowMessage(message, title);
            public void ShowErrorMessage(string message, string title) => ShowMessage(message, title);
            public string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true) => FileToOpen;
        }

        private class Services : IServiceProvider
        {
            public object GetService(Type serviceType) => null;
        }

        private static RestSourceFormViewModel RestEditor(IMetaDataWrapper wrapper, Dialogs dialogs, List<IMetaDataWrapper> saved, out ConnectionManager connection)
        {
            // Made by its class name: the stand-in's look-up by connection type also reads the editors' WPF types,
            // which don't load under Mono. The designer's creation name is the connection type.
            connection = new Package().Connections.Add(typeof(RestConnectionManager).AssemblyQualifiedName);
            var manager = new ConnectionManagerWrapper(connection) { CreationName = "RestConnectionManagerTF" };
            return new RestSourceFormViewModel(wrapper, new Services(), dialogs, new[] { manager },
                new VariablesWrapper(), (ref IMetaDataWrapper w, IEnumerable<ConnectionManagerWrapper> c) => saved.Add(w));
        }

        [Fact]
        public void RestSourceEditorLoadsTheEndPointAndSavesTheChangedOne()
        {
            var component = NewComponent(typeof(RestSource));
            component.CustomPropertyCollection.Cast<IDTSCustomProperty100>().First(p => p.Name == "End Point").Value = "http://127.0.0.1/orders";
            var wrapper = new MetaDataWrapper(component);
            var saved = new List<IMetaDataWrapper>();
            var editor = RestEditor(wrapper, new Dialogs(), saved, out var connection);
            Assert.Equal("http://127.0.0.1/orders", editor.EndPoint);

            editor.EndPoint = "http://127.0.0.1/customers";
            editor.SelectedConnectionManager = editor.ConnectionManagers.First(c => c.ID == connection.ID);
            editor.OutputColumns.Add(new OutputColumn { Name = "Id", DataType = DataType.DT_I4, ColumnMetadata = "id" });
            editor.SaveCommand.Execute(null);

            Assert.Same(wrapper, saved.Single());
            Assert.Equal("http://127.0.0.1/customers", Property(wrapper.CustomProperties, "End Point"));
            Assert.Equal("id", Property(wrapper.Outputs.First().OutputColumns.Single().Properties, "Token Path"));
        }

        [Fact]
        public void RestSourceEditorRefusesToSaveAnEmptyEndPoint()
        {
            var saved = new List<IMetaDataWrapper>();
            var dialogs = new Dialogs();
            var editor = RestEditor(new MetaDataWrapper(NewComponent(typeof(RestSource))), dialogs, saved, out var connection);
            editor.SelectedConnectionManager = editor.ConnectionManagers.First(c => c.ID == connection.ID);
            editor.OutputColumns.Add(new OutputColumn { Name = "Id", DataType = DataType.DT_I4, ColumnMetadata = "id" });

            editor.SaveCommand.Execute(null);

            Assert.Empty(saved);
            Assert.Contains("Validation Failed: API Endpoint cannot be empty.", dialogs.Messages.Single());
        }

        [Fact]
        public void FileGatewaySourceEditorKeepsTheEditedColumnsWhenTheFileChooserIsCancelled()
        {
            string csv = System.IO.Path.GetTempFileName();
            System.IO.File.WriteAllText(csv, "Id,Name\n1,Ann\n");
            var dialogs = new Dialogs { FileToOpen = csv };
            var editor = new FileGatewaySourceViewModel(NewComponent(typeof(FileGatewaySource)), new Services(), dialogs);
            editor.ChooseFile(string.Empty);
            editor.Columns.First().OutputColumnName = "CustomerId";

            dialogs.FileToOpen = string.Empty;
            editor.ChooseFile(editor.FilePath);

            Assert.Equal(new[] { "CustomerId", "Name" }, editor.Columns.Select(c => c.OutputColumnName));
        }

        [Fact]
        public void RestSourceEditorSavesANonUnicodeTextColumn()
        {
            var component = NewComponent(typeof(RestSource));
            component.CustomPropertyCollection.Cast<IDTSCustomProperty100>().First(p => p.Name == "End Point").Value = "http://127.0.0.1/orders";
            var wrapper = new MetaDataWrapper(component);
            var saved = new List<IMetaDataWrapper>();
            var dialogs = new Dialogs();
            var editor = RestEditor(wrapper, dialogs, saved, out var connection);
            editor.SelectedConnectionManager = editor.ConnectionManagers.First(c => c.ID == connection.ID);
            var notes = new OutputColumn { Name = "Notes", DataType = DataType.DT_TEXT, ColumnMetadata = "notes" };
            editor.OutputColumns.Add(notes);
            editor.SetOutputColumnDataType(notes);

            editor.SaveCommand.Execute(null);

            Assert.Empty(dialogs.Messages);
            Assert.Same(wrapper, saved.Single());
        }

        [Fact]
        public void FileGatewaySourceEditorSavedTwiceKeepsOneInvalidOutputColumnPerFileColumn()
        {
            string csv = System.IO.Path.GetTempFileName();
            System.IO.File.WriteAllText(csv, "Id,Name\n1,Ann\n");
            var component = NewComponent(typeof(FileGatewaySource));
            var dialogs = new Dialogs { FileToOpen = csv };
            var editor = new FileGatewaySourceViewModel(component, new Services(), dialogs);
            editor.RequestClose += delegate { };
            editor.ChooseFile(string.Empty);
            editor.Columns.First().OutputColumnName = "CustomerId";
            editor.RowValidationRules.Add(new Telerik.Windows.Data.FilterDescriptor("Id", Telerik.Windows.Data.FilterOperator.IsNotNull, null));
            editor.SaveCommand.Execute(null);

            var reopened = new FileGatewaySourceViewModel(component, new Services(), dialogs);
            reopened.RequestClose += delegate { };
            reopened.SaveCommand.Execute(null);

            Assert.Empty(dialogs.Messages);
            Assert.Equal(2, component.OutputCollection[1].ExternalMetadataColumnCollection.Count);
            Assert.Equal(2, component.OutputCollection[1].OutputColumnCollection.Count);
        }

        private static IDTSComponentMetaData100 UnpackComponentAfter(params string[] upstreamColumns)
        {
            var pipe = new MainPipeClass();
            var upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New();
            foreach (var name in upstreamColumns)
            {
                var column = upstream.OutputColumnCollection.New();
                column.Name = name;
                column.SetDataTypeProperties(DataType.DT_WSTR, 100, 0, 0, 0);
            }
            var component = pipe.ComponentMetaDataCollection.New();
            component.ComponentClassID = typeof(UnpackDataTransform).AssemblyQualifiedName;
            component.Instantiate().ProvideComponentProperties();
            pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection[0]);
            return component;
        }

        [Fact]
        public void UnpackEditorSavesTheFormatChosenWithTheChangeFormatCommand()
        {
            var component = UnpackComponentAfter("Payload");
            var dialogs = new Dialogs();
            var editor = new UnpackDataViewModel(component, dialogs);
            editor.RequestClose += delegate { };
            editor.PackedDataColumn = editor.InputColumnsForPackedData.Single();

            editor.ChangeFormatCommand.Execute(PackedDataFormatEnum.Json);
            editor.SaveCommand.Execute(null);

            Assert.Empty(dialogs.Messages);
            Assert.Equal(PackedDataFormatEnum.Json, (PackedDataFormatEnum)component.CustomPropertyCollection["Packed Data Format"].Value);
        }

        [Fact]
        public void UnpackEditorKeepsAPassThroughColumnThatBecomesThePackedColumn()
        {
            var component = UnpackComponentAfter("Payload", "Note");
            var dialogs = new Dialogs();
            var editor = new UnpackDataViewModel(component, dialogs);
            editor.RequestClose += delegate { };
            editor.PackedDataColumn = editor.InputColumnsForPackedData.Single(c => c.Name == "Payload");
            editor.InputColumnsToIncludeInOutput.Single(c => c.Name == "Note").IsSelected = true;
            editor.SaveCommand.Execute(null);

            var reopened = new UnpackDataViewModel(component, dialogs);
            reopened.RequestClose += delegate { };
            reopened.PackedDataColumn = reopened.InputColumnsForPackedData.Single(c => c.Name == "Note");
            reopened.InputColumnsToIncludeInOutput.Single(c => c.Name == "Note").IsSelected = false;
            reopened.SaveCommand.Execute(null);

            Assert.Empty(dialogs.Messages);
            var packed = component.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>().Single();
            Assert.Equal("Note", packed.Name);
            Assert.Contains(packed.CustomPropertyCollection.Cast<IDTSCustomProperty100>(), p => p.Name == "Is Packed Data Column");
        }

        [Fact]
        public void DelimitedUnpackSettingsLoadAndSaveTheColumnDelimiter()
        {
            var component = NewComponent(typeof(UnpackDataTransform));
            var unpacked = component.OutputCollection[1];
            var delimiter = unpacked.CustomPropertyCollection.New();
            delimiter.Name = "Column Delimiter";
            delimiter.Value = ";";
            var settings = new DelimitedFormatSettingsViewModel(component, new Dialogs(), 1);
            Assert.Equal(";", settings.ColumnDelimiter);

            settings.ColumnDelimiter = "|";
            settings.Save();

            Assert.Equal("|", unpacked.CustomPropertyCollection.Cast<IDTSCustomProperty100>().Single(p => p.Name == "Column Delimiter").Value);
        }

        [Fact]
        public void PickingAMappingAgainShowsItsLinksOnceOnTheSurface()
        {
            var pipe = new MainPipeClass();
            var component = pipe.ComponentMetaDataCollection.New();
            foreach (var name in new[] { "Parent", "Child" })
            {
                var upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New();
                var column = upstream.OutputColumnCollection.New();
                column.Name = name + "Id";
                column.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);
                var input = component.InputCollection.New();
                input.Name = name;
                pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, input);
            }
            var mapping = new InputMapping(new Input { Name = "Parent" }, new Input { Name = "Child" },
                new System.Collections.ObjectModel.ObservableCollection<InputColumnMapping> { new InputColumnMapping(new InputColumn { Name = "ParentId" }, new InputColumn { Name = "ChildId" }) });
            var surface = new Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl();
            var viewModel = new DtsSurfaceMappingControlViewModel(surface, new ToolTip(), component);

            viewModel.RefreshMappingSurface(mapping);
            viewModel.RefreshMappingSurface(mapping);

            Assert.Single(surface.Connections);
        }
    }
}
