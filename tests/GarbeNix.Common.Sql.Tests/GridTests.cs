using System;
using System.Data;
using System.Data.SqlTypes;
using System.IO;
using System.Linq;
using GarbeNix.Common.Sql.DataGrid.Formatting;
using GarbeNix.Common.Sql.RowStoreGrid;
using Microsoft.SqlServer.Types;
using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class GridTests
    {
        private static DataTable People()
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add(3, "Carol");
            table.Rows.Add(1, "Alice");
            table.Rows.Add(2, DBNull.Value);
            return table;
        }

        [Fact]
        public void GridIsLoadedSortedWrittenToAFileAndReadBack()
        {
            var file = Path.GetTempFileName();
            try
            {
                using (var grids = new GridCollection(People().CreateDataReader(), false))
                {
                    grids[0].Sort(new[] { new GridSortKey(0, false, "Id") });
                    grids.WriteToFile(file);
                }

                using (var read = GridCollection.ReadFromFile(file, true))
                {
                    var grid = read[0];
                    Assert.Equal(new[] { "Id", "Name" }, new[] { grid.ColumnName(0), grid.ColumnName(1) });
                    Assert.Equal(typeof(int), grid.ColumnType(0));
                    var rows = grid.Select(r => r.ToArray()).ToList();
                    Assert.Equal(new object[] { 1, 2, 3 }, rows.Select(r => r[0]).ToArray());
                    Assert.Equal("Alice", rows[0][1]);
                    Assert.Equal(DBNull.Value, rows[1][1]);
                    Assert.True(grid.IsSorted(new[] { new GridSortKey(0, false) }));
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void DescendingKeySortsInReverseAndIsSortedChecksTheRows()
        {
            using (var grid = new Grid(People().CreateDataReader(), false))
            {
                Assert.False(grid.IsSorted(new[] { new GridSortKey(1, false) }));

                grid.Sort(new[] { new GridSortKey(0, true) });

                Assert.Equal(new object[] { 3, 2, 1 }, grid.Select(r => r[0]).ToArray());
            }
        }

        [Fact]
        public void ReloadedGridIsSortedAgainByTheSameKeys()
        {
            using (var grid = new Grid(People().CreateDataReader(), false))
            {
                var keys = new[] { new GridSortKey(0, false) };
                grid.Sort(keys);

                grid.FromDataReader(People().CreateDataReader());
                grid.Sort(keys);

                Assert.Equal(new object[] { 1, 2, 3 }, grid.Select(r => r[0]).ToArray());
            }
        }

        [Fact]
        public void SortingRejectsAKeyOutsideTheColumnsAndDiskGridsRejectSorting()
        {
            using (var memory = new Grid(People().CreateDataReader(), false))
            using (var disk = new Grid(People().CreateDataReader(), true))
            {
                Assert.Throws<InvalidOperationException>(() => memory.Sort(new[] { new GridSortKey(5, false) }));
                Assert.Throws<InvalidOperationException>(() => disk.Sort(new[] { new GridSortKey(0, false) }));
                Assert.Equal(3, disk.RowCount);
            }
        }

        [Fact]
        public void SpatialValuesKeepTheirSpatialReferenceIdThroughAByteArray()
        {
            var table = new DataTable();
            table.Columns.Add("Shape", typeof(SqlGeometry));
            table.Columns.Add("Place", typeof(SqlGeography));
            table.Rows.Add(SqlGeometry.STGeomFromText(new SqlChars("POINT (1 2)"), 4326), SqlGeography.STGeomFromText(new SqlChars("POINT (1 2)"), 4269));
            byte[] bytes;
            using (var grids = new GridCollection(table.CreateDataReader(), false))
            {
                bytes = grids.WriteToByteArray();
            }

            using (var read = GridCollection.ReadFromByteArray(bytes, false))
            {
                var row = read[0].Single().ToArray();
                Assert.Equal(4326, ((SqlGeometry)row[0]).STSrid.Value);
                Assert.Equal(4269, ((SqlGeography)row[1]).STSrid.Value);
            }
        }

        [Fact]
        public void ReadingAStreamWithoutTheSignatureFails()
        {
            Assert.Throws<InvalidDataException>(() => GridCollection.ReadFromByteArray(Compress(new byte[] { 1, 2, 3, 4, 5, 6, 7, 8 }), false));
        }

        private static byte[] Compress(byte[] data)
        {
            using (var output = new MemoryStream())
            {
                using (var gzip = new System.IO.Compression.GZipStream(output, System.IO.Compression.CompressionMode.Compress, true))
                {
                    gzip.Write(data, 0, data.Length);
                }

                return output.ToArray();
            }
        }
    }
}
