using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.Common.Helper;
using GarbeNix.Common.ServiceProcess;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.EditorServices.Adornments;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;

namespace GarbeNix.SqlEditor
{
    /// <summary>
    /// This control provides editing services for SQL language.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is complex")]
    public partial class SqlEditorControl : ISqlEditor
    {
        /// <summary>
        /// Busy providing service; used by forms that might otherwise conflict.
        /// </summary>
        private bool _inputInhibited;
        /// <summary>
        /// Used to prevent recursion due to setting the Text property programmatically.
        /// </summary>
        private bool _settingText;

        /// <summary>
        /// This editor control static constructor.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Clearer")]
        static SqlEditorControl()
        {
            // The application constructor hangs if first instantiated in vsixpackage's Initialize() so we need to manually get it to exist
            if (Application.Current == null)
            {
                // Any Application created here becomes Application.Current, which WPF resources
                // and dispatching rely on.
                Application application = new Application();
                // ShutdownMode is changed only if this instance really became the current
                // application. With OnExplicitShutdown, closing a host window does not end an
                // application the host never created.
                if (Application.Current == application)
                {
                    application.ShutdownMode = ShutdownMode.OnExplicitShutdown;
                }
            }
            // The threaded dispatcher is set once per process, before any editor exists, so every
            // document parses off the UI thread.
            AmbientParseRequestDispatcherProvider.Dispatcher = new ThreadedParseRequestDispatcher();

            // Parser setup also runs once per process, ahead of the first instance constructor.
            ParserFactory.Initialize();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public SqlEditorControl()
        {
            InitializeComponent();

            // The options come from the shared LanguageService, so every editor instance reads the
            // same options object.
            OptionsProvider = LanguageService.OptionsProvider;
            
            DialogProvider = UI.Dialog.ExtendedDialogProviderFactory.ForWpfObject(this, "Editor");

            // The broker is created before the document language is assigned and before the event
            // handlers are wired, because those handlers dereference Broker.
            Broker = new DynamicLanguageBroker(OptionsProvider);
            Broker.LoadingChanged += BrokerOnLoadingChanged;
            Broker.SchemaLoaded += BrokerOnSchemaLoaded;
            Broker.CodeCompletionAvailable += BrokerOnCodeCompletionAvailable;

            TokenStoreProvider = new TokenStoreProvider(this);

            Editor.Document.Language = LanguageService.Language;

            // The control stores itself in the document properties so that language services
            // holding only the document can reach this editor.
            Editor.Document.Properties[DocumentProperties.Editor] = this;

            Editor.DocumentParseDataChanged += EditorOnDocumentParseDataChanged;

            Editor.HighlightingStyleRegistry = LanguageService.DefaultStyleRegistry;

            Editor.DocumentTextChanged += EditorOnDocumentTextChanged;
            Editor.DocumentTextChanging += EditorOnDocumentTextChanging;
            Editor.PreviewKeyDown += EditorOnPreviewKeyDown;
            Editor.DocumentChanged += EditorOnDocumentChanged;

            DefaultKeymapProvider.Apply(Editor);

            Editor.IsIndicatorMarginVisible = true;
            Editor.IsLineNumberMarginVisible = OptionsProvider.EditorOptions.AreLineNumbersVisible;
            Editor.IsCurrentLineHighlightingEnabled = OptionsProvider.EditorOptions.IsCurrentLineHighlightingEnabled;
            Editor.AreIndentationGuidesVisible = OptionsProvider.EditorOptions.AreIndentationGuidesVisible;
            Editor.AreLineModificationMarksVisible = OptionsProvider.EditorOptions.AreLineModificationMarksVisible;
            Editor.CanSplitVertically = false;

            // The adornment layers are bound to the active view that exists at construction time.
            // Handlers below assume AdornmentLayers is set before any document or parse event
            // arrives.
            AdornmentLayers = new SqlAdornmentLayerDefinitions(Editor.ActiveView);

            // The container-move handler needs a visual tree, so its registration waits for
            // Loaded.
            Loaded += OnLoaded;
        }

        /// <summary>
        /// Show a short message the users
        /// Hides after 5 seconds
        /// </summary>
        /// <param name="message"></param>
        public void ShowToastError(string message)
        {
            ErrorText.Text = message;
            ErrorBar.Visibility = Visibility.Visible;

            // The 5-second wait runs on a pool thread so the UI stays responsive. Hiding the bar
            // is marshalled back through the Dispatcher.
            Task.Factory.StartNew(() =>
            {
                Thread.Sleep(5000);
                
                // Each call starts its own timer. A second message shown within 5 seconds of the
                // first is hidden when the first timer ends, so it can stay visible for less than
                // 5 seconds.
                Dispatcher.BeginInvoke(new Action(() => ErrorBar.Visibility = Visibility.Collapsed));
            });
        }

        /// <summary>
        /// On document changed, clear all layers
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="editorDocumentChangedEventArgs"></param>
        private void EditorOnDocumentChanged(object sender, EditorDocumentChangedEventArgs editorDocumentChangedEventArgs)
        {
            // Adornments refer to ranges in the old document, so all layers are cleared when the
            // document is swapped.
            AdornmentLayers.ClearAllLayers();
        }

        /// <summary>
        /// Used to set a custom highlighting registry.
        /// </summary>
        /// <example>
        /// This sample shows how to specify the editor's highlighting style registry during form construction.
        /// <code language="C#">
        /// sqlEditor.SetHighlighting(new HighlightingStyleRegistry(@"C:\Program Files\SqlEditor\highlighting.xml", true));
        /// </code>
        /// <code language="VB.NET">
        /// sqlEditor.SetHighlighting(New HighlightingStyleRegistry("C:\Program Files\SqlEditor\highlighting.xml", True))
        /// </code>
        /// </example>
        /// <param name="registry">The registry to use.</param>
        public void SetHighlighting(IHighlightingStyleRegistry registry)
        {
            // Null is rejected here so the editor is never left without a highlighting registry.
            if (registry == null)
                throw new ArgumentNullException("registry");

            Editor.HighlightingStyleRegistry = registry;
        }

        private static void OnTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SqlEditorControl editorControl = d as SqlEditorControl;
            // Changes raised by the control itself while mirroring editor text are skipped here.
            // Only external assignments reach the editor.
            if (editorControl == null || editorControl._settingText)
                return;

            string s = e.NewValue as string;
            // A null value is ignored rather than clearing the editor, so the editor keeps its
            // previous text.
            if (s != null)
                editorControl.Editor.Text = s;
        }

