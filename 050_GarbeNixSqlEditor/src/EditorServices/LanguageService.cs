/*
 * Sets up the SQL language support shared through static properties and the parse step that runs
 * on each document snapshot. LanguageService builds, once, the options provider, the syntax
 * language constructed from it, and the default colours for each token style. SqlParser reads the
 * snapshot's batches through SqlOutliningParseData and finds the schema broker of the editor that
 * owns the document. It hands both to SqlParseData, which reports variables declared but never
 * used in their batch.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using ActiproSoftware.Shared;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Languages.SQL.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Windows.Extensions;
using ActiproSoftware.Windows.Media;
using GarbeNix.SqlEditor.EditorServices.Outlining;
using GarbeNix.SqlEditor.EditorServices.Actions;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using Garvibex.SchemaEngine.Configuration;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
using GarbeNix.SqlEditor.Options;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Text.Languages.SQL;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using GarbeNix.SqlEditor.Helper;
using System.Linq;

namespace GarbeNix.SqlEditor.EditorServices
{
	public static class LanguageService
	{
		static LanguageService()
		{
			// The options provider is built first because the language is constructed from it; the
			// default AutoReplaceEntries supplies the built-in abbreviation set.
			OptionsProvider = new OptionsProvider(new CodeCompletionOptions(), new ComparisonOptions(), new AutoReplaceEntries(), new EditorOptions(), new ScriptGeneratorOptions());

			Language = new SqlSyntaxLanguage(OptionsProvider);

			HighlightingStyleRegistry defaultStyleRegistry = new HighlightingStyleRegistry();
			defaultStyleRegistry.Register(SqlTokenTagger.DefaultStyle, new HighlightingStyle(Brushes.Black));
			defaultStyleRegistry.Register(SqlTokenTagger.ReservedWordStyle, new HighlightingStyle(Brushes.Blue));
			defaultStyleRegistry.Register(SqlTokenTagger.FunctionStyle, new HighlightingStyle(Brushes.Magenta));
			defaultStyleRegistry.Register(SqlTokenTagger.OperatorStyle, new HighlightingStyle(Brushes.Gray));
			defaultStyleRegistry.Register(SqlTokenTagger.NumberStyle, new HighlightingStyle(Brushes.DarkRed));
			defaultStyleRegistry.Register(SqlTokenTagger.StringStyle, new HighlightingStyle(Brushes.Red));
			defaultStyleRegistry.Register(SqlTokenTagger.CommentStyle, new HighlightingStyle(Brushes.Green));
			defaultStyleRegistry.Register(SqlTokenTagger.VariableStyle, new HighlightingStyle(Brushes.DarkBlue));
			defaultStyleRegistry.Register(SqlTokenTagger.SystemVariableStyle, new HighlightingStyle(Brushes.Magenta));
			defaultStyleRegistry.Register(SqlTokenTagger.IdentifierStyle, new HighlightingStyle(Brushes.DarkBlue));
			// Refactoring highlights use a transparent foreground with a DeepSkyBlue background
			// run through ToTransparent(0.2f).
			defaultStyleRegistry.Register(SqlTokenTagger.RefactoringHighlightStyle, new HighlightingStyle(Brushes.Transparent, Colors.DeepSkyBlue.ToTransparent(0.2f).ToSolidColorBrush()));

			DefaultStyleRegistry = defaultStyleRegistry;
		}

		public static OptionsProvider OptionsProvider { get; private set; }

		public static SqlSyntaxLanguage Language { get; private set; }

		public static HighlightingStyleRegistry DefaultStyleRegistry { get; private set; }
	}

	internal class SqlParseData : IParseData
	{
		public SqlParseData (ISchemaBroker broker, ITextSnapshot snapshot, SqlOutliningParseData outliningData)
		{
			OutliningData = outliningData;
			// OutliningData must be set first because FindUnusedVariableRanges reads its batches.
			// ToList runs the lazy iterator right away, so the Used flags are set and the list is
			// fixed at construction.
			UnusedVariables = FindUnusedVariableRanges(snapshot, broker).ToList();
		}

		private IEnumerable<EntityDeclaration> FindUnusedVariableRanges (ITextSnapshot snapshot, ISchemaBroker broker)
		{
			foreach (PreParsedTokenStore batch in OutliningData.Batches)
			{

				// Declarations and uses are matched within one batch only, so a variable declared
				// in one batch and read in another is not linked.
				List<EntityDeclaration> declaredVariables = VariableFinder.GetVariableListFromPreParsedTokenStore(snapshot, broker, batch);

				//build a dictionary of <name, variabledeclaration> for all declared variables, 
				// non-case sensitive
				Dictionary<string, EntityDeclaration> declaredVariableDictionary = new Dictionary<string, EntityDeclaration>(StringComparer.OrdinalIgnoreCase);

				foreach (EntityDeclaration vd in declaredVariables)
				{
					// Only the first declaration of a name (ignoring case) is kept; a later
					// duplicate is never checked or reported.
					if (!declaredVariableDictionary.ContainsKey(vd.Name))
						declaredVariableDictionary[vd.Name] = vd;
				}

				//for all tokens that are variables, get the variable that they are similar to and
				// mark it as used
				foreach (var ts in batch.Where(ts => ts.WordType == TokenWordType.Variable))
				{
					EntityDeclaration vd;

					//if this token is a variable and it exists in our declared variables list,
					// we mark the declared variable as used
					if (declaredVariableDictionary.TryGetValue(ts.Text, out vd))
					{
						//make sure that the variable is not declared within the range being considered
						TextRange varRange = ts.Range;
						// A token overlapping the declaration's range does not count as a use. For
						// example, in DECLARE @a int; SELECT @A, only @A lies outside the
						// declaration; it matches @a case-insensitively and marks it used, so
						// nothing is reported.
						if (!varRange.IntersectsWith(vd.Range))
						{
							vd.Used = true;
						}
					}
				}

				//in the end, for all remaining variable declarations that have not been marked as used
				// we return the ranges back so they can be highlighted
				foreach (EntityDeclaration vd in from vdl in declaredVariableDictionary.Values where !vdl.Used select vdl)
				{
					//this variable was not marked as used, return the variable declaration name for highlighting
					yield return vd;
				}
			}
		}

		public List<EntityDeclaration> UnusedVariables { get; private set; }

		public SqlOutliningParseData OutliningData { get; private set; }
	}

	internal class SqlParser : ParserBase
	{
		public SqlParser()
			: base("GarbeNix.SqlParser")
		{

		}

		public override IParseData Parse(IParseRequest request)
		{
			if (request == null) throw new ArgumentNullException("request");

			SqlOutliningParseData outliningData = new SqlOutliningParseData();
			
			ISchemaBroker broker = null;

			// The broker stays null when the document is not an ICodeDocument or has no editor
			// attached, and SqlParseData receives it as is.
			var document = request.Snapshot.Document as ICodeDocument;
			if (document != null)
			{
				var editor = DocumentProperties.GetEditor(document);
				if (editor != null)
				{
					broker = editor.Broker;
				}
			}

			// The outlining parse must run before SqlParseData is built, because the
			// unused-variable scan walks the batches it produces.
			outliningData.Parse(request.Snapshot);

			return new SqlParseData(broker, request.Snapshot, outliningData);
		}
	}
}
