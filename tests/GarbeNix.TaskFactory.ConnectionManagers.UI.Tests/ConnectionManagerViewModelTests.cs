using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.ConnectionManagers.Excel;
using GarbeNix.TaskFactory.ConnectionManagers.UI;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ViewModel;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    // The editors' view models over connection managers in a package (no window is opened).
    public class ConnectionManagerViewModelTests
    {
        private sealed class RecordingDialogService : ITfDialogService
        {
            public readonly List<string> Messages = new List<string>();

            public DialogResult ShowMessage(string message, string title) { Messages.Add(message); return DialogResult.OK; }
            public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons) { return ShowMessage(message, title); }
            public void ShowErrorMessage(string message, string title) { Messages.Add(message); }
            public string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true) { return string.Empty; }
        }

        private static ConnectionManager AddConnection(string connectionType)
        {
            // Loads the runtime assembly, so the package finds the connection manager by its ConnectionType.
            typeof(ExcelConnectionManager).ToString();
            return new Package().Connections.Add(connectionType);
        }

        [Fact]
        public void ExcelEditorLoadsTheFilePathAndSavesTheChangedOne()
        {
            var connection = AddConnection("ExcelConnectionTF");
            ((ExcelConnectionManager)connection.InnerObject).FilePath = @"/data/old.xlsx";
            var closed = false;

            var viewModel = new ExcelConnectionViewModel(connection, new RecordingDialogService());
            viewModel.RequestClose += () => closed = true;
            Assert.Equal(@"/data/old.xlsx", viewModel.FilePath);

            viewModel.FilePath = @"/data/new.xlsx";
            viewModel.SaveCommand.Execute(null);

            Assert.True(closed);
            Assert.Equal(@"/data/new.xlsx", ((ExcelConnectionManager)connection.InnerObject).FilePath);
        }

        [Fact]
        public void AzureStorageEditorLoadsTheAccountAndSavesTheChangedKey()
        {
            var connection = AddConnection("AzureStorageConnectionTF");
            var manager = (AzureStorageConnectionManager)connection.InnerObject;
            manager.AccountName = "account1";
            manager.AccountKey = "key1";

            var viewModel = new AzureStorageConnectionViewModel(connection, new RecordingDialogService());
            viewModel.RequestClose += () => { };
            Assert.Equal("account1", viewModel.AccountName);
            Assert.Equal("key1", viewModel.AccountKey);

            viewModel.AccountKey = "key2";
            viewModel.SaveCommand.Execute(null);

            Assert.Equal("account1", manager.AccountName);
            Assert.Equal("key2", manager.GetAccountKey());
        }

        [Fact]
        public void ExcelEditorRejectsAnEmptyFilePathAndKeepsTheSavedOne()
        {
            var connection = AddConnection("ExcelConnectionTF");
            ((ExcelConnectionManager)connection.InnerObject).FilePath = @"/data/old.xlsx";
            var dialogs = new RecordingDialogService();
            var closed = false;

            var viewModel = new ExcelConnectionViewModel(connection, dialogs);
            viewModel.RequestClose += () => closed = true;
            viewModel.FilePath = string.Empty;
            viewModel.SaveCommand.Execute(null);

            Assert.False(closed);
            Assert.Equal("Please choose a file path.\n", Assert.Single(dialogs.Messages));
            Assert.Equal(@"/data/old.xlsx", ((ExcelConnectionManager)connection.InnerObject).FilePath);
        }
    }
}