        /// <summary>
        /// Dependency property for the Text property.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register("Text", typeof(string), typeof(SqlEditorControl),
                new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnTextChanged));

        /// <summary>
        /// Gets/sets SQL text.
        /// </summary>
        public string Text
        {
            get
            {
                return (string)this.GetValue(SqlEditorControl.TextProperty);
            }
            set
            {
                this.SetValue(SqlEditorControl.TextProperty, value);
            }
        }
        
        private static void OnRunQueryAvailableChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SqlEditorControl editorControl = d as SqlEditorControl;
            if (editorControl == null)
                return;

            // A non-bool value falls back to true, which shows the Run Query button.
            bool visible = e.NewValue as bool? ?? true;
            editorControl.RunQueryButton.Visibility = visible ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>
        /// Dependency property for the RunQueryAvailable property.
        /// </summary>
        public static readonly DependencyProperty RunQueryAvailableProperty =
            DependencyProperty.Register("RunQueryAvailable", typeof(bool), typeof(SqlEditorControl), new PropertyMetadata(true, OnRunQueryAvailableChanged));

        /// <summary>
        /// Gets/sets visibility of Run Query button
        /// </summary>
        public bool RunQueryAvailable
        {
            get
            {
                return (bool)this.GetValue(RunQueryAvailableProperty);
            }
            set
            {
                this.SetValue(RunQueryAvailableProperty, value);
            }
        }

        private static void OnConnectionStringChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SqlEditorControl editorControl = d as SqlEditorControl;
            if (editorControl == null)
                return;

            string s = e.NewValue as string;
            // A null connection string is ignored, so the schema already loaded stays in place.
            // Any other string, including an empty one, is passed to the broker.
            if (s != null)
            {
                try
                {
                    // The second argument is false for this load. Broker events fire afterwards
                    // and update the indicators through CheckInvoke.
                    editorControl.Broker.LoadSchema(s, false);
                }
                catch (ArgumentException)
                {
                    // Swallow this
                    // Likely that ConnectionString was an empty string and the user want to clear their connection string
                }
            }
        }

        /// <summary>
        /// Dependency property for the ConnectionString property.
        /// </summary>
        public static readonly DependencyProperty ConnectionStringProperty =
            DependencyProperty.Register("ConnectionString", typeof(string), typeof(SqlEditorControl), new PropertyMetadata(string.Empty, OnConnectionStringChanged));

        /// <summary>
        /// Gets/sets Connection string 
        /// </summary>
        public string ConnectionString
        {
            get
            {
                return (string)this.GetValue(ConnectionStringProperty);
            }
            set
            {
                this.SetValue(ConnectionStringProperty, value);
            }
        }

        private static void OnToolBarVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SqlEditorControl editorControl = d as SqlEditorControl;
            // This also returns while _settingText is true, so a visibility change made during a
            // text update is dropped and not applied to the toolbar.
            if (editorControl == null || editorControl._settingText || !(e.NewValue is Visibility))
                return;
            editorControl.Toolbar.Visibility = (Visibility) e.NewValue;
        }

        /// <summary>
        /// Dependency property for the ToolBarVisibility property.
        /// </summary>
        public static readonly DependencyProperty ToolBarVisibilityProperty =
            DependencyProperty.Register("ToolBarVisibility", typeof (Visibility), typeof (SqlEditorControl),
                new PropertyMetadata(Visibility.Visible, OnToolBarVisibilityChanged));

        /// <summary>
        /// Get/set ToolBar visibility
        /// </summary>
        public Visibility ToolBarVisibility
        {
            get { return (Visibility) GetValue(ToolBarVisibilityProperty); }
            set { SetValue(ToolBarVisibilityProperty, value); }
        }
        
        /// <summary>
        /// Create unused item adornment for unused variables when the parse data changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="routedEventArgs"></param>
        private void EditorOnDocumentParseDataChanged(object sender, RoutedEventArgs routedEventArgs)
        {
            SqlParseData information = Editor.Document.ParseData as SqlParseData;
            if (information == null)
                return;

            // GetCleanManager starts from an empty layer, so fades from the previous parse never
            // remain after the variable is used.
            var adornmentLayerManager = AdornmentLayers.GetCleanManager(AdornmentLayers.UnusedItems);

            // Declarations are faded by range. The adornment layers are cleared on document
            // change, so ranges never refer to another document.
            foreach (EntityDeclaration declaration in information.UnusedVariables)
                adornmentLayerManager.Add(AdornmentFactory.Fade, declaration.Range);
        }

        /// <summary>
        /// Finish loading handling.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="routedEventArgs"></param>
        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // The handler unsubscribes itself, so it registers the move handler only once even if
            // the control is loaded again after being reparented.
            Loaded -= OnLoaded;

            this.RegisterContainerMoveHandler(RepositionIntelliPrompt);
        }

        /// <summary>
        /// The larger container or the editor was moved so we must reposition the intellisense dialog windows.
        /// </summary>
        private void RepositionIntelliPrompt()
        {
            // IntelliPrompt popups are separate windows and do not follow their host when it
            // moves, so their positions are recomputed.
            Editor.IntelliPrompt.RepositionAll();
        }

        /// <summary>
        /// Loading and parsing have completed, so show the appropriate indicator.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="schemaLoadedEvent"></param>
        private void BrokerOnSchemaLoaded(object sender, SchemaLoadedEvent schemaLoadedEvent)
        {
            // The broker raises this event for secondary loads too. Only the primary result drives
            // the indicators, so secondary results cannot overwrite the connection state.
            if (!schemaLoadedEvent.AsPrimary)
                return;

            // Loading service is also responsible for providing secondary language services
            // so we may get called several times for just one result; we're only interested in primary situations
            CheckInvoke(() =>
            {
                bool success = schemaLoadedEvent.Succeeded;
                ConnectedIndicator.Visibility = success ? Visibility.Visible : Visibility.Collapsed;

                // The tooltip is cleared on failure so that a stale "connected" text never shows
                // next to the error indicator.
                ConnectedIndicator.ToolTip = success ? string.Format(CultureInfo.CurrentCulture, Properties.Resources.SqlEditorControl_BrokerOnSchemaLoaded_Connected_to__0_, Broker.PrimaryContainer.RepresentativeName) : null;

                // This is stored even on success, where it may be null. A click on the error
                // indicator then shows only the error from the latest primary load.
                _loadingError = schemaLoadedEvent.Exception;

                ConnectionErrorIndicator.Visibility = !success ? Visibility.Visible : Visibility.Collapsed;

            }, "showing connection indicator");
        }

        private Exception _loadingError;

        /// <summary>
        /// Loading has completed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void BrokerOnLoadingChanged(object sender, EventArgs eventArgs)
        {
            CheckInvoke(() =>
            {
                LoadIndicator.Visibility = Broker.Loading ? Visibility.Visible : Visibility.Collapsed;

                // While a load is running, every status indicator is hidden. The schema-loaded and
                // completion-available events make them visible again once the load finishes.
                if (Broker.Loading)
                {
                    ConnectionErrorIndicator.Visibility = ConnectedIndicator.Visibility = CodeCompletionIndicator.Visibility = Visibility.Collapsed;
                }
            }, "showing loading indicator");
        }

        /// <summary>
        /// Code completion data is available.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void BrokerOnCodeCompletionAvailable(object sender, EventArgs eventArgs)
        {
            CheckInvoke(() =>
            {
                // Without a primary container there is no name to show, so the indicator is hidden
                // instead of formatting a null name.
                if (Broker.PrimaryContainer != null)
                {
                    CodeCompletionIndicator.Visibility = Visibility.Visible;
                    // This replaces the tooltip set on schema load with one that also mentions
                    // code completion.
                    ConnectedIndicator.ToolTip = string.Format(CultureInfo.CurrentCulture, Properties.Resources.SqlEditorControl_BrokerOnCodeCompletionAvailable_Connected_to__0___code_completion_available, Broker.PrimaryContainer.RepresentativeName);
                }
                else
                    CodeCompletionIndicator.Visibility = Visibility.Collapsed;
            }, "showing code completion indicator");
        }

        /// <summary>
        /// Create token trackers; this assures that the tokens of a token store always reflect the most up-to-date text.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="editorSnapshotChangedEventArgs"></param>
        private void EditorOnDocumentTextChanged(object sender, EditorSnapshotChangedEventArgs editorSnapshotChangedEventArgs)
        {
            // Token trackers are brought up to date by hand before Text is pushed out, so that a
            // host reacting to the Text change reads tokens that match the new snapshot.
            Attempt(() =>
            {
                // Tokenizing has 0 priority on the main thread's dispatcher and having the prompt up can mean that tokenizing never happens.
                // As a work-around, we just bring the token trackers up to date manually rather than rely on the events being fired.
                Editor.Document.GetTokenTrackers().BringUpToDate(Editor.Document.CurrentSnapshot);

                // Force textual update now; rather than wait for the token store to receive the token events.
                _settingText = true;
                Text = editorSnapshotChangedEventArgs.NewSnapshot.Text;
                // The flag is cleared only when setting Text does not throw. If it throws, Attempt
                // reports the error and the flag stays set, so later external Text assignments
                // would be ignored.
                _settingText = false;
            }, "managing token trackers");
        }

        /// <summary>
        /// Handle changing intelliprompts if text is going to be changing.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="editorSnapshotChangingEventArgs"></param>
        private void EditorOnDocumentTextChanging(object sender, EditorSnapshotChangingEventArgs editorSnapshotChangingEventArgs)
        {
            Attempt(() =>
            {
                // Using "(" in a completion session may cause false completions for functions with parameters; avoid that by closing the completion session
                if (editorSnapshotChangingEventArgs.TypedText == "(")
                {
                    Editor.IntelliPrompt.CloseSessions(IntelliPromptSessionTypes.Completion);
                }

                // If the change is not an automagic finalization then it was probably caused by user intervention; and we will want to ignore future auto-completions
                if (editorSnapshotChangingEventArgs.TextChange.Type != TextChangeTypes.AutoFormat &&
                    editorSnapshotChangingEventArgs.TextChange.Type != TextChangeTypes.AutoComplete &&
                    editorSnapshotChangingEventArgs.TextChange.Type != TextChangeTypes.AutoReplace)
                {
                    ClearRefactoringIndicators();
                }
            }, "managing intelliprompt sessions");
        }

        /// <summary>
        /// This checks for expanding asterisks when text gets typed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="keyEventArgs"></param>
        private void EditorOnPreviewKeyDown(object sender, KeyEventArgs keyEventArgs)
        {
            Attempt(() =>
            {
                // While a waitable process runs, every key is swallowed so the user cannot edit
                // text the process is working on.
                if (_inputInhibited)
                {
                    keyEventArgs.Handled = true;
                    return;
                }

                bool returnKey = keyEventArgs.Key == Key.Return || keyEventArgs.Key == Key.Return;

                // Quick info is closed on every key press, before completion handling, so it never
                // covers the completion list.
                if (this.IntelliPromptSessionIsOpen<IQuickInfoSession>())
                {
                    Editor.IntelliPrompt.CloseSessions(IntelliPromptSessionTypes.QuickInfo);
                }

                var completionSession = this.IntelliPromptSession<SqlCompletionSession>();

                if (keyEventArgs.Key == Key.Space || returnKey)
                {
                    this.HandleSpaceOrReturnCompletion(keyEventArgs, completionSession, returnKey);
                }
                else if (keyEventArgs.Key == Key.Tab)
                {
                    this.HandleTabCompletion(keyEventArgs, completionSession);
                }
                else if (keyEventArgs.Key == Key.Escape)
                {
                    // Escape first closes any open prompt. The refactoring indicators are cleared
                    // only by an Escape pressed when no session is open.
                    if (!Editor.IntelliPrompt.Sessions.Any())
                    {
                        ClearRefactoringIndicators();
                    }
                }
            }, "managing intelliprompt sessions");
        }

        /// <summary>
        /// The order of Tab handling is: auto-replace or snippet, then an open completion session,
        /// then wildcard expansion, then auto-aliasing. The first step that handles the key stops
        /// the rest.
        /// </summary>
        private void HandleTabCompletion(KeyEventArgs keyEventArgs, SqlCompletionSession completionSession)
        {
            if (_checkForCodeSnippetOrAutoReplaceEntry(completionSession, true))
            {
                keyEventArgs.Handled = true;
                return;
            }

            if (completionSession != null)
            {
                // If a completion session exists, the editor's own Tab handling commits it, so
                // wildcards and aliases are not considered.
                return;
            }

            IToken token = Editor.ActiveView.GetReader().ReadTokenReverse();

            // Wildcard expansion needs a token just before the caret with that id whose text is
            // exactly "*", and the option must be enabled.
            if (token != null && token.Id == 18 && Editor.Document.CurrentSnapshot.GetSafeSubstring(token.TextRange) == "*" && OptionsProvider.CompletionOptions.RefactoringOptions.UseTabToExpandWildcards)
            {
                ClearRefactoringIndicators();

                if (WildcardExpander.ExpandWildcards(this, CaretOffset))
                    keyEventArgs.Handled = true;
            }

            if (!keyEventArgs.Handled && OptionsProvider.CompletionOptions.RefactoringOptions.UseTabToAutoGenerateAliases)
            {
                // Auto-aliasing runs only when wildcard expansion did not consume the key.
                keyEventArgs.Handled = AutoAliasHandler.CheckAutoAlias(this);
            }
        }

        /// <summary>
        /// For Space and Return, an auto-replace consumes only Return. Space is still typed after
        /// the replacement.
        /// </summary>
        private void HandleSpaceOrReturnCompletion(KeyEventArgs keyEventArgs, SqlCompletionSession completionSession, bool isReturn)
        {
            if (_checkForCodeSnippetOrAutoReplaceEntry(completionSession, false))
            {
                keyEventArgs.Handled = isReturn;
                return;
            }

            if (completionSession == null || !completionSession.IsOpen || completionSession.Selection == null)
            {
                return;
            }

            // A list that shows a match without selecting it is closed without committing, so
            // Space types a plain space instead of inserting the suggestion.
            if (completionSession.Selection.State != CompletionSelectionState.Selected)
            {
                completionSession.Close(true);
                return;
            }

            // The lengths are captured before Commit, because committing changes the session's
            // typed text.
            var originalLength = completionSession.Selection.Item.Text.Length;
            var original = completionSession.TypedText ?? string.Empty;
            completionSession.Commit();

            if (completionSession.AlwaysHandleCommitCharacter)
            {
                keyEventArgs.Handled = true;
                return;
            }

            // Return is swallowed only when the commit added characters. For example, typing "sel"
            // and committing "SELECT" (3 < 6) consumes Return, so no newline follows. When the
            // typed text already equals the item, Return still inserts a newline.
            if (isReturn && original.Length < originalLength)
            {
                keyEventArgs.Handled = true;
            }
        }

        public ISqlAdornmentLayerDefinitions AdornmentLayers { get; private set; }

        /// <summary>
        /// The current snapshot of the code document.
        /// </summary>
        public ITextSnapshot CurrentSnapshot
        {
            get
            {
                return Editor.Document.CurrentSnapshot;
            }
        }

        /// <summary>
        /// The field of view in the editor.
        /// </summary>
        public IEditorView ActiveView
        {
            get
            {
                return Editor.ActiveView;
            }
        }

        /// <summary>
        /// Returns true only when an auto-replace entry was applied. A selected completion item
        /// takes precedence, so in that case nothing is replaced.
        /// </summary>
        private bool _checkForCodeSnippetOrAutoReplaceEntry(ICompletionSession completionSession, bool isTab)
        {
            if (completionSession != null && completionSession.IsOpen && completionSession.Selection != null && completionSession.Selection.State == CompletionSelectionState.Selected)
            {
                return false;
            }

            IToken token = Editor.ActiveView.GetReader().ReadTokenReverse();

            if (token == null)
            {
                return false;
            }

            // The token before the caret is looked up as typed, so an entry matches only a whole
            // token.
            string potential = Editor.Document.GetSafeSubstring(token.TextRange);

            var autoReplaceEntry = OptionsProvider.AutoReplaceEntries.Find(potential);

            if (autoReplaceEntry != null)
            {
                // Entries marked for Tab only are skipped for Space and Return, so the typed key
                // still reaches the editor.
                if (autoReplaceEntry.IsForTabExpansionOnly && !isTab)
                {
                    return false;
                }

                Editor.IntelliPrompt.CloseSessions(IntelliPromptSessionTypes.Completion);

                // Continuation lines are indented to the column where the replaced token starts.
                // For example, with the caret at column 10 after a 3-character token, each newline
                // in the replacement becomes a newline plus 7 spaces.
                var indent = "\n" + new string(' ', Editor.Caret.Position.Character - potential.Length);

                string replacement = autoReplaceEntry.Replacement.Replace("\n", indent);

                // The AutoAutoReplace change type keeps the refactoring indicators, because
                // EditorOnDocumentTextChanging ignores this type.
                Editor.Document.ReplaceText(TextChangeTypes.AutoReplace, token.TextRange, replacement);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Adds a refactoring indicator in the text editor window.
        /// </summary>
        /// <param name="textSnapshotRange"></param>
        /// <param name="tag"></param>
        public void AddRefactoringIndicator(TextSnapshotRange textSnapshotRange, SqlIndicatorTag tag)
        {
            SqlIndicatorTagger tagger;

            var props = Editor.Document.Properties;
            // The tagger provider is registered lazily, on the first indicator for this document.
            // Later calls find the tagger in the document properties.
            if (!props.TryGetValue(typeof(SqlIndicatorTagger), out tagger))
            {
                CodeDocumentTaggerProvider<SqlIndicatorTagger> provider = new CodeDocumentTaggerProvider<SqlIndicatorTagger>(typeof(SqlIndicatorTagger));
                Editor.Document.Language.RegisterService(provider);
                tagger = provider.GetTagger<SqlIndicatorTag>(Editor.Document) as SqlIndicatorTagger;
            }

            if (tagger != null)
                tagger.Add(new TagVersionRange<SqlIndicatorTag>(textSnapshotRange, TextRangeTrackingModes.ExpandBothEdges, tag));
        }

        public void ClearRefactoringIndicators()
        {
            Editor.Document.IndicatorManager.Clear<SqlIndicatorTagger, SqlIndicatorTag>();
            AdornmentLayers.ClearRefactoringLayers();
        }

        /// <summary>
        /// Tries to perform the specified operation and displays a dialog if it fails.
        /// </summary>
        /// <param name="action">The action to perform.</param>
        /// <param name="attemptedOperation">Must describe a sentence that describes the operation being attempted.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last chance handler")]
        public void Attempt(Action action, string attemptedOperation)
        {
            // The null check sits inside the try, so even a null action is reported through the
            // dialog instead of being thrown to the caller.
            try
            {
                if (action == null)
                    throw new ArgumentNullException("action");

                action();
            }
            catch (Exception exception)
            {
                DialogProvider.ShowException(exception, attemptedOperation, false, typeof(SqlEditorControl).Assembly);
            }
        }

        /// <summary>
        /// Tries to perform the specified operation and displays a dialog if it fails.
        /// </summary>
        /// <typeparam name="T">The return type for the action.</typeparam>
        /// <param name="function">The function to perform.</param>
        /// <param name="attemptedOperation">Must describe a sentence that describes the operation being attempted.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last chance handler")]
        public T Attempt<T>(Func<T> function, string attemptedOperation)
        {
            try
            {
                if (function == null)
                    throw new ArgumentNullException("function");

                return function();
            }
            catch (Exception exception)
            {
                DialogProvider.ShowException(exception, attemptedOperation, false, typeof(SqlEditorControl).Assembly);
                // On failure, callers get default(T), such as null, false or 0, and must treat
                // that as "not done".
                return default(T);
            }
        }

        /// <summary>
        /// Checks the ability to invoke.
        /// </summary>
        /// <param name="action">The action.</param>
        /// <param name="attemptedOperation">The attempted operation.</param>
        public void CheckInvoke(Action action, string attemptedOperation)
        {
            // On the UI thread the action runs synchronously. From other threads it is queued, so
            // broker events may update indicators after the caller has returned.
            if (Dispatcher.CheckAccess())
            {
                Attempt(action, attemptedOperation);
            }
            else
            {
                Dispatcher.BeginInvoke(new Action(() => Attempt(action, attemptedOperation)));
            }
        }

        /// <summary>
        /// Handles a waitable action which runs in its own window.
        /// </summary>
        /// <param name="action">The action.</param>
        /// <param name="title"></param>
        /// <returns>True if the process succeeded.</returns>
        public bool HandleWaitableAction(Action action, string title)
        {
            ProcessHandler handler = new ProcessHandler();
            handler.ApplyOwner(this);

            // Input is blocked for the whole blocking Start call. The flag is reset only if Start
            // returns normally.
            _inputInhibited = true;

            var response = handler.Start<object, object>(new ActionProcess(action, title), null);

            _inputInhibited = false;

            // Focus goes back to the editor because the process window took it.
            Editor.Focus();

            return response.Succeeded;
        }

        /// <summary>
        /// Returns an <see cref="System.Windows.Forms.IWin32Window"/> containing this control's owner for focusing and such.
        /// </summary>
        /// <returns></returns>
        public System.Windows.Forms.IWin32Window GetOwner()
        {
            return WindowExtensions.GetOwner(this);
        }

        /// <summary>
        /// Event for query execution requests.
        /// </summary>
        public event EventHandler<EventArgs> QueryExecutionRequested;

        /// <summary>
        /// Request that the query execute.
        /// </summary>
        public void RequestQueryExecution()
        {
            QueryExecutionRequested.Raise(this);
        }

        /// <summary>
        /// Handles a waitable process.
        /// </summary>
        /// <typeparam name="TRequest">The type of the service process request.</typeparam>
        /// <typeparam name="TResponse">The type of the service process response.</typeparam>
        /// <param name="process">The process.</param>
        /// <param name="request">The request.</param>
        public WaitableProcessResponse<TResponse> HandleWaitableProcess<TRequest, TResponse>(ServiceProcessBase<TRequest, TResponse> process, TRequest request)
        {
            ProcessHandler handler = new ProcessHandler();
            handler.ApplyOwner(this);

            _inputInhibited = true;

            // This has the same input inhibition and focus return as HandleWaitableAction, but it
            // gives back the full response instead of only the success flag.
            var response = handler.Start(process, request);

            _inputInhibited = false;

            Editor.Focus();

            return response;
        }

        /// <summary>
        /// Gets the batch separator used by the language.
        /// </summary>
        public string BatchSeparator
        {
            get
            {
                return "GO";
            }
        }

        /// <summary>
        /// Gets an IEnumerble of all code snippets for the current code document.
        /// </summary>
        public IEnumerable<ICodeSnippetMetadata> CodeSnippets
        {
            get
            {
                var codeSnippetProvider = Editor.Document.Language.GetService<CodeSnippetProvider>();

                // With no snippet provider or root folder, the sequence is empty rather than null.
                if (codeSnippetProvider?.RootFolder == null)
                    yield break;

                // Breadth-first walk: each folder's own items come out before those of its
                // subfolders, level by level.
                Queue<ICodeSnippetFolder> folders = new Queue<ICodeSnippetFolder>();

                folders.Enqueue(codeSnippetProvider.RootFolder);

                while (folders.Count > 0)
                {
                    ICodeSnippetFolder folder = folders.Dequeue();

                    foreach (ICodeSnippetMetadata metaData in folder.Items)
                    {
                        yield return metaData;
                    }
                    foreach (ICodeSnippetFolder subFolder in folder.Folders)
                    {
                        folders.Enqueue(subFolder);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the code document for the editor.
        /// </summary>
        public IEditorDocument Document
        {
            get { return Editor.Document; }
        }

        /// <summary>
        /// Returns a class used to create dialogs.
        /// </summary>
        public UI.Dialog.IExtendedDialogProvider DialogProvider { get; private set; }

        /// <summary>
        /// Returns the token store provider.
        /// </summary>
        public ITokenStoreProvider TokenStoreProvider { get; private set; }

        /// <summary>
        /// Gets the options provider object.
        /// </summary>
        public IOptionsProvider OptionsProvider { get; private set; }

        /// <summary>
        /// Gets the dynamic language broker.
        /// </summary>
        public ISchemaBroker Broker { get; private set; }

        /// <summary>
        /// Gets/sets caret offset.
        /// </summary>
        public int CaretOffset
        {
            get { return Editor.Caret.Offset; }
            set { Editor.Caret.Offset = value; }
        }

        /// <summary>
        /// This creates a refactoring text change.
        /// </summary>
        /// <param name="changeType"></param>
        /// <returns></returns>
        public RefactoringTextChange CreateTextChange(ITextChangeType changeType)
        {
            ITextSnapshot snapshot = Editor.Document.CurrentSnapshot;
            // The clear-point tag marks this change as made by a refactoring, so marker handling
            // can tell it apart from user edits.
            return new RefactoringTextChange(snapshot.CreateTextChange(changeType, new EditorViewTextChangeOptions { CustomData = new RefactoringMarkerClearPointTag() }), this);
        }

        /// <summary>
        /// Determines if a completion session is open.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public bool IntelliPromptSessionIsOpen<T>() where T : IIntelliPromptSession
        {
            return Editor.IntelliPrompt.Sessions.OfType<T>().Any(x => x.IsOpen);
        }

        /// <summary>
        /// Gets the current session for an intelliprompt.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T IntelliPromptSession<T>() where T : IIntelliPromptSession
        {
            return Editor.IntelliPrompt.Sessions.OfType<T>().FirstOrDefault();
        }

        /// <summary>
        /// Gets a service from the dynamic language.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T GetService<T>()
        {
            return Editor.Document.Language.GetService<T>();
        }

        /// <summary>
        /// Gets the end offset of a batch from an offset.
        /// </summary>
        /// <param name="offset"></param>
        /// <returns></returns>
        public int GetBatchEndOffsetFromOffset(int offset)
        {
            // Batch nodes are scanned in tracker order. The first one starting at or after the
            // offset ends the batch one character before it. For example, a node starting at 120
            // with an offset of 50 gives 119.
            foreach (var token in Editor.Document.GetBatchNodeTracker().GetData())
            {
                if (token.Range.StartOffset >= offset)
                    return token.Range.StartOffset - 1;
            }

            // After the last batch start, the batch runs to the final character. An empty document
            // gives -1.
            return Editor.Document.CurrentSnapshot.Length - 1;
        }

        private void ConnectionErrorIndicatorOnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Clicking shows the error only if the latest primary load failed. The message unwinds
            // inner exceptions.
            if (_loadingError != null)
                DialogProvider.ShowError(Properties.Resources.SqlEditorControl_ConnectionErrorIndicatorOnMouseLeftButtonUp_Error_Loading_Schema, _loadingError.GetUnwoundMessages());
        }
    }
}
