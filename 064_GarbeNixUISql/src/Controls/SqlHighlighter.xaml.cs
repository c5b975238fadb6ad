/*
 * Hosts a syntax-highlighting editor named Editor for SQL and exposes its text and read-only state
 * as dependency properties. The constructor loads a language definition from an embedded resource
 * into the editor's document. A single static callback then copies each property change into the
 * editor. The copy goes one way only: the code here never writes editor edits back into Text.
 */
#region Using Statements

using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;

#endregion

namespace GarbeNix.UI.Sql.Controls
{
    public partial class SqlHighlighter : UserControl
    {
        /// <summary>
        /// Defaults to true, but WPF does not run the callback for a registered default, so the
        /// document keeps its own read-only state until this property is set.
        /// </summary>
        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register("IsReadOnly", typeof (bool), typeof (SqlHighlighter),
                                                                                                    new PropertyMetadata(true, PropertyChangedCallback));

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof (string), typeof (SqlHighlighter),
                                                                                             new PropertyMetadata(string.Empty, PropertyChangedCallback));

        public SqlHighlighter()
        {
            // A Telerik theme is assigned only when none exists, and before InitializeComponent so
            // the XAML controls pick it up.
            if (Telerik.Windows.Controls.StyleManager.ApplicationTheme == null)
            {
                Telerik.Windows.Controls.StyleManager.ApplicationTheme = new Telerik.Windows.Controls.Windows8Theme();
            }
            InitializeComponent();
            var serializer = new SyntaxLanguageDefinitionSerializer();
            using (Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(
                                                                                      "GarbeNix.UI.Sql.Controls.Sql.langdef"))
            {
                // A missing resource gives a null stream, and the editor falls back to a newly
                // created language named SimpleLanguage.
                Editor.Document.Language = stream == null ? new SyntaxLanguage("SimpleLanguage") : serializer.LoadFromStream(stream);
            }
        }

        public bool IsReadOnly
        {
            get { return (bool) GetValue(IsReadOnlyProperty); }
            set { SetValue(IsReadOnlyProperty, value); }
        }

        public string Text
        {
            get { return (string) GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }


        private static void PropertyChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            var sql = dependencyObject as SqlHighlighter;
            if (sql == null)
                return;

            // Both properties share this callback, so the property in the event arguments decides
            // which editor setting changes.
            if (dependencyPropertyChangedEventArgs.Property == IsReadOnlyProperty)
            {
                if (dependencyPropertyChangedEventArgs.NewValue is bool)
                {
                    sql.Editor.Document.IsReadOnly = (bool) dependencyPropertyChangedEventArgs.NewValue;
                }
            }
            else if (dependencyPropertyChangedEventArgs.Property == TextProperty)
            {
                // Replaces the editor's whole text, and a null value is passed on as it is.
                sql.Editor.Text = dependencyPropertyChangedEventArgs.NewValue as string;
            }
        }
    }
}
