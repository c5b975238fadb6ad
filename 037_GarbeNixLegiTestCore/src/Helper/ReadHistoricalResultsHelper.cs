/*
 * Provides the fixed choices for reading historical results: two default value sources and three
 * retrieval modes. Each mode is paired with a localized title and description from the resource
 * strings.
 */
using System.Collections.Generic;

using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Read Historical Results Helper</summary>
    public static class ReadHistoricalResultsHelper
    {
        /// <summary>
        /// Each wrapper is built once, when the type is initialized, so its text is read from the
        /// resources at that time and not again. Each getter below returns one of these same
        /// instances.
        /// </summary>
        private static readonly EnumItemWrapper LastRun = new EnumItemWrapper(HistoricalResultsMode.LastRun, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_the_most_recent_test_run, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_most_recent_test_run);
        private static readonly EnumItemWrapper RunBetween = new EnumItemWrapper(HistoricalResultsMode.RunBetween, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_the_result_from_a_test_run_between_two_dates_times, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_last_test_run_between_the_selected_start_and_end_dates_times);
        private static readonly EnumItemWrapper PreviousRun = new EnumItemWrapper(HistoricalResultsMode.PreviousRun, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_a_previous_test_run, Strings.ReadHistoricalResultsEditorViewModel_RetrievalModes_PreviousRun_Description);

        /// <summary>Gets the default value sources.</summary>
        public static IEnumerable<ComparableValueSource> DefaultValueSources
        {
            // This is an iterator: each enumeration yields Resource and then StaticValue, and
            // nothing is stored between enumerations.
            get
            {
                yield return ComparableValueSource.Resource;
                // No value source other than these two is yielded here.
                yield return ComparableValueSource.StaticValue;
            }
        }

        /// <summary>Gets the mode description for last run.</summary>
        public static EnumItemWrapper LastRunMode
        {
            get
            {
                // Returns the same instance on every call, so callers can compare it by reference.
                return ReadHistoricalResultsHelper.LastRun;
            }
        }

        /// <summary>Gets the mode description for previous run.</summary>
        public static EnumItemWrapper PreviousRunMode
        {
            get
            {
                return ReadHistoricalResultsHelper.PreviousRun;
            }
        }

        /// <summary>Gets the mode description for run between range.</summary>
        public static EnumItemWrapper RunBetweenMode
        {
            get
            {
                return ReadHistoricalResultsHelper.RunBetween;
            }
        }
    }
}
