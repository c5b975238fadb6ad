using System.IO;
using GarbeNix.Common.AddressVerification;
using Xunit;

namespace GarbeNix.Common.AddressVerification.Tests
{
    public class VerifierTests
    {
        [Fact]
        public void MissingProgramFolderIsReportedByName()
        {
            var missing = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

            var error = Assert.Throws<DirectoryNotFoundException>(() => Verifier.GetInstance(missing));

            Assert.Equal(missing, error.Message);
        }

        [Fact]
        public void OpenWithoutDatabaseThrowsOpenConfigurationException()
        {
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            try
            {
                var verifier = Verifier.GetInstance(folder);
                var ams = Path.Combine(folder, "ams");

                var error = Assert.Throws<OpenConfigurationException>(() => verifier.Open(ams, Path.Combine(folder, "dpv"), Path.Combine(folder, "lacslink"), Path.Combine(folder, "suitelink"), folder));

                Assert.True(error.OpenCode > 0);
                Assert.Equal(error.OpenCode, error.ErrorCode);
                Assert.Contains(ams, error.Diagnostics);
                // The failed open releases the shared instance, so the next call builds a new one.
                Assert.NotSame(verifier, Verifier.GetInstance(folder));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void GetConfigurationWithoutDatabaseReturnsNull()
        {
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            var verifier = Verifier.GetInstance(folder);
            try
            {
                Assert.Null(verifier.GetConfiguration(Path.Combine(folder, "ams"), Path.Combine(folder, "dpv"), Path.Combine(folder, "lacslink"), Path.Combine(folder, "suitelink"), folder));
            }
            finally
            {
                verifier.Dispose();
                Directory.Delete(folder, true);
            }
        }
    }
}
