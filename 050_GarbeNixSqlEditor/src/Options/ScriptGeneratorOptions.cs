

namespace GarbeNix.SqlEditor.Options
{
    /// <summary>
    /// The layout settings the SQL formatter hands to the ScriptDom script generator, plus the
    /// CASE and DECLARE layout it applies itself; a new instance starts with the generator's
    /// usual layout, upper-case keywords and an indentation of four.
    /// </summary>
    public class ScriptGeneratorOptions
    {
        public ScriptGeneratorOptions()
        {
            KeywordCasing = KeywordCasing.Uppercase;
            IndentationSize = 4;
            AlignClauseBodies = true;
            AlignColumnDefinitionFields = true;
            AlignSetClauseItem = true;
            AsKeywordOnOwnLine = true;
            IncludeSemicolons = true;
            IndentSetClause = false;
            IndentViewBody = false;
            MultilineCaseExpressions = true;
            MultilineDeclareElementsList = true;
            MultilineInsertSourcesList = true;
            MultilineInsertTargetsList = true;
            MultilineSelectElementsList = true;
            MultilineSetClauseItems = true;
            MultilineViewColumnsList = true;
            MultilineWherePredicatesList = true;
            NewLineBeforeCloseParenthesisInMultilineList = true;
            NewLineBeforeFromClause = true;
            NewLineBeforeGroupByClause = true;
            NewLineBeforeHavingClause = true;
            NewLineBeforeJoinClause = true;
            NewLineBeforeOffsetClause = true;
            NewLineBeforeOpenParenthesisInMultilineList = false;
            NewLineBeforeOrderByClause = true;
            NewLineBeforeOutputClause = true;
            NewLineBeforeWhereClause = true;
        }

        public KeywordCasing KeywordCasing { get; set; }

        public int IndentationSize { get; set; }

        public bool AlignClauseBodies { get; set; }

        public bool AlignColumnDefinitionFields { get; set; }

        public bool AlignSetClauseItem { get; set; }

        public bool AsKeywordOnOwnLine { get; set; }

        public bool IncludeSemicolons { get; set; }

        public bool IndentSetClause { get; set; }

        public bool IndentViewBody { get; set; }

        public bool MultilineCaseExpressions { get; set; }

        public bool MultilineDeclareElementsList { get; set; }

        public bool MultilineInsertSourcesList { get; set; }

        public bool MultilineInsertTargetsList { get; set; }

        public bool MultilineSelectElementsList { get; set; }

        public bool MultilineSetClauseItems { get; set; }

        public bool MultilineViewColumnsList { get; set; }

        public bool MultilineWherePredicatesList { get; set; }

        public bool NewLineBeforeCloseParenthesisInMultilineList { get; set; }

        public bool NewLineBeforeFromClause { get; set; }

        public bool NewLineBeforeGroupByClause { get; set; }

        public bool NewLineBeforeHavingClause { get; set; }

        public bool NewLineBeforeJoinClause { get; set; }

        public bool NewLineBeforeOffsetClause { get; set; }

        public bool NewLineBeforeOpenParenthesisInMultilineList { get; set; }

        public bool NewLineBeforeOrderByClause { get; set; }

        public bool NewLineBeforeOutputClause { get; set; }

        public bool NewLineBeforeWhereClause { get; set; }
    }
}
