using System.IO;
using GarbeNix.TaskFactory.Components.Transforms.AddressVerification;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.Win32;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class AddressVerificationTests
    {
        private const string Key = @"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory";

        [Fact]
        public void MissingDatabaseIsReportedWhenExecutionStarts()
        {
            var ams = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            var databases = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            File.WriteAllText(Path.Combine(ams, "z4cxlog.dat"), string.Empty);
            Registry.SetValue(Key, "AmsDirectory", ams);
            Registry.SetValue(Key, "AmsDbDirectory", databases);
            try
            {
                var h = new Harness(typeof(AddressVerificationTransform));
                var events = new RecordingEvents();
                h.Pipe.Events = events;

                var error = Assert.Throws<PipelineComponentHResultException>(() => h.Wrapper.PreExecute());

                Assert.StartsWith("Could not open the USPS Address Verification system.", error.Message);
                Assert.Contains(Path.Combine(databases, "ams"), error.Message);
                Assert.Contains(events.Errors, e => e.EndsWith(error.Message));
            }
            finally
            {
                using (var key = Registry.LocalMachine.OpenSubKey(@"Software\GarbeNix\Task Factory", true))
                {
                    key?.DeleteValue("AmsDirectory", false);
                    key?.DeleteValue("AmsDbDirectory", false);
                }
                Directory.Delete(ams, true);
                Directory.Delete(databases, true);
            }
        }
    }
}
