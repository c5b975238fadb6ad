using System.Security.Cryptography;
using System.Text;
using GarbeNix.TaskFactory.Components.Transforms.Hash;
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
