/*
 * Immutable input for LayoutScriptProcess: the script text, the server version that selects its
 * parser and generator, the generator options and tab size, and StartLine, which is added to
 * parse-error line numbers.
 */
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal class LayoutScriptProcessRequest
    {
        public LayoutScriptProcessRequest(DatabaseServerVersion scriptableVersion, int startLine, string script,
                                          ScriptGeneratorOptions scriptGenerationOptions,
                                          int tabSize)
        {
            this.ScriptableVersion = scriptableVersion;
            this.StartLine = startLine;
            this.Script = script;
            this.ScriptGenerationOptions = scriptGenerationOptions;
            this.TabSize = tabSize;
        }

        public ScriptGeneratorOptions ScriptGenerationOptions { get; private set; }
        public int TabSize { get; private set; }
        public DatabaseServerVersion ScriptableVersion { get; private set; }
        /// <summary>
        /// Added to each parser-reported line, so errors point at editor lines when only part of a
        /// document is laid out.
        /// </summary>
        public int StartLine { get; private set; }
        public string Script { get; private set; }
    }
}
