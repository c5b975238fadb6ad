using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using GarbeNix.TaskFactory.Components.Transforms.Hash;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class HashTransformTests
    {
        [Fact]
        public void RowsGetTheHashOfTheirColumnsJoinedBySeparator()
        {
            var h = new Harness(typeof(HashTransform));
            h.Attach(0, ("First", DataType.DT_WSTR, 50), ("Second", DataType.DT_WSTR, 50));
            var first = h.UseColumn(0, "First");
            var second = h.UseColumn(0, "Second");
            var hashColumn = h.Component.OutputCollection[0].OutputColumnCollection.New();
            hashColumn.Name = "Hash";
            hashColumn.SetDataTypeProperties(DataType.DT_WSTR, 64, 0, 0, 0);
            var type = hashColumn.CustomPropertyCollection.New();
            type.Name = "HashType";
            type.Value = (int)Hasher.HashType.Sha256;
            var ids = hashColumn.CustomPropertyCollection.New();
            ids.Name = "InputIDs";
            ids.Value = "#" + first.LineageID + ",#" + second.LineageID;

            h.Wrapper.PreExecute();
            var buffer = h.Send(0, new object[] { "alpha", "beta" }, new object[] { "alpha", null });

            Assert.Equal(Sha256("alpha|beta"), buffer.GetValue(0, 2));
            // A null column adds the (empty) null placeholder after the separator.
            Assert.Equal(Sha256("alpha|"), buffer.GetValue(1, 2));
        }

        [Fact]
        public void RowsOfTheBufferThatEndsTheRowsetAreHashed()
        {
            var h = new Harness(typeof(HashTransform));
            h.Attach(0, ("Name", DataType.DT_WSTR, 50));
            AddHashColumn(h, h.UseColumn(0, "Name"));

            h.Wrapper.PreExecute();
            var input = h.Component.InputCollection[0];
            var buffer = h.Pipe.BufferManager.CreateBuffer(input.Buffer, h.Component);
            buffer.SetValue(buffer.AddRow(), 0, "alpha");
            buffer.SetEndOfRowset();
            h.Wrapper.ProcessInput(input.ID, buffer);

            Assert.Equal(Sha256("alpha"), buffer.GetValue(0, 1));
        }

        [Fact]
        public void NumbersHashTheSameWhateverTheCulture()
        {
            var h = new Harness(typeof(HashTransform));
            h.Attach(0, ("Amount", DataType.DT_R8, 0));
            AddHashColumn(h, h.UseColumn(0, "Amount"));

            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                h.Wrapper.PreExecute();
                var buffer = h.Send(0, new object[] { 1.5 });
                Assert.Equal(Sha256("1.5"), buffer.GetValue(0, 1));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        private static void AddHashColumn(Harness h, IDTSInputColumn100 input)
        {
            var hashColumn = h.Component.OutputCollection[0].OutputColumnCollection.New();
            hashColumn.Name = "Hash";
            hashColumn.SetDataTypeProperties(DataType.DT_WSTR, 64, 0, 0, 0);
            var type = hashColumn.CustomPropertyCollection.New();
            type.Name = "HashType";
            type.Value = (int)Hasher.HashType.Sha256;
            var ids = hashColumn.CustomPropertyCollection.New();
            ids.Name = "InputIDs";
            ids.Value = "#" + input.LineageID;
        }

        private static string Sha256(string text)
        {
            using (var sha = SHA256.Create())
            {
                var sb = new StringBuilder();
                foreach (var b in sha.ComputeHash(Encoding.UTF8.GetBytes(text))) sb.Append(b.ToString("X2"));
                return sb.ToString();
            }
        }
    }
}
