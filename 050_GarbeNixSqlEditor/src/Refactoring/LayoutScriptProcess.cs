/*
 * Lays out a T-SQL script: it parses the script for the requested server version, regenerates it
 * from the syntax tree, rearranges CASE and DECLARE lists, and splices the original script's
 * comments back into the regenerated text. RunProcessInternal drives these steps in order, and
 * _formatDeclareAndCase and _reinjectComments are string-to-string passes run one after the other
 * on the generated text. _reinjectComments walks two token streams together: the full regenerated
 * token list, and a whitespace-free list of the original built by _tokenizeWithoutWhitespace. The
 * peek and indent helpers save and restore the stream Offset, so they never move that walk. Parse
 * errors skip generation entirely and come back with line numbers shifted by the request's
 * StartLine.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.ServiceProcess;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Execution;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.SqlEditor.Options;
using ScriptDom = Microsoft.SqlServer.TransactSql.ScriptDom;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal class LayoutScriptProcess: ServiceProcessBase<LayoutScriptProcessRequest, LayoutScriptProcessResult>
    {
        protected override WaitableProcessResponse<LayoutScriptProcessResult> RunProcessInternal(
            LayoutScriptProcessRequest request)
        {
            if (request == null)
                throw new ArgumentNullException("request");

            OnStatusUpdated(Properties.Resources.LayoutScriptProcess_RunProcessInternal_Starting___);

            // A missing parser or generator for the version is returned as a failed response
            // instead of being thrown, and this is checked before any parsing starts.
            var parser = ParserFactory.GetParser(request.ScriptableVersion);
            if (parser == null)
                return
                    WaitableProcessResponseFactory.GetFailedResponse<LayoutScriptProcessResult>(
                        new InvalidOperationException("Could not locate a suitable parser for the server version."));
            var generator = ScriptGeneratorFactory.GetScriptGenerator(request.ScriptableVersion,
                                                                      request.ScriptGenerationOptions,
                                                                      request.TabSize);
            if (generator == null)
                return
                    WaitableProcessResponseFactory.GetFailedResponse<
                        LayoutScriptProcessResult>(
                            new InvalidOperationException(
                                "Could not locate a suitable script generator for the server version."));

            // Stays empty when parse errors are found, so the result then carries the errors and
            // an empty script rather than the input text.
            string script = string.Empty;
            OnStatusUpdated(Properties.Resources.LayoutScriptProcess_RunProcessInternal_Parsing___);
            IList<ScriptDom.ParseError> errors;
            ScriptDom.TSqlFragment fragment;
            using (var reader = new StringReader(request.Script))
                fragment = parser.Parse(reader, out errors);

            var outputErrors = new List<SqlExecutionError>();

            if (errors != null && errors.Count > 0)
            {
                OnStatusUpdated(
                    Properties.Resources.
                        LayoutScriptProcess_RunProcessInternal_Collating_parse_errors___);

                int startLine = request.StartLine;
                outputErrors.AddRange(
                    errors.Select(
                        error =>
                        new SqlExecutionError(error.Message,
                                              startLine + (error.Line == 0 ? 1 : error.Line))));
            }
            else if (fragment != null)
            {
                OnStatusUpdated(
                    Properties.Resources.LayoutScriptProcess_RunProcessInternal_Generating_script___);
                // Order matters: the CASE/DECLARE pass works on the generated text, and comment
                // reinjection must run last because it matches the final output token by token
                // against the original script.
                generator.GenerateScript(fragment, out script);

                OnStatusUpdated(
                    Properties.Resources.LayoutScriptProcess_RunProcessInternal_Applying_formatting___);
                script = _formatDeclareAndCase(script, request.ScriptGenerationOptions);

                OnStatusUpdated(
                    Properties.Resources.LayoutScriptProcess_RunProcessInternal_Injecting_comments___);
                script = _reinjectComments(request.Script, script);
            }
            else
                script = request.Script;
            // With no parse errors and no fragment, script holds the unchanged input; outputErrors
            // is empty on every path except the error one.
            return WaitableProcessResponseFactory.GetCompletedResponse(
                new LayoutScriptProcessResult(outputErrors, script));
        }

        protected override string ProcessTitleInternal
        {
            get { return "Layout SQL Script"; }
        }

        /// <summary>
        /// Collects every token, whitespace and newlines included, until the tokenizer returns
        /// null; _reinjectComments copies this full list to reproduce the generated layout.
        /// </summary>
        private static List<SqlToken> _tokenize(string script)
        {
            var tokenizer = new SqlStringTokenizer(script);
            var tokens = new List<SqlToken>();
            while (true)
            {
                SqlToken token = tokenizer.Next();
                if (token == null)
                    break;
                tokens.Add(token);
            }
            return tokens;
        }

        /// <summary>
        /// Builds the original-script side of the comparison: whitespace and tabs are dropped,
        /// newlines are dropped but still reset line state, and a single-line comment with no code
        /// before it on its line is retagged LeadingComment so it is later placed on its own line
        /// rather than queued.
        /// </summary>
        private static List<SqlToken> _tokenizeWithoutWhitespace(string script)
        {
            var tokenizer = new SqlStringTokenizer(script);
            var tokens = new List<SqlToken>();
            bool hasCodeToken = false;
            while (true)
            {
                SqlToken token = tokenizer.Next();
                if (token == null)
                    break;

                switch (token.Kind)
                {
                    // Filter out whitespace and tabs
                    case SqlTokenId.Whitespace:
                    case SqlTokenId.Tab:
                        break;
                    // A block comment that ended its line gets Environment.NewLine appended to its
                    // value, which is how _reinjectComments later tells it stood at the end of a
                    // line.
                    case SqlTokenId.NewLine:
                        if (tokens.Count > 0)
                        {
                            var lastToken = tokens[tokens.Count - 1];
                            if (lastToken.Kind == SqlTokenId.MultiLineComment
                                && !lastToken.Value.EndsWith(Environment.NewLine, StringComparison.Ordinal))
                                lastToken.Append(Environment.NewLine);
                        }
                        hasCodeToken = false;
                        break;
                    default:
                        // hasCodeToken is false at the start of each line, so "-- note" alone on a
                        // line becomes LeadingComment while "SELECT 1 -- note" keeps
                        // SingleLineComment; block comments count as code here.
                        if (token.Kind == SqlTokenId.SingleLineComment && !hasCodeToken)
                            tokens.Add(new SqlToken(SqlTokenId.LeadingComment, token.Value, token.Offset));
                        else
                        {
                            hasCodeToken = true;
                            tokens.Add(token);
                        }
                        break;
                }
            }
            return tokens;
        }

        /// <summary>
        /// Copies each generated token value in one pass and inserts line breaks: with
        /// MultilineCaseExpressions each WHEN and a CASE's END start a new line via
        /// NewLineAndIndent, and with MultilineDeclareElementsList each variable after the first in
        /// a DECLARE list does.
        /// </summary>
        private static string _formatDeclareAndCase(string script, ScriptGeneratorOptions options)
        {
            bool multilineCaseExpr = options.MultilineCaseExpressions;
            bool multilineDeclareList = options.MultilineDeclareElementsList;
            var tokens = _tokenize(script);
            var output = new MarkableStringBuilder();

            bool isInDeclareVars = false;
            foreach (SqlToken token in tokens)
            {
                if (token.Kind == SqlTokenId.CaseKeyword && multilineCaseExpr)
                {
                    output.MarkAlignmentPoint("CASE");
                    output.Add(token.Value);
                }
                else if (token.Kind == SqlTokenId.EndKeyword && multilineCaseExpr)
                {
                    // NewLineAndIndent runs only while PeekAlignmentPoint("CASE") reports a point,
                    // and the CASE point is popped after END is written.
                    if (output.PeekAlignmentPoint("CASE"))
                        output.NewLineAndIndent();
                    output.Add(token.Value);
                    output.PopAlignmentPoint("CASE");
                }
                else if (token.Kind == SqlTokenId.Keyword)
                {
                    // Any keyword other than AS ends a DECLARE list, so an AS between a variable
                    // and its type keeps the list open; DECLARE itself clears the flag and then
                    // sets it again.
                    if (!string.Equals(token.Value, "AS", StringComparison.OrdinalIgnoreCase))
                        isInDeclareVars = false;

                    if (multilineCaseExpr && string.Equals(token.Value, "WHEN", StringComparison.OrdinalIgnoreCase))
                    {
                        output.NewLineAndIndent();
                        output.Add(token.Value);
                    }
                    else if (string.Equals(token.Value, "DECLARE", StringComparison.OrdinalIgnoreCase))
                    {
                        isInDeclareVars = true;
                        output.Add(token.Value);
                    }
                    else
                        output.Add(token.Value);
                }
                else if (token.Kind == SqlTokenId.Local && isInDeclareVars && multilineDeclareList)
                {
                    // The first variable of the list marks the DECLARE alignment point, and each
                    // later one starts a new line instead, so in "DECLARE @a ..., @b ..." only @b
                    // moves down.
                    if (!output.PeekAlignmentPoint("DECLARE"))
                        output.MarkAlignmentPoint("DECLARE");
                    else
                        output.NewLineAndIndent();
                    output.Add(token.Value);
                }
                else
                {
                    // Only a token whose whole value is ";" closes the list. Without the multiline
                    // option the flag is left set, which has no effect because the Local branch
                    // also requires that option.
                    if (token.Value == ";" && multilineDeclareList)
                    {
                        output.PopAlignmentPoint("DECLARE");
                        isInDeclareVars = false;
                    }
                    output.Add(token.Value);
                }
            }
            return output.ToString();
        }

        /// <summary>
        /// Merges the original script's comments into the regenerated text by walking both token
        /// streams together: newStream holds every token of newScript, and oldStream holds the
        /// whitespace-free tokens of oldScript. Layout always comes from newScript; from oldScript
        /// only comments are taken, plus a semicolon the regenerated text lacks. Trailing
        /// single-line comments are queued and flushed as one "--" comment before the next line
        /// break, because writing them mid-line would comment out the code after them.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Legacy code")]
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "Legacy code")]
        private static string _reinjectComments(string oldScript, string newScript)
        {
            var output = new StringBuilder();

            var oldStream = new ListStream<SqlToken>(_tokenizeWithoutWhitespace(oldScript));
            var newStream = new ListStream<SqlToken>(_tokenize(newScript));
            // Trailing comments waiting for the next output line break. A flush writes one "--"
            // and then each value without its first two characters, so "-- a" and "-- b" become
            // "-- a b".
            var commentsToBeMovedUp = new List<SqlToken>();

            while (!newStream.IsAtEnd)
            {
                // Handle weird case where the AS keyword is the only thing different between
                // old and new script which should be ignored.
                bool ignoreAsToken = newStream.Current != null
                    && newStream.Current.Kind == SqlTokenId.Keyword
                    && string.Equals(newStream.Current.Value, "AS", StringComparison.OrdinalIgnoreCase);

                bool isOldStreamOnAsKeyword = oldStream.Current != null
                    && oldStream.Current.Kind == SqlTokenId.Keyword
                    && string.Equals(oldStream.Current.Value, "AS", StringComparison.OrdinalIgnoreCase);

                // An AS in the generated text that is not at this point of the original is copied,
                // and only newStream advances, which keeps the two streams aligned.
                if (ignoreAsToken && !isOldStreamOnAsKeyword)
                {
                    output.Append(newStream.Current.Value);
                    newStream.MoveNext();
                    continue;
                }

                // If we have already hit the end of the old script, don't bother trying to read from it.
                if (oldStream.IsAtEnd)
                {
                    // Once the original is used up, the rest of the generated text is copied
                    // verbatim, and queued comments are flushed just before the first newline.
                    var currentToken = newStream.Current;
                    if (currentToken != null)
                    {
                        if ((currentToken.Kind == SqlTokenId.NewLine) && (commentsToBeMovedUp.Count > 0))
                        {
                            if ((output.Length > 0) && (!_isWhitespaceChar(output[output.Length - 1])))
                                output.Append(" ");
                            output.Append("--");
                            foreach (var comment in commentsToBeMovedUp)
                                output.Append(comment.Value.Substring(2));
                            commentsToBeMovedUp.Clear();
                        }
                        output.Append(newStream.Current.Value);
                    }
                    newStream.MoveNext();
                    continue;
                }
                // Okay, we haven't hit the end of the old script, so let's do it!

                var oldToken = newStream.Current;
                // The names are crossed: oldToken and oldKind hold the current generated token,
                // and newToken and newKind hold the current original token; the branches below
                // read them that way.
                var newToken = oldStream.Current;

                var oldKind = oldToken.Kind;
                var newKind = newToken.Kind;

                // Generated whitespace and semicolons are copied as they are. The original only
                // moves on when its token has the same kind; since the original holds no
                // whitespace, that can only happen when the generated token is a semicolon.
                if (oldKind == SqlTokenId.Whitespace || oldToken.Value == ";")
                {
                    output.Append(oldToken.Value);
                    newStream.MoveNext();
                    if (newKind == oldKind)
                        oldStream.MoveNext();
                }
                else if (newToken.Value == ";")
                {
                    // A semicolon in the original that the generated text lacks here is written
                    // only when the next code tokens of both scripts agree, for example original
                    // "; SELECT" and generated "SELECT"; the semicolon is consumed from the
                    // original either way.
                    var nextOldCodeChar = _peekNextSignificantToken(oldStream, false);
                    var nextNewCodeChar = _peekNextSignificantToken(newStream, true);
                    if (nextOldCodeChar != null && nextNewCodeChar != null)
                    {
                        if (nextNewCodeChar.Value.StartsWith(nextOldCodeChar.Value, StringComparison.OrdinalIgnoreCase))
                        {
                            output.Append(newToken.Value);
                        }
                    }
                    oldStream.MoveNext();
                }
                else if (newKind == SqlTokenId.SingleLineComment)
                {
                    //Queue up the comment so we can re-inject it on a newline later.
                    commentsToBeMovedUp.Add(newToken);
                    // A comment that followed code on its original line is not written now; it is
                    // queued until the next generated newline.
                    oldStream.MoveNext();
                }
                else if (oldKind == SqlTokenId.NewLine)
                {
                    // Queued trailing comments are flushed before the line break, with a space
                    // after any preceding code; the break is written as Environment.NewLine, not
                    // as the token's own text.
                    if (commentsToBeMovedUp.Count > 0)
                    {
                        if ((output.Length > 0) && (!_isWhitespaceChar(output[output.Length - 1])))
                            output.Append(" ");
                        output.Append("--");
                        foreach (var comment in commentsToBeMovedUp)
                            output.Append(comment.Value.Substring(2));
                        commentsToBeMovedUp.Clear();
                    }
                    output.AppendLine();
                    newStream.MoveNext();
                }
                else if (_isSingleLineComment(newKind))
                {
                    // A comment that stood on its own line: at the start of an output line it gets
                    // the smaller of the current and next line indents; mid-line it ends the line,
                    // and the next line reuses the indent of the line the comment went onto.
                    if ((output.Length > 0) && ((output[output.Length - 1] == '\r') ||
                                                (output[output.Length - 1] == '\n')))
                    {
                        output.Append(new string(' ', _getLineIndentToUse(output, newStream)));
                        output.AppendLine(newToken.Value);
                    }
                    else
                    {
                        output.AppendLine(newToken.Value);
                        output.Append(new string(' ', _getLastLineIndent(output)));
                    }

                    oldStream.MoveNext();
                }
                else if (oldKind == newKind)
                {
                    // Add the token to the output: when the two tokens are the same, we don't care whether
                    // or not they are modified, because the only thing allowed to be modified are the comments
                    // and whitespace, so we'll just assume the token we took was correct...
                    output.Append(oldToken.Value);
                    // Only kinds are compared, so values of the same kind that differ in case or
                    // spelling still count as a match, and the generated value wins.
                    newStream.MoveNext();
                    oldStream.MoveNext();
                }
                else if (newKind == SqlTokenId.MultiLineComment)
                {
                    // Queued trailing comments are flushed onto their own line first so they
                    // cannot swallow the block comment.
                    if (commentsToBeMovedUp.Count > 0)
                    {
                        if ((output.Length > 0) && (!_isWhitespaceChar(output[output.Length - 1])))
                            output.Append(" ");
                        output.Append("--");
                        foreach (var comment in commentsToBeMovedUp)
                            output.Append(comment.Value.Substring(2));
                        commentsToBeMovedUp.Clear();
                        output.AppendLine();
                    }
                    // Without a trailing newline the block comment was inline in the original and
                    // stays inline, followed by a space; with one it is indented like a standalone
                    // single-line comment.
                    if (!newToken.Value.EndsWith(Environment.NewLine, StringComparison.Ordinal))
                    {
                        output.Append(newToken.Value);
                        output.Append(" ");
                    }
                    else
                    {
                        if ((output.Length > 0) && (output[output.Length - 1] == '\r' ||
                                                    output[output.Length - 1] == '\n'))
                        {
                            output.Append(new string(' ', _getLineIndentToUse(output, newStream)));
                            output.Append(newToken.Value);
                        }
                        else
                        {
                            output.Append(newToken.Value);
                            output.Append(new string(' ', _getLastLineIndent(output)));
                        }
                    }

                    oldStream.MoveNext();
                }
                else // have to do some bullshit to determine if this is actually a DISTINCT change or a WHERE clause change that got moved down a line.
                {
                    // The kinds differ, so the original may hold tokens the generator moved or
                    // removed. Up to five original tokens ahead are probed for one of the
                    // generated token's kind; identifiers match case-insensitively after
                    // RemoveEnclosingDelimiters, and other kinds match when the generated value
                    // starts with the original value.
                    var oldPosition = oldStream.Offset;
                    bool found = false;
                    for (int i = 0; i < 5; i++)
                    {
                        oldStream.MoveNext();
                        if (!oldStream.IsAtEnd)
                        {
                            var currToken = oldStream.Current;
                            if (currToken.Kind == oldToken.Kind)
                            {
                                if (oldToken.Kind == SqlTokenId.Identifier)
                                {
                                    if (currToken.Value.RemoveEnclosingDelimiters().Equals(oldToken.Value.RemoveEnclosingDelimiters(), StringComparison.OrdinalIgnoreCase))
                                    {
                                        found = true;
                                        break;
                                    }
                                    // A same-kind identifier with a different name keeps the
                                    // search going and skips the prefix test.
                                    continue;
                                }
                                if (oldToken.Value.StartsWith(currToken.Value, StringComparison.OrdinalIgnoreCase))
                                {
                                    found = true;
                                    break;
                                }
                            }
                        }
                    }
                    // The search is only a probe, so the original stream is rewound before acting
                    // on its result.
                    oldStream.Offset = oldPosition;
                    if (found)
                    {
                        // On a match, the original advances to the first token of the generated
                        // kind. Block comments passed on the way are written, line comments are
                        // queued, and everything else is dropped; newStream stays put so the next
                        // iteration pairs the two tokens.
                        while (!oldStream.IsAtEnd)
                        {
                            var oldStreamToken = oldStream.Current;
                            var anotherKind = oldStreamToken.Kind;
                            if (anotherKind == oldKind)
                                break;
                            if (anotherKind == SqlTokenId.MultiLineComment)
                            {
                                output.Append(oldStreamToken.Value);
                            }
                            else if (_isSingleLineComment(anotherKind))
                            {
                                commentsToBeMovedUp.Add(oldStreamToken);
                            }
                            oldStream.MoveNext();
                        }
                    }
                    else
                    {
                        // No match: the generated token is written and the original does not move.
                        output.Append(oldToken.Value);
                        newStream.MoveNext();
                    }
                }
            }

            // Comments still queued when the generated text ends are flushed onto its last line.
            if (commentsToBeMovedUp.Count > 0)
            {
                if ((output.Length > 0) && (!_isWhitespaceChar(output[output.Length - 1])))
                    output.Append(" ");
                output.Append("--");
                foreach (var comment in commentsToBeMovedUp)
                    output.Append(comment.Value.Substring(2));
                commentsToBeMovedUp.Clear();
            }

            // Comments left in the original after the walk are appended at the end, each
            // single-line one followed by a line break; other leftover tokens are dropped.
            while (!oldStream.IsAtEnd)
            {
                var token = oldStream.Current;
                if (_isSingleLineComment(token.Kind))
                    output.AppendLine(token.Value);
                else if (token.Kind == SqlTokenId.MultiLineComment)
                    output.Append(token.Value);
                oldStream.MoveNext();
            }

            return output.ToString();
        }

        /// <summary>
        /// Looks ahead without moving the stream: it skips comments, newlines, whitespace and
        /// punctuation, returns the first other token (or null when Current runs out), and restores
        /// Offset. With includeCurrentToken false, the current token is skipped whatever it is.
        /// </summary>
        private static SqlToken _peekNextSignificantToken(ListStream<SqlToken> stream, bool includeCurrentToken)
        {
            var position = stream.Offset;
            if (!includeCurrentToken)
                stream.MoveNext();

            var token = stream.Current;
            while (token != null)
            {
                var tokenKind = token.Kind;
                if ((tokenKind == SqlTokenId.SingleLineComment)
                    || (tokenKind == SqlTokenId.LeadingComment)
                    || (tokenKind == SqlTokenId.NewLine)
                    || (tokenKind == SqlTokenId.Whitespace)
                    || (tokenKind == SqlTokenId.Punctuation)
                    || (tokenKind == SqlTokenId.MultiLineComment)
                    || (tokenKind == SqlTokenId.DoubleSlashComment)
                    || (tokenKind == SqlTokenId.TripleSlashComment))
                {
                    stream.MoveNext();
                    token = stream.Current;
                    continue;
                }
                break;
            }

            stream.Offset = position;

            return token;
        }

        private static int _getLineIndentToUse(StringBuilder output, ListStream<SqlToken> newStream)
        {
            // Takes the shallower of the two indents, so a comment between lines sits no deeper
            // than either neighbour; a current indent of 8 and a next indent of 4 give 4.
            return Math.Min(_getLastLineIndent(output), _getNextLineIndent(newStream));
        }

        /// <summary>
        /// Measures the indent of the line after the current position in the generated stream: it
        /// skips to the next newline and past any blank lines, then sums the lengths of Whitespace
        /// tokens. Tab tokens are not counted, and Offset is restored.
        /// </summary>
        private static int _getNextLineIndent(ListStream<SqlToken> stream)
        {
            var position = stream.Offset;

            while (stream.Current != null)
            {
                if (stream.Current.Kind != SqlTokenId.NewLine)
                    stream.MoveNext();
                else
                    break;
            }
            while (stream.Current != null)
            {
                if (stream.Current.Kind == SqlTokenId.NewLine)
                    stream.MoveNext();
                else
                    break;
            }

            int indent = 0;
            while ((stream.Current != null) && (stream.Current.Kind == SqlTokenId.Whitespace))
            {
                indent += stream.Current.Value.Length;
                stream.MoveNext();
            }
            stream.Offset = position;
            return indent;
        }

        /// <summary>
        /// Counts leading whitespace characters of the last output line that is not a bare line
        /// break, ignoring trailing CR/LF: "a\r\n  b\r\n" gives 2 and an empty builder gives 0; a
        /// tab counts as one.
        /// </summary>
        private static int _getLastLineIndent(StringBuilder output)
        {
            int position = output.Length - 1;
            while ((position >= 0) && (output[position] == '\r' || output[position] == '\n'))
                position--;
            while ((position >= 0) && (output[position] != '\r' && output[position] != '\n'))
                position--;
            position++;
            int indent = 0;
            int length = output.Length;
            while ((position < length) && _isWhitespaceChar(output[position]))
            {
                position++;
                indent++;
            }
            return indent;
        }

        /// <summary>
        /// CR and LF are not in the set, so _getLastLineIndent stops at line breaks, and a flush
        /// right after a newline adds no space.
        /// </summary>
        private static bool _isWhitespaceChar(char ch)
        {
            return ((ch == ' ')
                        || (ch == 0x0009) //tab
                        || (ch == 0x000B) //vertical tab
                        || (ch == 0x000C) //form-feed
                        || (ch == 0x00A0) //no-break space
                        || (ch == 0x0085)); //next line
        }

        /// <summary>
        /// SingleLineComment is not included, because _reinjectComments handles it in its own
        /// branch as a trailing comment to queue.
        /// </summary>
        private static bool _isSingleLineComment(SqlTokenId oldKind)
        {
            switch (oldKind)
            {
                case SqlTokenId.LeadingComment:
                case SqlTokenId.DoubleSlashComment:
                    return true;
            }
            return (oldKind == SqlTokenId.TripleSlashComment);
        }

        /// <summary>
        /// Neither progress display nor immediate display is requested for this process.
        /// </summary>
        protected override bool ShowsProgressInternal
        {
            get { return false; }
        }

        protected override bool ShouldShowImmediatelyInternal
        {
            get { return false; }
        }
    }
}
