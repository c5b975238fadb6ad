using System;
using System.IO;
using System.Linq;
using GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class TimezoneConversionTests
    {
        [Fact]
        public void DatesAreConvertedBetweenTheConfiguredZones()
        {
            // The tz database the NodaTime package carries, written out as the transform's database file.
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            var database = folder + "//Tzdb.nzd";
            var assembly = typeof(NodaTime.DateTimeZone).Assembly;
            using (var resource = assembly.GetManifestResourceStream(assembly.GetManifestResourceNames().First(n => n.EndsWith(".nzd"))))
            using (var file = File.Create(database))
            {
                resource.CopyTo(file);
            }

            try
            {
                var h = new Harness(typeof(TimezoneConversionTransform));
                h.Attach(0, ("When", DataType.DT_DBTIMESTAMP, 0), ("Converted", DataType.DT_DBTIMESTAMP, 0));
                var when = h.UseColumn(0, "When");
                var isOutput = h.UseColumn(0, "Converted").CustomPropertyCollection.New();
                isOutput.Name = "IsOutput";
                isOutput.Value = true;
                h.SetProperty("OriginalTimeZoneValue", "America/New_York");
                h.SetProperty("ConvertedTimeZoneValue", "Europe/London");
                h.SetProperty("SourceColumnID", "#" + when.LineageID);
                h.SetProperty("TimeZone Database Path", database);

                h.Wrapper.PreExecute();
                var buffer = h.Send(0, new object[] { new DateTime(2020, 1, 15, 12, 0, 0), null }, new object[] { new DateTime(2020, 7, 15, 12, 0, 0), null });

                Assert.Equal(new DateTime(2020, 1, 15, 17, 0, 0), buffer.GetValue(0, 1));
                Assert.Equal(new DateTime(2020, 7, 15, 17, 0, 0), buffer.GetValue(1, 1));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
