using System;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Options;
using GarbeNix.UI.PropertyGrid;
using Xunit;

namespace GarbeNix.UI.PropertyGrid.Tests
{
    public class PropertyStoreTests
    {
        [Fact]
        public void OptionGroupBecomesValidatedItemsThatSaveBack()
        {
            var timeout = new Int32Option("Timeout", "Timeout", "Seconds to wait.", 30, 1, 600);
            var server = new StringOption("Server", "Server", "The server name.", "localhost");
            var group = new OptionGroup("Connection", "Connection", "Connection settings.") { timeout, server };

            var store = new ValidatingPropertyStore(new IOptionGroup[] { group }, IntPtr.Zero);
            var items = store.OfType<ValidatedPropertyStoreItem>().ToList();

            Assert.Equal(new[] { "Connection_Timeout", "Connection_Server" }, items.Select(x => x.PropertyName));
            Assert.Equal("Connection", items[0].Category);
            string message;
            Assert.True(items[0].Validate("45", out message));
            Assert.Equal(string.Empty, message);

            items[0].Value = 45;
            Assert.True(store.IsDirty);
            store.ApplyValuesToBackingStore();
            Assert.Equal(45, timeout.Value);
        }

        [Fact]
        public void InvalidValuesAreRejectedWithTheirMessage()
        {
            var timeout = new Int32Option("Timeout", "Timeout", "Seconds to wait.", 30, 1, 600);
            var server = new StringOption("Server", "Server", "The server name.", "localhost");
            var group = new OptionGroup("Connection", "Connection", "Connection settings.") { timeout, server };
            var items = new ValidatingPropertyStore(new IOptionGroup[] { group }, IntPtr.Zero).OfType<ValidatedPropertyStoreItem>().ToList();

            string message;
            Assert.False(items[0].Validate("601", out message));
            Assert.Equal("Timeout must not be more than 600.", message);
            Assert.False(items[0].Validate("0", out message));
            Assert.Equal("Timeout must not be less than 1.", message);
            Assert.False(items[0].Validate("soon", out message));
            Assert.Equal("'soon' is not a valid Int32 value.", message);
            Assert.False(items[1].Validate(string.Empty, out message));
            Assert.Equal("Server must have a value.", message);
        }
    
        [Fact]
        public void GridKeepsAnInvalidEditOutOfTheOption()
        {
            var timeout = new Int32Option("Timeout", "Timeout", "Seconds to wait.", 30, 1, 600);
            var group = new OptionGroup("Connection", "Connection", "Connection settings.") { timeout };
            using (var form = new Form())
            using (var grid = new ValidatingRadPropertyGrid { Dock = DockStyle.Fill })
            {
                form.Controls.Add(grid);
                form.Show();
                grid.SelectedObject = new ValidatingPropertyStore(new IOptionGroup[] { group }, form.Handle);
                var spin = Find<NumericUpDown>(grid);

                spin.Value = 700;
                Assert.True(grid.InError);
                Assert.Equal("Timeout must not be more than 600.", grid.Items["Connection_Timeout"].ErrorMessage);
                Assert.NotEqual(700, timeout.DirtyValue);

                spin.Value = 45;
                Assert.False(grid.InError);
                Assert.Equal(45, timeout.DirtyValue);
            }
        }

        private static T Find<T>(Control parent) where T : Control
        {
            foreach (Control child in parent.Controls)
            {
                var found = child as T ?? Find<T>(child);
                if (found != null)
                {
                    return found;
                }
            }
            return null;
        }
    }
}
