/*
 * Code-behind for an editor that edits a server name and a filter provider option.
 * SetEditableParameters must run first: it finds the StringOption whose ElementName is Server and
 * the first FilterProviderOption, throws if either is missing, and fills the text box. The filter
 * button copies the typed server name into the server option's dirty value before opening the
 * filter editor. TryCommit then promotes both dirty values to the real values.
 */
using System;
using System.Linq;
using System.Windows;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssas2012.Properties;

namespace GarbeNix.Common.Providers.Ssas2012
{
    public partial class SsasEditorControl
    {
        private FilterProviderOption _filterProviderOption;
        private StringOption _serverNameOption;

        public SsasEditorControl() : base()
        {
            InitializeComponent();
        }


        private void EditFilterClick(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrEmpty(ServerNameTextBox.Text))
            {
                DialogProvider.ShowError(Properties.Resources.SsasEditorControl_Server_name_not_set,
                    Properties.Resources.SsasEditorControl_Please_set_the_server_name_before_editing_the_filter);
                return;
            }
            // Stores the typed name only as a dirty value before the editor is created; Value is
            // set on commit.
            _serverNameOption.DirtyValue = ServerNameTextBox.Text;
            var filterEditor = _filterProviderOption.CreateFilterEditor();
            var dialogResult = filterEditor.ShowDialog();
            // ShowDialog returns a nullable bool, and only an explicit true keeps the edited
            // filter provider.
            if (dialogResult.HasValue && dialogResult.Value)
            {
                _filterProviderOption.DirtyValue = filterEditor.ViewModel.FilterProvider;
            }
        }

        public override void TryCommit(Action<bool> onComplete)
        {
            // Reports failure when the parameters were never set.
            if (_serverNameOption == null || _filterProviderOption == null)
            {
                onComplete.Raise(false);
                return;
            }

            _serverNameOption.Value = _serverNameOption.DirtyValue = ServerNameTextBox.Text;
            _filterProviderOption.Value = _filterProviderOption.DirtyValue;

            onComplete.Raise(true);
        }

        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            _serverNameOption = editableParameters != null
                ? (from p in editableParameters.OfType<StringOption>()
                   where p.ElementName == "Server"
                   select p).FirstOrDefault()
                : null;

            _filterProviderOption = editableParameters != null
                ? (from p in editableParameters.OfType<FilterProviderOption>()
                   select p).FirstOrDefault()
                : null;

            if (_serverNameOption == null || _filterProviderOption == null)
                throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");

            ServerNameTextBox.Text = _serverNameOption.Value;
        }
    }
}
