/*
 * Hosts an inner SQL editor control and exposes it as ISqlEditor, forwarding most members straight
 * to that control. A two-way bindable Text property is kept in step with the editor document.
 * Setting Connection decides ConnectionString, which in turn loads or clears the editor broker's
 * schema. While the control is loaded, it rebuilds the syntax highlighting from Visual Studio
 * theme colors on every theme change, falling back to the language's default styles when the
 * colors cannot be read.
 */
namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;

    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
    using ActiproSoftware.Windows.Extensions;
    using Microsoft.VisualStudio;
    using Microsoft.VisualStudio.PlatformUI;
    using Microsoft.VisualStudio.Shell;
    using Microsoft.VisualStudio.Shell.Interop;

    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.SqlEditor;
    using GarbeNix.SqlEditor.EditorServices;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.Tokenization;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Helper;

    using Color = System.Windows.Media.Color;

    public partial class VsSqlEditorControl : ISqlEditor
    {
        /// <summary>
        /// Backing delegate for the TextChanged event; it is raised after every document edit, once
        /// Text already holds the new text.
        /// </summary>
        private EventHandler<EventArgs> _textChanged;
        /// <summary>
        /// True only while a document edit is being copied into Text, so OnTextChanged can tell
        /// that change apart from one made by a binding or a caller.
        /// </summary>
        private bool _settingText;

        public VsSqlEditorControl()
        {
            InitializeComponent();

            // The theme subscription lives only between Loaded and Unloaded, while the document
            // subscription below lasts for the control's lifetime.
            Loaded += OnLoaded;
            Unloaded += OnUnloaded;

            editorControl.Document.TextChanged += DocumentOnTextChanged;
        }

        /// <summary>
        /// Binds two-way by default, so edits typed in the editor flow back to the bound source.
        /// WPF calls OnTextChanged only when the value actually changes.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register(
                "Text", typeof(string), typeof(VsSqlEditorControl), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnTextChanged));

        private void DocumentOnTextChanged(object sender, ActiproSoftware.Text.TextSnapshotChangedEventArgs textSnapshotChangedEventArgs)
        {
            // Without this flag, OnTextChanged would write the same text straight back into the
            // inner editor control during its own change notification.
            _settingText = true;
            Text = textSnapshotChangedEventArgs.NewSnapshot.Text;
            _settingText = false;

            // Raised after Text is updated, so handlers that read Text see the edited content.
            _textChanged.Raise(this);
        }

        /// <summary>
        /// Pushes external changes of Text, from bindings or the setter, into the inner editor.
        /// </summary>
        private static void OnTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var editor = d as VsSqlEditorControl;
            if (editor != null)
            {
                if (editor._settingText)
                {
                    return;
                }

                // A null or non-string value becomes an empty editor rather than being passed
                // through.
                editor.editorControl.Text = e.NewValue as string ?? string.Empty;
            }
        }

        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        public event EventHandler<EventArgs> TextChanged
        {
            add { _textChanged += value; }
            remove { _textChanged -= value; }
        }

        /// <summary>
        /// Defaults to true, so the run-query button is shown unless a caller turns it off.
        /// </summary>
        public static readonly DependencyProperty RunQueryAvailableProperty =
            DependencyProperty.Register(
                "RunQueryAvailable", typeof(bool), typeof(VsSqlEditorControl), new PropertyMetadata(true, OnRunQueryAvailableChanged));

        public bool RunQueryAvailable
        {
            get { return (bool)GetValue(RunQueryAvailableProperty); }
            set { SetValue(RunQueryAvailableProperty, value); }
        }

        private static void OnRunQueryAvailableChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var editor = d as VsSqlEditorControl;
            if (editor == null)
            {
                return;
            }

            // Any value that is not a bool falls back to true. Collapsed hides the button and also
            // frees its layout space.
            var runQueryAvailable = e.NewValue as bool? ?? true;
            editor.runQueryButton.Visibility = runQueryAvailable ? Visibility.Visible : Visibility.Collapsed;
        }

        public static readonly DependencyProperty ConnectionProperty =
            DependencyProperty.Register(
                "Connection", typeof(IConnection), typeof(VsSqlEditorControl), new PropertyMetadata(null, OnConnectionChanged));

        public IConnection Connection
        {
            get { return (IConnection)GetValue(ConnectionProperty); }
            set { SetValue(ConnectionProperty, value); }
        }

        private static void OnConnectionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var editor = d as VsSqlEditorControl;
            if (editor == null)
            {
                return;
            }

            // For now we are only supporting the SQL Server broker
            var conn = e.NewValue as IConnection;
            // Only a connection whose provider name equals System.Data.SqlClient, ignoring case,
            // passes its connection string on. For example, a connection with provider
            // system.data.sqlclient passes its string, while a null connection or any other
            // provider sets ConnectionString to null, which clears the schema.
            if (conn != null && string.Equals(conn.ProviderInvariantName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase))
            {
                editor.ConnectionString = conn.ConnectionString;
            }
            else
            {
                editor.ConnectionString = null;
            }
        }

        /// <summary>
        /// The default is an empty string, and WPF does not run the change callback for the
        /// default, so no schema load happens until a value is actually set.
        /// </summary>
        public static readonly DependencyProperty ConnectionStringProperty =
            DependencyProperty.Register(
                "ConnectionString", typeof(string), typeof(VsSqlEditorControl), new PropertyMetadata(string.Empty, OnConnectionStringChanged));

        public string ConnectionString
        {
            get { return (string)GetValue(ConnectionStringProperty); }
            set { SetValue(ConnectionStringProperty, value); }
        }

        /// <summary>
        /// Keeps the broker's schema matched to the current connection string.
        /// </summary>
        private static void OnConnectionStringChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var editor = d as VsSqlEditorControl;
            if (editor == null)
            {
                return;
            }

            var connectionString = e.NewValue as string;
            // Only null counts as no connection. An empty string is still handed to LoadSchema.
            if (connectionString != null)
            {
                try
                {
                    editor.Broker.LoadSchema(connectionString, false);
                }
                catch (ArgumentException)
                {
                    // A string that LoadSchema rejects with ArgumentException leaves the same
                    // state as no connection: both the completion cache and the schema are
                    // cleared, so nothing from an earlier connection lingers.
                    editor.Broker.ClearCompletionCache();
                    editor.Broker.ClearSchema();
                }
            }
            else
            {
                editor.Broker.ClearCompletionCache();
                editor.Broker.ClearSchema();
            }
        }

        private void OnUnloaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // ThemeChanged is a static event, so unsubscribing here stops it from keeping a
            // reference to an unloaded control.
            VSColorTheme.ThemeChanged -= VsColorThemeOnThemeChanged;
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            VSColorTheme.ThemeChanged += VsColorThemeOnThemeChanged;
            // Styles are built on each load, so a theme switched while the control was unloaded is
            // picked up when it is shown again.
            editorControl.SetHighlighting(BuildHighlightingStyleRegistry(Resources));
        }

        /// <summary>
        /// Rebuilt from scratch on every theme change, which also resets the shared
        /// content-provider factory to match the new colors.
        /// </summary>
        private void VsColorThemeOnThemeChanged(ThemeChangedEventArgs themeChangedEventArgs)
        {
            editorControl.SetHighlighting(BuildHighlightingStyleRegistry(Resources));
        }

        /// <summary>
        /// Returns a style registry built from the current theme's colors, or the language default
        /// registry when the shell service is missing, the keyword color comes back black, or any
        /// step throws. As a side effect it sets the static ContentProviderFactory.Instantiator and
        /// edits the hyperlink brush in the given resources.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Errors from IVsUIShell not predictable.")]
        private static IHighlightingStyleRegistry BuildHighlightingStyleRegistry(IDictionary resources)
        {
            try
            {
                // Removed first so that only the themed path puts a brush back; the fallback path
                // leaves the key absent rather than keeping a brush from the previous theme.
                // Failures from the dictionary are ignored.
                resources.Remove(ActiproSoftware.Windows.Themes.AssetResourceKeys.HyperlinkForegroundNormalBrushKey);
            }
            catch
            {
            }

            // If the shell service is unavailable, or does not implement IVsUIShell5, the default
            // styles are used.
            var uiShell = Package.GetGlobalService(typeof(SVsUIShell)) as IVsUIShell5;
            if (uiShell != null)
            {
                try
                {
                    var keywordForeground = GetThemeForegroundColor(uiShell, "Keyword");
                    // GetThemeColor returns black on failure, so a keyword color of exactly
                    // (0,0,0) is treated as an unreadable theme. For example, (0,0,255) takes the
                    // themed path, while (0,0,0) falls through to the default registry.
                    if ((keywordForeground.R != 0) || (keywordForeground.G != 0) || (keywordForeground.B != 0))
                    {
                        var defaultForeground = GetThemeColor(uiShell, EnvironmentColors.ToolWindowTextColorKey);
                        var userTypesForeground = GetThemeForegroundColor(uiShell, "User Types");
                        var operatorForeground = GetThemeForegroundColor(uiShell, "Operator");
                        var numberForeground = GetThemeForegroundColor(uiShell, "Number");
                        var stringForeground = GetThemeForegroundColor(uiShell, "String");
                        var commentForeground = GetThemeForegroundColor(uiShell, "Comment");

                        // Static and shared by all instances; whichever build runs last decides
                        // the factory, and the fallback path sets it to null.
                        ContentProviderFactory.Instantiator = new ThemedSqlImageHtmlContentProviderFactory(Colors.DarkRed, keywordForeground, userTypesForeground).CreateContentProvider;

                        // Averages each channel of the default text color and the user-types
                        // color. For example, (220,220,220) and (78,201,176) give (149,210,198),
                        // with integer division dropping the half on green. The largest sum is
                        // 510, so half of it always fits in a byte.
                        var blend = Color.FromRgb(
                            (byte)((defaultForeground.R + userTypesForeground.R) / 2),
                            (byte)((defaultForeground.G + userTypesForeground.G) / 2),
                            (byte)((defaultForeground.B + userTypesForeground.B) / 2));

                        // A gradient whose two stops are the same blended color.
                        var linearGradientBrush = new LinearGradientBrush(blend, blend, 0);
                        // Frozen so the brush cannot be modified once it is placed in the
                        // resources.
                        linearGradientBrush.Freeze();

                        resources[ActiproSoftware.Windows.Themes.AssetResourceKeys.HyperlinkForegroundNormalBrushKey] = linearGradientBrush;

                        // Each token style of the SQL tagger gets its own brush, mostly taken from
                        // the theme's editor colors.
                        var highlightingStyles = new HighlightingStyleRegistry();
                        var defaultRegistered = highlightingStyles.Register(
                            SqlTokenTagger.DefaultStyle, new HighlightingStyle(defaultForeground.ToSolidColorBrush()));
                        var reservedWordRegistered = highlightingStyles.Register(
                            SqlTokenTagger.ReservedWordStyle, new HighlightingStyle(keywordForeground.ToSolidColorBrush()));
                        // Function and system-variable tokens use a fixed magenta whatever the
                        // theme; variables and identifiers share the user-types color.
                        var functionRegistered = highlightingStyles.Register(
                            SqlTokenTagger.FunctionStyle, new HighlightingStyle(Brushes.Magenta));
                        var operatorRegistered = highlightingStyles.Register(
                            SqlTokenTagger.OperatorStyle, new HighlightingStyle(operatorForeground.ToSolidColorBrush()));
                        var numberRegistered = highlightingStyles.Register(
                            SqlTokenTagger.NumberStyle, new HighlightingStyle(numberForeground.ToSolidColorBrush()));
                        var stringRegistered = highlightingStyles.Register(
                            SqlTokenTagger.StringStyle, new HighlightingStyle(stringForeground.ToSolidColorBrush()));
                        var commentRegistered = highlightingStyles.Register(
                            SqlTokenTagger.CommentStyle, new HighlightingStyle(commentForeground.ToSolidColorBrush()));
                        var variableRegistered = highlightingStyles.Register(
                            SqlTokenTagger.VariableStyle, new HighlightingStyle(userTypesForeground.ToSolidColorBrush()));
                        var systemVariableRegistered = highlightingStyles.Register(
                            SqlTokenTagger.SystemVariableStyle, new HighlightingStyle(Brushes.Magenta));
                        var identifierRegistered = highlightingStyles.Register(
                            SqlTokenTagger.IdentifierStyle, new HighlightingStyle(userTypesForeground.ToSolidColorBrush()));
                        // Refactoring highlights get a transparent foreground and a background
                        // brush built from DeepSkyBlue with the 0.20 factor, so they mark a range
                        // without recoloring its text.
                        var refactoringRegistered = highlightingStyles.Register(
                            SqlTokenTagger.RefactoringHighlightStyle, new HighlightingStyle(Brushes.Transparent, Colors.DeepSkyBlue.ToTransparent(0.20f).ToSolidColorBrush()));

                        return highlightingStyles;
                    }
                }
                catch
                {
                    // Fine. Just use default coloring.
                }
            }

            // Reached after every failure case, so the factory and the styles both return to their
            // defaults together.
            ContentProviderFactory.Instantiator = null;
            return LanguageService.DefaultStyleRegistry;
        }

        /// <summary>
        /// Looks up a named editor color, such as Keyword or String, as a foreground color under
        /// the fixed GUID passed as the key's category.
        /// </summary>
        private static Color GetThemeForegroundColor(IVsUIShell5 uiShell, string typeName)
        {
            return GetThemeColor(uiShell, new ThemeResourceKey(new Guid("e0187991-b458-4f7e-8ca9-42c9a573b56c"), typeName, ThemeResourceKeyType.ForegroundColor));
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Errors from IVsUIShell not predictable.")]
        private static Color GetThemeColor(IVsUIShell5 uiShell, ThemeResourceKey themeResourceKey)
        {
            // Any exception from the shell yields black, which the keyword check above treats as
            // the theme being unavailable.
            try
            {
                return VsColors.GetThemedWPFColor(uiShell, themeResourceKey);
            }
            catch
            {
                return Colors.Black;
            }
        }

        /// <summary>
        /// This and the following members forward directly to the inner editor control, so their
        /// behavior and failure cases are those of that control.
        /// </summary>
        public IExtendedDialogProvider DialogProvider
        {
            get { return editorControl.DialogProvider; }
        }

        public ITokenStoreProvider TokenStoreProvider
        {
            get { return editorControl.TokenStoreProvider; }
        }

        public GarbeNix.SqlEditor.Options.IOptionsProvider OptionsProvider
        {
            get { return editorControl.OptionsProvider; }
        }

        public GarbeNix.SqlEditor.SchemaHandling.ISchemaBroker Broker
        {
            get { return editorControl.Broker; }
        }

        public string BatchSeparator
        {
            get { return editorControl.BatchSeparator; }
        }

        /// <summary>
        /// Reads and writes go straight to the inner editor, with no range checking here.
        /// </summary>
        public int CaretOffset
        {
            get
            {
                return editorControl.CaretOffset;
            }

            set
            {
                editorControl.CaretOffset = value;
            }
        }

        public int GetBatchEndOffsetFromOffset(int offset)
        {
            return editorControl.GetBatchEndOffsetFromOffset(offset);
        }

        public ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorView ActiveView
        {
            get { return editorControl.ActiveView; }
        }

        public ActiproSoftware.Text.IEditorDocument Document
        {
            get { return editorControl.Document; }
        }

        public ActiproSoftware.Text.ITextSnapshot CurrentSnapshot
        {
            get { return editorControl.CurrentSnapshot; }
        }

        public System.Collections.Generic.IEnumerable<ICodeSnippetMetadata> CodeSnippets
        {
            get { return editorControl.CodeSnippets; }
        }

        public GarbeNix.SqlEditor.Refactoring.ChangeHandling.RefactoringTextChange CreateTextChange(ActiproSoftware.Text.ITextChangeType changeType)
        {
            return editorControl.CreateTextChange(changeType);
        }

        public bool IntelliPromptSessionIsOpen<T>() where T : IIntelliPromptSession
        {
            return editorControl.IntelliPromptSessionIsOpen<T>();
        }

        public T IntelliPromptSession<T>() where T : IIntelliPromptSession
        {
            return editorControl.IntelliPromptSession<T>();
        }

        public T GetService<T>()
        {
            return editorControl.GetService<T>();
        }

        public GarbeNix.SqlEditor.EditorServices.Adornments.ISqlAdornmentLayerDefinitions AdornmentLayers
        {
            get { return editorControl.AdornmentLayers; }
        }

        public void AddRefactoringIndicator(ActiproSoftware.Text.TextSnapshotRange textSnapshotRange, GarbeNix.SqlEditor.EditorServices.Indicators.SqlIndicatorTag tag)
        {
            editorControl.AddRefactoringIndicator(textSnapshotRange, tag);
        }

        public void ClearRefactoringIndicators()
        {
            editorControl.ClearRefactoringIndicators();
        }

        public void Attempt(Action action, string attemptedOperation)
        {
            editorControl.Attempt(action, attemptedOperation);
        }

        public T Attempt<T>(Func<T> function, string attemptedOperation)
        {
            return editorControl.Attempt<T>(function, attemptedOperation);
        }

        public void CheckInvoke(Action action, string attemptedOperation)
        {
            editorControl.CheckInvoke(action, attemptedOperation);
        }

        public GarbeNix.Common.ServiceProcess.WaitableProcessResponse<TResponse> HandleWaitableProcess<TRequest, TResponse>(GarbeNix.Common.ServiceProcess.ServiceProcessBase<TRequest, TResponse> process, TRequest request)
        {
            return editorControl.HandleWaitableProcess<TRequest, TResponse>(process, request);
        }

        public bool HandleWaitableAction(Action action, string title)
        {
            return editorControl.HandleWaitableAction(action, title);
        }

        public System.Windows.Forms.IWin32Window GetOwner()
        {
            return editorControl.GetOwner();
        }

        public void RequestQueryExecution()
        {
            editorControl.RequestQueryExecution();
        }

        /// <summary>
        /// Handlers are attached directly to the inner editor's event, so removing a handler must
        /// go through this same accessor.
        /// </summary>
        public event EventHandler<EventArgs> QueryExecutionRequested
        {
            add
            {
                editorControl.QueryExecutionRequested += value;
            }
            remove
            {
                editorControl.QueryExecutionRequested -= value;
            }
        }

        public void ShowToastError(string message)
        {
            editorControl.ShowToastError(message);
        }
    }
}
