/*
 * Finds variables, table variables and temporary tables declared in a SQL script so the editor can
 * offer them. FindVariable and GetVariableListFromPreParsedTokenStore walk a pre-parsed token
 * list. They track parenthesis depth and the last few top-level keywords to recognise DECLARE and
 * procedure or function parameters. TABLE declarations are consumed token by token and their
 * column lists parsed by _formatTableVariableTokenStore. GetTemporaryTableDefinitions instead
 * reads the snapshot around each tracked temporary-object node, checking for CREATE TABLE before
 * it and reading the column list up to the matching parenthesis. The variable scan keeps the first
 * declaration of a name; the temporary-table scan keeps the last.
 */
namespace GarbeNix.SqlEditor.Tokenization
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;
    using GarbeNix.SqlEditor.EditorServices.Outlining;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.SchemaHandling;
    using GarbeNix.SqlEditor.Tokenization.Entities;

    internal static class VariableFinder
    {
        public static EntityDeclaration FindVariable(ISqlEditor editor, string variableName, int offset)
        {
            if (string.IsNullOrEmpty(variableName))
            {
                return null;
            }

            // Only the tokens the provider returns for this offset are scanned. Those come from
            // the batch containing the cursor.
            PreParsedTokenStore tokenList = editor.TokenStoreProvider.CursorToBatchStartTokens(offset);
            // The match is case-insensitive. When nothing matches, the result is null.
            return GetVariableListFromPreParsedTokenStore(editor.CurrentSnapshot, editor.Broker, tokenList).FirstOrDefault(vdl => string.Equals(vdl.Name, variableName, StringComparison.OrdinalIgnoreCase));
        }

        public static IEnumerable<TabularEntity> GetTemporaryTableDefinitions(ITextSnapshot snapshot, int caretOffset)
        {
            List<TabularEntity> ret = new List<TabularEntity>();
            foreach (var item in snapshot.Document.GetTemporaryObjectNodeTracker().GetData())
            {
                string prevWord = string.Empty;
                // The reader starts at the node's start. The first reverse read gives the word
                // just before it, and the second gives the word before that. For "CREATE TABLE #t
                // (", these are TABLE and CREATE.
                ITextSnapshotReader reverseReader = snapshot.GetReader(item.Range.StartOffset);
                if (reverseReader.Offset > 0)
                {
                    IToken prevToken = InterestingTokenStream.ReadReverse(reverseReader);
                    if (prevToken != null)
                    {
                        prevWord = snapshot.GetSafeSubstring(prevToken.TextRange);
                    }
                }

                // The offset is checked again because the first reverse read may already have
                // reached the start of the text.
                if (reverseReader.Offset > 0)
                {
                    IToken prevToken = InterestingTokenStream.ReadReverse(reverseReader);
                    if (prevToken != null)
                    {
                        // The offset of CREATE becomes the start of the declaration range and the
                        // source of its line number.
                        int currKeywordOffset = prevToken.StartOffset;
                        string prevPrevWord = snapshot.GetSafeSubstring(prevToken.TextRange);

                        if (prevPrevWord.Equals("CREATE", StringComparison.OrdinalIgnoreCase) && string.Equals(prevWord, "TABLE", StringComparison.OrdinalIgnoreCase))
                        {
                            int endOffset;
                            string name;
                            // The reader now sits before CREATE, and _getPreParsedTableStore skips
                            // two tokens forward before taking the table name.
                            PreParsedTokenStore tokenStore = _getPreParsedTableStore(snapshot, reverseReader, out name, out endOffset);

                            if (tokenStore != null && tokenStore.Count > 0)
                            {
                                // Only definitions whose column list ends at or before the caret
                                // count. A table created further down, or still being typed, is
                                // ignored.
                                if (tokenStore[tokenStore.Count - 1].Range.EndOffset <= caretOffset)
                                {
                                    TabularEntity entity = _formatTableVariableTokenStore(name, tokenStore, snapshot.Lines.IndexOf(currKeywordOffset), new TextRange(currKeywordOffset, endOffset));
                                    // A later CREATE TABLE with the same name, compared
                                    // case-insensitively, replaces the earlier entry. So the last
                                    // definition before the caret wins.
                                    for (int i = ret.Count - 1; i >= 0; i--)
                                    {
                                        TabularEntity temp = ret[i];
                                        if (string.Equals(entity.Name, temp.Name, StringComparison.OrdinalIgnoreCase))
                                        {
                                            ret.RemoveAt(i);
                                            break;
                                        }
                                    }

                                    ret.Add(entity);
                                }
                            }
                        }
                    }
                }
            }

            return ret;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Don't care here")]
        public static List<EntityDeclaration> GetVariableListFromPreParsedTokenStore(ITextSnapshot snapshot, ISchemaBroker broker, PreParsedTokenStore ppts)
        {
            // dct holds the names already taken, case-insensitively, so the first declaration of a
            // name wins. prevKeywords holds at most five recent top-level keywords.
            HashSet<string> dct = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            List<EntityDeclaration> variableNames = new List<EntityDeclaration>();
            List<string> prevKeywords = new List<string>();

            // Any exception ends the scan. The entities collected up to that point are still
            // returned.
            try
            {
                // Stands in for tokens past the end of the list. Its Unknown type and empty text
                // match neither Identifier nor TABLE.
                TokenStorage nullToken = new TokenStorage(string.Empty, new TextRange(-1, -1), TokenWordType.Unknown);
                int nestedCount = 0;

                for (int i = 0; i < ppts.Count; i++)
                {
                    TokenStorage tsThis = ppts[i];
                    TokenStorage tsNext = i < ppts.Count - 1 ? ppts[i + 1] : nullToken;
                    // An AS between the variable and its type is skipped, so "DECLARE @x AS int"
                    // is handled like "DECLARE @x int".
                    if (tsNext.WordType == TokenWordType.ReservedWord && string.Equals(tsNext.Text, "AS", StringComparison.OrdinalIgnoreCase))
                    {
                        tsNext = i < ppts.Count - 2 ? ppts[i + 2] : nullToken;
                    }

                    if (tsThis.WordType == TokenWordType.Variable)
                    {
                        // A variable followed by an identifier is a typed variable. A variable
                        // followed by TABLE is a table variable, whose definition is consumed and
                        // moves i forward.
                        if (tsNext.WordType == TokenWordType.Identifier)
                        {
                            GetIdentifierVariableList(snapshot, broker, tsThis, dct, prevKeywords, variableNames, tsNext);
                        }
                        else if (string.Equals(tsNext.Text, "TABLE", StringComparison.OrdinalIgnoreCase))
                        {
                            GetTableVariableList(snapshot, ppts, tsThis, dct, variableNames, ref i);
                        }
                    }
                    else if (tsThis.WordType == TokenWordType.OpenParenthesis)
                    {
                        // Depth is tracked so that keywords inside parentheses are not recorded by
                        // GetReservedWordVariableList.
                        nestedCount++;
                    }
                    else if (tsThis.WordType == TokenWordType.CloseParenthesis)
                    {
                        nestedCount--;
                    }
                    else if (tsThis.WordType == TokenWordType.ReservedWord)
                    {
                        GetReservedWordVariableList(nestedCount, tsThis, prevKeywords);
                    }
                }
            }
            catch
            {
            }

            return variableNames;
        }
        
        private static void GetIdentifierVariableList(ITextSnapshot snapshot, ISchemaBroker broker, TokenStorage tsThis, ISet<string> dct, IList<string> previousKeywords, ICollection<EntityDeclaration> variableNames, TokenStorage tsNext)
        {
            string varName = tsThis.Text;
            if (!dct.Contains(varName))
            {
                int count = previousKeywords.Count;
                string lastKeyword = count > 0 ? previousKeywords[count - 1] : string.Empty;
                string penUltimateKeyword = count > 1 ? previousKeywords[count - 2] : string.Empty;
                if (string.Equals(lastKeyword, "DECLARE", StringComparison.OrdinalIgnoreCase) ||
                    ((string.Equals(penUltimateKeyword, "CREATE", StringComparison.OrdinalIgnoreCase) || string.Equals(penUltimateKeyword, "ALTER", StringComparison.OrdinalIgnoreCase)) && (string.Equals(lastKeyword, "PROC", StringComparison.OrdinalIgnoreCase) || string.Equals(lastKeyword, "PROCEDURE", StringComparison.OrdinalIgnoreCase) || string.Equals(lastKeyword, "FUNCTION", StringComparison.OrdinalIgnoreCase))))
                {
                    dct.Add(varName);
                    variableNames.Add(EntityDeclarationFactory.CreateEntity(varName, tsNext.Text, snapshot.Lines.IndexOf(tsThis.Range.StartOffset), new TextRange(tsThis.Range.StartOffset, tsNext.Range.EndOffset), broker));
                }
            }
        }

        /// <summary>
        /// A name that is already taken is ignored. Otherwise the definition is consumed, and the
        /// entity is added only when a complete parenthesised column list was found.
        /// </summary>
        private static void GetTableVariableList(ITextSnapshot snapshot, PreParsedTokenStore ppts, TokenStorage tsThis, ISet<string> dct, ICollection<EntityDeclaration> variableNames, ref int i)
        {
            string varName = tsThis.Text;
            if (!dct.Contains(varName))
            {
                int startOffset = tsThis.Range.StartOffset;
                int endOffset;
                PreParsedTokenStore tokenStore = _eatTableVariableDefinition(ppts, ref i, out endOffset);
                if (tokenStore != null)
                {
                    dct.Add(varName);
                    variableNames.Add(_formatTableVariableTokenStore(varName, tokenStore, snapshot.Lines.IndexOf(startOffset), new TextRange(startOffset, endOffset)));
                }
            }
        }

        /// <summary>
        /// Keywords are recorded only at depth zero. AS, VARYING, OUT, OUTPUT and READONLY are
        /// skipped, so parameter modifiers do not push CREATE PROCEDURE out of the two-keyword
        /// window that GetIdentifierVariableList checks. Only the newest five are kept; the oldest
        /// is dropped first.
        /// </summary>
        private static void GetReservedWordVariableList(int currentLevel, TokenStorage tsThis, IList<string> previousKeywords)
        {
            // Just cache the last five keywords that aren't 'special'
            if (currentLevel == 0)
            {
                string txt = tsThis.Text;
                if (!(string.Equals(txt, "AS", StringComparison.OrdinalIgnoreCase) ||
                      string.Equals(txt, "VARYING", StringComparison.OrdinalIgnoreCase) ||
                      string.Equals(txt, "OUT", StringComparison.OrdinalIgnoreCase) ||
                      string.Equals(txt, "OUTPUT", StringComparison.OrdinalIgnoreCase) ||
                      string.Equals(txt, "READONLY", StringComparison.OrdinalIgnoreCase)))
                {
                    previousKeywords.Add(txt);
                    if (previousKeywords.Count > 5)
                    {
                        previousKeywords.RemoveAt(0);
                    }
                }
            }
        }

        private static PreParsedTokenStore _eatTableVariableDefinition(PreParsedTokenStore tokenList, ref int offset, out int endOffset)
        {
            endOffset = 0;
            bool foundTableKeyword = false;
            bool foundOpenParenthesis = false;

            // Eat tokens until we find "TABLE"
            while (offset < tokenList.Count)
            {
                TokenStorage tc = tokenList[offset];
                if (!foundTableKeyword)
                {
                    if (string.Equals("TABLE", tc.Text, StringComparison.OrdinalIgnoreCase))
                    {
                        foundTableKeyword = true;
                    }
                }
                else if (tc.WordType == TokenWordType.OpenParenthesis)
                {
                    // offset is moved past the "(" before leaving the loop, so collection starts
                    // at the first token inside it.
                    offset++;
                    foundOpenParenthesis = true;
                    break;
                }

                offset++;
            }

            if (foundOpenParenthesis)
            {
                int currentLevel = 0;
                bool foundCloseParenthesis = false;
                List<TokenStorage> localTokenList = new List<TokenStorage>();

                while (!foundCloseParenthesis && offset < tokenList.Count)
                {
                    TokenStorage tc = tokenList[offset];

                    switch (tc.WordType)
                    {
                        case TokenWordType.OpenParenthesis:
                            currentLevel++;
                            localTokenList.Add(tc);
                            break;
                        case TokenWordType.CloseParenthesis:
                            if (currentLevel > 0)
                            {
                                localTokenList.Add(tc);
                                currentLevel--;
                            }
                            else
                            {
                                foundCloseParenthesis = true;
                                endOffset = tc.Range.EndOffset;
                            }

                            break;
                        default:
                            localTokenList.Add(tc);
                            break;
                    }

                    offset++;
                }

                if (foundCloseParenthesis)
                {
                    // offset now points just past the closing parenthesis, and the caller
                    // continues from there.
                    return new PreParsedTokenStore(new CursorReferencedTokenStore(localTokenList, endOffset));
                }
            }

            return null;
        }

        /// <summary>
        /// Reads forward from the reader's position. Two tokens are skipped and the third is taken
        /// as the table name; the name is null when the stream ends first. Tokens up to the first
        /// open parenthesis are then skipped. Tokens are collected until the matching close
        /// parenthesis, leaving out the outer pair, with x as the nesting depth.
        /// </summary>
        private static PreParsedTokenStore _getPreParsedTableStore(ITextSnapshot snapshot, ITextSnapshotReader ts, out string name, out int endOffset)
        {
            List<TokenStorage> list = new List<TokenStorage>();
            int x = 0;
            InterestingTokenStream.Read(ts);
            InterestingTokenStream.Read(ts);
            IToken nt = InterestingTokenStream.Read(ts);
            if (nt == null)
            {
                name = null;
                endOffset = 0;
                return null;
            }
            else
            {
                name = snapshot.GetSafeSubstring(nt.TextRange);
            }

            // If no open parenthesis follows, nt becomes null and the collection loop below reads
            // from an exhausted stream.
            while (nt.Id != LanguageSyntaxTokenType.OParen)
            {
                nt = InterestingTokenStream.Read(ts);
                if (nt == null)
                {
                    break;
                }
            }

            nt = InterestingTokenStream.Read(ts);
            endOffset = 0;

            while (nt != null)
            {
                if (nt.Id == LanguageSyntaxTokenType.OParen)
                {
                    x++;
                }
                else if (nt.Id == LanguageSyntaxTokenType.CParen)
                {
                    // endOffset is updated on every close parenthesis. It ends on the outer one at
                    // depth zero, or on the last one seen if the list is not closed.
                    endOffset = nt.EndOffset;
                    if (x == 0)
                    {
                        break;
                    }
                    x--;
                }

                list.Add(new TokenStorage(snapshot.GetSafeSubstring(nt.TextRange), nt));
                nt = InterestingTokenStream.Read(ts);
            }

            // An unclosed list still produces a store, holding whatever tokens were read.
            return new PreParsedTokenStore(new CursorReferencedTokenStore(list, endOffset));
        }

        /// <summary>
        /// Turns column-list tokens into EntityColumn entries. While isName is true, the first
        /// identifier is taken as the column's name, held in typeName. Later tokens build the type
        /// text until a top-level comma. columnName receives the first identifier of that type
        /// text. For "a int , b varchar ( 5 )", the result is a with "int" and int, then b with
        /// "varchar (5)" and varchar.
        /// </summary>
        private static TabularEntity _formatTableVariableTokenStore(string text, PreParsedTokenStore tokenStore, int lineNumber, TextRange declarationRange)
        {
            bool isName = true;
            string typeName = string.Empty;
            string columnName = string.Empty;
            System.Text.StringBuilder sbTypeName = new System.Text.StringBuilder(32);
            List<EntityColumn> columns = new List<EntityColumn>();
            int parenCount = 0;
            bool prevParen = false;

            for (int i = 0; i < tokenStore.Count; i++)
            {
                TokenStorage tc = tokenStore[i];

                if (isName)
                {
                    if (tc.WordType == TokenWordType.Identifier)
                    {
                        typeName = tc.Text;
                        isName = false;
                        continue;
                    }
                    // A CONSTRAINT in name position ends parsing, so no columns after a
                    // table-level constraint are read.
                    if (string.Equals(tc.Text, "CONSTRAINT", StringComparison.OrdinalIgnoreCase))
                    {
                        break;
                    }
                }
                else if (tc.WordType == TokenWordType.Punctuation && parenCount == 0)
                {
                    // A top-level comma closes the current column, which is added only if it has
                    // both a name and type text. All state is then reset for the next column.
                    if (!string.IsNullOrEmpty(typeName) && sbTypeName.Length > 0)
                    {
                        columns.Add(new EntityColumn(typeName, sbTypeName.ToString(), columnName));
                    }

                    isName = true;
                    columnName = string.Empty;
                    sbTypeName.Length = 0;
                    typeName = string.Empty;
                    prevParen = false;
                }
                else if (tc.WordType == TokenWordType.OpenParenthesis)
                {
                    // The open parenthesis is written as " (". prevParen suppresses the space
                    // before the next token, giving "varchar (5" rather than "varchar ( 5".
                    parenCount++;
                    sbTypeName.Append(" (");
                    prevParen = true;
                }
                else if (tc.WordType == TokenWordType.CloseParenthesis)
                {
                    parenCount--;
                    sbTypeName.Append(")");
                    prevParen = false;

                    // A close parenthesis as the very last token finishes the final column, which
                    // has no trailing comma.
                    if (i >= tokenStore.Count - 1 && !string.IsNullOrEmpty(typeName) && sbTypeName.Length > 0)
                    {
                        columns.Add(new EntityColumn(typeName, sbTypeName.ToString(), columnName));
                    }
                }
                else if (tc.WordType == TokenWordType.Punctuation)
                {
                    // A comma inside parentheses stays part of the type. So decimal(10,2) is built
                    // as "decimal (10, 2)", because the token after the comma gets a leading
                    // space.
                    sbTypeName.Append(",");
                    prevParen = false;
                }
                else
                {
                    // The first identifier after the column name, typically the base type name,
                    // becomes the third EntityColumn value.
                    if (string.IsNullOrEmpty(columnName) && tc.WordType == TokenWordType.Identifier)
                    {
                        columnName = tc.Text;
                    }

                    if (sbTypeName.Length > 0 && !prevParen)
                    {
                        sbTypeName.Append(" ");
                    }

                    sbTypeName.Append(tc.Text);
                    prevParen = false;

                    // The last column has no trailing comma, so it is added when the final token
                    // is reached. A final closing parenthesis is handled the same way in its own
                    // branch.
                    if (i >= tokenStore.Count - 1 && !string.IsNullOrEmpty(typeName) && sbTypeName.Length > 0)
                    {
                        columns.Add(new EntityColumn(typeName, sbTypeName.ToString(), columnName));
                    }
                }
            }

            // The factory decides between a temporary-table and a table-variable entity from the
            // name.
            return EntityDeclarationFactory.CreateEntity(text, lineNumber, declarationRange, columns);
        }
    }
}
