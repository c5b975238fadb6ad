namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Runtime.InteropServices;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using HostIntegration.Models;

    // Exposes one coverage report item to the view: a formatted line per outcome, chart data
    // points and a single-node tree for the alternate view.
    [ComVisible(false)]
    #pragma warning disable 1591
    public class CalculatedCoverageReportItemWrapper : ViewModelBase
    #pragma warning restore 1591
    {
        private const string IsTreeViewPropertyName = "IsTreeView";
        private bool _isTreeView;

        #pragma warning disable 1591
        /// <summary>
        /// The item's CoverageStateTree is read directly, so each item passed in must carry one.
        /// </summary>
        public CalculatedCoverageReportItemWrapper(CalculatedCoverageReportItemModel reportItem)
        #pragma warning restore 1591
        {
            if (reportItem == null)
            {
                throw new ArgumentNullException("reportItem");
            }

            this.Path = reportItem.Path;
            this.Name = reportItem.Name;
            // The percentages come precomputed from the tree, unlike the report-level wrapper,
            // which derives its own from summed counts.
            CalculatedCoverageStateTreeModel tree = reportItem.CoverageStateTree;
            // An outcome with a zero count yields an empty string rather than a line reading zero,
            // so the view can hide that entry.
            this.PassedDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Passed___0____1_N1___,
                tree.PassedCount,
                tree.PassedPercent);
            this.FailedDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Failed___0____1_N1___,
                tree.FailedCount,
                tree.FailedPercent);
            this.InconclusiveDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Inconclusive___0____1_N1___,
                tree.InconclusiveCount,
                tree.InconclusivePercent);
            this.NotCoveredDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Not_covered___0____1_N1___,
                tree.NotCoveredCount,
                tree.NotCoveredPercent);
            // The order is passed, failed, inconclusive, not covered, matching the description
            // properties. Anything binding to these points by position relies on this order.
            this.DataPoints = new List<int>
                                  {
                                      tree.PassedCount,
                                      tree.FailedCount,
                                      tree.InconclusiveCount,
                                      tree.NotCoveredCount
                                  };
            // The tree view binds to a collection of roots, so the single root tree is wrapped in
            // a one-element collection.
            this.TreeRoot = new ObservableCollection<CalculatedCoverageStateTreeModel>
                                {
                                    reportItem.CoverageStateTree
                                };
            // The command toggles between the chart view and the tree view of the same item.
            this.SwitchViewCommand = new RelayCommand(this.SwitchView);
        }

        /// <summary>
        /// Counts of zero or less give an empty string. Otherwise the count and the precomputed
        /// percent fill the resource's format in the current UI culture.
        /// </summary>
        private static string DescriptionIfGreaterThanZero(string format, int count, double percent)
        {
            if (count <= 0)
            {
                return String.Empty;
            }
            return String.Format(CultureInfo.CurrentCulture, format, count, percent);
        }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>The path.</value>
        #pragma warning disable 1591
        public string Path { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        #pragma warning disable 1591
        public string Name { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the passed description.
        /// </summary>
        /// <value>The passed description.</value>
        #pragma warning disable 1591
        public string PassedDescription { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the failed description.
        /// </summary>
        /// <value>The failed description.</value>
        #pragma warning disable 1591
        public string FailedDescription { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the inconclusive description.
        /// </summary>
        /// <value>The inconclusive description.</value>
        #pragma warning disable 1591
        public string InconclusiveDescription { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the not covered description.
        /// </summary>
        /// <value>The not covered description.</value>
        #pragma warning disable 1591
        public string NotCoveredDescription { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the data points.
        /// </summary>
        /// <value>The data points.</value>
        #pragma warning disable 1591
        public IList<int> DataPoints { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the tree root.
        /// </summary>
        /// <value>The tree root.</value>
        #pragma warning disable 1591
        public ObservableCollection<CalculatedCoverageStateTreeModel> TreeRoot { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets a value indicating whether this instance is tree view.
        /// </summary>
        /// <value><c>true</c> if this instance is tree view; otherwise, <c>false</c>.</value>
        #pragma warning disable 1591
        public bool IsTreeView
        #pragma warning restore 1591
        {
            get { return _isTreeView; }
            set
            {
                // Property changed is raised only on a real change, so repeated sets of the same
                // value do not refresh bindings.
                if (_isTreeView == value)
                {
                    return;
                }

                _isTreeView = value;
                this.RaisePropertyChanged(IsTreeViewPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the switch view command.
        /// </summary>
        /// <value>The switch view command.</value>
        #pragma warning disable 1591
        public RelayCommand SwitchViewCommand { get; private set; }
        #pragma warning restore 1591

        private void SwitchView()
        {
            // Each execution flips the view, so repeated invocations alternate between the two
            // presentations.
            this.IsTreeView = !this.IsTreeView;
        }
    }
}
