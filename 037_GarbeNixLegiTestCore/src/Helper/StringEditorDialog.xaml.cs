using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Interaction logic for StringEditorDialog.xaml
    /// </summary>
    public partial class StringEditorDialog : Window
    {
        /// <summary>
        /// Constructor for modal dialog.
        /// </summary>
        /// <param name="title">The Dialog title</param>
        /// <param name="value">The value being edited.</param>
        public StringEditorDialog(string title, string value)
        {
            InitializeComponent();
            // Value starts as the passed-in text, so closing the dialog any way other than OK
            // leaves the caller with the original value.
            ValueTextBox.Text = Value = value;
            Title = title;
        }

        /// <summary>
        /// Returns the resulting text.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Not confusing.")]
        public string Value { get; private set; }

        #region Private Functions

        /// <summary>
        /// Cancel only closes; Value keeps the text it was constructed with.
        /// </summary>
        private void CancelClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void OkClick(object sender, RoutedEventArgs e)
        {
            // The edited text is copied into Value only here, before the window closes, so only OK
            // changes the result.
            Value = ValueTextBox.Text;
            Close();
        }

        #endregion
    }
}
