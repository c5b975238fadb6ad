/*
 * Represents one completion rule: a text matcher, an optional parent token type, and the list
 * types and static values to offer when the rule fires. The constructor copies both sequences into
 * new lists. It turns the pattern into a predicate through GetMatcher, which uses plain string
 * checks for a few pattern shapes and a compiled Regex for all others.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class CodeCompletionEntity
    {
        private readonly Func<string, bool> _matcher;

        public CodeCompletionEntity(string matchingRegex, TokenWordType? parentTypeConstraint,
            IEnumerable<CodeCompletionListType> completionTypes, IEnumerable<StaticCodeCompletionListEntity> staticValues)
        {
            // An empty pattern is rejected here, so the empty-pattern branch of GetMatcher only
            // serves direct callers.
            if (completionTypes == null) throw new ArgumentNullException(nameof(completionTypes));
            if (staticValues == null) throw new ArgumentNullException(nameof(staticValues));
            if (string.IsNullOrEmpty(matchingRegex)) throw new ArgumentNullException(nameof(matchingRegex));

            CompletionTypes = completionTypes.ToList();
            StaticValues = staticValues.ToList();
            ParentTypeConstraint = parentTypeConstraint;
            _matcher = GetMatcher(matchingRegex);
        }

        public IList<CodeCompletionListType> CompletionTypes { get; private set; }
        public IList<StaticCodeCompletionListEntity> StaticValues { get; private set; }
        public TokenWordType? ParentTypeConstraint { get; private set; }
        
        /// <summary>
        /// Example: "FROM$" passes the identifier-plus-dollar test and becomes an ordinal
        /// EndsWith("FROM") check. "^$" accepts null or empty input, and ".*" accepts everything,
        /// including null. Any other pattern is compiled with ExplicitCapture, so its unnamed
        /// groups do not capture.
        /// </summary>
        public static Func<string, bool> GetMatcher(string regex)
        {
            if (string.IsNullOrEmpty(regex))
                return string.IsNullOrEmpty;
            if (regex == "^$")
                return string.IsNullOrEmpty;
            if (regex == ".*")
                return x => true;

            if (Regex.IsMatch(regex, @"^[a-zA-Z0-9_]+\$$") && regex.Length > 1)
            {
                var match = regex.Substring(0, regex.Length - 1);
                return x => x.EndsWith(match, StringComparison.Ordinal);
            }

            return new Regex(regex, RegexOptions.ExplicitCapture | RegexOptions.Compiled).IsMatch;
        }

        public bool Matches(string input)
        {
            return _matcher(input);
        }
    }
}
