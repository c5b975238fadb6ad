/*
 * Wraps a token's text and range in TokenStorage while collapsing the detailed TokenWordType into
 * a few broad kinds. The constructor hands the base class a type chosen by _simplifyWordType. That
 * method first consults the static SimplifiedTypes table and then treats a lone asterisk as an
 * identifier. As a result, the base constructor receives the reduced type and never the raw one.
 */
using System.Collections.Generic;
using ActiproSoftware.Text;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor.Tokenization
{
    public sealed class SimpleTokenStorage : TokenStorage
    {
        /// <summary>
        /// Shared lookup from detailed word types to Keyword, Value, Variable or Identifier, filled
        /// once and only read afterwards; types missing from it pass through unchanged. For
        /// example, Number and ValuesList both become Value, SystemVariable becomes Variable, and
        /// Alias becomes Identifier.
        /// </summary>
        private static readonly Dictionary<TokenWordType, TokenWordType> SimplifiedTypes =
            new Dictionary<TokenWordType, TokenWordType>
                {
                    {TokenWordType.Begin, TokenWordType.Keyword},
                    {TokenWordType.End, TokenWordType.Keyword},
                    {TokenWordType.Go, TokenWordType.Keyword},
                    {TokenWordType.Function, TokenWordType.Keyword},
                    {TokenWordType.DbccKeyword, TokenWordType.Keyword},
                    {TokenWordType.ReservedWord, TokenWordType.Keyword},
                    {TokenWordType.HexNumber, TokenWordType.Value},
                    {TokenWordType.Number, TokenWordType.Value},
                    {TokenWordType.StringDefault, TokenWordType.Value},
                    {TokenWordType.ScalarSubQuery, TokenWordType.Value},
                    {TokenWordType.PivotClause, TokenWordType.Value},
                    {TokenWordType.UnpivotClause, TokenWordType.Value},
                    {TokenWordType.PivotInClause, TokenWordType.Value},
                    {TokenWordType.UnpivotInClause, TokenWordType.Value},
                    {TokenWordType.DefaultClause, TokenWordType.Value},
                    {TokenWordType.OverClause, TokenWordType.Value},
                    {TokenWordType.DbccParameterList, TokenWordType.Value},
                    {TokenWordType.CorrelatedSubQuery, TokenWordType.Value},
                    {TokenWordType.FunctionParameterList, TokenWordType.Value},
                    {TokenWordType.SubQueryColumnAliasListClause, TokenWordType.Value},
                    {TokenWordType.InsertTargetColumnsList, TokenWordType.Value},
                    {TokenWordType.ValuesList, TokenWordType.Value},
                    {TokenWordType.TableSpecification, TokenWordType.Value},
                    {TokenWordType.IndexConstraintKeyList, TokenWordType.Value},
                    {TokenWordType.IndexKeyList, TokenWordType.Value},
                    {TokenWordType.FullTextIndexColumnClause, TokenWordType.Value},
                    {TokenWordType.FullTextIndexColumnDropClause, TokenWordType.Value},
                    {TokenWordType.GridsList, TokenWordType.Value},
                    {TokenWordType.BoundingBoxList, TokenWordType.Value},
                    {TokenWordType.ServiceContractClause, TokenWordType.Value},
                    {TokenWordType.ActivationClause, TokenWordType.Value},
                    {TokenWordType.ForeignKeyConstraintKeyList, TokenWordType.Value},
                    {TokenWordType.BrokerPrioritySetClause, TokenWordType.Value},
                    {TokenWordType.IncludeClause, TokenWordType.Value},
                    {TokenWordType.IndexWithClause, TokenWordType.Value},
                    {TokenWordType.GeometryGridWithClause, TokenWordType.Value},
                    {TokenWordType.GeographyGridWithClause, TokenWordType.Value},
                    {TokenWordType.PartitionSchemeDestinationClause, TokenWordType.Value},
                    {TokenWordType.PartitionFunctionTypeClause, TokenWordType.Value},
                    {TokenWordType.ForeignKeyConstraintReferencedKeyList, TokenWordType.Value},
                    {TokenWordType.CteColumnsClause, TokenWordType.Value},
                    {TokenWordType.SystemVariable, TokenWordType.Variable},
                    {TokenWordType.Default, TokenWordType.Identifier},
                    {TokenWordType.SubQuery, TokenWordType.Identifier},
                    {TokenWordType.Alias, TokenWordType.Identifier},
                    {TokenWordType.CteSubQuery, TokenWordType.Identifier}
                };

        /// <summary>
        /// The static call is evaluated as a base-initializer argument, before TokenStorage's
        /// constructor runs, so the stored type is already simplified.
        /// </summary>
        public SimpleTokenStorage(string text, TextRange range, TokenWordType wordType)
            : base(text, range, _simplifyWordType(text, wordType))
        {

        }

        /// <summary>
        /// This method is static because it runs inside the base-constructor call, before the
        /// instance exists.
        /// </summary>
        private static TokenWordType _simplifyWordType(string text, TokenWordType wordType)
        {
            TokenWordType simpleType;
            // The table takes precedence over the asterisk rule, so a "*" whose type is listed,
            // for example ReservedWord, becomes Keyword rather than Identifier.
            if (SimplifiedTypes.TryGetValue(wordType, out simpleType))
                return simpleType;
            // This is reached only for unlisted types, where a "*" becomes Identifier. A null text
            // fails this comparison and falls through.
            if (text == "*")
                return TokenWordType.Identifier;
            // Any other unlisted type, Keyword itself among them, is returned exactly as given.
            return wordType;
        }
    }
}
