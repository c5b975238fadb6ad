using System.Collections.Generic;
using System.Linq;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// The member list entries that do not depend on the schema or the script: keywords (with the
    /// batch separator), operators, built-in functions and system variables.
    /// </summary>
    public static class StaticMemberListItemProvider
    {
        private static readonly string[] OperatorList = { "=", "<>", "!=", "<", ">", "<=", ">=", "+", "-", "*", "/", "%", "&", "|", "^", "~" };

        public static IEnumerable<ISqlCompletionItem> GetItemsFor(CodeCompletionListType listType, string batchSeparator)
        {
            switch (listType)
            {
                case CodeCompletionListType.Keywords:
                    var keywords = ReservedWordIdentifier.Instance.ReservedWords.ToList();
                    if (!string.IsNullOrEmpty(batchSeparator) && !keywords.Contains(batchSeparator))
                        keywords.Add(batchSeparator);
                    return Items(keywords, TokenWordType.Keyword);
                case CodeCompletionListType.Operators:
                    return Items(OperatorList, TokenWordType.Operator);
                case CodeCompletionListType.BuiltInFunctions:
                    return BuiltIns(TokenWordType.BuiltInFunction);
                case CodeCompletionListType.SystemVariableFunctions:
                    return BuiltIns(TokenWordType.SystemVariable);
                default:
                    return Enumerable.Empty<ISqlCompletionItem>();
            }
        }

        private static IEnumerable<ISqlCompletionItem> Items(IEnumerable<string> words, TokenWordType wordType)
        {
            int image = SqlImageHelper.GetImageIndex(wordType);
            return words.Select(w => (ISqlCompletionItem)new IntelliPromptMemberListItem(w, image)).ToList();
        }

        private static IEnumerable<ISqlCompletionItem> BuiltIns(TokenWordType wordType)
        {
            int image = SqlImageHelper.GetImageIndex(wordType);
            var identifier = BuiltInKeywordIdentifier.Instance;
            return identifier.Keywords
                .Select(identifier.GetBuiltInKeyword)
                .Where(k => k != null && k.WordType == wordType)
                .Select(k => (ISqlCompletionItem)new IntelliPromptMemberListItem(k.Name, image, k.Description))
                .ToList();
        }
    }
}
