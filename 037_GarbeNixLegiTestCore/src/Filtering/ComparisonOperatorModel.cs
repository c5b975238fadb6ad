/*
 * Holds the text symbol of a comparison operator. The symbol comes either from a fixed table of
 * six comparison types or from a string the caller supplies, and ToString returns it.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.Core.Filtering
{
    public class ComparisonOperatorModel
    {
        #region Fields

        private readonly string _symbol;

        /// <summary>
        /// IsSupported checks membership in this table, and any comparison type missing from it
        /// gets no symbol.
        /// </summary>
        private static readonly Dictionary<ValueComparisonType, string> ComparisonTypeSymbols =
            new Dictionary<ValueComparisonType, string>
            {
                {ValueComparisonType.ExactValue, "="},
                {ValueComparisonType.NotEqual, "<>"},
                {ValueComparisonType.GreaterThan, ">"},
                {ValueComparisonType.GreaterThanOrEqualTo, ">="},
                {ValueComparisonType.LessThan, "<"},
                {ValueComparisonType.LessThanOrEqualTo, "<="},
            };

        #endregion

        #region Constructors

        /// <summary>
        /// For a type that is not in the table, _symbol stays null, so Symbol and ToString return
        /// null. Callers can check IsSupported beforehand.
        /// </summary>
        public ComparisonOperatorModel(ValueComparisonType valueComparisonType)
        {
            string symbol;
            if (ComparisonTypeSymbols.TryGetValue(valueComparisonType, out symbol))
                _symbol = symbol;
        }

        /// <summary>
        /// Any non-empty text is stored as given. Null throws ArgumentNullException, and so does
        /// the empty string.
        /// </summary>
        public ComparisonOperatorModel(string symbol)
        {
            if (string.IsNullOrEmpty(symbol))
                throw new ArgumentNullException(nameof(symbol));

            _symbol = symbol;
        }

        #endregion

        #region Public Methods

        public static bool IsSupported(ValueComparisonType valueComparisonType)
        {
            return ComparisonTypeSymbols.ContainsKey(valueComparisonType);
        }

        #endregion

        #region Public Properties

        public string Symbol => _symbol;

        #endregion

        public override string ToString()
        {
            return Symbol;
        }
    }
}
