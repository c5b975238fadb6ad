using System;
using System.IO;
using Xunit;

namespace SsisHost.Tests
{
    public class RunComponentTests
    {
        /// <summary>The example attaches the CSV as the component's input and stops where the licence check refuses.</summary>
        [Fact]
        public void TrimPlus_IsDrivenUpToTheLicenceCheck()
        {
            string csv = Path.GetTempFileName();
            File.WriteAllText(csv, "Name,City\n  Ann  ,Oslo\nBob,\n");
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            int code;
            try
            {
                string assembly = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZENMEFEN.TaskFactory140.dll");
                code = Program.Main(new[] { "run-component", assembly, "ZENMEFEN.TaskFactory.TrimPlusTransform.TrimPlusTransform", csv });
            }
            finally
            {
                Console.SetOut(console);
                File.Delete(csv);
            }

            Assert.Equal(1, code);
            Assert.Contains("input of 2 columns, 2 rows; 2 outputs", output.ToString());
            // The licence manager refuses here: its own message, or the product's "not registered" one.
            Assert.Matches("Stopped: .*(license manager|not registered)", output.ToString());
        }

        /// <summary>A connection given on the command line is handed to the component's runtime connection.</summary>
        [Fact]
        public void RuntimeConnection_IsHandedToTheComponent()
        {
            string csv = Path.GetTempFileName();
            File.WriteAllText(csv, "Name\nAnn\n");
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            try
            {
                string assembly = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZENMEFEN.TaskFactory140.dll");
                Program.Main(new[] { "run-component", assembly, "ZENMEFEN.TaskFactory.AdvancedLookupCacheTransform.AdvancedLookupCacheTransform", csv, "connection:ConnectionManager:AdvancedLookupCache=" });
            }
            finally
            {
                Console.SetOut(console);
                File.Delete(csv);
            }

            // Without the connection, AcquireConnections stops with 0xC020801B; with it, the licence check is reached.
            Assert.DoesNotContain("0xC020801B", output.ToString());
            Assert.Matches("Stopped: .*(license manager|not registered)", output.ToString());
        }
    }
}
