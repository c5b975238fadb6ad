// Stand-in for Microsoft.Data.ConnectionUI.Dialog (Visual Studio data connection dialog): a WinForms dialog
// that picks a data source/provider and edits a connection string; AddStandardDataSources offers the
// ADO.NET providers registered on this machine.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.Data.ConnectionUI
{
    public class DataConnectionDialog : Form
    {
        private readonly ComboBox _providers = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly TextBox _connectionString = new TextBox { Dock = DockStyle.Fill, Multiline = true };

        public DataConnectionDialog()
        {
            DataSources = new List<DataSource>();
            Text = "Connection Properties";
            Width = 480;
            Height = 240;

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            AcceptButton = ok;
            CancelButton = cancel;

            Controls.Add(_connectionString);
            Controls.Add(_providers);
            Controls.Add(buttons);
        }

        public ICollection<DataSource> DataSources { get; private set; }

        public DataSource SelectedDataSource { get; set; }

        public DataProvider SelectedDataProvider
        {
            get { return _providers.SelectedItem as DataProvider; }
            set
            {
                FillProviders();
                _providers.SelectedItem = value;
            }
        }

        /// <summary>The connection string; the selected provider's builder checks it when one is selected.</summary>
        public string ConnectionString
        {
            get { return _connectionString.Text; }
            set
            {
                var provider = SelectedDataProvider;
                if (!string.IsNullOrEmpty(value) && provider != null)
                {
                    var factory = DbProviderFactories.GetFactory(provider.Name);
                    var builder = factory.CreateConnectionStringBuilder() ?? new DbConnectionStringBuilder();
                    builder.ConnectionString = value;
                }
                _connectionString.Text = value ?? string.Empty;
            }
        }

        public static DialogResult Show(DataConnectionDialog dialog)
        {
            if (dialog == null) throw new ArgumentNullException(nameof(dialog));
            dialog.FillProviders();
            if (dialog._providers.SelectedItem == null && dialog._providers.Items.Count > 0)
            {
                dialog._providers.SelectedIndex = 0;
            }
            return dialog.ShowDialog();
        }

        private void FillProviders()
        {
            if (_providers.Items.Count > 0) return;
            foreach (var provider in DataSources.SelectMany(x => x.Providers))
            {
                _providers.Items.Add(provider);
            }
        }
    }

}
