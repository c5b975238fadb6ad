using System;
using System.IO;
using GarbeNix.LegiTest.Core.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    /// <summary>
    /// The run-time helpers that the generated file steps and file assertions call, on a temp folder.
    /// </summary>
    public class FileStepTests : IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "legitest-" + Guid.NewGuid().ToString("N"));

        public FileStepTests()
        {
            Directory.CreateDirectory(_folder);
        }

        public void Dispose()
        {
            Directory.Delete(_folder, true);
        }

        [Fact]
        public void LineAndMatchCountsReadTheFile()
        {
            var file = Path.Combine(_folder, "log.txt");
            File.WriteAllText(file, "error one\nok\nerror two error three\n");

            Assert.Equal(3, FileHelper.CountLines(file));
            Assert.Equal(3, FileHelper.CountMatches(file, "error", true));
        }

        [Fact]
        public void ContentComparisonFollowsTheOptions()
        {
            Assert.True(FileHelper.CompareContent("Alpha\r\nBeta", "alpha\nbeta", true, false, true));
            Assert.False(FileHelper.CompareContent("Alpha\r\nBeta", "alpha\nbeta", false, false, true));
            Assert.False(FileHelper.CompareContent("Alpha", "Gamma", true, true, true));
        }

        [Fact]
        public void FixedWidthFileLoadsIntoAGrid()
        {
            var file = Path.Combine(_folder, "fixed.txt");
            File.WriteAllText(file, "ID NAME \n1  Ann  \n22 Bob  \n");
            var info = new FixedWidthFileSourceInformation
            {
                FileName = file,
                HasHeaders = true,
                FileType = GarbeNix.Common.FileHandling.FlatFileType.RaggedRight
            };
            info.Columns.Add(new GarbeNix.Common.FileHandling.FlatFileColumn("ID", new[] { typeof(int) }) { Width = 3, SelectedType = typeof(int) });
            info.Columns.Add(new GarbeNix.Common.FileHandling.FlatFileColumn("NAME", new[] { typeof(string) }) { Width = 5, SelectedType = typeof(string) });

            var copy = FixedWidthFileSourceInformationSerializer.ReadFromByteArray(info.WriteToByteArray());
            using (var grid = FixedWidthFileSourceLoader.LoadGrid(copy, false, 0))
            {
                Assert.Equal(2, grid.RowCount);
                Assert.Equal(2, grid.ColumnCount);
            }
        }
    }
}
