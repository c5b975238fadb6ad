using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// Execution record for one package run. Only the properties with a matching PropertyName
    /// constant raise PropertyChanged; the plain auto-properties below change silently, so bindings
    /// on them won't refresh.
    /// </summary>
    public class PackageExecutionLog : INotifyPropertyChanged
    {
        /// <summary>
        /// Listeners receive the names defined by the PropertyName constants, so renaming a
        /// property also needs its constant updated or subscribers stop matching.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        public const string ExecutionEndDateTimePropertyName = "ExecutionEndDateTime";

        /// <summary>
        /// Null means no end time has been recorded for this run.
        /// </summary>
        private DateTime? _executionEndDateTime = null;

        /// <summary>
        /// Sets and gets the ExecutionEndDateTime property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public DateTime? ExecutionEndDateTime
        {
            get
            {
                return _executionEndDateTime;
            }

            set
            {
                // Lifted nullable equality treats two nulls as equal, so repeatedly clearing the
                // value raises no event; null to a value or back does raise one.
                if (_executionEndDateTime == value)
                {
                    return;
                }

                _executionEndDateTime = value;
                RaisePropertyChanged(ExecutionEndDateTimePropertyName);
            }
        }

        public const string ExecutionStartDateTimePropertyName = "ExecutionStartDateTime";

        /// <summary>
        /// DateTime.MinValue stands for an unset start, since this property is not nullable.
        /// </summary>
        private DateTime _executionStartDateTime = DateTime.MinValue;

        /// <summary>
        /// Sets and gets the ExecutionStartDateTime property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public DateTime ExecutionStartDateTime
        {
            get
            {
                return _executionStartDateTime;
            }

            set
            {
                // Equality compares ticks only, so a value with the same ticks but a different
                // DateTimeKind is ignored and raises nothing.
                if (_executionStartDateTime == value)
                {
                    return;
                }

                _executionStartDateTime = value;
                RaisePropertyChanged(ExecutionStartDateTimePropertyName);
            }
        }

        public const string InteractiveModePropertyName = "InteractiveMode";

        /// <summary>
        /// Null means the mode is not known, which is distinct from false.
        /// </summary>
        private bool? _interactiveMode;

        /// <summary>
        /// Sets and gets the InteractiveMode property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool? InteractiveMode
        {
            get
            {
                return _interactiveMode;
            }

            set
            {
                if (_interactiveMode == value)
                {
                    return;
                }

                _interactiveMode = value;
                RaisePropertyChanged(InteractiveModePropertyName);
            }
        }

        public const string LayoutIdPropertyName = "LayoutId";

        /// <summary>
        /// Links to PackageLayout.LayoutId; null means the run has no layout.
        /// </summary>
        private long? _layoutId = null;

        /// <summary>
        /// Sets and gets the LayoutId property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public long? LayoutId
        {
            get
            {
                return _layoutId;
            }

            set
            {
                if (_layoutId == value)
                {
                    return;
                }

                _layoutId = value;
                RaisePropertyChanged(LayoutIdPropertyName);
            }
        }

        /// <summary>
        /// PackageName has a constant but an auto-property, so setting it never raises
        /// PropertyChanged.
        /// </summary>
        public const string PackageNamePropertyName = "PackageName";

        public string PackageName { get; set; }

        public const string StatusPropertyName = "Status";

        private SsisExecutionStatus _status;

        /// <summary>
        /// Sets and gets the Status property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public SsisExecutionStatus Status
        {
            get
            {
                return _status;
            }

            set
            {
                // Enum values compare by their underlying number, so a cast value with the same
                // number counts as unchanged.
                if (_status == value)
                {
                    return;
                }

                _status = value;
                RaisePropertyChanged(StatusPropertyName);
            }
        }

        public const string StoppedByNamePropertyName = "StoppedByName";

        private string _stoppedByName = null;

        /// <summary>
        /// Sets and gets the StoppedByName property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string StoppedByName
        {
            get
            {
                return _stoppedByName;
            }

            set
            {
                // String == compares contents, so assigning an equal but distinct string instance
                // raises nothing; the comparison is case-sensitive.
                if (_stoppedByName == value)
                {
                    return;
                }

                _stoppedByName = value;
                RaisePropertyChanged(StoppedByNamePropertyName);
            }
        }

        public const string TotalErrorCountPropertyName = "TotalErrorCount";

        /// <summary>
        /// The counters stay null until reported, which differs from a reported zero.
        /// </summary>
        private int? _totalErrorCount = null;

        /// <summary>
        /// Sets and gets the TotalErrorCount property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public int? TotalErrorCount
        {
            get
            {
                return _totalErrorCount;
            }

            set
            {
                if (_totalErrorCount == value)
                {
                    return;
                }

                _totalErrorCount = value;
                RaisePropertyChanged(TotalErrorCountPropertyName);
            }
        }

        public const string TotalRecordsExtractedPropertyName = "TotalRecordsExtracted";

        private long? _totalRecordsExtracted;

        /// <summary>
        /// Sets and gets the TotalRecordsExtracted property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public long? TotalRecordsExtracted
        {
            get
            {
                return _totalRecordsExtracted;
            }

            set
            {
                if (_totalRecordsExtracted == value)
                {
                    return;
                }

                _totalRecordsExtracted = value;
                RaisePropertyChanged(TotalRecordsExtractedPropertyName);
            }
        }

        public const string TotalRecordsLoadedPropertyName = "TotalRecordsLoaded";

        private long? _totalRecordsLoaded;

        /// <summary>
        /// Sets and gets the TotalRecordsLoaded property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public long? TotalRecordsLoaded
        {
            get
            {
                return _totalRecordsLoaded;
            }

            set
            {
                if (_totalRecordsLoaded == value)
                {
                    return;
                }

                _totalRecordsLoaded = value;
                RaisePropertyChanged(TotalRecordsLoadedPropertyName);
            }
        }

        public const string TotalWarningCountPropertyName = "TotalWarningCount";

        private int? _totalWarningCount = null;

        /// <summary>
        /// Sets and gets the TotalWarningCount property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public int? TotalWarningCount
        {
            get
            {
                return _totalWarningCount;
            }

            set
            {
                if (_totalWarningCount == value)
                {
                    return;
                }

                _totalWarningCount = value;
                RaisePropertyChanged(TotalWarningCountPropertyName);
            }
        }

        /// <summary>
        /// Overrides must still call the base method or no listeners are notified.
        /// </summary>
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            // Raise is called as an extension on the possibly null event field, so with no
            // subscribers the call goes to the helper with a null handler.
            PropertyChanged.Raise(this, propertyName);
        }
        /// <summary>
        /// The properties below are plain values with no change notification.
        /// </summary>
        public long CatalogExecutionId { get; set; }
        public string Connections { get; set; }
        public double? CpuUtilization { get; set; }
        public DateTime? CustomValueDateTime1 { get; set; }
        public DateTime? CustomValueDateTime2 { get; set; }
        public DateTime? CustomValueDateTime3 { get; set; }
        public decimal? CustomValueNumber1 { get; set; }
        public decimal? CustomValueNumber2 { get; set; }
        public decimal? CustomValueNumber3 { get; set; }
        public string CustomValueString1 { get; set; }
        public string CustomValueString2 { get; set; }
        public string CustomValueString3 { get; set; }
        public double? DiskUtilization { get; set; }
        public string ExecutionId { get; set; }
        public long FolderId { get; set; }
        public string FolderName { get; set; }
        public long? GroupId { get; set; }
        public string GroupName { get; set; }
        public bool IsControlFlowAutoGeneratedLayout { get; set; }
        public DateTime LogDate { get; set; }
        public long LogId { get; set; }
        public string MachineName { get; set; }
        public Guid PackageGuid { get; set; }
        public long PackageId { get; set; }
        public long ProjectId { get; set; }
        public long ProjectLogSequenceNumber { get; set; }
        public string ProjectName { get; set; }
        public double? RamUtilization { get; set; }
        public string ServerName { get; set; }
        public string UserName { get; set; }
        public string Variables { get; set; }
    }
}
