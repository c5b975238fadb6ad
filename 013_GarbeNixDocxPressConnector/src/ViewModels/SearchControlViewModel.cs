/*
 * Runs object searches against a web data service and exposes the results, filters and search
 * options for data binding. A typed term (SearchTerm) or a list of hierarchical terms
 * (RunHierarchicalSearch) is posted on a background task, and the continuation writes the results
 * into SearchResults on the synchronization context that started the search. Each search takes a
 * new _pendingSearchIndex, and a response whose captured index is no longer current is dropped.
 * Two default collection views do the filtering: SearchResults by word, case and type rules in
 * FilterSearchResult, and FilterItems by the object types present in the current results. Match
 * options are read from the configuration at construction, and each toggle is saved back through
 * ConnectorConfigurationProvider.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.DocxPressConnector.Helper;
using GarbeNix.DocxPressConnector.Messages;
using GarbeNix.DocxPressConnector.Properties;
using GarbeNix.LegiTest.TestResults.ClientApi;
using GarbeNix.DocxPressConnector.TransferObjects;
using GarbeNix.DocxPressConnector.Views;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.DocxPressConnector.ViewModels
{
    /// <summary>
    /// Every property setter in this class returns early when the value is unchanged, so change
    /// notifications and their side effects (refreshes, configuration saves, new searches) happen
    /// only on a real change.
    /// </summary>
    public class SearchControlViewModel : MessengerViewModel
    {
        /// <summary>
        /// Supplies HostUri for result links and DataServicesUri for the search endpoints; the
        /// option toggles below write to the object returned by
        /// ConnectorConfigurationProvider.GetConfiguration() instead of this field.
        /// </summary>
        private readonly ConnectorConfiguration _configuration;
        private const string ShowSettingsControlPropertyName = "ShowSettingsControl";
        private bool _showSettingsControl = true;

        /// <summary>
        /// Type filter read by FilterSearchResult: null or whitespace means no type filtering,
        /// otherwise it is an exact type name when a FilterItem is selected or a case-insensitive
        /// substring when typed as free text.
        /// </summary>
        private string _typeNameFilter;

        private const string DoNotExpandSearchesOnNoResultPropertyName = "DoNotExpandSearchesOnNoResult";
        /// <summary>
        /// Initialised from KeepSearchFilterIfNoResultsMatch; read by RefreshFilterItemFilter when
        /// the selected type is absent from the results.
        /// </summary>
        private bool _doNotExpandSearchesOnNoResult;

        private const string SearchWasExpandedPropertyName = "SearchWasExpanded";
        private bool _searchWasExpanded;

        private const string SelectedFilterItemPropertyName = "SelectedFilterItem";
        private FilterItem _selectedFilterItem;

        private const string FilterTextPropertyName = "FilterText";
        private string _filterText;
        /// <summary>
        /// Distinct ObjectType values of the current results, compared case-insensitively; while
        /// empty, FilterFilterChoice lets every FilterItem through. It is cleared at the start of
        /// each search and rebuilt in ShowSearchResults.
        /// </summary>
        private readonly HashSet<string> _searchResultTypes;

        public SearchControlViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ConnectorConfiguration configuration)
            : base(token, dispatcher, dialogProvider)
        {
            // Checked before any field is set, so a null configuration fails construction instead
            // of failing later on the first URL build.
            if (configuration == null)
            {
                throw new ArgumentNullException("configuration");
            }
            // The collections must exist before RefreshSearchResultFilter runs at the end of the
            // constructor, because it takes the default view of SearchResults.
            SearchResults = new ObservableCollection<CarbonObjectSearchResultModel>();
            _searchResultTypes = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            SearchTerms = new ObservableCollection<SearchTermDisplayModel>();
            // The list is built once and sorted by DisplayName; narrowing it later happens only
            // through its default collection view, and no items are removed.
            FilterItems = new List<FilterItem>(DefaultFilterItems.OrderBy(x => x.DisplayName));

            ShowResultCommand = new RelayCommand(ShowResult);
            ShowSettingsCommand = new RelayCommand(ShowSettings);
            ToggleFilterModeCommand = new RelayCommand(ToggleFilterMode);
            ItemDoubleClickedCommand = new RelayCommand(ItemDoubleClicked);

            // _searchTermWordMatch keeps its ".*" initializer until SearchTerm or MatchCase
            // changes, so at first the match-words check accepts every name.
            _configuration = configuration;
            _doNotExpandSearchesOnNoResult = configuration.KeepSearchFilterIfNoResultsMatch;
            _isRegexMatch = configuration.UseRegex;
            _matchCase = configuration.MatchCase;
            _matchWords = configuration.MatchWords;

            // Attaches FilterSearchResult to the results view so the view filters from the first
            // result onward.
            RefreshSearchResultFilter();
        }

        /// <summary>
        /// Assigned from outside; ItemDoubleClickedCommand passes it to ActionExtensions.Raise.
        /// </summary>
        public Action OnItemDoubleClicked { get; set; }

        private void ItemDoubleClicked()
        {
            ActionExtensions.Raise(OnItemDoubleClicked);
        }

        /// <summary>
        /// Does nothing without a selection. Otherwise it builds a FindObject link from HostUri
        /// with any trailing slash trimmed, so the host and path never meet as a double slash. The
        /// SolutionItemId goes in hyphenated "D" form, and the path and object name go in
        /// hex-encoded.
        /// </summary>
        private void ShowResult()
        {
            if (SelectedItem == null) return;

            // http:///DocxPress/Search/FindObject/solutionItemId?objectPath="XXXX"&objectName="YYYY"

            var actionUrl = string.Format(CultureInfo.InvariantCulture,
                                          "{0}/DocxPress/Search/FindObject/{1}?objectPath={2}&objectName={3}",
                                          _configuration.HostUri.ToString().TrimEnd('/'),
                                          SelectedItem.SolutionItemId.ToString("D"),
                                          GetHexString(SelectedItem.Path),
                                          GetHexString(SelectedItem.ObjectName)
                );

            // open browser to this url
            try
            {
                // A URL passed to Process.Start is opened through the shell's registered handler;
                // when none is available a Win32Exception is thrown and turned into an error
                // dialog instead of propagating.
                Process.Start(actionUrl);
            }
            catch (Win32Exception)
            {
                DialogProvider.ShowError(Strings.SearchControlViewModel_Could_not_open_browser, Strings.SearchControlViewModel_Please_ensure_a_web_browser_is_available_to_open_URLs_);
            }
        }

        /// <summary>
        /// Starts as true; this class only stores and notifies it.
        /// </summary>
        public bool ShowSettingsControl
        {
            get
            {
                return _showSettingsControl;
            }

            set
            {
                if (_showSettingsControl == value)
                {
                    return;
                }

                _showSettingsControl = value;
                RaisePropertyChanged(ShowSettingsControlPropertyName);
            }
        }

        // convert path characters to hex to avoid URI encoding/decoding issues
        private static string GetHexString(string path)
        {
            // Each character becomes its UTF-16 code unit in uppercase hex with at least two
            // digits, so "ab" becomes "6162". A character above 0xFF takes more digits, for
            // example '€' becomes "20AC", so the output is not a fixed two digits per character.
            return path.Select(x => ((int)x).ToString("X2")).Aggregate(string.Empty, (x, y) => x + y);
        }

        private void ShowSettings()
        {
            // Switches the view by messaging a factory that builds a SetupControl for this Token;
            // the control is created only when the receiver invokes the factory.
            SendMessage(new ViewChanged(() => new SetupControl(Token, false)));
        }

        private void ToggleFilterMode()
        {
            // Leaving filter mode clears every filter. The explicit _typeNameFilter reset is
            // needed because setting SelectedFilterItem to null leaves _typeNameFilter untouched,
            // and the FilterText setter returns early when the text is already null.
            FilterMode = !FilterMode;
            if (!FilterMode)
            {
                FilterText = null;
                SelectedFilterItem = null;
                _typeNameFilter = null;
            }
            RefreshSearchResultFilter();
        }

        private void RefreshSearchResultFilter()
        {
            // The default view is shared with every binding to SearchResults; the filter is
            // attached only once, and later calls just re-run it through Refresh.
            var view = CollectionViewSource.GetDefaultView(SearchResults);

            if (view.Filter == null)
            {
                view.Filter = FilterSearchResult;
            }

            view.Refresh();
        }

        public bool DoNotExpandSearchesOnNoResult
        {
            get { return _doNotExpandSearchesOnNoResult; }
            set
            {
                if (_doNotExpandSearchesOnNoResult == value)
                {
                    return;
                }

                _doNotExpandSearchesOnNoResult = value;
                RaisePropertyChanged(DoNotExpandSearchesOnNoResultPropertyName);
            }
        }

        public bool SearchWasExpanded
        {
            get { return _searchWasExpanded; }
            set
            {
                if (_searchWasExpanded == value)
                {
                    return;
                }

                _searchWasExpanded = value;
                RaisePropertyChanged(SearchWasExpandedPropertyName);
            }
        }

        /// <summary>
        /// Narrows the filter choices to the current result types. When a selected item's type is
        /// missing from non-empty results, it either adds that type so the selection stays listed
        /// (DoNotExpandSearchesOnNoResult) or flags SearchWasExpanded. For example, with results of
        /// Table and View and Procedures selected, the keep option adds the Procedure type to the
        /// set.
        /// </summary>
        private void RefreshFilterItemFilter()
        {
            var filterView = CollectionViewSource.GetDefaultView(FilterItems);
            string filterText = null;

            if (_selectedFilterItem != null)
            {
                if (_searchResultTypes.Any() && !_searchResultTypes.Contains(_selectedFilterItem.TypeName))
                {
                    if (DoNotExpandSearchesOnNoResult)
                    {
                        _searchResultTypes.Add(_selectedFilterItem.TypeName);
                    }
                    else
                    {
                        SearchWasExpanded = true;
                    }
                }
            }
            else
            {
                // Free text is captured only when no item is selected, and it is written back
                // after the refresh below.
                filterText = _filterText;
            }

            if (filterView.Filter == null)
            {
                filterView.Filter = FilterFilterChoice;
            }

            filterView.Refresh();

            // The FilterText setter returns early for an unchanged value, so this write back only
            // takes effect if FilterText changed while the view refreshed.
            if (!string.IsNullOrEmpty(filterText))
            {
                FilterText = filterText;
            }
        }

        /// <summary>
        /// Applies the checks in a fixed order: a missing name rejects, then the whole-word regex,
        /// then the case-sensitive substring, then the type filter. Without MatchCase there is no
        /// substring test here. For example, with MatchWords on and term "Order", "dbo.Order"
        /// passes but "Orders" fails. With MatchCase on, "order" rejects "Order" in both checks.
        /// </summary>
        public bool FilterSearchResult(object obj)
        {
            var match = obj as CarbonObjectSearchResultModel;
            if (match == null || match.ObjectName == null)
            {
                return false;
            }


            if (_matchWords)
            {
                if (!_searchTermWordMatch.IsMatch(match.ObjectName))
                {
                    return false;
                }
            }

            if (_matchCase && _searchTerm != null)
            {
                if (match.ObjectName.IndexOf(_searchTerm, StringComparison.Ordinal) == -1)
                {
                    return false;
                }
            }

            //if no type filter, include it
            if (string.IsNullOrWhiteSpace(_typeNameFilter))
            {
                // Whitespace-only filter text counts as no filter, so every item that passed the
                // name checks is shown.
                return true;
            }

            if (_selectedFilterItem != null)
            {
                // A selected item requires an exact, case-insensitive match on the full type name.
                return match.ObjectType.Equals(_selectedFilterItem.TypeName, StringComparison.OrdinalIgnoreCase);
            }

            // Free text matches anywhere in the type name, ignoring case: "smo.t" keeps both
            // "...Smo.Table" and "...Smo.Trigger", and "table" also keeps
            // "...UserDefinedTableType".
            return match.ObjectType.IndexOf(_typeNameFilter, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        /// <summary>
        /// Shows every choice while no result types are known, such as before the first response or
        /// after a failed search; otherwise only the types present in the results are shown.
        /// </summary>
        public bool FilterFilterChoice(object obj)
        {
            var filterItem = obj as FilterItem;
            if (filterItem == null || _searchResultTypes.Count == 0)
            {
                return true;
            }

            return _searchResultTypes.Contains(filterItem.TypeName);
        }

        /// <summary>
        /// Pairs full .NET type names, which are compared with each result's ObjectType, with
        /// localized display names; the constructor enumerates it once and sorts by DisplayName.
        /// </summary>
        static IEnumerable<FilterItem> DefaultFilterItems
        {
            get
            {
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Agent.Job", Strings.SearchControlViewModel_SQL_Server__Jobs);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Database", Strings.SearchControlViewModel_SQL_Server__Databases);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.UserDefinedFunction", Strings.SearchControlViewModel_SQL_Server__Functions);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.StoredProcedure", Strings.SearchControlViewModel_SQL_Server__Procedures);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Table", Strings.SearchControlViewModel_SQL_Server__Tables);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.View", Strings.SearchControlViewModel_SQL_Server__Views);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Column", Strings.SearchControlViewModel_SQL_Server__Columns);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Trigger", Strings.SearchControlViewModel_SQL_Server__Triggers);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.User", Strings.SearchControlViewModel_SQL_Server__Database_users);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.Login", Strings.SearchControlViewModel_SQL_Server__Server_logins);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.UserDefinedDataType", Strings.SearchControlViewModel_SQL_Server__User_defined_scalar_types);
                yield return new FilterItem("Microsoft.SqlServer.Management.Smo.UserDefinedTableType", Strings.SearchControlViewModel_SQL_Server__User_defined_table_types);
                yield return new FilterItem("Microsoft.SqlServer.Dts.Runtime.Project", Strings.SearchControlViewModel_SSIS__Projects);
                yield return new FilterItem("Microsoft.SqlServer.Dts.Runtime.ConnectionManager", Strings.SearchControlViewModel_SSIS__Connection_managers);
                yield return new FilterItem("Microsoft.SqlServer.Dts.Runtime.Package", Strings.SearchControlViewModel_SSIS__Packages);
                yield return new FilterItem("Microsoft.SqlServer.Dts.Runtime.DtsEventHandler", Strings.SearchControlViewModel_SSIS__Event_handlers);
                yield return new FilterItem("Carbon.Virtual.Microsoft.ReportingServices.ReportProject", Strings.SearchControlViewModel_SSRS__Projects);
                yield return new FilterItem("Microsoft.ReportingServices.RdlObjectModel.Report", Strings.SearchControlViewModel_SSRS__Reports);
                yield return new FilterItem("Microsoft.ReportingServices.RdlObjectModel.DataSet", Strings.SearchControlViewModel_SSRS__Report_data_sets);
                yield return new FilterItem("Microsoft.ReportingServices.RdlObjectModel.DataSource", Strings.SearchControlViewModel_SSRS__Report_data_sources);
                yield return new FilterItem("Carbon.Virtual.Microsoft.ReportingServices.SharedDataSet", Strings.SearchControlViewModel_SSRS__Shared_data_sets);
                yield return new FilterItem("Carbon.Virtual.Microsoft.ReportingServices.SharedDataSource", Strings.SearchControlViewModel_SSRS__Shared_data_sources);
                yield return new FilterItem("Microsoft.AnalysisServices.Database", Strings.SearchControlViewModel_SSAS__Databases);
                yield return new FilterItem("Microsoft.AnalysisServices.Cube", Strings.SearchControlViewModel_SSAS__Cubes);
                yield return new FilterItem("Microsoft.AnalysisServices.DataSourceView", Strings.SearchControlViewModel_SSAS__Data_source_views);
                yield return new FilterItem("Microsoft.AnalysisServices.Dimension", Strings.SearchControlViewModel_SSAS__Dimensions);
                yield return new FilterItem("Microsoft.AnalysisServices.CubeDimension", Strings.SearchControlViewModel_SSAS__Cube_dimensions);
                yield return new FilterItem("Microsoft.AnalysisServices.Kpi", Strings.SearchControlViewModel_SSAS__Kpis);
                yield return new FilterItem("Microsoft.AnalysisServices.MeasureGroup", Strings.SearchControlViewModel_SSAS__Measure_groups);
            }
        }

        /// <summary>
        /// Selecting an item copies its TypeName into the type filter and its DisplayName into
        /// _filterText directly, so no FilterText notification is raised here. Setting null leaves
        /// both fields as they were.
        /// </summary>
        public FilterItem SelectedFilterItem
        {
            get { return _selectedFilterItem; }
            set
            {
                if (_selectedFilterItem == value)
                {
                    return;
                }

                _selectedFilterItem = value;

                if (_selectedFilterItem != null)
                {
                    _typeNameFilter = _selectedFilterItem.TypeName;
                    _filterText = _selectedFilterItem.DisplayName;
                }

                RefreshSearchResultFilter();
                RaisePropertyChanged(SelectedFilterItemPropertyName);
            }
        }

        public string FilterText
        {
            get
            {
                return _filterText;
            }

            set
            {
                // Text equal to the selected item's display name is ignored, so writing back the
                // selection's own name keeps the selection and its exact type filter.
                if (_filterText == value || (SelectedFilterItem != null && SelectedFilterItem.DisplayName == value))
                {
                    return;
                }

                // Any other text becomes a substring type filter. A selection is dropped unless
                // its TypeName equals the new text: typing "Smo.V" while Tables is selected clears
                // the selection through the field, so no SelectedFilterItem notification is
                // raised.
                _typeNameFilter = _filterText = value;
                if (_selectedFilterItem != null && _selectedFilterItem.TypeName != _filterText)
                {
                    _selectedFilterItem = null;
                }

                RefreshSearchResultFilter();
                RaisePropertyChanged(FilterTextPropertyName);
            }
        }

        public ICommand ItemDoubleClickedCommand { get; private set; }
        public ICommand ShowSettingsCommand { get; private set; }
        public ICommand ShowResultCommand { get; private set; }
        public ICommand ToggleFilterModeCommand { get; private set; }
        public ObservableCollection<CarbonObjectSearchResultModel> SearchResults { get; private set; }
        public ObservableCollection<SearchTermDisplayModel> SearchTerms { get; private set; }
        public IList<FilterItem> FilterItems { get; private set; }

        internal const string SelectedItemPropertyName = "SelectedItem";

        private CarbonObjectSearchResultModel _selectedItem;

        public CarbonObjectSearchResultModel SelectedItem
        {
            get
            {
                return _selectedItem;
            }

            set
            {
                if (_selectedItem == value)
                {
                    return;
                }

                _selectedItem = value;
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        /// <summary>
        /// Incremented for each search started and each search cleared; ShowSearchResults applies a
        /// response only if the index it captured still equals this. For example, term "a" gets 1
        /// and then "ab" gets 2, so a late reply for "a" (1 ≠ 2) is discarded.
        /// </summary>
        private int _pendingSearchIndex;
        private string _searchTerm;

        [Localizable(false)]
        public string SearchTerm
        {
            get
            {
                return _searchTerm;
            }

            set
            {
                if (_searchTerm == value)
                {
                    return;
                }

                // The word regex is rebuilt before RunSearch so the results view filters with the
                // new term as soon as the results arrive.
                _searchTerm = value;
                RecreateWordMatch();

                RunSearch();
                RaisePropertyChanged(() => SearchTerm);
            }
        }

        /// <summary>
        /// The IgnoreCase option is fixed when the regex is built, so this must run again whenever
        /// MatchCase changes. An empty or whitespace term gives ".*", which accepts any name.
        /// Otherwise the term is escaped so characters such as '.' or '[' match literally, and it
        /// is wrapped in \b word boundaries.
        /// </summary>
        private void RecreateWordMatch()
        {
            var options = RegexOptions.None;
            if (!_matchCase)
            {
                options |= RegexOptions.IgnoreCase;
            }

            _searchTermWordMatch = string.IsNullOrWhiteSpace(_searchTerm) ?
                new Regex(".*") :
                new Regex(@"\b" + Regex.Escape(_searchTerm) + @"\b", options);
        }

        /// <summary>
        /// Resets the status flags and clears any old results, terms and type set, then refreshes
        /// the filter choices so they show every item until the response arrives. This must run on
        /// a thread with a synchronization context, such as the UI thread, because
        /// TaskScheduler.FromCurrentSynchronizationContext throws without one.
        /// </summary>
        private void RunSearch()
        {
            NoSearchResults = false;
            SearchFailed = false;
            SearchWasExpanded = false;
            // Uses IsNullOrEmpty, so a whitespace-only term still counts as an active search and
            // is sent to the server.
            SearchActive = !string.IsNullOrEmpty(_searchTerm);
            HierarchicalSearchMode = false;

            SearchTerms.Clear();
            SearchResults.Clear();
            _searchResultTypes.Clear();
            RefreshFilterItemFilter();
            if (SearchActive)
            {
                SearchPending = true;
                ++_pendingSearchIndex;
                var index = _pendingSearchIndex;
                // The term and index are copied into locals, so a later change of _searchTerm or
                // _pendingSearchIndex cannot alter this request or its staleness check.
                var term = _searchTerm;
                // The continuation runs whether the request succeeded or faulted; a fault surfaces
                // in ShowSearchResults when task.Result is read.
                Task.Factory.StartNew(() => PartialSearchFor(term))
                    .ContinueWith(task => ShowSearchResults(index, task), TaskScheduler.FromCurrentSynchronizationContext());
            }
            else
            {
                SearchPending = false;
                // When no search is active the index is advanced. Any request still in flight
                // then carries an index that cannot match, and its result is ignored.
                ++_pendingSearchIndex;
            }
        }

        /// <summary>
        /// Copies the models once so the caller's sequence is enumerated a single time and the
        /// background task works on a stable list. Each model is shown with its position. It does
        /// not touch _searchTerm, so the current word and case filters still apply to these
        /// results. Both modes are set only when at least one model is given.
        /// </summary>
        public void RunHierarchicalSearch(IEnumerable<SearchTermModel> models)
        {
            NoSearchResults = false;
            SearchFailed = false;
            SearchWasExpanded = false;

            var modelsLocal = new List<SearchTermModel>(models);

            SearchTerms.Clear();
            modelsLocal.Select((x, i) => new SearchTermDisplayModel(x, i)).Each(SearchTerms.Add);

            HierarchicalSearchMode = SearchActive = modelsLocal.Count > 0;

            SearchResults.Clear();
            _searchResultTypes.Clear();
            RefreshFilterItemFilter();
            if (SearchActive)
            {
                SearchPending = true;
                ++_pendingSearchIndex;
                var index = _pendingSearchIndex;

                Task.Factory.StartNew(() => HierarchicalSearchFor(modelsLocal))
                    .ContinueWith(task => ShowSearchResults(index, task), TaskScheduler.FromCurrentSynchronizationContext());
            }
            else
            {
                SearchPending = false;
                // Advancing the index here makes any request still in flight stale, as in
                // RunSearch.
                ++_pendingSearchIndex;
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread; any exception from WebMethodInvoker.Post becomes the
        /// task's fault and is reported by ShowSearchResults.
        /// </summary>
        private IEnumerable<CarbonObjectSearchResultModel> HierarchicalSearchFor(IEnumerable<SearchTermModel> models)
        {
            return WebMethodInvoker.Post<IEnumerable<SearchTermModel>, IEnumerable<CarbonObjectSearchResultModel>>(
                _configuration.DataServicesUri + "/accounts/" + Guid.Empty + "/search/hierarchy",
                models);
        }

        /// <summary>
        /// Wraps the single term in a SearchTermContainer for the partial-search endpoint; this
        /// also runs on a thread-pool thread.
        /// </summary>
        private IEnumerable<CarbonObjectSearchResultModel> PartialSearchFor(string term)
        {
            return WebMethodInvoker.Post<SearchTermContainer, IEnumerable<CarbonObjectSearchResultModel>>(
                _configuration.DataServicesUri + "/accounts/" + Guid.Empty + "/search/partial",
                new SearchTermContainer
                {
                    SearchTerm = term
                });
        }

        private void ShowSearchResults(int index, Task<IEnumerable<CarbonObjectSearchResultModel>> task)
        {
            // A stale response is dropped without touching SearchPending, because the newer search
            // owns that flag.
            if (index != _pendingSearchIndex)
            {
                return;
            }
            SearchPending = false;
            SearchResults.Clear();
            _searchResultTypes.Clear();

            try
            {
                // Reading Result on a faulted task rethrows its errors wrapped in an
                // AggregateException, which the catch below handles. NoSearchResults is set only
                // when the call succeeds.
                task.Result.Each(x =>
                {
                    SearchResults.Add(x);
                    // The case-insensitive set keeps one entry per type, however many results
                    // share it.
                    _searchResultTypes.Add(x.ObjectType);
                });
                
                NoSearchResults = SearchResults.Count == 0;
            }
            catch (AggregateException ex)
            {
                // Joins all inner messages with line breaks, so two failures "A" and "B" give "A",
                // a newline, then "B".
                ErrorMessage = ex.InnerExceptions
                    .Select(x => x.Message)
                    .Aggregate((x, y) => x + Environment.NewLine + y);
                SearchFailed = true;
            }
            // Runs on success and on failure; after a failure the type set is empty, so every
            // filter choice is shown again.
            RefreshFilterItemFilter();
        }

        private const string SearchFailedPropertyName = "SearchFailed";
        private bool _searchFailed;

        /// <summary>
        /// Reset at the start of each search and set only by the catch in ShowSearchResults.
        /// </summary>
        public bool SearchFailed
        {
            get { return _searchFailed; }
            set
            {
                if (_searchFailed == value)
                {
                    return;
                }

                _searchFailed = value;
                RaisePropertyChanged(SearchFailedPropertyName);
            }
        }

        private const string ErrorMessagePropertyName = "ErrorMessage";
        private string _errorMessage;

        public string ErrorMessage
        {
            get { return _errorMessage; }
            set
            {
                if (_errorMessage == value)
                {
                    return;
                }

                _errorMessage = value;
                RaisePropertyChanged(ErrorMessagePropertyName);
            }
        }

        private bool _searchActive;
        private bool _searchPending;
        private bool _noSearchResults;

        /// <summary>
        /// True from the start of a search with a non-empty term or at least one model until the
        /// next search clears it, including after the response has arrived.
        /// </summary>
        [Localizable(false)]
        public bool SearchActive
        {
            get
            {
                return _searchActive;
            }

            set
            {
                if (_searchActive == value)
                {
                    return;
                }

                _searchActive = value;
                RaisePropertyChanged(() => SearchActive);
            }
        }

        /// <summary>
        /// True from the start of a search until its matching response is handled, and reset at
        /// once when a search is cleared.
        /// </summary>
        [Localizable(false)]
        public bool SearchPending
        {
            get
            {
                return _searchPending;
            }

            set
            {
                if (_searchPending == value)
                {
                    return;
                }

                _searchPending = value;
                RaisePropertyChanged(() => SearchPending);
            }
        }

        /// <summary>
        /// Set true only when a successful response contains no results.
        /// </summary>
        [Localizable(false)]
        public bool NoSearchResults
        {
            get
            {
                return _noSearchResults;
            }

            set
            {
                if (_noSearchResults == value)
                {
                    return;
                }

                _noSearchResults = value;
                RaisePropertyChanged(() => NoSearchResults);
            }
        }

        private const string FilterModePropertyName = "FilterMode";
        private bool _filterMode;

        /// <summary>
        /// The setter only stores and notifies; filters are cleared on leaving this mode only
        /// through ToggleFilterMode.
        /// </summary>
        public bool FilterMode
        {
            get { return _filterMode; }
            set
            {
                if (_filterMode == value)
                {
                    return;
                }

                _filterMode = value;
                RaisePropertyChanged(FilterModePropertyName);
            }
        }

        private const string HierarchicalSearchModePropertyName = "HierarchicalSearchMode";
        private bool _hierarchicalSearchMode;

        /// <summary>
        /// Set by RunHierarchicalSearch when it has models, and reset by RunSearch.
        /// </summary>
        public bool HierarchicalSearchMode
        {
            get { return _hierarchicalSearchMode; }

            set
            {
                if (_hierarchicalSearchMode == value)
                {
                    return;
                }

                _hierarchicalSearchMode = value;
                RaisePropertyChanged(HierarchicalSearchModePropertyName);
            }
        }

        private const string ShowViewButtonsPropertyName = "ShowViewButtons";
        /// <summary>
        /// Starts as true; this class only stores and notifies it.
        /// </summary>
        private bool _showViewButtons = true; 

        public bool ShowViewButtons
        {
            get { return _showViewButtons; }
            set
            {
                if (_showViewButtons == value)
                {
                    return;
                }

                _showViewButtons = value;
                RaisePropertyChanged(ShowViewButtonsPropertyName);
            }
        }

        private const string IsRegexMatchPropertyName = "IsRegexMatch";
        private bool _isRegexMatch;
        private const string MatchWordsPropertyName = "MatchWords";
        private bool _matchWords;
        private const string MatchCasePropertyName = "MatchCase";
        private bool _matchCase;
        /// <summary>
        /// Starts as a match-all pattern and is replaced by RecreateWordMatch.
        /// </summary>
        private Regex _searchTermWordMatch = new Regex(".*");

        /// <summary>
        /// Turning this on turns MatchWords off, so the two are never both on. Turning it off
        /// leaves MatchWords unchanged. Both flags are saved together, and the results view is
        /// refreshed first so the changed options apply at once.
        /// </summary>
        public bool IsRegexMatch
        {
            get { return _isRegexMatch; }
            set
            {
                if (_isRegexMatch == value)
                {
                    return;
                }

                _isRegexMatch = value;
                if (value)
                {
                    _matchWords = false;
                    RaisePropertyChanged(MatchWordsPropertyName);
                }

                RefreshSearchResultFilter();

                var configuration = ConnectorConfigurationProvider.GetConfiguration();
                configuration.UseRegex = _isRegexMatch;
                configuration.MatchWords = _matchWords;
                ConnectorConfigurationProvider.SaveConfiguration();

                RaisePropertyChanged(IsRegexMatchPropertyName);
            }
        }

        /// <summary>
        /// Mirrors IsRegexMatch: turning this on turns regex matching off, and both flags are saved
        /// together after the results view is refreshed.
        /// </summary>
        public bool MatchWords
        {
            get { return _matchWords; }
            set
            {
                if (_matchWords == value)
                {
                    return;
                }

                _matchWords = value;
                if (value)
                {
                    _isRegexMatch = false;
                    RaisePropertyChanged(IsRegexMatchPropertyName);
                }

                RefreshSearchResultFilter();

                var configuration = ConnectorConfigurationProvider.GetConfiguration();
                configuration.UseRegex = _isRegexMatch;
                configuration.MatchWords = _matchWords;
                ConnectorConfigurationProvider.SaveConfiguration();

                RaisePropertyChanged(MatchWordsPropertyName);
            }
        }

        public bool MatchCase
        {
            get { return _matchCase; }
            set
            {
                if (_matchCase == value)
                {
                    return;
                }

                _matchCase = value;

                // The regex must be rebuilt before the refresh, because its case option was fixed
                // when it was created; without this the word check would keep the old case
                // sensitivity.
                RecreateWordMatch();
                RefreshSearchResultFilter();

                var configuration = ConnectorConfigurationProvider.GetConfiguration();
                configuration.MatchCase = _matchCase;
                ConnectorConfigurationProvider.SaveConfiguration();

                RaisePropertyChanged(MatchCasePropertyName);
            }
        }
    }
}
