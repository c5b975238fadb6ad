using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Container;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Generation;
using GarbeNix.Common.Sql.Batching;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.Comparison
{
    /// <summary>
    /// A helper class used when comparing objects
    /// </summary>
    [System.ComponentModel.Localizable(false)]
    static class ComparisonHelper
    {
        /// <summary>
        /// removes all whitespace from a string
        /// </summary>
        /// <param name="expression">the expression to clean</param>
        /// <returns>the cleaned expression</returns>
        internal static string RemoveWhitespace(string expression)
        {
            // Every character at or below U+0020, including control characters, is dropped;
            // everything above is kept. Passing null throws.
            var sb = new StringBuilder(8192);
            expression.Where(c => c > '\x0020').Each(c => sb.Append(c));
            return sb.ToString();
        }

        /// <summary>
        /// Compares two strings
        /// </summary>
        /// <param name="leftString">the solution string</param>
        /// <param name="rightString">the project string</param>
        /// <param name="caseSensitiveMatch">whether to use case sensitive matching</param>
        /// <returns>flag indicating whether the strings are equal</returns>
        internal static bool CompareString(string leftString, string rightString, bool caseSensitiveMatch)
        {
            // both are idential
            if (leftString == null && rightString == null) { return true; }
            // obviously they differ if one is null
            if (leftString == null || rightString == null) { return false; }
            // replace carriage returns and then compare
            var leftSideString = leftString.Replace("\r\n", "\n").Replace("\r", "\n");
            // CRLF and lone CR are both normalised to LF, so line-ending differences alone never
            // count as a difference.
            var rightSideString = rightString.Replace("\r\n", "\n").Replace("\r", "\n");
            return String.Equals(leftSideString, rightSideString, 
                caseSensitiveMatch ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Compares an object's string values
        /// </summary>
        /// <param name="leftObject">the solution object</param>
        /// <param name="rightObject">the project object</param>
        /// <param name="caseSensitiveMatch">whether or not to do case sensitive matches</param>
        /// <returns>whether the values are equal</returns>
        internal static bool CompareObjectString(object leftObject, object rightObject, bool caseSensitiveMatch)
        {
            // both are idential
            if (leftObject == null && rightObject == null) { return true; }
            // obviously they differ if one is null
            if (leftObject == null || rightObject == null) { return false; }
            // Values are compared through their ToString output, so for example boxed 1 and the
            // string "1" compare equal.
            return CompareString(leftObject.ToString(), rightObject.ToString(), caseSensitiveMatch);
        }

        /// <summary>
        /// compares two byte values
        /// </summary>
        /// <param name="leftBytes">the left bytes to compare</param>
        /// <param name="rightBytes">the right bytes to compare</param>
        /// <returns>true if bytes are identical otherwise false</returns>
        internal static bool CompareBytes(byte[] leftBytes, byte[] rightBytes)
        {
            if (leftBytes == null || rightBytes == null) { return leftBytes == rightBytes; }
            // first compare lengths
            if (leftBytes.Length != rightBytes.Length) { return false; }
            // if all characters are the same, then the bytes are the same
            return leftBytes.Where((t, i) => t != rightBytes[i]).Any() == false;
        }

        /// <summary>
        /// Compares two body texts of database entries.
        /// NOTE: SqlServer has a terrible habit of messing up formatting in definition code
        /// </summary>
        /// <param name="leftText">the left text</param>
        /// <param name="rightText">the right text</param>
        /// <param name="options">the compare options</param>
        /// <param name="removeBrackets">flag indicating whether brackets around SQL object and field names should be removed</param>
        /// <param name="leftEntry">the left version of the entry being compared</param>
        /// <param name="rightEntry">the right version of the entry being compared</param>
        /// <returns>is true where the entries are judged to differ, otherwise false</returns>
        internal static bool CompareText(string leftText, string rightText, ComparisonOptions options, 
            bool removeBrackets, SysEntry leftEntry, SysEntry rightEntry)
        {
            // if ignoring encrypted objects, then programmable objects without text can't be compared,
            // since we don't know what their original text was supposed to be.
            if (options.IgnoreEncryptedObjectDifferences)
            {
                // Programmable objects may be encrypted and have no readable text. With this
                // option, an empty text on either side counts as no difference, not as a change.
                if (leftEntry is IProgrammableObject || rightEntry is IProgrammableObject)
                {
                    // if either text is empty, the difference is ignored
                    if (string.IsNullOrEmpty(leftText) || string.IsNullOrEmpty(rightText)) { return false; }
                }
            }
            // The steps below run in a fixed order. Comments are removed while line breaks still
            // end line comments. Names are fixed before whitespace removal, because the definition
            // text still has its spacing then. Brackets are stripped last.
            var definitionText1 = leftText;
            var definitionText2 = rightText;
            // remove sql comments if required
            if (options.IgnoreSqlComments)
            {
                definitionText1 = BatchParser.RemoveSqlComments(definitionText1);
                definitionText2 = BatchParser.RemoveSqlComments(definitionText2);
            }
            // now check if we are ignoring definition names
            if(options.IgnoreCorrectedObjectNames)
            {
                // both should be correct definable objects
                if((leftEntry is SysDefinableObject || leftEntry is SysDefinableEntry) && 
                    (rightEntry is SysDefinableObject || rightEntry is SysDefinableEntry))
                {
                    definitionText1 = GenerationHelper.FixDefinableObjectName(definitionText1, leftEntry);
                    definitionText2 = GenerationHelper.FixDefinableObjectName(definitionText2, rightEntry);
                }
            }
            // remove whitespace if specified
            if (options.IgnoreSqlWhiteSpace)
            {
                // This removes every character at or below space, including tabs and line breaks,
                // so "a b" and "ab" compare equal.
                definitionText1 = RemoveWhitespace(definitionText1);
                definitionText2 = RemoveWhitespace(definitionText2);
            }
            // remove brackets
            if (removeBrackets)
            {
                definitionText1 = definitionText1.RemoveEqualisedBrackets(true);
                definitionText2 = definitionText2.RemoveEqualisedBrackets(true);
            }
            // CompareString returns equality, and this method returns difference, so the result is
            // inverted.
            return CompareString(definitionText1, definitionText2, !options.IgnoreSqlCase) == false;
        }

        /// <summary>
        /// Gets a named column from the specified list
        /// </summary>
        /// <param name="columnList">the list to iterate over</param>
        /// <param name="columnName">the name of the column to retrieve</param>
        /// <param name="options">the comparison options</param>
        /// <returns>the named column where it exists</returns>
        internal static SysColumn GetNamedColumnFromList(IEnumerable<SysColumn> columnList, 
            string columnName, ComparisonOptions options)
        {
            var sc = options.UseCaseSensitiveMatching ? StringComparison.Ordinal
                                                        : StringComparison.OrdinalIgnoreCase;
            // If two columns match the name, the first one wins. Null is returned when none
            // matches.
            return columnList.FirstOrDefault(sc1 => String.Equals(columnName, sc1.Name, sc));
        }

        /// <summary>
        /// compares two tables as table types
        /// </summary>
        /// <param name="leftHandType">the left hand type to compare</param>
        /// <param name="rightHandType">the right hand type to compare</param>
        /// <param name="options">the comparison options to consider</param>
        /// <returns>a list of differences</returns>
        internal static List<SchemaDifferenceField> CompareTableTypeColumns(SysType leftHandType,
            SysType rightHandType, ComparisonOptions options)
        {
            // Copies are passed so that GetColumnDifferences iterates lists that do not belong to
            // the type.
            var differences = GetColumnDifferences(new List<SysColumn>(leftHandType.Columns),
                new List<SysColumn>(rightHandType.Columns),
                options, out bool reorderRequired);
            var fields = new List<SchemaDifferenceField>();
            // A column order change overrides every per-column difference, because the entity has
            // to be rebuilt anyway.
            if (reorderRequired)
            {
                fields.Add(new SchemaDifferenceField("ColumnOrder", 
                    "column_order", "The column order differs, meaning the entity must be re-built", 
                    string.Empty, FieldDifferenceType.SubEntryOrder));
                return fields;
            }
            foreach (var sd in differences)
            {
                switch (sd.DifferenceType)
                {
                    case SchemaDifferenceType.ExistsOnlyInLeft:
                        var leftColumn = sd.LeftObject as SysColumn;
                        if(leftColumn != null)
                        {
                            fields.Add(new SchemaDifferenceField("Field",
                                "field", leftColumn.Name, string.Empty, 
                                FieldDifferenceType.SubEntry));
                        }
                        break;
                    case SchemaDifferenceType.ExistsOnlyInRight:
                        var rightColumn = sd.RightObject as SysColumn;
                        if (rightColumn != null)
                        {
                            fields.Add(new SchemaDifferenceField("Field", 
                                "field", null, rightColumn.Name, FieldDifferenceType.SubEntry));
                        }
                        break;
                    case SchemaDifferenceType.Differs:
                        var leftColumnOpt = sd.LeftObject as SysColumn;
                        if (leftColumnOpt != null)
                        {
                            // Each field difference is prefixed with its column name, for example
                            // "Id:max_length", so differences from several columns stay distinct
                            // in one flat list.
                            fields.AddRange(sd.Select(sdf => new SchemaDifferenceField(
                                leftColumnOpt.Name + ":" + sdf.ColumnName,
                                leftColumnOpt.Name + ":" + sdf.FieldName,
                                sdf.LeftValue, sdf.RightValue, FieldDifferenceType.SubEntry)));
                        }
                        break;
                }
            }
            return fields;
        }

        /// <summary>
        /// compares the signatures of all constraints in two table types
        /// </summary>
        /// <param name="leftHandType">the left hand type to compare</param>
        /// <param name="rightHandType">the right hand type to compare</param>
        /// <param name="options">the comparison options to consider</param>
        /// <returns>true where all constraint signatures match</returns>
        internal static bool CompareTableTypeConstraints(SysType leftHandType,
            SysType rightHandType, ComparisonOptions options)
        {
            // make lists of all constraint signatures
            var leftSideConstraints = leftHandType.Constraints.Select(sc => sc.ConstraintSignature).ToList();
            var rightSideConstraints = rightHandType.Constraints.Select(sc => sc.ConstraintSignature).ToList();
            // make lists of matching content
            for (int li = leftSideConstraints.Count - 1; li >= 0; li--)
            {
                var lcs = leftSideConstraints[li];
                for (int ri = rightSideConstraints.Count - 1; ri >= 0; ri--)
                {
                    if (string.Equals(lcs, rightSideConstraints[ri],
                        options.UseCaseSensitiveMatching ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                    {
                        rightSideConstraints.RemoveAt(ri);
                        leftSideConstraints.RemoveAt(li);
                        break;
                    }
                }
            }
            // Equal only when every signature on both sides found a partner.
            return leftSideConstraints.Count + rightSideConstraints.Count <= 0;
        }

        /// <summary>
        /// compares the columns of two tables
        /// </summary>
        /// <param name="leftHandTable">the left hand table</param>
        /// <param name="rightHandTable">the right hand table</param>
        /// <param name="additionalDifferences">the difflist containing additional differences</param>
        /// <param name="options">the comparison options</param>
        /// <returns>flag indicating whether the column order differs</returns>
        internal static bool CompareTableColumns(SysTable leftHandTable, SysTable rightHandTable,
            IList<SchemaDifference> additionalDifferences, ComparisonOptions options)
        {
            var differences = GetColumnDifferences(new List<SysColumn>(leftHandTable.Columns),
                new List<SysColumn>(rightHandTable.Columns), options, out bool reorderRequired);
            // When a reorder is needed, no column differences are appended; the caller treats the
            // table as needing a rebuild.
            if (reorderRequired) { return true; }
            // add the additional differences
            differences.Each(additionalDifferences.Add);
            return false;
        }

        /// <summary>
        /// Gets the differences between two lists of columns
        /// </summary>
        /// <param name="leftColumns">the left columns</param>
        /// <param name="rightColumns">the right columns</param>
        /// <param name="options">the comparison options</param>
        /// <param name="columnOrderDiffers">set to true where the order of the columns requires reordering</param>
        /// <returns>the list of schema differences</returns>
        internal static List<SchemaDifference> GetColumnDifferences(List<SysColumn> leftColumns,
            List<SysColumn> rightColumns, ComparisonOptions options, out bool columnOrderDiffers)
        {
            var results = new List<SchemaDifference>();
            var leftOrder = new List<string>();
            var rightOrder = new List<string>();
            // find all the differences in column names
            // first we need to assess whether the columns match or not
            foreach (var lc in leftColumns)
            {
                // get the named column
                SysColumn rightColumn = GetNamedColumnFromList(rightColumns, lc.Name, options);
                // The left order records every left column, matched or not. The tail test below
                // therefore also sees unmatched names, and these can only collide with right names
                // that match them.
                leftOrder.Add(lc.Name);
                //  if we didn't get one, then the left column doesn't match
                if (rightColumn == null)
                {
                    results.Add(new SchemaDifference(lc, null, SchemaDifferenceType.ExistsOnlyInLeft, null));
                    continue;
                }
                // Each matched pair is linked both ways before IsEqualTo runs, so the comparison
                // can reach its counterpart through the equivalent object.
                lc.SetEquivalentObject(rightColumn);
                rightColumn.SetEquivalentObject(lc);
                // now check if the container objects are the same
                IList<SchemaDifferenceField> fieldDiffs;
                // IsEqualTo is handed the results list as well, so it may add its own entries
                // before this column's entry is added.
                if (lc.IsEqualTo(rightColumn, options, results, out fieldDiffs))
                {
                    results.Add(new SchemaDifference(lc, rightColumn, SchemaDifferenceType.None, null));
                    lc.EquivalentObjectIsMatched = true;
                    rightColumn.EquivalentObjectIsMatched = true;
                }
                else
                {
                    // we know the other object is the right type, because of IsEqualTo test above
                    results.Add(new SchemaDifference(lc, rightColumn, SchemaDifferenceType.Differs, fieldDiffs));
                }
            }
            // This pass only records right-only columns and the right order. Matched pairs were
            // already added from the left side, so they are not added twice.
            foreach (var rc in rightColumns)
            {
                SysColumn leftColumn = GetNamedColumnFromList(leftColumns, rc.Name, options);
                rightOrder.Add(rc.Name);
                if (leftColumn == null)
                {
                    results.Add(new SchemaDifference(null, rc, SchemaDifferenceType.ExistsOnlyInRight, null));
                }
            }
            // now check column order
            if (options.ConsiderColumnOrder)
            {
                var leftInDbOrder = new List<string>();
                var rightInDbOrder = new Dictionary<string, object>();
                // we need to compare the column order within the set of columns matched
                int firstDiffIndex = -1;
                // Only the common prefix length is scanned. If one list is a strict prefix of the
                // other, firstDiffIndex stays -1 and the order counts as equal.
                int minColCount = Math.Min(leftOrder.Count, rightOrder.Count);
                for (int i = 0; i < minColCount; i++)
                {
                    // The first position where the name lists part is always found with ordinal
                    // ignore-case, even when matching is case-sensitive; the tail keys below do
                    // follow the case-sensitivity option.
                    if (leftOrder[i].Equals(rightOrder[i], StringComparison.OrdinalIgnoreCase) == false)
                    {
                        firstDiffIndex = i;
                        break;
                    }
                }
                // now strip off the items
                if (firstDiffIndex >= 0)
                {
                    for (int i = firstDiffIndex; i < leftOrder.Count; i++)
                    {
                        leftInDbOrder.Add(options.UseCaseSensitiveMatching ?
                            leftOrder[i] : leftOrder[i].ToLowerInvariant());
                    }
                    for (int i = firstDiffIndex; i < rightOrder.Count; i++)
                    {
                        // Dictionary.Add throws on a duplicate key, so two right columns whose
                        // names differ only by case will throw here when matching is
                        // case-insensitive.
                        rightInDbOrder.Add(options.UseCaseSensitiveMatching ?
                            rightOrder[i] : rightOrder[i].ToLowerInvariant(), null);
                    }
                    // Order differs only if a name from the left tail also appears in the right
                    // tail. Example: left a,b,c and right a,c,b differ at index 1; tails {b,c} and
                    // {c,b} share names, so a reorder is needed. Left a,b,x and right a,y share no
                    // name in their tails, which means only adds and drops, so no reorder.
                    columnOrderDiffers = leftInDbOrder.Any(rightInDbOrder.ContainsKey);
                }
                else
                {
                    columnOrderDiffers = false;
                }
            }
            else
            {
                columnOrderDiffers = false;
            }
            return results;
        }

        // HashSet of standard principal & schema names
        // From BOL - Built-In Principals and Schemas
        private static HashSet<string> builtInPrincipalAndSchemaNames;

        private static HashSet<string> BuiltInPrincipalAndSchemaNames
        {
            get
            {
                // The set is built on first use and not locked. Concurrent first calls may each
                // build a set, which is harmless because every one holds the same contents and the
                // last assignment wins.
                HashSet<string> snames = builtInPrincipalAndSchemaNames;
                if (snames == null)
                {
                    // Lookups ignore case, so "DBO" and "dbo" both count as built in.
                    snames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    snames.Add("dbo");
                    snames.Add("public");
                    snames.Add("sys");
                    snames.Add("information_schema");
                    snames.Add("guest");
                    snames.Add("db_accessadmin");
                    snames.Add("db_backupoperator");
                    snames.Add("db_datareader");
                    snames.Add("db_datawriter");
                    snames.Add("db_ddladmin");
                    snames.Add("db_denydatareader");
                    snames.Add("db_denydatawriter");
                    snames.Add("db_owner");
                    snames.Add("db_securityadmin");

                    builtInPrincipalAndSchemaNames = snames;
                }
                return snames;
            }
        }

        // Tests whether a name (asserted to be a principal or schema name) is
        // in the set of SQL built-in principals and schemas.
        // NOTE the name is assumed to be pre-processed and have no markup or dequotification required
        public static bool IsBuiltInPrincipalOrSchemaName(string name)
        {
            return BuiltInPrincipalAndSchemaNames.Contains(name);
        }

        /// <summary>
        /// Gets a string identifying which version of SQL Server the object will need, based on its type
        /// NOTE: This is used by the sql entry generators
        /// </summary>
        /// <param name="userTypeId">the type to test to use for the signature</param>
        /// <param name="container">the container to use for the signature</param>
        /// <returns>a desired database version to be used when scripting this object</returns>
        public static DatabaseServerVersion GetVersionForType(int userTypeId, SchemaContainer container)
        {
            // Types that are not found, or that are not SysType, fall through to the 2000
            // baseline.
            var so = container.GetClassedObject(DatabaseObjectClass.Type, userTypeId);
            if(so is SysType)
            {
                var st = so as SysType;
                // NOTE: SQL Server 2005 and 2008 "feel" as if they have to same type system (and neither
                // feels as if it does, according to their specified type systems) - so we must key off the full
                // span type
                // a table type
                if(st.IsTableType)
                {
                    // The table type check runs before the max-length check, so a table type
                    // always reports 2008.
                    return DatabaseServerVersion.SqlServer2008;
                }
                else if(st.MaxLength == -1)
                {
                    // max-span always requires SqlServer2005
                    return DatabaseServerVersion.SqlServer2005;
                }
                else
                {
                    // switch out a root type for a user defined type
                    if(st.IsUserDefined)
                    {
                        // A user-defined type is judged by its base system type. If that lookup
                        // fails, the user type itself is kept.
                        so = container.GetClassedObject(DatabaseObjectClass.Type, st.SystemTypeID);
                        if(so is SysType) { st = so as SysType; }
                    }
                    // any non-native type with full specification requires 2005, unless it's a new type
                    // from 2008
                    if(st.MaxLength == -1) { return DatabaseServerVersion.SqlServer2005; }
                    // Lower-casing makes the name match below case-insensitive. Names not listed
                    // keep the 2000 baseline.
                    var stname = st.Name.ToLowerInvariant();
                    switch(stname)
                    {
                        case "xml":
                            return DatabaseServerVersion.SqlServer2005;
                        case "date":
                        case "time":
                        case "datetime2":
                        case "datetimeoffset":
                        case "hierarchyid":
                        case "geometry":
                        case "geography":
                             return DatabaseServerVersion.SqlServer2008;
                    }
                }
            }
            return DatabaseServerVersion.SqlServer2000;
        }
    }
}
