/*
 * Builds a ScriptDom script generator for a given SQL Server version, with layout settings copied
 * from the editor's own formatting options. GetScriptGenerator fills a SqlScriptGeneratorOptions,
 * and GetGenerator then picks a chain of constructors, newest dialect first. TryLoad walks that
 * chain and moves to the next, older generator whenever the loaded ScriptDom assembly lacks a
 * generator type. Callers get null when the version is not listed or when no generator in the
 * chain could be loaded.
 */
using System;

using Garvibex.SchemaEngine.Enumerations;

using Microsoft.SqlServer.TransactSql.ScriptDom;

using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.Refactoring
{
    public static class ScriptGeneratorFactory
    {
        /// <summary>
        /// Each constructor call sits in its own small method. A generator type missing from the
        /// loaded ScriptDom assembly then fails with TypeLoadException when that method is first
        /// compiled and run. That happens inside TryLoad's try block rather than in GetGenerator
        /// itself.
        /// </summary>
        private static SqlScriptGenerator Load80Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql80ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load90Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql90ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load100Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql100ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load110Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql110ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load120Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql120ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load130Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql130ScriptGenerator(options);
        }

        private static SqlScriptGenerator Load140Generator(SqlScriptGeneratorOptions options)
        {
            return new Sql140ScriptGenerator(options);
        }

        /// <summary>
        /// Each listed version tries its own generator first and then every older one down to the
        /// SQL Server 2000 generator. For example, SqlServer2012 tries 110, then 100, 90 and 80,
        /// and stops at the first one that loads.
        /// </summary>
        private static SqlScriptGenerator GetGenerator(DatabaseServerVersion serverVersion, SqlScriptGeneratorOptions options)
        {
            switch (serverVersion)
            {
                case DatabaseServerVersion.SqlServer2000:
                    return TryLoad(options, Load80Generator);
                case DatabaseServerVersion.SqlServer2005:
                    return TryLoad(options, Load90Generator, Load80Generator);
                case DatabaseServerVersion.SqlServer2008:
                    return TryLoad(options, Load100Generator, Load90Generator, Load80Generator);
                case DatabaseServerVersion.SqlServer2012:
                    return TryLoad(options, Load110Generator, Load100Generator, Load90Generator, Load80Generator);
                case DatabaseServerVersion.SqlServer2014:
                    return TryLoad(options, Load120Generator, Load110Generator, Load100Generator, Load90Generator, Load80Generator);
                case DatabaseServerVersion.SqlServer2016:
                    return TryLoad(options, Load130Generator, Load120Generator, Load110Generator, Load100Generator, Load90Generator, Load80Generator);
                case DatabaseServerVersion.SqlServer2017:
                    return TryLoad(options, Load140Generator, Load130Generator, Load120Generator, Load110Generator, Load100Generator, Load90Generator, Load80Generator);
                // Versions without a case here get no generator, and GetScriptGenerator passes the
                // null on to its caller.
                default:
                    return null;
            }
        }

        /// <summary>
        /// Returns the result of the first loader that does not throw TypeLoadException, trying
        /// them in argument order. Any other exception from a loader leaves this method unhandled.
        /// An empty loader list, or one where every loader fails to load, gives null.
        /// </summary>
        private static SqlScriptGenerator TryLoad(SqlScriptGeneratorOptions options, params Func<SqlScriptGeneratorOptions, SqlScriptGenerator>[] loaders)
        {
            foreach (Func<SqlScriptGeneratorOptions, SqlScriptGenerator> loader in loaders)
            {
                try
                {
                    // Returning from inside the try means later, older loaders run only when this
                    // one fails to load its type.
                    return loader(options);
                }
                catch (TypeLoadException)
                {
                    continue;
                }
            }

            // Return null and allow calling layer to take corrective action.
            return null;
        }

        /// <summary>
        /// Throws ArgumentNullException for null options. Otherwise it maps the editor's settings
        /// onto ScriptDom options and returns the version-matched generator, which may be null.
        /// </summary>
        public static SqlScriptGenerator GetScriptGenerator(DatabaseServerVersion serverVersion,
                                                            ScriptGeneratorOptions options,
                                                            int tabSize)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            SqlScriptGeneratorOptions scriptGeneratorOptions = new SqlScriptGeneratorOptions
                                                                    {
                                                                        IndentationSize =
                                                                            tabSize
                                                                    };

            // Casing values other than these three leave KeywordCasing at the default of the new
            // SqlScriptGeneratorOptions.
            switch (options.KeywordCasing)
            {
                case Options.KeywordCasing.Lowercase:
                    scriptGeneratorOptions.KeywordCasing = Microsoft.SqlServer.TransactSql.ScriptDom.KeywordCasing.Lowercase;
                    break;
                case Options.KeywordCasing.Uppercase:
                    scriptGeneratorOptions.KeywordCasing = Microsoft.SqlServer.TransactSql.ScriptDom.KeywordCasing.Uppercase;
                    break;
                case Options.KeywordCasing.PascalCase:
                    scriptGeneratorOptions.KeywordCasing = Microsoft.SqlServer.TransactSql.ScriptDom.KeywordCasing.PascalCase;
                    break;
            }

            // The remaining settings are copied one to one from the editor's options, property by
            // property.
            scriptGeneratorOptions.IndentationSize = options.IndentationSize;
            scriptGeneratorOptions.IncludeSemicolons = options.IncludeSemicolons;
            scriptGeneratorOptions.AlignColumnDefinitionFields = options.AlignColumnDefinitionFields;
            scriptGeneratorOptions.NewLineBeforeFromClause = options.NewLineBeforeFromClause;
            scriptGeneratorOptions.NewLineBeforeWhereClause = options.NewLineBeforeWhereClause;
            scriptGeneratorOptions.NewLineBeforeGroupByClause = options.NewLineBeforeGroupByClause;
            scriptGeneratorOptions.NewLineBeforeOrderByClause = options.NewLineBeforeOrderByClause;
            scriptGeneratorOptions.NewLineBeforeHavingClause = options.NewLineBeforeHavingClause;
            scriptGeneratorOptions.NewLineBeforeJoinClause = options.NewLineBeforeJoinClause;
            scriptGeneratorOptions.NewLineBeforeOffsetClause = options.NewLineBeforeOffsetClause;
            scriptGeneratorOptions.NewLineBeforeOutputClause = options.NewLineBeforeOutputClause;
            scriptGeneratorOptions.AlignClauseBodies = options.AlignClauseBodies;
            scriptGeneratorOptions.MultilineSelectElementsList = options.MultilineSelectElementsList;
            scriptGeneratorOptions.MultilineWherePredicatesList = options.MultilineWherePredicatesList;
            scriptGeneratorOptions.IndentViewBody = options.IndentViewBody;
            scriptGeneratorOptions.MultilineViewColumnsList = options.MultilineViewColumnsList;
            scriptGeneratorOptions.AsKeywordOnOwnLine = options.AsKeywordOnOwnLine;
            scriptGeneratorOptions.IndentSetClause = options.IndentSetClause;
            scriptGeneratorOptions.AlignSetClauseItem = options.AlignSetClauseItem;
            scriptGeneratorOptions.MultilineSetClauseItems = options.MultilineSetClauseItems;
            scriptGeneratorOptions.MultilineInsertTargetsList = options.MultilineInsertTargetsList;
            scriptGeneratorOptions.MultilineInsertSourcesList = options.MultilineInsertSourcesList;
            scriptGeneratorOptions.NewLineBeforeOpenParenthesisInMultilineList = options.NewLineBeforeOpenParenthesisInMultilineList;
            scriptGeneratorOptions.NewLineBeforeCloseParenthesisInMultilineList = options.NewLineBeforeCloseParenthesisInMultilineList;

            return GetGenerator(serverVersion, scriptGeneratorOptions);
        }
    }
}
