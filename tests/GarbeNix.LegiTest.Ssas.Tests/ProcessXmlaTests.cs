using System.IO;
using GarbeNix.LegiTest.Ssas.Helpers;
using Xunit;

namespace GarbeNix.LegiTest.Ssas.Tests
{
    // The process actions' generated code calls XmlaHelper, which builds the command and sends it through the XMLA
    // client. No server is here: the client's answer is an error that quotes the command, which the helper raises.
    public class ProcessXmlaTests
    {
        private static string CommandSent(System.Action process)
        {
            return Assert.Throws<IOException>(process).Message;
        }

        [Fact]
        public void ProcessCubeSendsAnXmlaProcessOfTheCube()
        {
            var sent = CommandSent(() => XmlaHelper.ProcessCube("localhost", "Sales DB", "Sales", "ProcessFull", true));

            Assert.Contains("<Process xmlns=\"http://schemas.microsoft.com/analysisservices/2003/engine\">", sent);
            Assert.Contains("<Type>ProcessFull</Type>", sent);
            Assert.Contains("<DatabaseID>Sales DB</DatabaseID>", sent);
            Assert.Contains("<CubeID>Sales</CubeID>", sent);
        }

        [Fact]
        public void ProcessDimensionEscapesIdsForXml()
        {
            var sent = CommandSent(() => XmlaHelper.ProcessDimension("localhost", "R&D", "Date <Fiscal>", "ProcessUpdate", true));

            Assert.Contains("<DatabaseID>R&amp;D</DatabaseID>", sent);
            Assert.Contains("<DimensionID>Date &lt;Fiscal&gt;</DimensionID>", sent);
            Assert.Contains("<Type>ProcessUpdate</Type>", sent);
        }

        [Fact]
        public void ProcessTableSendsATmslRefreshWithJsonEscapedIds()
        {
            var sent = CommandSent(() => XmlaHelper.ProcessTable("localhost", "Model", "Sales \"2024\"", "Full", true));

            Assert.Contains("\"refresh\"", sent);
            Assert.Contains("\"type\": \"Full\"", sent);
            Assert.Contains("\"database\": \"Model\"", sent);
            Assert.Contains("\"table\": \"Sales \\\"2024\\\"\"", sent);
        }

        [Fact]
        public void ProcessDatabaseChoosesXmlaOrTmsl()
        {
            Assert.Contains("<DatabaseID>Model</DatabaseID>", CommandSent(() => XmlaHelper.ProcessDatabase("localhost", "Model", "ProcessDefault", true, true)));
            Assert.Contains("\"database\": \"Model\"", CommandSent(() => XmlaHelper.ProcessDatabase("localhost", "Model", "Automatic", false, true)));
        }

        [Fact]
        public void FailureIsQuietWhenTheActionDoesNotFailOnIt()
        {
            XmlaHelper.ProcessCube("localhost", "Sales DB", "Sales", "ProcessFull", false);
        }
    }
}
