/*
 * Contract the SQL actions work against. It gives access to the schema broker, options, tokens,
 * dialogs, the active view and document, IntelliPrompt sessions, adornment layers and refactoring
 * indicators. Actions receive it and run their work through Attempt, passing a label that
 * describes the operation.
 */
namespace GarbeNix.SqlEditor
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Forms;
    using ActiproSoftware.Text;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
    using Common.ServiceProcess;
    using EditorServices.Adornments;
    using EditorServices.Indicators;
    using Options;
    using Refactoring;
    using Refactoring.ChangeHandling;
    using SchemaHandling;
    using Tokenization;
    using UI.Dialog;

    public interface ISqlEditor
    {
        IExtendedDialogProvider DialogProvider { get; }
        ITokenStoreProvider TokenStoreProvider { get; }
        IOptionsProvider OptionsProvider { get; }
        ISchemaBroker Broker { get; }
        string BatchSeparator { get; }
        int CaretOffset { get; set; }
        int GetBatchEndOffsetFromOffset(int offset);

        IEditorView ActiveView { get; }
        IEditorDocument Document { get; }
        ITextSnapshot CurrentSnapshot { get; }

        IEnumerable<ICodeSnippetMetadata> CodeSnippets { get; }
        /// <summary>
        /// Refactorings create their text changes through this, passing the kind of change.
        /// </summary>
        RefactoringTextChange CreateTextChange(ITextChangeType changeType);
        [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Is the point")]
        bool IntelliPromptSessionIsOpen<T>() where T : IIntelliPromptSession;
        T IntelliPromptSession<T>() where T : IIntelliPromptSession;
        T GetService<T>();

        ISqlAdornmentLayerDefinitions AdornmentLayers { get; }

        /// <summary>
        /// The indicators added here are the ones ClearRefactoringIndicators removes, which the
        /// undo action calls after undoing a refactoring clear point.
        /// </summary>
        void AddRefactoringIndicator(TextSnapshotRange textSnapshotRange, SqlIndicatorTag tag);
        void ClearRefactoringIndicators();

        /// <summary>
        /// Takes a label for the operation, as SqlAction does with "executing command"; the generic
        /// overload also returns the function's value.
        /// </summary>
        void Attempt(Action action, string attemptedOperation);
        T Attempt<T>(Func<T> function, string attemptedOperation);
        void CheckInvoke(Action action, string attemptedOperation);
        WaitableProcessResponse<TResponse> HandleWaitableProcess<TRequest, TResponse>(ServiceProcessBase<TRequest, TResponse> process, TRequest request);
        bool HandleWaitableAction(Action action, string title);
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Considered.")]
        IWin32Window GetOwner();

        /// <summary>
        /// The run-query action calls only this method; the event below lets other code react to
        /// the request.
        /// </summary>
        void RequestQueryExecution();
        event EventHandler<EventArgs> QueryExecutionRequested;

        void ShowToastError(string message);
    }
}
