/*
 * Types for interactive comparison. A disposable pair of expected and actual grids exposes summary
 * counts and aggregate results, and enumerations name the results pages, editor subpages and
 * wizard steps.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.RowStoreGrid.UI;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// The pair extends IDisposable, so its owner must dispose it once the comparison is done.
    /// </summary>
    public interface IAugmentedGridPair : IDisposable
    {
        IAugmentedGrid ExpectedGrid { get; }

        IAugmentedGrid ActualGrid { get; }

        /// <summary>
        /// Row counts are long, while the aggregate count below is int.
        /// </summary>
        long ExpectedOnlyRows { get; }

        long ActualOnlyRows { get; }

        long DifferentRows { get; }

        int AggregatesOutOfTolerance { get; }

        IEnumerable<AggregationPairResult> AggregationPairResults { get; }
    }

    public enum InteractiveComparisonControlResultsPage
    {
        Summary = 0,
        Aggregates = 1,
    }

    public enum InteractiveComparisonControlSubpage
    {
        Keys = 0,
        Comparisons = 1,
        Aggregates = 2,
        Configuration = 3,
    }

    public enum InteractiveComparisonWizardStep
    {
        LeftDetails = 0,
        RightDetails = 1,
        Mappings = 2,
    }
}
