/*
 * Runs a paged editor for a stacked data source, a list of elements that each pair a data
 * generator (or none) with a row count. Page moves between Home, ChooseNewSource and
 * ConfigureNewSource. AddSource opens the chooser, and Next either starts configuring a new
 * generator or adds a generator-less element at once. EditSource opens the editor for an existing
 * element's generator. TryCommit is the confirm action for every page, and Cancel backs out of the
 * inner pages. A new, not yet added generator is held in CandidateGenerator, and an existing one
 * under edit in EditableGenerator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;
using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    internal class StackedDataSourceEditorViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// Used both for the name-clash check against the other data sources and as context when
        /// creating generator editors.
        /// </summary>
        private readonly IDataGenerationSolution _solution;
        private string _validationMessage;

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Used in XAML.")]
        public GalaSoft.MvvmLight.Command.RelayCommand AddSourceCommand { get; private set; }

        public GalaSoft.MvvmLight.Command.RelayCommand EditSourceCommand { get; private set; }

        public GalaSoft.MvvmLight.Command.RelayCommand RemoveSourceCommand { get; private set; }

        public GalaSoft.MvvmLight.Command.RelayCommand NextCommand { get; private set; }

        /// <summary>
        /// Elements are added to and removed from this model directly as each step succeeds, not at
        /// the final commit.
        /// </summary>
        public StackedDataSource DataSource { get; private set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Used in XAML.")]
        public IList<StackedDataSourceElement> AvailableDataGenerators { get; private set; }

        private const string SelectedSourcePropertyName = "SelectedSource";
        private StackedDataSourceElement _selectedSource;

        /// <summary>
        /// Changing the selection re-evaluates NextCommand, which is enabled only while a source is
        /// selected.
        /// </summary>
        public StackedDataSourceElement SelectedSource
        {
            get
            {
                return _selectedSource;
            }
            set
            {
                if (_selectedSource == value)
                {
                    return;
                }

                _selectedSource = value;
                RaisePropertyChanged(SelectedSourcePropertyName);
                NextCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Set by Next to a fresh generator instance; it joins DataSource only when
        /// ConfigureNewSource commits, and Cancel drops it.
        /// </summary>
        public IDataGenerator CandidateGenerator { get; private set; }
        /// <summary>
        /// The selected element's own generator, held between BeginEdit in EditSource and either
        /// EndEdit on commit or CancelEdit on cancel.
        /// </summary>
        public IDataGenerator EditableGenerator { get; private set; }

        /// <summary>
        /// On Home it returns false and changes nothing; otherwise it rolls back any pending work,
        /// clears the message, returns to Home and reports true.
        /// </summary>
        public bool Cancel()
        {
            if (Page == StackedDataSourceEditorPage.Home)
            {
                return false;
            }

            CandidateGenerator = null;
            if (EditableGenerator != null)
            {
                EditableGenerator.CancelEdit();
                EditableGenerator = null;
            }

            ValidationMessage = string.Empty;
            Page = StackedDataSourceEditorPage.Home;
            return true;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Used in XAML.")]
        public bool HasValidationError { get; private set; }

        /// <summary>
        /// A null, empty or whitespace-only message clears HasValidationError, and any other text
        /// sets it.
        /// </summary>
        public string ValidationMessage
        {
            get
            {
                return _validationMessage;
            }
            set
            {
                if (value == _validationMessage)
                {
                    return;
                }

                _validationMessage = value;
                HasValidationError = !string.IsNullOrWhiteSpace(value);
                RaisePropertyChanged("ValidationMessage");
                RaisePropertyChanged("HasValidationError");
            }
        }

        /// <summary>
        /// Reports through onComplete whether the whole editor may close. Both inner pages always
        /// pass false and instead change page or set ValidationMessage. Only on any other page,
        /// such as Home, can true be passed.
        /// </summary>
        public void TryCommit(Action<bool> onComplete)
        {
            ValidationMessage = string.Empty;
            if (Page == StackedDataSourceEditorPage.ChooseNewSource)
            {
                if (SelectedSource != null)
                {
                    Next();
                }
                else
                {
                    ValidationMessage = Properties.Strings.StackedDataSourceEditorViewModel_TryCommit_Please_select_a_source_to_add;
                }

                onComplete(false);
                return;
            }

            if (Page == StackedDataSourceEditorPage.ConfigureNewSource)
            {
                // The generator's own editor validates first, and the callback stops when it
                // reports failure. The onComplete(false) below runs once this call returns,
                // whatever the callback decides.
                NewSourceEditor.TryCommit(
                    x =>
                    {
                        if (!x)
                        {
                            return;
                        }

                        // The shape check applies only once the stack has outputs, so an empty
                        // stack accepts any first generator.
                        if (DataSource.Outputs.Any())
                        {
                            // Full type names are compared position by position, skipping outputs
                            // without settings or type. For example, [System.String, System.Int32]
                            // against [System.Int32, System.String] fails, as does a different
                            // count. Names are not compared.
                            var outputsInDataSource =
                                DataSource.Outputs.Where(
                                    src => src.Settings != null && src.Settings.DataType != null)
                                    .Select(src => src.Settings.DataType.FullName).ToList();
                            var outputsInNewSource =
                                (CandidateGenerator ?? EditableGenerator).Outputs.Where(
                                    src => src.Settings != null && src.Settings.DataType != null)
                                    .Select(src => src.Settings.DataType.FullName).ToList();
                            if (!outputsInDataSource.SequenceEqual(outputsInNewSource))
                            {
                                ValidationMessage =
                                    Properties.Strings
                                        .StackedDataSourceEditorViewModel_TryCommit_The_outputs_do_not_match_the_existing_outputs__Please_ensure_all_columns_match_;
                                return;
                            }
                        }

                        // A new generator is appended with RowCount; an edited one is already an
                        // element and only needs EndEdit to keep its changes.
                        if (CandidateGenerator != null)
                        {
                            DataSource.AddElement(CandidateGenerator, RowCount);
                            CandidateGenerator = null;
                        }

                        if (EditableGenerator != null)
                        {
                            EditableGenerator.EndEdit();
                            EditableGenerator = null;
                        }

                        ValidationMessage = string.Empty;
                        Page = StackedDataSourceEditorPage.Home;
                    });
                onComplete(false);
                return;
            }

            // Other data sources must not share the name, ignoring case, so "Orders" and "orders"
            // clash; DataSource itself is excluded.
            if (_solution.DataSources.Where(x => x != DataSource).Any(x => string.Equals(x.Name, DataSource.Name, StringComparison.OrdinalIgnoreCase)))
            {
                ValidationMessage = Properties.Strings.AdoNetDataGenerationEditorViewModel_ValidateAdoNetOptions_Please_provide_a_unique_name_;
            }

            // ValidationMessage was cleared at the start, so this passes true unless the name
            // check failed.
            onComplete(string.IsNullOrWhiteSpace(ValidationMessage));
        }

        /// <summary>
        /// Assumes SelectedSource is non-null, which NextCommand and TryCommit both ensure. The new
        /// editor is built against the stack's current outputs.
        /// </summary>
        private void Next()
        {
            if (SelectedSource.DataGenerator != null)
            {
                CandidateGenerator = SelectedSource.DataGenerator.CreateNewInstance();
                NewSourceEditor = CandidateGenerator.CreateEditor(_solution, DataSource.Outputs);
                Page = StackedDataSourceEditorPage.ConfigureNewSource;
                return;
            }

            // The entry with no generator is added immediately with RowCount, skipping the
            // configure page.
            DataSource.AddElement(null, RowCount);
            Page = StackedDataSourceEditorPage.Home;
        }

        /// <summary>
        /// Each addition starts with no choice and a RowCount of 1000.
        /// </summary>
        private void AddSource()
        {
            SelectedSource = null;
            RowCount = 1000;
            Page = StackedDataSourceEditorPage.ChooseNewSource;
        }

        /// <summary>
        /// The command's can-execute guarantees SelectedElement and its DataGenerator are non-null
        /// here.
        /// </summary>
        private void EditSource()
        {
            EditableGenerator = SelectedElement.DataGenerator;
            NewSourceEditor = EditableGenerator.CreateEditor(_solution, DataSource.Outputs);
            EditableGenerator.BeginEdit();
            Page = StackedDataSourceEditorPage.ConfigureNewSource;
        }

        private void RemoveSource()
        {
            DataSource.RemoveElement(SelectedElement);
            // Clearing the selection disables edit and remove through the SelectedElement setter.
            SelectedElement = null;
        }

        private const string PagePropertyName = "Page";
        private StackedDataSourceEditorPage _page;

        public StackedDataSourceEditorPage Page
        {
            get
            {
                return _page;
            }
            set
            {
                if (_page == value)
                {
                    return;
                }

                _page = value;
                RaisePropertyChanged(PagePropertyName);
            }
        }

        private const string RowCountPropertyName = "RowCount";
        private int _rowCount;

        public int RowCount
        {
            get
            {
                return _rowCount;
            }
            set
            {
                if (_rowCount == value)
                {
                    return;
                }

                _rowCount = value;
                RaisePropertyChanged(RowCountPropertyName);
            }
        }

        private const string SelectedElementPropertyName = "SelectedElement";
        private StackedDataSourceElement _selectedElement;

        public StackedDataSourceElement SelectedElement
        {
            get
            {
                return _selectedElement;
            }
            set
            {
                if (_selectedElement == value)
                {
                    return;
                }

                _selectedElement = value;
                RaisePropertyChanged(SelectedElementPropertyName);
                RemoveSourceCommand.RaiseCanExecuteChanged();
                EditSourceCommand.RaiseCanExecuteChanged();
            }
        }

        private const string NewSourceEditorPropertyName = "NewSourceEditor";
        private GeneratorEditor _newSourceEditor;

        public GeneratorEditor NewSourceEditor
        {
            get
            {
                return _newSourceEditor;
            }
            set
            {
                if (_newSourceEditor == value)
                {
                    return;
                }

                _newSourceEditor = value;
                RaisePropertyChanged(NewSourceEditorPropertyName);
            }
        }

        #region Constructor

        /// <summary>
        /// Throws ArgumentNullException for either argument, and makes the source's name unique
        /// within the solution. _page is set through the field, so no notification is raised during
        /// construction. The commands are created before any selection can change, since the
        /// selection setters call RaiseCanExecuteChanged.
        /// </summary>
        public StackedDataSourceEditorViewModel(IDataGenerationSolution solution,
            StackedDataSource dataSource)
        {
            if (solution == null)
            {
                throw new ArgumentNullException("solution");
            }

            if (dataSource == null)
            {
                throw new ArgumentNullException("dataSource");
            }

            _solution = solution;
            DataSource = dataSource;
            dataSource.EnsureUniqueName(solution);
            _page = StackedDataSourceEditorPage.Home;

            AddSourceCommand = new RelayCommand(AddSource);
            EditSourceCommand = new RelayCommand(EditSource, () => (SelectedElement != null) && (SelectedElement.DataGenerator != null));
            RemoveSourceCommand = new RelayCommand(RemoveSource, () => SelectedElement != null);
            NextCommand = new RelayCommand(Next, () => SelectedSource != null);

            // The empty id, this stacked source's own id and one further fixed id are never
            // offered as elements.
            var prohibitedSourceIds = new HashSet<Guid>
            {
                Guid.Empty,
                dataSource.Id, // Stacked data source
                new Guid("{0914D4DB-BAEE-4488-A1ED-BC30E7A1F337}"),
            };
            // Each remaining generator is wrapped with a row count of 1. The collection
            // initializer then appends the generator-less entry, so it is always last.
            AvailableDataGenerators = new List<StackedDataSourceElement>(DataGeneratorFactory.DataGenerators
                    .Where(x => !prohibitedSourceIds.Contains(x.Id))
                    .Select(x => new StackedDataSourceElement(x, 1))) { new StackedDataSourceElement(null, 1) };
        }

        #endregion
    }
}
