using Garvibex.SchemaEngine.Configuration;
using GarbeNix.Common;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace GarbeNix.SqlEditor.Options {
	/// <summary>
	/// Defines an object that provides options for the Sql Editor.
	/// </summary>
	public interface IOptionsProvider {
		/// <summary>
		/// Each property exposes one group of editor settings, so consumers read only the group
		/// they need instead of the whole provider.
		/// </summary>
		CodeCompletionOptions CompletionOptions { get; }
		ComparisonOptions ComparisonOptions { get; }
		AutoReplaceEntries AutoReplaceEntries { get; }
		EditorOptions EditorOptions { get; }
		/// <summary>
		/// Options read when generating SQL scripts, kept apart from the editor and completion
		/// groups.
		/// </summary>
		ScriptGeneratorOptions ScriptGeneratorOptions { get; }
	}
}
