using System;
using System.Data;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Profiling;
using Xunit;

namespace GarbeNix.DataGeneration.Tests
{
    public class ProfilerTests
    {
        [Fact]
        public void ReportsStatisticsOfASmallColumn()
        {
            var data = new DataTable();
            data.Columns.Add("Quantity", typeof(int));
            data.Rows.Add(2);
            data.Rows.Add(4);
            data.Rows.Add(DBNull.Value);
            data.Rows.Add(6);

            // The prober set that Profiler.BuildProfile builds for an Int32 column, fed row by row as BuildProfile does.
            // (BuildProfile finds its probers by MEF discovery over this assembly, which Mono can't inspect: it has WPF editors.)
            var prober = new IntegerDistributionProber();
            var proberSet = new ProberSet<int>(new IProber<int>[] { prober }, 0);
            using (var reader = data.CreateDataReader())
            {
                while (reader.Read())
                {
                    proberSet.Probe(reader);
                }
            }

            Assert.Equal(3, prober.Count);
            Assert.Equal(1, prober.NullCount);
            Assert.Equal(2d, prober.Minimum);
            Assert.Equal(6d, prober.Maximum);
            Assert.Equal(4d, prober.Mean);
            Assert.Equal(Math.Sqrt(8d / 3d), prober.StandardDeviation, 10);
        }

        [Fact]
        public void ProfilesACharacterColumn()
        {
            var data = new DataTable();
            data.Columns.Add("Grade", typeof(char));
            data.Rows.Add('A');
            data.Rows.Add('C');

            var prober = new CharacterDistributionProber();
            var proberSet = new ProberSet<char>(new IProber<char>[] { prober }, 0);
            using (var reader = data.CreateDataReader())
            {
                while (reader.Read())
                {
                    proberSet.Probe(reader);
                }
            }

            Assert.Equal(2, prober.Count);
            Assert.Equal(65d, prober.Minimum);
            Assert.Equal(67d, prober.Maximum);
        }
    }
}
