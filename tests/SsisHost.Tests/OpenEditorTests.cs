using System;
using System.IO;
using Xunit;

namespace SsisHost.Tests
{
    public class OpenEditorTests
    {
        /// <summary>
        /// The Sharepoint Documents task's editor opens from the UITypeName its task names; the example plays the user
        /// (types the paths, clicks Save) and the task then holds what was typed, with the connection and list it had.
        /// </summary>
        [Fact]
        public void SharepointTaskEditor_SavesTheTypedPathsIntoTheTask()
        {
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            int code;
            try
            {
                code = Program.Main(new[]
                {
                    "open-editor", "GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask.SharepointDocumentsTaskUI, GarbeNix.TaskFactory.Tasks140.UI",
                    Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarbeNix.TaskFactory.Tasks140.dll"), "GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask.SharepointDocumentsTask",
                    "connection:Docs:SharePointDocumentsTF=ServerURL=http://127.0.0.1:8080/sites/docs", "ConnectionManagerId=connection:Docs", "DocumentsList=Shared Documents",
                    "@LocalFileTextbox=/tmp/report.xlsx", "@FileToDownloadTextbox=Reports/report.xlsx", "@SaveButton",
                });
            }
            finally { Console.SetOut(console); }

            Assert.Equal(0, code);
            Assert.Contains("Editor closed: OK", output.ToString());
            Assert.Contains("LocalPath = /tmp/report.xlsx", output.ToString());
            Assert.Contains("RemotePath = Reports/report.xlsx", output.ToString());
            Assert.Contains("DocumentsList = Shared Documents", output.ToString());
        }
    }
}
