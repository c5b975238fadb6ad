/*
 * Copies the column indexes and values of one AggregationPairResult into read-only properties and
 * turns its ValueComparisonResult into display text for a view.
 */
using System;
using GalaSoft.MvvmLight;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    ///     Re-exposes an <see cref="AggregationPairResult" /> with string descriptions for ValueComparisonResult.
    /// </summary>
    public class AggregationResultWrapper : ViewModelBase
    {
        #region ResultTexts

        /// <summary>
        /// Set once in the constructor; it stays null when the result is none of the three cases
        /// the switch maps.
        /// </summary>
        private readonly string _resultText;

        #endregion

        public AggregationResultWrapper(AggregationPairResult result)
        {
            // A null result throws before any property is copied.
            if (result == null)
            {
                throw new ArgumentNullException("result");
            }

            LeftColumnIndex = result.LeftColumnIndex;
            RightColumnIndex = result.RightColumnIndex;

            LeftValue = result.LeftValue;
            RightValue = result.RightValue;

            // Maps each known outcome to its label, e.g. WithinTolerance gives "Within tolerance";
            // the switch has no default branch.
            switch (result.Result)
            {
                case ValueComparisonResult.Equal:
                    _resultText = "Equal";
                    break;
                case ValueComparisonResult.WithinTolerance:
                    _resultText = "Within tolerance";
                    break;
                case ValueComparisonResult.NotEqual:
                    _resultText = "Not equal";
                    break;
            }
        }

        public int LeftColumnIndex { get; }
        public int RightColumnIndex { get; }

        public double? LeftValue { get; }

        public double? RightValue { get; }

        public string ResultText
        {
            get { return _resultText; }
        }
    }
}
