using System;
using System.Windows.Interop;
using GarbeNix.Common.Parameterization;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Views;

namespace GarbeNix.UI.Sql.Dialog
{
    /// <summary>
    /// Represents a dialog in which a user can select a single parameter
    /// <see cref="IParameter"/> from a specified
    /// <see cref="IParameterizationProvider"/>.
    /// </summary>
    public partial class ParameterSelectorDialog
    {
        private readonly ParameterSelector _parameterSelector;

        /// <summary>
        /// Constructs a new instance of a
        /// <see cref="ParameterSelectorDialog"/> with the specified
        /// title, message, and <see cref="IParameterizationProvider"/>.
        /// </summary>
        /// <param name="title">
        /// The title of the dialog.
        /// </param>
        /// <param name="message">
        /// A message giving this user feedback about the inpus they
        /// are making in the dialog.
        /// </param>
        /// <param name="parameterizationProvider">
        /// A <see cref="IParameterizationProvider"/> whose parameters
        /// that the user can select from.
        /// </param>
        /// <param name="validator">
        /// Used to implement a custom check to ensure the selected parameter is valid.
        /// <see cref="IParameter"/> that is to be validated.
        /// </param>
        public ParameterSelectorDialog(string title, string message, IParameterizationProvider parameterizationProvider, Func<IParameter, bool> validator)
        {
            // Must run first: DialogContent, Title and Dispatcher are only usable once the XAML is
            // loaded.
            InitializeComponent();

            Title = title;

            // The selector gets this window's Dispatcher, wrapped, so its work can be brought back
            // onto this window's UI thread.
            _parameterSelector = new ParameterSelector(message, validator, new DispatcherWrapper(Dispatcher));

            _parameterSelector.SetDataContext(parameterizationProvider);
            // Setting DialogResult on a window shown modally closes it, so OK and Cancel both end
            // ShowDialog with true or false.
            _parameterSelector.OnOk = () => DialogResult = true;
            _parameterSelector.OnCancel = () => DialogResult = false;

            DialogContent.Content = _parameterSelector;
        }

        /// <summary>
        /// Gets the <see cref="IParameter"/> that the
        /// user selected, or null if no parameter was selected.
        /// </summary>
        public IParameter SelectedParameter
        {
            get { return _parameterSelector.SelectedParameter; }
        }

        /// <summary>
        /// Shows this dialog with the specified owner.
        /// </summary>
        public bool? ShowDialog(IntPtr owner)
        {
            // EnsureHandle creates the native window before it is shown, so an owner can be
            // attached to it.
            var windowInteropHelper = new WindowInteropHelper(this);
            windowInteropHelper.EnsureHandle();

            // A zero handle means there is no owner, and the window is shown unowned.
            if (owner != IntPtr.Zero)
            {
                windowInteropHelper.Owner = owner;
            }

            return ShowDialog();
        }
    }
}
