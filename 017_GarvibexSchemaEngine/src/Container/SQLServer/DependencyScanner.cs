/*
 * Finds which schema objects each comparable entry's SQL text refers to, and records the missing
 * links in the container as executable, XML-schema-collection and column dependency entries.
 * ScanDependencies gathers each entry's definition texts and passes them to ScanDefinition.
 * ScanDefinition calls ParseFrom, which tokenizes the text, joins dotted names and hands the
 * tokens to the recursive Walk. Walk sorts names into likely table identifiers and possible
 * function names, and ParseFrom resolves both lists against the container by name.
 * ScanDependencies then indexes the dependencies already in the container so that adding a link
 * twice is skipped.
 */
using System;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Batching;
using GarbeNix.Common.Sql.Parsing;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Configuration;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Globalization;
using GarbeNix.Common.Collections.Generic;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// The only field is the read-only token filter, so one instance can scan any number of
    /// containers.
    /// </summary>
    [System.ComponentModel.Localizable(false)]
    internal class DependencyScanner
    {
        /// <summary>
        /// Indexed by the integer value of a token's SqlTokenId, so it needs one slot per kind (31
        /// here). A true slot means ParseFrom drops tokens of that kind before Walk sees them.
        /// </summary>
        readonly bool[] _boringTokens = new bool[31]
        {
            false, false, false, true,  true,  false, true,  false,
            false, false, true,  false, true,  false, true,  true,
            true,  false, false, false, true,  true,  false, false,
            false, true,  true,  false, false, false, true
        };

        /// <summary>
        /// Runs in three phases: collect a reference list for every comparable entry, index the
        /// dependencies the container already holds, then add a dependency entry for each collected
        /// reference that has none.
        /// </summary>
        public void ScanDependencies(SchemaContainer container, ComparisonOptions options)
        {
            // Holds one reference list per scanned definition text, so a column or security policy
            // can contribute several lists.
            var dsiList = new List<ObjectReferenceList>();

            foreach (SysEntry se in container)
            {
                if (se.IsComparable)
                {
                    // The type checks are tried in order and only the first match is scanned, so
                    // an entry that is both IDefinableObject and one of the later types only has
                    // its Definition read.
                    IDefinableObject defObj = se as IDefinableObject;

                    if (defObj != null)
                    {
                        ScanDefinition(container, options, defObj.Definition, se, dsiList);
                    }
                    else
                    {
                        SysColumn column = se as SysColumn;

                        if (column != null)
                        {
                            // A column gives two separate lists, one from its computed Definition
                            // and one from its masking function, and both carry the same column
                            // entry as referencing object.
                            ScanDefinition(container, options, column.Definition, se, dsiList);

                            ScanDefinition(container, options, column.MaskingFunction, se, dsiList);
                        }
                        else
                        {
                            SysTable table = se as SysTable;

                            if (table != null)
                            {
                                ScanDefinition(container, options, table.RemoteDataArchiveFilterPredicate, se, dsiList);
                            }
                            else
                            {
                                SysSecurityPolicy ssp = se as SysSecurityPolicy;

                                if (ssp != null)
                                {
                                    // Every predicate of the policy is scanned on its own, each
                                    // producing its own list for the policy entry.
                                    foreach (SysSecurityPredicate ssPred in ssp.SecurityPredicates)
                                    {
                                        ScanDefinition(container, options, ssPred.PredicateDefinition, se, dsiList);
                                    }
                                }
                            }
                        }
                    }
                }

            }

            // Lookups keyed on (referencing, referenced) pairs; the initial capacity of 2048 only
            // reduces resizing while loading.
            var executableDependencies = new Dictionary<Int64, SysExecutableDependency>(2048);

            var xmlCollectionDependencies = new Dictionary<Int64, SysExecutableXmlCollectionDependency>(2048);

            var columnDependencies = new Dictionary<string, SysExecutableColumnDependency>(2048);

            foreach (var item in container.ExecutableDependencies)
            {
                // The key puts the referencing ID in the high 32 bits and adds the referenced ID.
                // For example, referencing 5 and referenced 7 give 5 × 2^32 + 7 = 21474836487.
                Int64 compositeKey = item.ReferencingID;

                compositeKey <<= 32;

                compositeKey += item.ReferencedID;

                // Dictionary.Add throws ArgumentException if two dependencies already in the
                // container produce the same key.
                executableDependencies.Add(compositeKey, item);
            }

            foreach (var item in container.ExecutableXmlCollectionDependencies)
            {
                Int64 compositeKey = item.ReferencingID;

                compositeKey <<= 32;

                compositeKey += item.ReferencedID;

                xmlCollectionDependencies.Add(compositeKey, item);
            }

            foreach (var item in container)
            {
                var cd = item as SysExecutableColumnDependency;

                if (cd != null)
                {
                    // Column dependencies need three IDs, so they use a text key with invariant
                    // formatting: referencing 5, referenced 7, column 3 gives "5.7.3".
                    string compositeKey = cd.ReferencingID.ToString(CultureInfo.InvariantCulture) + "." +
                        cd.ReferencedID.ToString(CultureInfo.InvariantCulture) + "." + 
                        cd.ReferencedColumnID.ToString(CultureInfo.InvariantCulture);

                    columnDependencies.Add(compositeKey, cd);
                }
            }

            foreach (var item in dsiList)
            {
                // Built the same way as the keys above, so the new links can be looked up in the
                // same dictionaries.
                int referencingID = item.Entry.ObjectMajorId;

                Int64 compositeKey = referencingID;

                compositeKey <<= 32;

                // Only definable objects and columns supply text for the column search below. For
                // tables and security policies the text stays empty, so those entries get no
                // column dependencies.
                string definition = string.Empty;

                if (item.Entry is IDefinableObject)
                {
                    definition = ((IDefinableObject)item.Entry).Definition;
                }
                else if (item.Entry is SysColumn)
                {
                    definition = ((SysColumn)item.Entry).Definition;
                }

                foreach (var reference in item)
                {
                    int referencedID = reference.ObjectMajorId;

                    // Adding the referenced ID to the shifted referencing ID completes the same
                    // key shape used when indexing.
                    Int64 cKey = compositeKey + referencedID;

                    // XML schema collections are kept in their own dependency type. Every other
                    // reference becomes an executable dependency.
                    if (reference.ObjectClass == DatabaseObjectClass.XmlSchemaCollection)
                    {
                        if (!xmlCollectionDependencies.ContainsKey(cKey))
                        {
                            var xcd = new SysExecutableXmlCollectionDependency
                            {
                                ReferencingID = referencingID,
                                ReferencedID = referencedID
                            };

                            // The new entry is added to both the container and the index, so a
                            // second list naming the same pair does not add it again.
                            container.Add(xcd);

                            xmlCollectionDependencies.Add(cKey, xcd);
                        }
                    }
                    else
                    {
                        if (!executableDependencies.ContainsKey(cKey))
                        {
                            var ed = new SysExecutableDependency
                            {
                                ReferencingID = referencingID,
                                ReferencedID = referencedID
                            };

                            container.Add(ed);

                            executableDependencies.Add(cKey, ed);
                        }

                        // When the referenced object has columns, a column dependency is created
                        // for each column whose name appears in the referencing entry's text.
                        if (reference is ITabularObject && !string.IsNullOrEmpty(definition))
                        {
                            foreach (SysColumn column in ((ITabularObject)reference).Columns)
                            {
                                // This is a case-insensitive substring test, not a token match: a
                                // column named Name matches text that contains "FirstName".
                                if (definition.IndexOf(column.Name,
                                   StringComparison.OrdinalIgnoreCase) >= 0)
                                {
                                    var cd = new SysExecutableColumnDependency
                                    {
                                        ReferencingID = referencingID,
                                        ReferencedID = referencedID,
                                        ReferencedColumnID = column.ColumnID
                                    };

                                    string ckey = cd.ReferencingID.ToString(CultureInfo.InvariantCulture) + "." +
                                        cd.ReferencedID.ToString(CultureInfo.InvariantCulture) + "." +
                                        cd.ReferencedColumnID.ToString(CultureInfo.InvariantCulture);

                                    // The text key stops the same column link from being added
                                    // twice, whether it came from the container or from an earlier
                                    // list.
                                    if (!columnDependencies.ContainsKey(ckey))
                                    {
                                        container.Add(cd);

                                        columnDependencies.Add(ckey, cd);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Skips empty text without adding a list. Otherwise it fills a fresh list for the entry
        /// and appends it to refList, even if no references were found.
        /// </summary>
        void ScanDefinition(SchemaContainer container, ComparisonOptions options, string definition, SysEntry se, ICollection<ObjectReferenceList> refList)
        {
            if (string.IsNullOrEmpty(definition))
            {
                return;
            }

            var refs = new ObjectReferenceList(se);

            // The tokenizer is consumed once by ParseFrom, so every definition text gets its own
            // tokenizer.
            var st = new SqlStringTokenizer(definition);

            bool cwkeyword;

            ParseFrom(st, container, options, refs, out cwkeyword);

            IDefinableObject defObject = se as IDefinableObject;

            // The flag is only ever set here, never cleared, so one full-text keyword in any
            // scanned text leaves it true.
            if (cwkeyword && defObject != null)
            {
                defObject.ContainsFullTextIndexReference = true;
            }

            refList.Add(refs);
        }

        void ParseFrom(SqlStringTokenizer sqlStringTokenizer, SchemaContainer sc, ComparisonOptions co, ObjectReferenceList referenceList, out bool containsFullTextReferenceKeyword)
        {
            // The scanned object's own ID, used below so that an object never records a reference
            // to itself.
            int objectId = referenceList.Entry.ObjectMajorId;

            bool caseSensitive = co.UseCaseSensitiveMatching;

            containsFullTextReferenceKeyword = false;

            // Tokens kept after filtering, with dotted names already joined into one identifier.
            var interestingTokens = new List<SqlToken>();
           
             SqlToken st;

            SqlToken prevToken = null;

            SqlToken twoTokensAgo = null;

            while ((st = sqlStringTokenizer.Next()) != null)
            {
                if (!_boringTokens[(int)st.Kind])
                {
                    // Joins an identifier, a "." and an identifier into one token placed at the
                    // first part's offset. Tracing a.b.c: "a.b" is formed first. It then becomes
                    // the token two back when "." and c arrive, so "a.b.c" replaces it.
                    if (st.Kind == SqlTokenId.Identifier && prevToken != null && prevToken.Value == "." && twoTokensAgo != null && twoTokensAgo.Kind == SqlTokenId.Identifier)
                    {
                        var newIdentifier = new SqlToken(SqlTokenId.Identifier, twoTokensAgo.Value + "." + st.Value, twoTokensAgo.Offset);

                        // Removes the "." and the first identifier that were already stored, so
                        // only the joined token stays.
                        interestingTokens.RemoveAt(interestingTokens.Count - 1);

                        interestingTokens.RemoveAt(interestingTokens.Count - 1);

                        interestingTokens.Add(newIdentifier);

                        st = newIdentifier;
                    }
                    else
                    {
                        if (st.Kind == SqlTokenId.Keyword)
                        {
                            // Seeing CONTAINSTABLE or FREETEXTTABLE sets the flag that
                            // ScanDefinition turns into ContainsFullTextIndexReference on the
                            // object.
                            if (st.Value.Equals("CONTAINSTABLE", StringComparison.OrdinalIgnoreCase) || st.Value.Equals("FREETEXTTABLE", StringComparison.OrdinalIgnoreCase))
                            {
                                containsFullTextReferenceKeyword = true;
                            }

                            interestingTokens.Add(st);
                        }
                        else
                        {
                            interestingTokens.Add(st);
                        }
                    }

                    // History only moves on for tokens that were not filtered out, so boring
                    // tokens between parts of a dotted name do not break the join.
                    twoTokensAgo = prevToken;

                    prevToken = st;
                }
            }

            var identifiers = new List<string>();

            var possibleFunctions = new List<string>();

            // Walk reads from the same ListStream as it recurses into parentheses, so every nested
            // level shares one position in the tokens.
            Walk(new ListStream<SqlToken>(interestingTokens), caseSensitive, identifiers, possibleFunctions);

            foreach (string identifierText in identifiers)
            {
                // The number of name parts decides how the name is resolved. Names with more than
                // four parts are ignored.
                string[] identifierParts = identifierText.SplitToSqlIdentifierParts();

                if (identifierParts.Length == 1)
                {
                    // A bare name can match several entries, for example the same name in
                    // different schemas, and all of them are recorded.
                    foreach (SysEntry se in sc.GetEntryListByClassAndName(DatabaseObjectClass.ObjectOrColumn, identifierParts[0], co).Where(se => se.ObjectMajorId != objectId && se.IsComparable && !referenceList.Contains(se)))
                    {
                        referenceList.AddEntry(se);
                    }
                }
                else if (identifierParts.Length == 2)
                {
                    // Two parts are read as schema.name.
                    SysEntry se = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, identifierParts[0], identifierParts[1], co);

                    if (se != null && se.ObjectMajorId != objectId && se.IsComparable && !referenceList.Contains(se))
                    {
                        referenceList.AddEntry(se);
                    }
                }
                else if (identifierParts.Length == 3)
                {
                    // Three parts are database.schema.name, and the name only counts when the
                    // database part matches the container's database, ignoring case.
                    if (identifierParts[0].Equals(sc.DatabaseName, StringComparison.OrdinalIgnoreCase))
                    {
                        SysEntry se = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, identifierParts[1], identifierParts[2], co);

                        if (se != null && se.ObjectMajorId != objectId && se.IsComparable && !referenceList.Contains(se))
                        {
                            referenceList.AddEntry(se);
                        }
                    }
                }
                else if (identifierParts.Length == 4)
                {
                    // Four parts are server.database.schema.name, and the server part is not
                    // checked.
                    if (identifierParts[1].Equals(sc.DatabaseName, StringComparison.OrdinalIgnoreCase))
                    {
                        SysEntry se = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, identifierParts[2], identifierParts[3], co);

                        if (se != null && se.ObjectMajorId != objectId && se.IsComparable && !referenceList.Contains(se))
                        {
                            referenceList.AddEntry(se);
                        }
                    }
                }
            }

            // Possible functions are names seen outside any table position. Walk only adds names
            // of one or two parts, so the else branch handles bare names.
            foreach (string functionText in possibleFunctions)
            {
                string[] fParts = functionText.SplitToSqlIdentifierParts();

                if (fParts.Length == 2)
                {
                    SysEntry se = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, fParts[0], fParts[1], co);

                    // If no object matches, the name is tried as an XML schema collection. If an
                    // object matches, it is kept only when it is a function or synonym, so an
                    // ordinary column or table name found in an expression adds nothing.
                    if (se == null)
                    {
                        se = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.XmlSchemaCollection, fParts[0], fParts[1], co);

                        if (se != null && !referenceList.Contains(se))
                        {
                            referenceList.AddEntry(se);
                        }
                    }
                    else if (se.ObjectSubClass == DatabaseObjectSubClass.ScalarFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.AssemblyScalarFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.TableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.AssemblyTableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.InlineTableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.Synonym)
                    {
                        if (se.ObjectMajorId != objectId && se.IsComparable && !referenceList.Contains(se))
                            referenceList.AddEntry(se);
                    }
                }
                else
                {
                    // A bare name may match XML schema collections and functions or synonyms in
                    // any schema, and every match is recorded.
                    foreach (SysEntry se in sc.GetEntryListByClassAndName(DatabaseObjectClass.XmlSchemaCollection, fParts[0], co).Where(se => se != null && !referenceList.Contains(se)))
                    {
                        referenceList.AddEntry(se);
                    }

                    foreach (SysEntry se in sc.GetEntryListByClassAndName(DatabaseObjectClass.ObjectOrColumn, fParts[0], co).Where(se => se != null && !referenceList.Contains(se)))
                    {
                        if (se.ObjectSubClass == DatabaseObjectSubClass.ScalarFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.AssemblyScalarFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.TableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.AssemblyTableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.InlineTableFunction ||
                             se.ObjectSubClass == DatabaseObjectSubClass.Synonym)
                        {
                            referenceList.AddEntry(se);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Walks the this list, and the caller-supplied lists are filled in with the identifiers and possible functions found within the list
        /// NOTE: destructive of the passed-in list.
        /// </summary>
        static void Walk(ListStream<SqlToken> interestingTokens, bool caseSensitive, ICollection<string> identifiers, ICollection<string> possibleFunctions)
        {
            // Each call keeps its own state flags, so a nested parenthesized group starts with no
            // pending FROM, EXEC or table position, and closing it returns to the outer state.
            SqlToken st; 
            
            // The DocumentEnd placeholders let the "NEXT VALUE FOR" check read Value before two real
            // tokens have been seen.
            SqlToken lastToken = new SqlToken(SqlTokenId.DocumentEnd, string.Empty, 0);
            
            SqlToken prevToken = new SqlToken(SqlTokenId.DocumentEnd, string.Empty, 0);

            // Set after FROM so that each comma adds another table position, as in FROM a, b.
            bool fromFound = false;

            // True when the next identifier should be treated as a table or object name rather
            // than a possible function.
            bool previousTokenIsInterestingIdentifier = false;

            // Set by an EXEC keyword and turned into inExec by the next ";".
            bool possibleExecAsFound = false;

            bool inExec = false;

            while ((st = interestingTokens.Next()) != null)
            {
                // A closing parenthesis ends the current nested level. At the top level it stops
                // the walk, and any later tokens are not read.
                if (st.Kind == SqlTokenId.CloseParenthesis)
                {
                    return;
                }

                // The nested call consumes tokens up to the matching close, so when it returns
                // this loop continues after the group.
                if (st.Kind == SqlTokenId.OpenParenthesis)
                {
                    previousTokenIsInterestingIdentifier = false;
                    
                    Walk(interestingTokens, caseSensitive, identifiers, possibleFunctions);
                }
                else if (st.Value.Equals(",") & fromFound)
                {
                    // A comma inside a FROM list leads to another table name.
                    previousTokenIsInterestingIdentifier = true;
                }
                else
                {
                    if (st.Kind == SqlTokenId.Keyword)
                    {
                        bool isAS = st.Value.Equals("AS", StringComparison.OrdinalIgnoreCase);

                        // Every keyword other than AS and WITH ends the FROM list, so a comma
                        // after WHERE is not read as a table separator.
                        if (!isAS && !st.Value.Equals("WITH", StringComparison.OrdinalIgnoreCase))
                        {
                            fromFound = false;
                        }

                        if (isAS)
                        {
                            // AS introduces an alias, so the name after it is not recorded as a
                            // reference.
                            previousTokenIsInterestingIdentifier = false;
                        }
                        else if (st.Value.Equals("FROM", StringComparison.OrdinalIgnoreCase))
                        {
                            fromFound = true;

                            previousTokenIsInterestingIdentifier = true;
                        }
                        else if (st.Value.Equals("SELECT", StringComparison.OrdinalIgnoreCase))
                        {
                            fromFound = false; // BOL says that the FROM must come after the SELECT - I'm reseting just in case.

                            previousTokenIsInterestingIdentifier = false;
                        }
                        else if (st.Value.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase))
                        {
                            // StartsWith matches both EXEC and EXECUTE. The name after it is the
                            // procedure being called.
                            previousTokenIsInterestingIdentifier = true;

                            possibleExecAsFound = true;
                        }
                        else if (st.Value.Equals("MERGE", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("USING", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("UPDATE", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("DELETE", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("INSERT", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("INTO", StringComparison.OrdinalIgnoreCase) ||
                                st.Value.Equals("TABLE", StringComparison.OrdinalIgnoreCase) ||
                                (lastToken.Value.Equals("NEXT", StringComparison.OrdinalIgnoreCase) &&
                                prevToken.Value.Equals("VALUE", StringComparison.OrdinalIgnoreCase) &&
                                st.Value.Equals("FOR", StringComparison.OrdinalIgnoreCase)))
                        {
                            // For example, in NEXT VALUE FOR seq the FOR keyword is matched
                            // through the two earlier tokens, and seq is then recorded as an
                            // identifier.
                            previousTokenIsInterestingIdentifier = true; // these keyword always lead to a table/view/function/etc. identifier
                        }
                    }
                    else if (st.Kind == SqlTokenId.Identifier && previousTokenIsInterestingIdentifier)
                    {
                        // Without case-sensitive matching the name is lower-cased, so Orders and
                        // ORDERS count as one identifier.
                        string i = st.Value;

                        if (!caseSensitive)
                        {
                            i = i.ToLowerInvariant();
                        }

                        if (!identifiers.Contains(i))
                        {
                            identifiers.Add(i);
                        }

                        // Only one name is taken per table position. A later name in the same
                        // place needs another keyword, comma or operator to be recorded.
                        previousTokenIsInterestingIdentifier = false;
                    }
                    else
                    {
                        switch (st.Kind)
                        {
                            case SqlTokenId.Identifier:
                                // Any other identifier may be a function call. Names with three or
                                // more parts are skipped here.
                                string t = st.Value;

                                if (t.SplitToSqlIdentifierParts().Length <= 2)
                                {
                                    if (!caseSensitive)
                                    {
                                        t = t.ToLowerInvariant();
                                    }

                                    if (!possibleFunctions.Contains(t))
                                    {
                                        possibleFunctions.Add(t);
                                    }
                                }

                                break;

                            case SqlTokenId.Operator:
                                // JOIN, APPLY and "=" just after an EXEC-driven ";" all lead to a
                                // table or object name.
                                if (st.Value.StartsWith("JOIN", StringComparison.OrdinalIgnoreCase) ||
                                    (st.Value.Equals("=") && inExec) ||
                                    st.Value.Equals("APPLY", StringComparison.OrdinalIgnoreCase)) // CROSS APPLY/OUTER APPLY
                                {
                                    previousTokenIsInterestingIdentifier = true;
                                }
                                break;

                            case SqlTokenId.Punctuation when st.Value == ";":
                                if (previousTokenIsInterestingIdentifier)
                                {
                                    previousTokenIsInterestingIdentifier = false;
                                }
                                // A ";" after EXEC opens the one-token window in which "=" leads
                                // to a name.
                                if (possibleExecAsFound)
                                {
                                    inExec = true;

                                    possibleExecAsFound = false;
                                }
                                break;
                        }
                    }
                }

                // inExec lasts for a single following token. Only ";" and "(" leave it
                // set.
                if (!(st.Kind == SqlTokenId.Punctuation && st.Value == ";") && st.Kind != SqlTokenId.OpenParenthesis)
                {
                    inExec = false;
                }

                // Keeps the last two tokens of this level, which the NEXT VALUE FOR check reads.
                lastToken = prevToken;

                prevToken = st;
            }
        }
    }
}
