/*
 * Edits a delimited-data asset: the user picks a file or enters content, format detection runs on
 * a background task, and the detected formats, column definitions, encoding and culture are shown
 * for adjustment. Most setters update a backing field for binding and also write straight into the
 * asset's FileInformation, so the asset follows the editor's state. Detection hands its results
 * back through BeginDispatch. There, choosing a format replaces the asset's FileInformation, and
 * encoding and culture are then set on the new instance. Page moves between file selection, the
 * main editor and a grid preview. Column edits reach the asset through per-column PropertyChanged
 * handlers that call SyncColumns.
 */
namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Threading.Tasks;
    using App.Validation;
    using Assets;
    using Common;
    using GarbeNix.Common.FileHandling;
    using GarbeNix.Common.Helper;
    using Helper;
    using UI.Dialog;
    using UI.Helper;
    using Wrappers;
    using GalaSoft.MvvmLight.Command;
    using RowStoreGrid.UI;

    /// <summary>
    /// Holds two sets of column objects: the editable clones in Columns and those in the asset's
    /// FileInformation. SyncColumns and ApplyColumnNames keep the two aligned.
    /// </summary>
    public class DelimitedFileReferenceAssetEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// Required non-null. Most setters write through to its FileInformation whenever that is
        /// present.
        /// </summary>
        private readonly DelimitedDataAsset _asset;
        /// <summary>
        /// Source of header names for ApplyColumnNames. The constructor rebuilds it from the saved
        /// settings; otherwise it is one of the instances in Formats.
        /// </summary>
        private DelimitedFileInformation _selectedFormat;
        private IAugmentedGrid _grid;
        /// <summary>
        /// Default comma delimiter; ChangeDelimiters restores this value, and the quote default
        /// below.
        /// </summary>
        private string _delimiter = ",";
        private bool _treatEmptyAsNull;
        private string _quote = @"""";
        /// <summary>
        /// Passed to the probe as the number of lines to inspect during detection.
        /// </summary>
        private int _linesToScan = 500;
        /// <summary>
        /// When true, detection gets no skip count (null); when false, LinesToSkip is passed.
        /// </summary>
        private bool _autoDetectLinesToSkip = true;
        private DelimitedFileReferenceAssetEditorPage _page;
        private bool _isBusy;
        private int _linesToSkip;
        private bool _hasHeaders;
        private string _fileName;
        private string _fileContent;
        private EncodingWrapper _selectedEncoding;
        private CultureInfoWrapper _selectedCulture;

        /// <summary>
        /// The page test reads as (no name and blank content) or (no file information or no
        /// columns), because &amp;&amp; binds tighter than ||. So an asset with a file name but
        /// zero columns still opens on SelectFile.
        /// </summary>
        public DelimitedFileReferenceAssetEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, DelimitedDataAsset asset)
            : base(token, dispatcher, dialogProvider)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            this._asset = asset;

            this._fileName = this._asset.FileInformation?.FileName;
            this._fileContent = this._asset.FileInformation?.FileContent;

            var fileInfo = this._asset.FileInformation;

            if (string.IsNullOrEmpty(this._fileName) && string.IsNullOrWhiteSpace(this._fileContent) ||
                (fileInfo == null || fileInfo.Columns.Count == 0))
            {
                this._page = DelimitedFileReferenceAssetEditorPage.SelectFile;
            }
            else
            {
                this._page = DelimitedFileReferenceAssetEditorPage.MainPage;
            }

            // Both lists are built once, sorted by display text, and used to match saved and
            // detected settings.
            this.Cultures = CultureInfo.GetCultures(CultureTypes.AllCultures).Select(x => new CultureInfoWrapper(x)).OrderBy(x => x.Text).ToList();
            this.Encodings = Encoding.GetEncodings().Select(x => new EncodingWrapper(x)).OrderBy(x => x.Text).ToList();

            // Subscribed before the saved columns are added below, so each added column gets its
            // PropertyChanged hooked to SyncColumns.
            this.Columns.CollectionChanged += this.ColumnsCollectionChanged;

            if (fileInfo != null && fileInfo.Columns.Count > 0)
            {
                // Rebuilds a format from the saved settings with cloned columns, so
                // ApplyColumnNames can restore header names without sharing objects with the
                // asset.
                this._selectedFormat = new DelimitedFileInformation(
                    fileInfo.Delimiter,
                    fileInfo.Quote,
                    fileInfo.HasHeaders,
                    fileInfo.LinesToSkip,
                    0,
                    fileInfo.Columns.Select(x => x.Clone()));

                // Backing fields are assigned directly, not through the setters, so nothing is
                // written back to the asset and no change notifications fire during construction.
                this._quote = fileInfo.Quote.ToString();
                this._delimiter = fileInfo.Delimiter.ToString();
                this._linesToSkip = fileInfo.LinesToSkip;
                this._hasHeaders = fileInfo.HasHeaders;
                this._treatEmptyAsNull = fileInfo.TreatEmptyAsNull;
                // Culture is matched by display name, and encoding by name against the saved
                // encoding's WebName, both ignoring case; no match leaves the selection null.
                this._selectedCulture = this.Cultures.FirstOrDefault(x => string.Equals(x.Item.DisplayName, fileInfo.Culture?.DisplayName, StringComparison.OrdinalIgnoreCase));
                this._selectedEncoding = this.Encodings.FirstOrDefault(x => string.Equals(x.Item.Name, fileInfo.Encoding?.WebName, StringComparison.OrdinalIgnoreCase));

                // Cloned again, so Columns, the saved format and the asset each hold separate
                // column objects until SyncColumns first runs.
                fileInfo.Columns.Each(x => this.Columns.Add(x.Clone()));
            }

            this.SelectFileCommand = new RelayCommand(this.SelectFile);
            this.DetectFormatsCommand = new RelayCommand(this.DetectFormats);
            this.BackToMainPageCommand = new RelayCommand(this.BackToMainPage);
            this.ChangeDelimitersCommand = new RelayCommand(this.ChangeDelimiters);
            this.PreviewCommand = new RelayCommand(this.Preview);
            this.UseSameTypeCommand = new RelayCommand(this.UseSameType);
        }

        public ObservableCollection<DelimitedFileInformation> Formats { get; } = new ObservableCollection<DelimitedFileInformation>();
        public ObservableCollection<FlatFileColumn> Columns { get; } = new ObservableCollection<FlatFileColumn>();

        public event EventHandler<EventArgs> CommitRequired;

        /// <summary>
        /// Delegates to FlatFileColumnTypeHelper with the editor's Columns; any resulting column
        /// property changes reach the asset through SyncColumns.
        /// </summary>
        private void UseSameType()
        {
            FlatFileColumnTypeHelper.UseSameTypeForAllColumns(this.DialogProvider, this.Columns);
        }

        /// <summary>
        /// Keeps SyncColumns subscriptions in step with membership: added columns are hooked,
        /// removed ones unhooked. OfType skips items that do not implement INotifyPropertyChanged.
        /// </summary>
        private void ColumnsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            var newItems = e?.NewItems;
            if (newItems != null)
            {
                newItems.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged += this.SyncColumns);
            }

            // A Reset, as raised by Clear, carries no OldItems, so this path returns without
            // unhooking anything.
            var oldItems = e?.OldItems;
            if (oldItems == null)
            {
                return;
            }

            oldItems.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged -= this.SyncColumns);
        }

        /// <summary>
        /// Any property change on any column rebuilds the asset's column list from Columns in
        /// order, so the asset ends up holding the editor's own column objects rather than clones.
        /// Does nothing when there is no FileInformation or its column list is null.
        /// </summary>
        private void SyncColumns(object sender, PropertyChangedEventArgs e)
        {
            if (this._asset?.FileInformation?.Columns == null)
            {
                return;
            }

            this._asset.FileInformation.Columns.Clear();
            this.Columns.Each(this._asset.FileInformation.Columns.Add);
        }

        public IList<CultureInfoWrapper> Cultures { get; }
        public IList<EncodingWrapper> Encodings { get; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last chance catcher")]
        private void Preview()
        {
            try
            {
                // The page switches before loading, so a failed load leaves the preview page
                // showing behind the error dialog.
                this.Page = DelimitedFileReferenceAssetEditorPage.GridPreview;

                // Covers 200 data rows plus the header and skipped lines; for example, headers on
                // and LinesToSkip 3 gives 204.
                var rows = 200 + (this._asset.FileInformation.HasHeaders ? 1 : 0) + this._asset.FileInformation.LinesToSkip;
                this.Grid = new AugmentedGrid(
                    DelimitedFileSourceLoader.LoadGrid(this._asset.FileInformation, false, rows),
                    new GridHighlightColors());
            }
            catch (Exception exc)
            {
                this.DialogProvider.ShowError(Properties.Strings.DelimitedFileReferenceAssetEditorViewModel_Preview_Could_not_preview_data, exc.Message);
            }
        }

        /// <summary>
        /// Goes through the setters, so the defaults are also written into the asset's
        /// FileInformation. It then returns to file selection for a new detection.
        /// </summary>
        private void ChangeDelimiters()
        {
            this.Quote = "\"";
            this.Delimiter = ",";

            this.Page = DelimitedFileReferenceAssetEditorPage.SelectFile;
        }

        private void BackToMainPage()
        {
            this.Page = DelimitedFileReferenceAssetEditorPage.MainPage;
        }

        /// <summary>
        /// Switches to SelectFile only from MainPage; from any other page, Page is left as is. A
        /// chosen path goes through the FileName setter, which writes it into the asset. Cancelling
        /// changes nothing.
        /// </summary>
        private void SelectFile()
        {
            if (this.Page == DelimitedFileReferenceAssetEditorPage.MainPage)
            {
                this.Page = DelimitedFileReferenceAssetEditorPage.SelectFile;
            }

            string selectedFile;
            if (this.DialogProvider.GetOpenFileName(out selectedFile, string.Empty, "CSV files (*.csv)|*.csv|Pipe separated files (*.psv)|*.psv|Tab separated files (*.tsv,*.tab)|*.tsv;*.tab|All files|*.*", "Select file", null))
            {
                this.FileName = selectedFile;
            }
        }

        /// <summary>
        /// Setting a format copies delimiter, quote, skip and header settings through their
        /// setters, which write into the current FileInformation. It then replaces Columns with
        /// clones of the format's columns and applies header names. Finally it swaps in a new
        /// FileInformation built from the format. Assigning the same reference is ignored.
        /// </summary>
        public DelimitedFileInformation SelectedFormat
        {
            get { return this._selectedFormat; }
            set
            {
                if (ReferenceEquals(this._selectedFormat, value))
                {
                    return;
                }

                this._selectedFormat = value;

                if (this._selectedFormat != null)
                {
                    this.Delimiter = this._selectedFormat.Delimiter.ToString();
                    this.Quote = this._selectedFormat.Quote.ToString();
                    this.LinesToSkip = this._selectedFormat.LinesToSkip;
                    this.HasHeaders = this._selectedFormat.HasHeaders;

                    this.Columns.Clear();
                    this._selectedFormat.Columns.Each(x => this.Columns.Add(x.Clone()));
                    // Needed even if HasHeaders already applied names: that call ran against the
                    // previous columns, and it does not run at all when HasHeaders is unchanged.
                    this.ApplyColumnNames();
                    
                    // Replacing FileInformation drops any encoding, culture or empty-as-null
                    // choice stored on the previous instance. Empty-as-null is copied back below,
                    // and DetectFormatsTaskContinuation sets encoding and culture again after this.
                    this._asset.FileInformation = DelimitedFileSourceInformation.FromDelimitedFileInformation(this._selectedFormat, this.FileName);
                    this._asset.FileInformation.FileContent = this.FileContent;
                    this._asset.FileInformation.TreatEmptyAsNull = this._treatEmptyAsNull;
                }
                else
                {
                    // Clearing the format leaves an empty FileInformation; Columns and the other
                    // fields keep their values.
                    this._asset.FileInformation = new DelimitedFileSourceInformation();
                }

                this.RaisePropertyChanged(nameof(this.SelectedFormat));
            }
        }

        public IAugmentedGrid Grid
        {
            get { return this._grid; }
            set
            {
                if (ReferenceEquals(this._grid, value))
                {
                    return;
                }

                this._grid = value;
                this.RaisePropertyChanged(nameof(this.Grid));
            }
        }

        /// <summary>
        /// Writes to the asset before the equality check, so a FileInformation that was just
        /// replaced still gets the value when the field already matches. Delimiter, Quote,
        /// FileName, FileContent, SelectedEncoding and SelectedCulture use the same order.
        /// </summary>
        public bool TreatEmptyAsNull
        {
            get { return this._treatEmptyAsNull; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.TreatEmptyAsNull = value;
                }

                if (this._treatEmptyAsNull == value)
                {
                    return;
                }

                this._treatEmptyAsNull = value;
                this.RaisePropertyChanged(nameof(this.TreatEmptyAsNull));
            }
        }

        public DelimitedFileReferenceAssetEditorPage Page
        {
            get { return this._page; }
            set
            {
                if (this._page == value)
                {
                    return;
                }

                this._page = value;
                this.RaisePropertyChanged(nameof(this.Page));
            }
        }

        /// <summary>
        /// Set true before detection starts; DetectFormatsTask's finally block clears it through
        /// BeginDispatch.
        /// </summary>
        public bool IsBusy
        {
            get { return this._isBusy; }
            set
            {
                if (this._isBusy == value)
                {
                    return;
                }

                this._isBusy = value;
                this.RaisePropertyChanged(nameof(this.IsBusy));
            }
        }

        private void DetectFormats()
        {
            // If we are supposed to be file based, make sure that we have a file

            if (this._asset.IsFileBased && string.IsNullOrEmpty(this.FileName))
            {
                this.DialogProvider.ShowError(Properties.Strings.FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_No_file_name_entered, Properties.Strings.FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_a_file_name_in_order_to_begin_format_detection_);
                return;
            }

            // otherwise, make sure that we have content to detect (for content-based sources)

            if (!this._asset.IsFileBased && string.IsNullOrWhiteSpace(this.FileContent))
            {
                this.DialogProvider.ShowError(Properties.Strings.DelimitedFileReferenceAssetEditorViewModel_DetectFormats_No_content_entered, Properties.Strings.DelimitedFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_some_content_in_a_delimited_format_in_order_to_begin_format_detection_);
                return;
            }

            // Validation has already run on the calling thread; only the detection itself goes to
            // the task.
            this.IsBusy = true;
            Task.Factory.StartNew(this.DetectFormatsTask);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private void DetectFormatsTask()
        {
            try
            {
                // Only the first character of each string is used; an empty string yields '\0'.
                var delimiter = this.Delimiter.FirstOrDefault();
                var quote = this.Quote.FirstOrDefault();
                var delimiterSet = new DelimiterSet(delimiter, quote);

                // null leaves the skip count for the probe to find.
                int? skipLines = this.AutoDetectLinesToSkip ? null : (int?)this.LinesToSkip;
                // Encoding is not probed; UTF-8 is handed to the continuation as the encoding to
                // select.
                var encoding = Encoding.UTF8;
                var probeSpecification = new FlatFileProbeSpecification(delimiterSet, skipLines, this.LinesToScan);

                IEnumerable<DelimitedFileInformation> information;
                if (this._asset.IsFileBased)
                {
                    // Uses the asset's parameterized value when it is non-null, otherwise the
                    // editor's own field; the content branch below works the same way.
                    var filename = this._asset.GetParameterizedValue(() => this._asset.FileName) ?? this.FileName;
                    information = DelimitedFileInformationFactory.CreateFromFile(filename, probeSpecification);
                }
                else
                {
                    var fileContent = this._asset.GetParameterizedValue(() => this._asset.FileContent) ?? this.FileContent;
                    information = DelimitedFileInformationFactory.CreateFromContent(fileContent, probeSpecification);
                }

                this.BeginDispatch(() => this.DetectFormatsTaskContinuation(information, encoding));
            }
            catch (Exception exc)
            {
                // exc is captured by the lambda and shown on the dispatcher.
                this.BeginDispatch(() =>
                                   {
                                       this.DialogProvider.ShowError(Properties.Strings.DelimitedFileReferenceAssetEditorViewModel_DetectFormatsTask_Could_not_detect_file_format, exc.Message);
                                   });
            }
            finally
            {
                this.BeginDispatch(() => { this.IsBusy = false; });
            }
        }

        /// <summary>
        /// Runs on the dispatcher and raises CommitRequired before Formats or FileInformation
        /// change. It prefers the first format whose delimiters are not standard, else the first
        /// one. With no results, SelectedFormat becomes null and the asset gets an empty
        /// FileInformation.
        /// </summary>
        private void DetectFormatsTaskContinuation(IEnumerable<DelimitedFileInformation> information, Encoding encoding)
        {
            this.CommitRequired.Raise(this);

            this.Formats.Clear();
            information.Each(this.Formats.Add);
            this.SelectedFormat = this.Formats.FirstOrDefault(x => !x.DelimitersAreStandard) ?? this.Formats.FirstOrDefault();
            // Set after SelectedFormat because that setter replaced FileInformation, and these
            // setters write into the new instance. Culture names are compared case-sensitively;
            // encoding names ignore case.
            this.SelectedCulture = this.Cultures.FirstOrDefault(x => string.Equals(x.Item.DisplayName, CultureInfo.InvariantCulture.DisplayName));
            this.SelectedEncoding = this.Encodings.FirstOrDefault(x => string.Equals(x.Item.Name, encoding.WebName, StringComparison.OrdinalIgnoreCase));

            this.Page = DelimitedFileReferenceAssetEditorPage.MainPage;
        }

        /// <summary>
        /// Derived from the first delimiter character; the Delimiter setter raises its change
        /// notification.
        /// </summary>
        public string DelimiterFriendlyName
        {
            get { return DelimitedFileInformation.GetSafeName(this.Delimiter.FirstOrDefault()); }
        }

        /// <summary>
        /// Only the first character reaches the asset; for example, "; " stores ';'.
        /// </summary>
        public string Delimiter
        {
            get { return this._delimiter; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.Delimiter = value.FirstOrDefault();
                }

                if (this._delimiter == value)
                {
                    return;
                }

                this._delimiter = value;
                this.RaisePropertyChanged(nameof(this.Delimiter));
                this.RaisePropertyChanged(nameof(this.DelimiterFriendlyName));
            }
        }

        public string QuoteFriendlyName
        {
            get { return DelimitedFileInformation.GetSafeName(this.Quote.FirstOrDefault()); }
        }

        public string Quote
        {
            get { return this._quote; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.Quote = value.FirstOrDefault();
                }

                if (this._quote == value)
                {
                    return;
                }

                this._quote = value;
                this.RaisePropertyChanged(nameof(this.Quote));
                this.RaisePropertyChanged(nameof(this.QuoteFriendlyName));
            }
        }

        /// <summary>
        /// Read only when detection starts and never written into the asset.
        /// </summary>
        public int LinesToScan
        {
            get { return this._linesToScan; }
            set
            {
                if (this._linesToScan == value)
                {
                    return;
                }

                this._linesToScan = value;
                this.RaisePropertyChanged(nameof(this.LinesToScan));
            }
        }

        public bool AutoDetectLinesToSkip
        {
            get { return this._autoDetectLinesToSkip; }
            set
            {
                if (this._autoDetectLinesToSkip == value)
                {
                    return;
                }

                this._autoDetectLinesToSkip = value;
                this.RaisePropertyChanged(nameof(this.AutoDetectLinesToSkip));
            }
        }

        /// <summary>
        /// Unlike Delimiter, this writes to the asset only on a real change. That is enough for
        /// SelectedFormat, which builds the new FileInformation from the format's own count.
        /// </summary>
        public int LinesToSkip
        {
            get { return this._linesToSkip; }
            set
            {
                if (this._linesToSkip == value)
                {
                    return;
                }

                this._linesToSkip = value;
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.LinesToSkip = value;
                }

                this.RaisePropertyChanged(nameof(this.LinesToSkip));
            }
        }

        /// <summary>
        /// Also acts only on a real change. Toggling renames the columns through ApplyColumnNames.
        /// </summary>
        public bool HasHeaders
        {
            get { return this._hasHeaders; }
            set
            {
                if (this._hasHeaders == value)
                {
                    return;
                }

                this._hasHeaders = value;

                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.HasHeaders = value;
                }

                this.ApplyColumnNames();

                this.RaisePropertyChanged(nameof(this.HasHeaders));
            }
        }

        /// <summary>
        /// With a format and headers on, copies header names from the format by position, up to the
        /// shorter column list. Otherwise it numbers every column with a localized pattern. Each
        /// name is also written to the asset column at the same index when one exists.
        /// </summary>
        private void ApplyColumnNames()
        {
            if (this._selectedFormat != null && this._hasHeaders)
            {
                var count = Math.Min(this.Columns.Count, this._selectedFormat.Columns.Count);

                for (var i = 0; i < count; i++)
                {
                    var columnName = this._selectedFormat.Columns[i].ColumnName;
                    this.Columns[i].ColumnName = columnName;

                    // The lifted comparison is false when FileInformation is null, so the asset is
                    // skipped instead of throwing.
                    if (this._asset.FileInformation?.Columns.Count > i)
                    {
                        this._asset.FileInformation.Columns[i].ColumnName = columnName;
                    }
                }

                return;
            }

            for (var i = 0; i < this.Columns.Count; i++)
            {
                // i + 1 gives one-based numbers: the third column gets 3.
                var columnName = string.Format(CultureInfo.CurrentCulture, Properties.Strings.DelimitedFileReferenceAssetEditorViewModel_HasHeaders_Column__0_, i + 1);
                this.Columns[i].ColumnName = columnName;
                if (this._asset.FileInformation?.Columns.Count > i)
                {
                    this._asset.FileInformation.Columns[i].ColumnName = columnName;
                }
            }
        }

        /// <summary>
        /// FileInformation.FileName is written on every set, the asset's own FileName only on
        /// change. DetectFormats requires this value for file-based assets.
        /// </summary>
        public string FileName
        {
            get { return this._fileName; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.FileName = value;
                }

                if (this._fileName == value)
                {
                    return;
                }

                this._fileName = value;
                this._asset.FileName = value;
                this.RaisePropertyChanged(nameof(this.FileName));
            }
        }

        /// <summary>
        /// Mirrors FileName. DetectFormats requires non-blank content here for assets that are not
        /// file-based.
        /// </summary>
        public string FileContent
        {
            get { return this._fileContent; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.FileContent = value;
                }

                if (this._fileContent == value)
                {
                    return;
                }

                this._fileContent = value;
                this._asset.FileContent = value;
                this.RaisePropertyChanged(nameof(this.FileContent));
            }
        }

        /// <summary>
        /// A null wrapper clears the asset's encoding. Equality uses object.Equals, so wrappers
        /// compare by reference unless EncodingWrapper overrides Equals.
        /// </summary>
        public EncodingWrapper SelectedEncoding
        {
            get { return this._selectedEncoding; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.Encoding = value?.Item?.GetEncoding();
                }

                if (Equals(this._selectedEncoding, value))
                {
                    return;
                }

                this._selectedEncoding = value;
                this.RaisePropertyChanged(nameof(this.SelectedEncoding));
            }
        }

        /// <summary>
        /// Writes the wrapped CultureInfo, or null, into the asset.
        /// </summary>
        public CultureInfoWrapper SelectedCulture
        {
            get { return this._selectedCulture; }
            set
            {
                if (this._asset.FileInformation != null)
                {
                    this._asset.FileInformation.Culture = value?.Item;
                }

                if (Equals(this._selectedCulture, value))
                {
                    return;
                }

                this._selectedCulture = value;
                this.RaisePropertyChanged(nameof(this.SelectedCulture));
            }
        }

        /// <summary>
        /// Created once in the constructor and bound to the private handlers above.
        /// </summary>
        public RelayCommand UseSameTypeCommand { get; private set; }
        public RelayCommand SelectFileCommand { get; private set; }
        public RelayCommand DetectFormatsCommand { get; private set; }
        public RelayCommand BackToMainPageCommand { get; private set; }
        public RelayCommand ChangeDelimitersCommand { get; private set; }
        public RelayCommand PreviewCommand { get; private set; }
    }
}
