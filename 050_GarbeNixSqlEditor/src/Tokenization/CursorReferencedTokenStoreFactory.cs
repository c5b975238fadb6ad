/*
 * Gathers the tokens of the SQL statement around a caret offset, in document order, into a
 * CursorReferencedTokenStore. Create first walks backward from the caret, adding tokens that are
 * not whitespace or comments until one is judged to start a statement, and counts parentheses on
 * the way. It then reverses that list and reads forward from the caret, appending tokens until the
 * next statement start at the same depth, a ';', or a ')' that closes the group around the
 * statement. Start checks that only look around restore the reader's offset, while the backward
 * walk's INSERT INTO and WITH checks consume tokens and append them.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.Tokenization
{
    public static class CursorReferencedTokenStoreFactory
    {
        /// <summary>
        /// Throws on a null snapshot. At offset 0 the backward walk reads nothing, because
        /// ReadReverse returns null there, so the store holds only what the forward walk collects.
        /// </summary>
        public static CursorReferencedTokenStore Create(ITextSnapshot snapshot, int offset)
        {
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            
            List<TokenStorage> tokenList = new List<TokenStorage>();

            // The backward walk returns the net paren count it passed, with each ')' adding one
            // and each '(' taking one away; -1 means the statement start lies one group outside
            // the caret, as in SELECT * FROM (SELECT a| FROM t) t2.
            int currentLevel = HandleForwardScan(snapshot, tokenList, offset);
            HandleReverseScan(snapshot, tokenList, offset, currentLevel);
            
            return new CursorReferencedTokenStore(tokenList, offset);
        }

        /// <summary>
        /// Reads backward from the caret, so tokens land in tokenList in reverse document order.
        /// The token that ends the walk as a statement start is kept, because it is added before
        /// the start test.
        /// </summary>
        private static int HandleForwardScan(ITextSnapshot snapshot, List<TokenStorage> tokenList, int caretOffset)
        {
            //perform forward scan
            int currentLevel = 0;
            // The token handled in the previous pass, which lies after the current one in the
            // document; it lets a MERGE followed by JOIN be rejected as a start.
            string lastText = string.Empty;
            ITextSnapshotReader ts = snapshot.GetReader(caretOffset);

            var itReadReverse = InterestingTokenStream.ReadReverse(ts);

            while (null != itReadReverse)
            {
                //Get the text value for the token
                string text = CodeDocumentExtensions.GetSafeSubstring(snapshot, itReadReverse.TextRange);
               
                //Check for a closing paren. Increment the the level
                if (text == ")")
                {
                    // Walking backward, ')' enters a group and '(' leaves one, so a negative level
                    // means the caret is inside a group opened before it.
                    currentLevel++;
                }
                else if (text == "(") //Check for a opening paren. decrement the level
                {
                    currentLevel--;
                }
                else if (itReadReverse.Id == SqlToken.StartOfFile) //Added this check for instances of SELECT query with no ';' at the end
                {
                    break;
                }

                if (itReadReverse.IsInteresting())
                {
                    tokenList.Add(new TokenStorage(CodeDocumentExtensions.GetSafeSubstring(snapshot, itReadReverse.TextRange), itReadReverse));
                }

                //check for precursor operations for the forward scan (ex. UPDATE, EXEC, CREATE, USE)
                if (itReadReverse.Id == SqlToken.SpecialKeyword && (_isFixedStart(text) ||(_isAlterOrDropStart(text, ts) && currentLevel <= 0) ||
                    (_isSETStart(text,ts, true)) || (_isCTEStart(text, ts, true)) || (_isEXECUTEStart(text, ts, true)) ||
                    ExtractForwardScanQueryPortion(snapshot, text, ts, lastText, tokenList)))
                {
                    // Only SpecialKeyword tokens can end the walk. USE, EXEC, DECLARE, PRINT and
                    // CREATE always do. ALTER and DROP do only at a level of zero or less, that
                    // is, not inside a group that closed before the caret. SET, WITH and EXECUTE
                    // do after their own checks. SELECT, INSERT, UPDATE, MERGE and DELETE do when
                    // ExtractForwardScanQueryPortion finds them starting a statement, a check that
                    // may first append an INSERT INTO or WITH prefix.
                    break;
                }

                lastText = text;
                itReadReverse = InterestingTokenStream.ReadReverse(ts);
            }

            return currentLevel;
        }

        /// <summary>
        /// Appends to tokenList, which after the Reverse call runs in document order, so the result
        /// spans from the statement start to the stopping point.
        /// </summary>
        private static void HandleReverseScan(ITextSnapshot snapshot, List<TokenStorage> tokenList, int caretOffset, int currentLevel)
        {
            tokenList.Reverse();
            // Stop once a ")" closes one level beyond where the backward walk ended; for example,
            // a start level of -1 gives -2, so the walk reads past the ")" of the cursor's own
            // group to the end of the statement begun outside it, and only a ")" that closes the
            // group around that statement's start ends the walk and is included.
            var endingLevel = currentLevel - 1;
            // Recounted from the caret with '(' adding and ')' subtracting, the reverse of the
            // backward walk. Both counts therefore give a position's depth relative to the caret,
            // and endingLevel + 1 is the depth of the statement start.
            currentLevel = 0;

            ITextSnapshotReader ts = snapshot.GetReader(caretOffset);

            var count = tokenList.Count;
            // The token just before the caret, or empty when the backward walk found none; from
            // then on it is the token before the one being read.
            string lastText = count > 0 ? tokenList[count-1].Text : string.Empty;

            // Reads forward from the caret until the next statement start, a ";" or the closing
            // paren of the group around the statement.
            var itRead = InterestingTokenStream.Read(ts);
            //perform reverse scan
            while (null != itRead)
            {
                //Get the text value for the token.
                string text = itRead.TextRange.EndOffset <= snapshot.Length ? CodeDocumentExtensions.GetSafeSubstring(snapshot, itRead.TextRange) : snapshot.GetSubstring(itRead.TextRange.StartOffset, snapshot.Length - itRead.TextRange.StartOffset);

                //Check for precursor operations for the reverse scan (ex. UPDATE, EXEC, CREATE, USE, FROM)
                if (itRead.Id == SqlToken.StartOfFile || (itRead.Id == SqlToken.SpecialKeyword && (
                    (_isFixedStart(text) || _isSETStart(text, ts, false) || _isAlterOrDropStart(text, ts) || (_isCTEStart(text, ts, false)) || 
                    (_isEXECUTEStart(text, ts, false)) || ExtractReverseScanQueryPortion(snapshot, text, currentLevel, endingLevel, lastText, ts, tokenList.Count)))))
                {
                    // A start ends the walk before the keyword is added, so the next statement is
                    // excluded. Here SET, WITH and EXECUTE are tested with backwards false, since
                    // the reader stands after the keyword, and ALTER or DROP get no depth check.
                    break;
                }

                //Get the text value for the token
                string txt = itRead.TextRange.EndOffset <= snapshot.Length ? CodeDocumentExtensions.GetSafeSubstring(snapshot, itRead.TextRange) : snapshot.GetSubstring(itRead.TextRange.StartOffset, snapshot.Length - itRead.TextRange.StartOffset);
                //verify that token is not a statement terminator ';'
                if (txt == ";")
                {
                    // A ';' terminator ends the statement and is not added.
                    break;
                }

                // Added before the paren count, so the ')' that ends the walk is part of the
                // result.
                tokenList.Add(new TokenStorage(txt, itRead));

                //Check for a opening paren. Increment the the level
                if (text == "(")
                {
                    currentLevel++;
                }
                else if (text == ")") //Check for a closing paren. decrement the level
                {
                    currentLevel--;
                    if (currentLevel == endingLevel)
                    {
                        break;
                    }
                }

                lastText = text;
                itRead = InterestingTokenStream.Read(ts);
            }
        }

        /// <summary>
        /// Forward-walk test for SELECT, INSERT, UPDATE, MERGE and DELETE, with the reader just
        /// after the keyword; every path leaves the reader at that offset. True means the keyword
        /// begins a new statement.
        /// </summary>
        private static bool ExtractReverseScanQueryPortion(ITextSnapshot snapshot, string text, int currentLevel, int endingLevel, string lastText, ITextSnapshotReader ts, 
            int tokenListCount)
        {
            if ((string.Equals(text, "SELECT", StringComparison.OrdinalIgnoreCase) || string.Equals(text, "INSERT", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(text, "UPDATE", StringComparison.OrdinalIgnoreCase) || string.Equals(text, "MERGE", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(text, "DELETE", StringComparison.OrdinalIgnoreCase)))
            {
                // Only a keyword at the statement start's depth can begin a new one, so keywords
                // inside subqueries are passed over. After THEN the keyword is a MERGE action, as
                // in WHEN MATCHED THEN UPDATE.
                if (currentLevel == (endingLevel + 1) && !string.Equals(lastText, "THEN", StringComparison.OrdinalIgnoreCase) )
                {
                    var peekToken = InterestingTokenStream.Peek(ts);
                    // A following JOIN marks a join hint such as MERGE JOIN, not a statement.
                    if (peekToken == null || !CodeDocumentExtensions.GetSafeSubstring(snapshot, peekToken.TextRange).Equals("JOIN", StringComparison.OrdinalIgnoreCase))
                    {
                        // After a ')', the group it closes decides: a SELECT after WITH c AS (...)
                        // belongs to that CTE's statement.
                        if (lastText == ")")
                        {
                            var offset = ts.Offset;
                            // Steps back over the keyword itself, so the loop below starts at the
                            // ')'.
                            InterestingTokenStream.ReadReverse(ts);
                            // The first ')' raises opening to 1 and its matching '(' returns it to
                            // 0, ending the loop; nested groups rise and fall in between.
                            int opening = 0;
                            var itr = InterestingTokenStream.ReadReverse(ts);
                            while (itr != null)
                            {
                                string txt = CodeDocumentExtensions.GetSafeSubstring(snapshot, itr.TextRange);
                                if (txt == "(")
                                {
                                    opening--;
                                    if (opening == 0)
                                    {
                                        break;
                                    }
                                }
                                else if (txt == ")")
                                {
                                    opening++;
                                }

                                itr = InterestingTokenStream.ReadReverse(ts);
                            }

                            // With a match found, any token other than AS before the '(' makes the
                            // keyword a new statement, while AS falls through to false. No match,
                            // or nothing before the '(', also counts as a new statement.
                            if (opening == 0)
                            {
                                itr = InterestingTokenStream.ReadReverse(ts);
                                if (itr != null)
                                {
                                    string t = CodeDocumentExtensions.GetSafeSubstring(snapshot, itr.TextRange);
                                    // Restored before the test so the forward walk resumes right
                                    // after the keyword.
                                    ts.Offset = offset;
                                    if (!t.Equals("AS", StringComparison.OrdinalIgnoreCase))
                                    {
                                        return true;
                                    }
                                }
                                else
                                {
                                    ts.Offset = offset;
                                    return true;
                                }


                            }
                            else
                            {
                                ts.Offset = offset;
                                return true;
                            }
                        }
                        else
                        {
                            //This code checks for Union,Except, and Intersect commands
                            if (!string.Equals(lastText, "UNION", StringComparison.OrdinalIgnoreCase) 
                                && !string.Equals(lastText, "EXCEPT", StringComparison.OrdinalIgnoreCase) &&
                                !string.Equals(lastText, "INTERSECT", StringComparison.OrdinalIgnoreCase) && !string.Equals(lastText, "ALL", StringComparison.OrdinalIgnoreCase) && tokenListCount > 0)
                            {
                                // Without a ')' before it, the keyword starts a statement unless
                                // it follows UNION, EXCEPT, INTERSECT or ALL. It also needs
                                // tokenList to hold at least one token, so a keyword read with
                                // nothing collected yet continues the walk.
                                return true;
                            }
                        }
                    }
                }
            }
            
            return false;
        }

        /// <summary>
        /// Backward-walk test for the same five keywords, with the reader just before the keyword.
        /// A previous token of '(', ',', FOR, AFTER, OF, ON or a set operator rejects the keyword,
        /// as does MERGE followed by JOIN; those checks only peek, so the reader does not move.
        /// </summary>
        private static bool ExtractForwardScanQueryPortion(ITextSnapshot snapshot, string text, ITextSnapshotReader ts, string lastText, List<TokenStorage> tokenList)
        {
            if ((string.Equals(text, "SELECT", StringComparison.OrdinalIgnoreCase) || string.Equals(text, "INSERT", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(text, "UPDATE", StringComparison.OrdinalIgnoreCase) || string.Equals(text, "MERGE", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(text, "DELETE", StringComparison.OrdinalIgnoreCase)))
            
            {
                // When nothing precedes the keyword it is not taken as a start; the walk then ends
                // anyway, because ReadReverse finds no earlier token.
                var itTest = InterestingTokenStream.PeekReverse(ts);
                if (itTest != null)
                {
                    //Check for reverse operation cause a precursor clause can be included in the query
                    string testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                    if (testText != "(" && testText != "," && !string.Equals(testText, "FOR", StringComparison.OrdinalIgnoreCase) && !string.Equals(testText, "AFTER", StringComparison.OrdinalIgnoreCase) &&
                        !string.Equals(testText, "OF", StringComparison.OrdinalIgnoreCase) && !string.Equals(testText, "ON", StringComparison.OrdinalIgnoreCase) && !string.Equals(testText, "UNION", StringComparison.OrdinalIgnoreCase) &&
                        !string.Equals(testText, "EXCEPT", StringComparison.OrdinalIgnoreCase) && !string.Equals(testText, "INTERSECT", StringComparison.OrdinalIgnoreCase) && !string.Equals(testText, "ALL", StringComparison.OrdinalIgnoreCase)
                        )
                    {
                        if (!(string.Equals(lastText, "JOIN", StringComparison.OrdinalIgnoreCase) && string.Equals(text, "MERGE", StringComparison.OrdinalIgnoreCase)))
                        {
                            // Unlike the peeks above, CheckForStatementStart reads tokens and may
                            // append them to tokenList.
                            if (CheckForStatementStart(snapshot, ts, tokenList))
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Reads the token before the keyword and looks for a prefix of the same statement. True
        /// ends the backward walk, after appending a WITH ... AS (...) prefix when one is found.
        /// False means an INSERT, INSERT INTO or THEN was appended, and the walk goes on from the
        /// reader's new position.
        /// </summary>
        private static bool CheckForStatementStart(ITextSnapshot snapshot, ITextSnapshotReader ts, List<TokenStorage> tokenList)
        {
            bool shouldContinueReverseScan = true;

            //Check for reverse operation cause a precursor clause can be included in the query
            var itTest = InterestingTokenStream.ReadReverse(ts);
            if (itTest != null)
            {
                string testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                // A ')' before the keyword may close an INSERT column list or a CTE body.
                if (testText == ")")
                {
                    List<TokenStorage> possibleBitOfQueryList = new List<TokenStorage>();
                    // The group goes into a scratch list that reaches tokenList only once a prefix
                    // is confirmed.
                    itTest = ScanBackToOpeningParenthesis(snapshot, ts, itTest, possibleBitOfQueryList);

                    if (itTest != null)
                    {
                        itTest = InterestingTokenStream.ReadReverse(ts);
                        testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                        // AS before the group marks a CTE body, as in WITH c AS (SELECT 1) SELECT
                        // * FROM c; if no WITH is found, the keyword still counts as a start.
                        if (string.Equals(testText, "AS", StringComparison.OrdinalIgnoreCase))
                        {
                            if (ScanBackToWith(snapshot, ts, tokenList, itTest, possibleBitOfQueryList)) return true;
                        }
                        else if (itTest.Id == SqlToken.Keyword)
                        {
                            // A SqlToken.Keyword token before the group is checked for a preceding
                            // INSERT or INSERT INTO, the shape of INSERT INTO t (a, b) SELECT.
                            shouldContinueReverseScan = ScanBackForInsertInto(snapshot, ts, tokenList, possibleBitOfQueryList, testText, itTest);
                        }
                    }
                }
                else
                {
                    // Without a ')', the token just read is checked for INSERT, INSERT INTO or
                    // THEN in front of it.
                    shouldContinueReverseScan = ScanBackForInsertInto(snapshot, ts, tokenList, itTest, testText);
                }
            }
            return shouldContinueReverseScan;
        }

        /// <summary>
        /// Walks back from AS, adding each token to the scratch list, until it reaches a WITH
        /// outside any group. For WITH a AS (...), b AS (...) SELECT, the walk from b's AS passes
        /// ',' and a's group, whose ')' and '(' take count to 1 and back to 0, and stops at WITH,
        /// which is kept. Without a WITH nothing is appended.
        /// </summary>
        private static bool ScanBackToWith(ITextSnapshot snapshot, ITextSnapshotReader ts, List<TokenStorage> tokenList, IToken itTest, ICollection<TokenStorage> possibleBitOfQueryList)
        {
            bool shouldBreakOut = false;
            int count = 0;
            for (; itTest != null; itTest = InterestingTokenStream.ReadReverse(ts))
            {
                string text = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);

                possibleBitOfQueryList.Add(new TokenStorage(text, itTest));

                if (string.Equals(text, "WITH", StringComparison.OrdinalIgnoreCase) && count == 0)
                {
                    // The scratch list was filled walking backward, the same order as tokenList,
                    // so the later Reverse orders both.
                    tokenList.AddRange(possibleBitOfQueryList);
                    shouldBreakOut = true;
                    break;
                }

                if (text == ")")
                {
                    count++;
                }
                else if (text == "(")
                {
                    count--;
                }
            }
            return shouldBreakOut;
        }

        /// <summary>
        /// Starts at the ')' with count -1 so that ')' brings it to 0, then adds each token, '('
        /// included, to the scratch list. A '(' at count 0 ends the scan unless the nearest earlier
        /// keyword, operator or constant from FindPreviousKeyword is INTO or INSERT; in that case
        /// it is counted as one more opening. Returns the stopping '(' or null if the text runs
        /// out.
        /// </summary>
        private static IToken ScanBackToOpeningParenthesis(ITextSnapshot snapshot, ITextSnapshotReader ts, IToken itTest, ICollection<TokenStorage> possibleBitOfQueryList)
        {
            var count = -1;
            for (; itTest != null; itTest = InterestingTokenStream.ReadReverse(ts))
            {
                string text = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);

                possibleBitOfQueryList.Add(new TokenStorage(text, itTest));

                if (text == "(" && count == 0)
                {
                    //check for empty parent block before we break
                    //Sample below
                    //SELECT * into #foo  from (  )
                    var prev = InterestingTokenStream.FindPreviousKeyword(ts);
                    if (prev != null && (string.Equals(prev, "INTO", StringComparison.OrdinalIgnoreCase) || string.Equals(prev, "INSERT", StringComparison.OrdinalIgnoreCase)))
                    {
                        count--;
                    }
                    else
                    {
                        break;
                    }
                }
                else if (text == "(")
                {
                    count--;
                }
                else if (text == ")")
                {
                    count++;
                }
            }

            return itTest;
        }

        /// <summary>
        /// Used after a group: adds the token before it, then peeks back for INTO followed by
        /// INSERT, or for INSERT alone. Matched words are consumed and the whole scratch list,
        /// group included, is appended, returning false. With no INSERT nothing is appended, though
        /// a matched INTO stays consumed.
        /// </summary>
        private static bool ScanBackForInsertInto(ITextSnapshot snapshot, ITextSnapshotReader ts, List<TokenStorage> tokenList, ICollection<TokenStorage> possibleBitOfQueryList, string testText, IToken itTest)
        {
            bool shouldContinueReverseScan = true;

            possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));

            itTest = InterestingTokenStream.PeekReverse(ts);
            if (itTest != null)
            {
                testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                if (string.Equals(testText, "into", StringComparison.OrdinalIgnoreCase))
                {
                    possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));

                    //Get rid of the into
                    InterestingTokenStream.ReadReverse(ts);

                    itTest = InterestingTokenStream.PeekReverse(ts);
                    if (itTest != null)
                    {
                        testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                        if (string.Equals(testText, "insert", StringComparison.OrdinalIgnoreCase))
                        {
                            possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));

                            //Get rid of the insert
                            InterestingTokenStream.ReadReverse(ts);

                            tokenList.AddRange(possibleBitOfQueryList);
                            shouldContinueReverseScan = false;
                        }
                    }
                }
                else if (string.Equals(testText, "insert", StringComparison.OrdinalIgnoreCase))
                {
                    itTest = InterestingTokenStream.ReadReverse(ts);
                    possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));
                    tokenList.AddRange(possibleBitOfQueryList);
                    shouldContinueReverseScan = false;
                }
            }
            return shouldContinueReverseScan;
        }

        /// <summary>
        /// Token-only variant; itTest was already read by CheckForStatementStart. After a
        /// SqlToken.Keyword token, INTO is consumed but INSERT is only peeked, so the backward walk
        /// reads that INSERT next and tests it as a start. A THEN, as in WHEN MATCHED THEN INSERT,
        /// is appended and also returns false, so the walk continues past it.
        /// </summary>
        private static bool ScanBackForInsertInto(ITextSnapshot snapshot, ITextSnapshotReader ts, 
            List<TokenStorage> tokenList, IToken itTest, string testText)
        {
            bool shouldContinueReverseScan = true;
            var possibleBitOfQueryList = new List<TokenStorage>();
            if (itTest.Id == SqlToken.Keyword)
            {

                possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));

                itTest = InterestingTokenStream.PeekReverse(ts);
                if (itTest != null)
                {
                    testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                    if (string.Equals(testText, "into", StringComparison.OrdinalIgnoreCase))
                    {
                        itTest = InterestingTokenStream.ReadReverse(ts);
                        possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));

                        itTest = InterestingTokenStream.PeekReverse(ts);
                        if (itTest != null)
                        {
                            testText = CodeDocumentExtensions.GetSafeSubstring(snapshot, itTest.TextRange);
                            if (string.Equals(testText, "insert", StringComparison.OrdinalIgnoreCase))
                            {
                                possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));
                                tokenList.AddRange(possibleBitOfQueryList);
                                shouldContinueReverseScan = false;
                            }
                        }
                    }
                    else if (string.Equals(testText, "insert", StringComparison.OrdinalIgnoreCase))
                    {
                        possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));
                        tokenList.AddRange(possibleBitOfQueryList);
                        shouldContinueReverseScan = false;
                    }
                }
            }
            else if (string.Equals(testText, "THEN", StringComparison.OrdinalIgnoreCase))
            {
                possibleBitOfQueryList.Add(new TokenStorage(testText, itTest));
                tokenList.AddRange(possibleBitOfQueryList);
                shouldContinueReverseScan = false;
            }

            return shouldContinueReverseScan;
        }

        /// <summary>
        /// These keywords count as a statement start at any depth in both walks.
        /// </summary>
        private static bool _isFixedStart(string text)
        {
            if (string.Equals(text, "USE", StringComparison.OrdinalIgnoreCase)
                          || string.Equals(text, "EXEC", StringComparison.OrdinalIgnoreCase)
                          || string.Equals(text, "DECLARE", StringComparison.OrdinalIgnoreCase)
                          || string.Equals(text, "PRINT", StringComparison.OrdinalIgnoreCase)
                          || string.Equals(text, "CREATE", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// ALTER or DROP starts a statement unless FindPreviousKeyword, read from the reader's
        /// position, returns TABLE or ON, as for the DROP in ALTER TABLE t DROP COLUMN c.
        /// </summary>
        private static bool _isAlterOrDropStart(string tokenText, ITextSnapshotReader stream)
        {
            if (string.Equals(tokenText, "ALTER", StringComparison.OrdinalIgnoreCase)
                        || string.Equals(tokenText, "DROP", StringComparison.OrdinalIgnoreCase))
            {
                string previousKeyword = InterestingTokenStream.FindPreviousKeyword(stream);

                return !(string.Equals(previousKeyword, "TABLE", StringComparison.OrdinalIgnoreCase) ||
                          string.Equals(previousKeyword, "ON", StringComparison.OrdinalIgnoreCase));

            }
            return false;
        }

        /// <summary>
        /// Returns up to count reserved words before the reader, nearest first, and restores the
        /// offset. With backwards false the first earlier token is skipped, which in the forward
        /// walk is the tested keyword itself. A count of 0 or less never equals keywordCount, so
        /// every earlier reserved word is collected.
        /// </summary>
        public static IList<string> GetPreviousKeywords(ITextSnapshotReader stream, bool backwards, int count)
        {
            if (stream == null) throw new ArgumentNullException("stream");
            int start = stream.Offset;

            List<string> previousKeywords = new List<string>();
            if (!backwards)
            {
                InterestingTokenStream.ReadReverse(stream);
            }
            var keywordCount = 0;
            for (var it = InterestingTokenStream.ReadReverse(stream); it != null; it = InterestingTokenStream.ReadReverse(stream))
            {
                if (TokenCategorizer.IsReservedWord(it))
                {
                    previousKeywords.Add(CodeDocumentExtensions.GetSafeSubstring(stream.Snapshot, it.TextRange));
                    keywordCount++;
                    if (keywordCount == count)
                    {
                        break;
                    }
                }
                
            }
            stream.Offset = start;
            return previousKeywords;
        }

        /// <summary>
        /// SET starts a statement unless its nearest reserved words show it belongs to UPDATE,
        /// UPDATE TOP, UPDATE TOP ... PERCENT, a CONVERSATION or a DATABASE clause.
        /// </summary>
        private static bool _isSETStart(string tokenText, ITextSnapshotReader stream, bool backwards)
        {
            if (string.Equals(tokenText, "SET", StringComparison.OrdinalIgnoreCase))
            {
                //Get up to 3 different previous keywords
                IList<string> keywords = GetPreviousKeywords(stream,backwards, 3);
                var count = keywords.Count;
                string firstKeyword = count > 0 ? keywords[0] : string.Empty;
                string secondKeyword = count > 1 ? keywords[1] : string.Empty;
                string thirdKeyword = count > 2 ? keywords[2] : string.Empty;

                // Missing keywords are empty strings, so the checks below simply fail. For UPDATE
                // TOP (10) t SET, with TOP and UPDATE as the nearest reserved words, firstKeyword
                // is TOP and secondKeyword is UPDATE, so false is returned.
                if (string.Equals(firstKeyword, "UPDATE", StringComparison.OrdinalIgnoreCase))
                {
                    return false;
                }

                if (string.Equals(firstKeyword, "CONVERSATION", StringComparison.OrdinalIgnoreCase))
                {
                    //Skip over the SET to allow the conversation token interpreter to set send the conversation query to the outer query space
                    //BEGIN DIALOG CONVERSATION @msgSendID
                    //***SET @XMLOldValue = '<root><BeginDate>' + CONVERT(VARCHAR(25),@BeginDate) + '</BeginDate></root>'
                    //FROM SERVICE SvcTest
                    //TO SERVICE 'ServiceTest' 
                    //WITH ENCRYPTION = OFF;
                    return false;
                }

                if (string.Equals(firstKeyword, "DATABASE", StringComparison.OrdinalIgnoreCase))
                {
                    //Handle scenario
                    //ALTER DATABASE SchemaMonkey SET NEW_BROKER WITH ROLLBACK IMMEDIATE
                    return false;
                }

                if (string.Equals(firstKeyword, "TOP", StringComparison.OrdinalIgnoreCase) &&
                        string.Equals(secondKeyword, "UPDATE", StringComparison.OrdinalIgnoreCase))
                {
                    return false;
                }

                if (string.Equals(firstKeyword, "PERCENT", StringComparison.OrdinalIgnoreCase) &&
                        string.Equals(secondKeyword, "TOP", StringComparison.OrdinalIgnoreCase) &&
                        string.Equals(thirdKeyword, "UPDATE", StringComparison.OrdinalIgnoreCase))
                {
                    //No code examples were found
                    return false;
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// EXECUTE starts a statement unless the next token is AS, as in EXECUTE AS. In the
        /// backward walk the reader stands before EXECUTE, so an extra Read steps over it. The
        /// offset is restored before the test, and with no next token EXECUTE counts as a start.
        /// </summary>
        private static bool _isEXECUTEStart(string tokenText, ITextSnapshotReader stream, bool backwards)
        {
            if (string.Equals(tokenText, "EXECUTE", StringComparison.OrdinalIgnoreCase))
            {
                //EXECUTE seems to be used to run stored procedures and in the case of sp_executesql has two different arg constructs
                //One if for the command text followed by an optional parameter list (ex. sp_executesql with AS)
                //the second if for stored procedures and only accepts paramater values seperated by commas  
                var origOffset = stream.Offset;
                if (backwards)
                {
                    InterestingTokenStream.Read(stream);
                }
                var firstToken = InterestingTokenStream.Read(stream);
                stream.Offset = origOffset;

                if (firstToken != null)
                {
                    string firstTokenText = CodeDocumentExtensions.GetSafeSubstring(stream.Snapshot, firstToken.TextRange);
                    if (string.Equals("AS", firstTokenText,StringComparison.OrdinalIgnoreCase))
                    {
                        return false;
                    }
                }
                
                return true;
            }
            return false;
        }

        /// <summary>
        /// WITH starts a statement only when followed by a token whose Id is SqlToken.Keyword and
        /// then '(' or AS, as in WITH c AS (...) or WITH c (a) AS (...). WITH (NOLOCK) fails
        /// because '(' comes first. The reader is positioned and restored as in _isEXECUTEStart.
        /// </summary>
        private static bool _isCTEStart(string tokenText, ITextSnapshotReader stream, bool backwards)
        {
            if (string.Equals(tokenText, "WITH", StringComparison.OrdinalIgnoreCase))
            {
                var origOffset = stream.Offset;
                if (backwards)
                {
                    InterestingTokenStream.Read(stream);
                }
                var firstToken = InterestingTokenStream.Read(stream);
                var secondToken = InterestingTokenStream.Read(stream);
                stream.Offset = origOffset;

                if (secondToken != null && firstToken != null)
                {
                    var secondTokenText = CodeDocumentExtensions.GetSafeSubstring(stream.Snapshot, secondToken.TextRange);
                    if (secondTokenText == "(" || string.Equals("AS", secondTokenText, StringComparison.OrdinalIgnoreCase))
                    {
                        return firstToken.Id == SqlToken.Keyword;
                    }
                }
            }

            return false;
        }
    }
}
