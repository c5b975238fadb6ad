/*
 * Carries the monitoring console's display settings as plain settable properties: a date range or
 * latest-count range with its unit, name filters, package display limits, and a refresh interval.
 * There is no validation, and nothing is set beyond type defaults.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql.Enums;
using GarbeNix.Common.Sql.Models;

namespace GarbeNix.Common.Sql.Messages
{
    public class MonitoringConsoleDisplayOptionsMessage
    {
        public DateTime EndDateTime { get; set; }
        public ExecutionDateRangeUnitOfMeasure ExecutionDateRangeUnitOfMeasure { get; set; }
        /// <summary>
        /// No initial value, so this stays null unless a caller assigns it.
        /// </summary>
        public IEnumerable<ExecutionNameFilter> ExecutionNameFilters { get; set; }
        public ExecutionRangeType ExecutionRangeType { get; set; }
        public int LatestNumberOfPackagesToDisplay { get; set; }
        public int MaxNumberOfPackagesToDisplay { get; set; }
        public int RefreshIntervalInSeconds { get; set; }
        public DateTime StartDateTime { get; set; }
    }
}
