/*
 * Installs the keyboard map on one SyntaxEditor. It first maps some single Ctrl shortcuts to
 * nothing, then binds built-in editor commands to Ctrl+K chords, and finally attaches the
 * program's own actions to their gestures through ApplyToEditor. Every call adds all bindings
 * again, so it belongs once per editor instance.
 */
using System.Windows.Input;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using GarbeNix.SqlEditor.EditorServices.Actions;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.EditorServices
{
	internal static class DefaultKeymapProvider
	{
		public static void Apply(SyntaxEditor editor)
		{
			//disable default commenting chord
			editor.InputBindings.Add(new KeyBinding(ApplicationCommands.NotACommand, Key.T, ModifierKeys.Control));
			// Ctrl+K and Ctrl+R are also the first keys of the chords bound below, so these plain
			// bindings map the lone keystrokes to NotACommand.
			editor.InputBindings.Add(new KeyBinding(ApplicationCommands.NotACommand, Key.K, ModifierKeys.Control));
			editor.InputBindings.Add(new KeyBinding(ApplicationCommands.NotACommand, Key.R, ModifierKeys.Control));

			// Ctrl+K, C comments lines and Ctrl+K, U uncomments them. The I, P, S and X chords
			// below open the IntelliPrompt quick info, parameter info, surround-with and snippet
			// sessions.
			editor.InputBindings.Add(new KeyBinding
				(
				EditorCommands.CommentLines,
				new KeyChordGesture(ModifierKeys.Control, Key.K, Key.C)
				));

			editor.InputBindings.Add(new KeyBinding
				(
				EditorCommands.UncommentLines,
				new KeyChordGesture(ModifierKeys.Control, Key.K, Key.U)
				));

			editor.InputBindings.Add(new KeyBinding
	  	(
	  		EditorCommands.RequestIntelliPromptQuickInfoSession,
	  		new KeyChordGesture(ModifierKeys.Control, Key.K, Key.I)
	  	));

			editor.InputBindings.Add(new KeyBinding
	  	(
	  		EditorCommands.RequestIntelliPromptParameterInfoSession,
	  		new KeyChordGesture(ModifierKeys.Control, Key.K, Key.P)
	  	));

			editor.InputBindings.Add(new KeyBinding
				(
				EditorCommands.RequestIntelliPromptSurroundWithSession,
				new KeyChordGesture(ModifierKeys.Control, Key.K, Key.S)
				));


			editor.InputBindings.Add(new KeyBinding
				(
				EditorCommands.RequestIntelliPromptInsertSnippetSession,
				new KeyChordGesture(ModifierKeys.Control, Key.K, Key.X)
				));

			// Each action receives the editor and its gesture through ApplyToEditor. Ctrl+Up/Down,
			// F5 and Ctrl+K, D sit beside the Ctrl+R chords, and Ctrl+Z is also routed to an
			// action, UndoWithRefactoringClearAction.
			new PreviousBatchAction().ApplyToEditor(editor, new KeyGesture(Key.Up, ModifierKeys.Control));
			new NextBatchAction().ApplyToEditor(editor, new KeyGesture(Key.Down, ModifierKeys.Control));
			new RunQueryAction().ApplyToEditor(editor, new KeyGesture(Key.F5));
			new FormatSqlAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.K, Key.D));
			new AutoAliasAllAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.R, Key.A));
			new ExpandAllWildcardsAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.R, Key.E));
			new QualifyObjectNamesAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.R, Key.O));
			new RefreshSchemaAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.R, Key.R));
			new ConnectForSchemaAction().ApplyToEditor(editor, new KeyChordGesture(ModifierKeys.Control, Key.R, Key.S));
			new UndoWithRefactoringClearAction().ApplyToEditor(editor, new KeyGesture(Key.Z, ModifierKeys.Control));
		}
	}
}
