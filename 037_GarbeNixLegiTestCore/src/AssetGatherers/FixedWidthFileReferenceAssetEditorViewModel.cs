/*
 * View model behind an editor for a fixed-width flat-file asset, moving between a file-selection
 * page, a main page and a grid preview. On construction it picks the start page from the asset's
 * stored file information, fills culture, encoding and column lists, and hooks every column so
 * that a property change rebuilds the asset's column list. Format detection runs on a background
 * task and hands its result back through BeginDispatch, where the asset's file information is
 * replaced and the columns are rebuilt. Most property setters write straight through to the
 * asset's FileInformation, so the asset and the editor stay in step.
 */
using GarbeNix.Common.FileHandling;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.RowStoreGrid.UI;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using App.Validation;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Globalization;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    public class FixedWidthFileReferenceAssetEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// Asset being edited; it is never null after construction, but its FileInformation can be
        /// null or replaced during detection, so setters check it each time.
        /// </summary>
        private readonly FixedWidthDataAsset _asset;
        /// <summary>
        /// Backing field for SelectedFileType; also read on the background detection thread to
        /// choose the probe's file type.
        /// </summary>
        private ItemWrapper<FlatFileType> _selectedFileType;

        /// <summary>
        /// Initializes a new instance of the <see cref="FixedWidthFileReferenceAssetEditorViewModel"/> class.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider.</param>
        /// <param name="asset">The asset.</param>
        public FixedWidthFileReferenceAssetEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, FixedWidthDataAsset asset) : base(token, dispatcher, dialogProvider)
        {
            // The asset is required; later code dereferences it without further null checks.
            if (asset == null) { throw new ArgumentNullException("asset"); }
            _asset = asset;

            // Local copies taken directly so the FileName and FileContent setters, which write
            // back to the asset, are not run during construction.
            _fileName = _asset.FileInformation?.FileName;
            _fileContent = _asset.FileInformation?.FileContent;

            var fileInfo = _asset.FileInformation;
            // Start on SelectFile when there is nothing to read (no file name and only blank
            // content), when no file information exists, or when it has no columns; e.g. a stored
            // name with zero columns still lands on SelectFile.
            if ((string.IsNullOrEmpty(_fileName) && string.IsNullOrWhiteSpace(_fileContent)) || fileInfo == null || fileInfo.Columns.Count == 0)
            {
                _page = DelimitedFileReferenceAssetEditorPage.SelectFile;
            }
            else
            {
                _page = DelimitedFileReferenceAssetEditorPage.MainPage;
            }

            // All cultures are listed, sorted by wrapper text; SetInitialValues and detection
            // later pick entries from this list by matching names.
            Cultures = CultureInfo.GetCultures(CultureTypes.AllCultures)
                .Select(x => new CultureInfoWrapper(x))
                .OrderBy(x => x.Text)
                .ToList();

            Encodings = System.Text.Encoding.GetEncodings()
                .Select(x => new EncodingWrapper(x))
                .OrderBy(x => x.Text)
                .ToList();


            // Subscribed before SetInitialValues so the columns it adds are hooked to SyncColumns
            // too.
            Columns.CollectionChanged += ColumnsCollectionChanged;
            SetInitialValues(fileInfo);
            // Commands are created last; AddColumn and RemoveColumn call RemoveColumnCommand, so
            // they must not run before this.
            CreateCommands();
        }
        
		public ObservableCollection<FlatFileColumn> Columns { get; } = new ObservableCollection<FlatFileColumn>();

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is valid here.")]
        public IList<ItemWrapper<FlatFileType>> FileTypes { get; } = new List<ItemWrapper<FlatFileType>>
        {
            new ItemWrapper<FlatFileType>(FlatFileType.RaggedRight, Strings.FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Ragged_right),
            new ItemWrapper<FlatFileType>(FlatFileType.FixedWidthWithLineBreaks, Strings.FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_with_line_breaks),
            new ItemWrapper<FlatFileType>(FlatFileType.FixedWidthWithoutLineBreaks, Strings.FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_without_line_breaks),
        };

        public event EventHandler<EventArgs> CommitRequired;

        /// <summary>
        /// Restores editor state from stored file information, or sets up a single-column default
        /// when there is none or it has no columns.
        /// </summary>
        private void SetInitialValues(FixedWidthFileSourceInformation fileInfo)
        {
            if (fileInfo != null && fileInfo.Columns.Count > 0)
            {
                // The detected format is rebuilt from clones so renaming or resizing the editor's
                // columns does not alter the names ApplyColumnNames copies from it.
                _detectedFormat = new FlatFileInformation(fileInfo.HasHeaders, fileInfo.LinesToSkip, fileInfo.Columns.Select(x => x.Clone()), fileInfo.FileType);
                _hasHeaders = fileInfo.HasHeaders;

                _treatEmptyAsNull = fileInfo.TreatEmptyAsNull;
                // Culture is matched by display name and encoding by name against the stored
                // encoding's web name, both ignoring case; with no match the selection stays null.
                _selectedCulture = Cultures.FirstOrDefault(x => string.Equals(x.Item.DisplayName, fileInfo.Culture?.DisplayName, StringComparison.OrdinalIgnoreCase));
                _selectedEncoding = Encodings.FirstOrDefault(x => string.Equals(x.Item.Name, fileInfo.Encoding?.WebName, StringComparison.OrdinalIgnoreCase));
                _selectedFileType = FileTypes.FirstOrDefault(x => x.Item == fileInfo?.FileType);
                
                // Clones are added, so the editor's columns start out separate from the stored
                // ones until SyncColumns copies them back.
                fileInfo.Columns.Each(x => Columns.Add(x.Clone()));

                ApplyColumnNames();
            }
            else
            {
                Columns.Add(new FlatFileColumn(Strings.FixedWidthFileReferenceAssetEditorViewModel_FixedWidthFileReferenceAssetEditorViewModel_Column_1, new[] { typeof(string) }));
                // Falls back to the first entry, ragged right, when the stored type is missing or
                // not in the list.
                _selectedFileType = FileTypes.FirstOrDefault(x => x.Item == fileInfo?.FileType) ?? FileTypes.FirstOrDefault();
            }
        }

        private void CreateCommands()
        {
            SelectFileCommand = new RelayCommand(SelectFile);
            DetectFormatsCommand = new RelayCommand(DetectFormats);
            BackToMainPageCommand = new RelayCommand(BackToMainPage);
            PreviewCommand = new RelayCommand(Preview);
            AddColumnCommand = new RelayCommand(AddColumn);
            EditColumnsCommand = new RelayCommand(GoToSelectFilePage);
            // Removal is allowed only while more than one column exists.
            RemoveColumnCommand = new RelayCommand(RemoveColumn, () => Columns.Count > 1);
            UseSameTypeCommand = new RelayCommand(UseSameType);
        }

        private void UseSameType()
        {
            // Delegates to the helper, which receives the dialog provider and the live column
            // collection.
            FlatFileColumnTypeHelper.UseSameTypeForAllColumns(DialogProvider, Columns);
        }

        private void RemoveColumn()
        {
            // Removes the last column and never goes below one; re-raising CanExecuteChanged
            // disables the command once a single column is left.
            if (Columns.Count > 1)
            {
                Columns.RemoveAt(Columns.Count - 1);
                RemoveColumnCommand.RaiseCanExecuteChanged();
            }
        }

        internal void AddColumn()
        {
            // The number is taken before the add, so with three columns the new one is formatted
            // with 4.
            Columns.Add(new FlatFileColumn(string.Format(CultureInfo.CurrentCulture, Strings.FixedWidthFileReferenceAssetEditor_NumericUpDownOnKeyDown_Column__0_, Columns.Count + 1), new[] { typeof(string) }));
            RemoveColumnCommand.RaiseCanExecuteChanged();
        }

        private void ColumnsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // New columns get the SyncColumns handler and removed ones lose it; the null checks
            // cover events that carry no item lists.
            e?.NewItems?.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged += SyncColumns);
            e?.OldItems?.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged -= SyncColumns);
        }

        /// <summary>
        /// Any property change on any column clears the asset's column list and refills it with the
        /// editor's own column instances, in editor order.
        /// </summary>
        private void SyncColumns(object sender, PropertyChangedEventArgs e)
        {
            if (_asset?.FileInformation?.Columns != null)
            {
                _asset.FileInformation.Columns.Clear();
                Columns.Each(_asset.FileInformation.Columns.Add);
            }
        }

        public ItemWrapper<FlatFileType> SelectedFileType
        {
            get { return _selectedFileType; }
            set
            {
                // The asset's file type is written even when the selection is unchanged; a null
                // selection stores FixedWidthWithLineBreaks.
                if (_asset.FileInformation != null) { _asset.FileInformation.FileType = value?.Item ?? FlatFileType.FixedWidthWithLineBreaks; }
                if (ReferenceEquals(_selectedFileType, value)) { return; }
                _selectedFileType = value;
                RaisePropertyChanged("SelectedFileType");
            }
        }

        public IList<CultureInfoWrapper> Cultures
        {
            get;
        }

        public IList<EncodingWrapper> Encodings { get; }
        
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last chance catcher")]
        private void Preview()
        {
            try
            {
                Page = DelimitedFileReferenceAssetEditorPage.GridPreview;
                // Preview reads 200 data rows plus header and skipped lines, e.g. with headers and
                // LinesToSkip of 3 the limit is 204.
                var previewRowLimit = 200 + (_asset.FileInformation.HasHeaders ? 1 : 0) + _asset.FileInformation.LinesToSkip;
                Grid = new AugmentedGrid(FixedWidthFileSourceLoader.LoadGrid(_asset.FileInformation, false, previewRowLimit), new GridHighlightColors());
            }
            catch (Exception ex)
            {
                // Any load failure is shown as an error dialog; the page has already switched to
                // GridPreview by then.
                DialogProvider.ShowError(Strings.DelimitedFileReferenceAssetEditorViewModel_Preview_Could_not_preview_data, ex.Message);
            }
        }

        private void BackToMainPage()
        {
            Page = DelimitedFileReferenceAssetEditorPage.MainPage;
        }

        private void SelectFile()
        {
            // The page switch and column renumbering happen before the dialog, so they stay in
            // effect even if the user cancels.
            GoToSelectFilePage();
            string location;
            // FileName is set only when the dialog returns true, which also pushes the path into
            // the asset.
            if (DialogProvider.GetOpenFileName(out location, string.Empty, @"All files|*.*", "Select file", null))
            {
                FileName = location;
            }
        }

        private void GoToSelectFilePage()
        {
            // Only MainPage moves to SelectFile; from GridPreview or SelectFile the page is left
            // as it is.
            if (Page == DelimitedFileReferenceAssetEditorPage.MainPage) { Page = DelimitedFileReferenceAssetEditorPage.SelectFile; } //leave selectfile page asis
            for (int i = 0; i < Columns.Count; i++)
            {
                // Every column is renamed by position, so names taken from a header row are
                // replaced by numbered defaults.
                Columns[i].ColumnName = string.Format(CultureInfo.CurrentCulture, Strings.FixedWidthFileReferenceAssetEditor_NumericUpDownOnKeyDown_Column__0_, i + 1);
            }
        }

        private IAugmentedGrid _grid;
        public IAugmentedGrid Grid
        {
            get
            {
                return _grid;
            }
            set
            {
                if (ReferenceEquals(_grid, value)) { return; }
                _grid = value;
                RaisePropertyChanged("Grid");
            }
        }

        private bool _treatEmptyAsNull;
        public bool TreatEmptyAsNull
        {
            get { return _treatEmptyAsNull; }
            set
            {
                // The asset is updated before the equality check, so it receives the value even
                // when the editor already held it.
                if (_asset.FileInformation != null) { _asset.FileInformation.TreatEmptyAsNull = value; }
                if (_treatEmptyAsNull == value) { return; }
                _treatEmptyAsNull = value;
                RaisePropertyChanged("TreatEmptyAsNull");
            }
        }

        private DelimitedFileReferenceAssetEditorPage _page;
        public DelimitedFileReferenceAssetEditorPage Page
        {
            get
            {
                return _page;
            }
            set
            {
                if (_page == value) { return; }
                _page = value;
                RaisePropertyChanged("Page");
            }
        }

        private bool _isBusy;
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy == value) { return; }
                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        private void DetectFormats()
        {
            // File-based assets need a file name and content-based assets need non-blank content;
            // otherwise an error is shown and no task starts.
            if (_asset.IsFileBased && string.IsNullOrEmpty(FileName))
            {
                DialogProvider.ShowError(Strings.FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_No_file_name_entered, Strings.FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_a_file_name_in_order_to_begin_format_detection_);
                return;
            }

            if (!_asset.IsFileBased && string.IsNullOrWhiteSpace(FileContent))
            {
                DialogProvider.ShowError(Strings.DelimitedFileReferenceAssetEditorViewModel_DetectFormats_No_content_entered, Strings.FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_some_content_in_a_fixed_width_format_in_order_to_begin_format_detection_);
                return;
            }
            // IsBusy is set on the calling thread before the task starts and cleared through
            // dispatch once the task ends.
            IsBusy = true;

            Task.Factory.StartNew(DetectFormatsTask);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private void DetectFormatsTask()
        {

            try
            {
                // Detection always reports UTF-8 as the encoding handed to the continuation.
                var encoding = Encoding.UTF8;
                //we take line skip into account separate
                var settings = new FlatFileProbeSpecification(null ,0, LinesToScan, _selectedFileType?.Item ?? FlatFileType.FixedWidthWithLineBreaks);

                // Runs on a worker thread; the asset's parameterized value wins and the editor's
                // own file name or content is the fallback, and the current column widths are
                // passed as the layout to apply.
                var information =
                    _asset.IsFileBased
                        ? FixedWidthFileInformationFactory.CreateFromFile(_asset.GetParameterizedValue(() => _asset.FileName) ?? FileName, settings, Columns.Select(x => x.Width))
                        : FixedWidthFileInformationFactory.CreateFromContent(_asset.GetParameterizedValue(() => _asset.FileContent) ?? FileContent, settings, Columns.Select(x => x.Width));
                // Results are marshalled back through BeginDispatch because the continuation
                // changes bound properties and collections.
                BeginDispatch(() => DetectFormatsTaskContinuation(information, encoding));

            }
            catch (Exception exc)
            {
                BeginDispatch(() => DialogProvider.ShowError(Strings.DelimitedFileReferenceAssetEditorViewModel_DetectFormatsTask_Could_not_detect_file_format, exc.Message));
            }
            finally
            {
                // Dispatched after the success or error dispatch, so the busy flag clears only
                // after those queued actions.
                BeginDispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Applies a detection result: the asset gets fresh file information built from it, and the
        /// editor's selections and columns are reset to match.
        /// </summary>
        private void DetectFormatsTaskContinuation(FlatFileInformation information, Encoding encoding)
        {
            //ensure any pending changes (columns/names) are moved to file information
            CommitRequired.Raise(this);

            // Kept so ApplyColumnNames can later copy header names from the detected columns when
            // HasHeaders is toggled.
            _detectedFormat = information; //need to store
            // The new file information carries over content and the empty-as-null flag, since
            // FromFlatFileInformation is given only the format and file name.
            _asset.FileInformation = FixedWidthFileSourceInformation.FromFlatFileInformation(_detectedFormat, FileName);
            _asset.FileInformation.FileContent = FileContent;
            _asset.FileInformation.TreatEmptyAsNull = _treatEmptyAsNull;
            // Culture is reset to the invariant culture by display name; the encoding selection
            // follows the encoding passed in.
            SelectedCulture = Cultures.FirstOrDefault(x => string.Equals(x.Item.DisplayName, CultureInfo.InvariantCulture.DisplayName)); //need standard culture - atm otherwise defaults to the first one found...
            SelectedEncoding = Encodings.FirstOrDefault(x => string.Equals(x.Item.Name, encoding.WebName, StringComparison.OrdinalIgnoreCase));

            HasHeaders = _detectedFormat.HasHeaders;
            Columns.Clear();
            // Columns are cleared and refilled with clones, so later editing leaves the stored
            // detected format untouched.
            _detectedFormat.Columns.Each(x => Columns.Add(x.Clone()));

            Page = DelimitedFileReferenceAssetEditorPage.MainPage;
        }


        /// <summary>
        /// Number of lines the detection probe scans; defaults to 500.
        /// </summary>
        private int _linesToScan = 500;
        public int LinesToScan
        {
            get { return _linesToScan; }
            set
            {
                if (_linesToScan == value) { return; }
                _linesToScan = value;
                RaisePropertyChanged("LinesToScan");
            }
        }

        private FlatFileInformation _detectedFormat;

        private bool _hasHeaders;
        public bool HasHeaders
        {
            get
            {
                return _hasHeaders;
            }
            set
            {
                if (_hasHeaders == value) { return; }
                _hasHeaders = value;
                // Writes through to the asset only on an actual change, then renames columns to
                // match the new header setting.
                if (_asset.FileInformation != null) { _asset.FileInformation.HasHeaders = value; }
                ApplyColumnNames();
                RaisePropertyChanged("HasHeaders");
            }
        }

        private void ApplyColumnNames()
        {
            if (_detectedFormat != null && _hasHeaders)
            {
                // Only the overlap is renamed, e.g. five editor columns and three detected ones
                // rename the first three and leave the last two as they were.
                var count = Math.Min(Columns.Count, _detectedFormat.Columns.Count);
                for (int i = 0; i < count; i++)
                {
                    var name = _detectedFormat.Columns[i].ColumnName;
                    Columns[i].ColumnName = name;
                    // The asset's columns are renamed by the same index where that index exists in
                    // its list.
                    if (_asset.FileInformation?.Columns.Count > i) { _asset.FileInformation.Columns[i].ColumnName = name; }
                }
            }
            else
            {
                for (int i = 0; i < Columns.Count; i++)
                {
                    // Without headers or a detected format, every column gets a numbered default
                    // name starting at 1.
                    var name = string.Format(CultureInfo.CurrentCulture, Strings.DelimitedFileReferenceAssetEditorViewModel_HasHeaders_Column__0_, i + 1);
                    Columns[i].ColumnName = name;
                    if (_asset.FileInformation?.Columns.Count > i) { _asset.FileInformation.Columns[i].ColumnName = name; }
                }
            }
        }

        private string _fileName;
        public string FileName
        {
            get
            {
                return _fileName;
            }
            set
            {
                // The asset's file information is written unconditionally, while the asset's own
                // FileName changes only when the value differs.
                if (_asset.FileInformation != null) { _asset.FileInformation.FileName = value; }
                if (_fileName == value) { return; }
                _fileName = value;
                _asset.FileName = value;
                RaisePropertyChanged("FileName");
            }
        }

        private string _fileContent;
        public string FileContent
        {
            get
            {
                return _fileContent;
            }
            set
            {
                // Same write-through order as FileName: file information first, then the asset's
                // own content only on change.
                if (_asset.FileInformation != null) { _asset.FileInformation.FileContent = value; }
                if (_fileContent == value) { return; }
                _fileContent = value;
                _asset.FileContent = value;
                RaisePropertyChanged("FileContent");
            }
        }
        
        private EncodingWrapper _selectedEncoding;
        public EncodingWrapper SelectedEncoding
        {
            get { return _selectedEncoding; }
            set
            {
                // Stores the Encoding produced from the wrapped encoding info, or null when
                // nothing is selected.
                if (_asset.FileInformation != null) { _asset.FileInformation.Encoding = value?.Item?.GetEncoding(); }
                if (Equals(_selectedEncoding, value)) { return; }
                _selectedEncoding = value;
                RaisePropertyChanged("SelectedEncoding");
            }
        }

        private CultureInfoWrapper _selectedCulture;
        public CultureInfoWrapper SelectedCulture
        {
            get { return _selectedCulture; }
            set
            {
                // A null selection clears the culture on the file information.
                if (_asset.FileInformation != null) { _asset.FileInformation.Culture = value?.Item; }
                if (Equals(_selectedCulture, value)) { return; }
                _selectedCulture = value;
                RaisePropertyChanged("SelectedCulture");
            }
        }

        /// <summary>
        /// Commands are assigned once in CreateCommands; the private setters keep the view from
        /// replacing them.
        /// </summary>
        public RelayCommand UseSameTypeCommand { get; private set; }
        public RelayCommand SelectFileCommand { get; private set; }
        public RelayCommand AddColumnCommand { get; private set; }
        public RelayCommand RemoveColumnCommand { get; private set; }
        public RelayCommand DetectFormatsCommand { get; private set; }
        public RelayCommand BackToMainPageCommand { get; private set; }
        public RelayCommand PreviewCommand { get; private set; }
        /// <summary>
        /// Bound to GoToSelectFilePage, so editing columns also renumbers them with default names.
        /// </summary>
        public RelayCommand EditColumnsCommand { get; private set; }
    }
}
