/*
 * Backs a dialog that builds filter expression text one clause at a time. The constructor fixes
 * the column list. Choosing a column rebuilds the operator list and sets which one of the text,
 * date-time and boolean inputs applies. The add command then appends a clause built from the
 * selected column, the operator and the matching input value, joined to earlier clauses with AND.
 * Missing selections are reported through the dialog provider, and nothing is added.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Filtering;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.UI.Dialog;

namespace GarbeNix.LegiTest.Core.Helper
{
    [SuppressMessage("ReSharper", "ClassWithVirtualMembersNeverInherited.Global", Justification = "ViewModel.")]
    internal class GridFilterEditorWindowViewModel : ViewModelBase
    {
        /// <summary>
        /// Used by Add to show an error when no column or no operator is selected.
        /// </summary>
        private readonly IExtendedDialogProvider _dialogProvider;

        private GridColumn _selectedColumn;
        private ComparisonOperatorModel _selectedOperator;
        private string _filterExpression;

        /// <summary>
        /// The three flags all start false; once a non-null column has been selected, exactly one
        /// of them is true.
        /// </summary>
        private bool _isTextComparison = false;
        private string _textComparisonValue = string.Empty;

        private bool _isDateTimeComparison = false;
        private DateTime _dateTimeComparisonValue = DateTime.Today;

        private bool _isBooleanComparison = false;
        private bool _booleanComparisonValue = false;

        public GridFilterEditorWindowViewModel(IGridColumnProvider columnProvider, ITestSuite owningSuite, string filterExpression, IExtendedDialogProvider dialogProvider)
        {
            if (columnProvider == null)
            {
                throw new ArgumentNullException("columnProvider");
            }

            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            _dialogProvider = dialogProvider;
            // A null expression is stored as empty so that Add can call TrimEnd on it.
            _filterExpression = filterExpression ?? string.Empty;
            // The column list is read once here; owningSuite is passed through without a null
            // check.
            Columns = new ObservableCollection<GridColumn>(columnProvider.GetColumns(owningSuite));
            // Stays empty until a column is selected.
            AvailableOperators = new ObservableCollection<ComparisonOperatorModel>();
            AddCommand = new RelayCommand(Add);
        }

        /// <summary>
        /// Example: with expression "[Id] = 5", a column Name whose type name resolves to string,
        /// operator LIKE and text O'B%, the result is "[Id] = 5 AND", a line break, then "[Name]
        /// LIKE 'O''B%'".
        /// </summary>
        private void Add()
        {
            // Both checks return early and leave the expression unchanged.
            if (_selectedColumn == null)
            {
                _dialogProvider.ShowError(
                    Strings.GridFilterEditorWindowViewModel_Add_No_column_selected,
                    Strings.GridFilterEditorWindowViewModel_Add_Select_a_column__operator_and_enter_a_comparison_value_before_adding_a_comparison);
                return;
            }

            if (_selectedOperator == null)
            {
                _dialogProvider.ShowError(
                    Strings.GridFilterEditorWindowViewModel_Add_No_operator_selected,
                    Strings.GridFilterEditorWindowViewModel_Add_Select_a_column__operator_and_enter_a_comparison_value_before_adding_a_comparison);
                return;
            }

            // Trailing whitespace is trimmed first so that the AND follows the last clause
            // directly.
            var filterClause = new System.Text.StringBuilder(FilterExpression.TrimEnd());

            // The first clause gets no AND prefix.
            if (filterClause.Length > 0)
            {
                filterClause.AppendLine(" AND");
            }

            filterClause.Append("[").Append(_selectedColumn.ColumnName).Append("] ");
            filterClause.Append(_selectedOperator.Symbol).Append(" ");

            if (IsBooleanComparison)
            {
                // Boolean values are written as 1 or 0 and are never quoted.
                filterClause.Append(BooleanComparisonValue ? "1" : "0");
            }
            else if (IsDateTimeComparison)
            {
                // Invariant culture keeps the slashes and colons fixed whatever the user's locale
                // is. TimeSpan columns also use this date-time branch.
                filterClause.Append("'").Append(DateTimeComparisonValue.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)).Append("'");
            }
            else
            {
                // If the type name does not resolve, Type.GetType returns null, so the value is
                // written without quotes.
                var columnType = Type.GetType(_selectedColumn.TypeName);
                var requiresQuotes = columnType == typeof(string)
                                     || columnType == typeof(Guid)
                                     || columnType == typeof(char);
                if (requiresQuotes)
                {
                    filterClause.Append("'");
                }

                // Single quotes are doubled even when no quotes surround the value.
                filterClause.Append(TextComparisonValue.Replace("'", "''"));

                if (requiresQuotes)
                {
                    filterClause.Append("'");
                }
            }

            // After a clause is added, the value inputs are reset, while the column and operator
            // stay selected.
            FilterExpression = filterClause.ToString();
            TextComparisonValue = string.Empty;
            BooleanComparisonValue = false;
            DateTimeComparisonValue = DateTime.Today;
        }

        public RelayCommand AddCommand { get; private set; }

        public ObservableCollection<GridColumn> Columns { get; private set; }

        public GridColumn SelectedColumn
        {
            get
            {
                return _selectedColumn;
            }

            set
            {
                if (_selectedColumn == value)
                {
                    return;
                }

                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);

                // The old symbol is kept so that, for example, '=' stays selected when switching
                // between two columns that both offer it.
                var currentlySelected = SelectedOperator == null ? null : SelectedOperator.Symbol;

                // The old operator object stays in SelectedOperator until it is replaced below.
                AvailableOperators.Clear();

                // With no column, the operator list stays empty, and the previous operator and
                // input flags are left as they were.
                if (_selectedColumn == null)
                {
                    return;
                }

                var columnType = Type.GetType(_selectedColumn.TypeName);
                // Only the comparison types from the value comparer that ComparisonOperatorModel
                // supports become operators.
                foreach (var supportedComparison in ValueComparerFactory
                    .GetValueComparisonTypes(columnType)
                    .Where(ComparisonOperatorModel.IsSupported))
                {
                    AvailableOperators.Add(new ComparisonOperatorModel(supportedComparison));
                }

                // LIKE and NOT LIKE are offered only for string columns, and they come after the
                // other operators.
                if (columnType == typeof(string))
                {
                    AvailableOperators.Add(new ComparisonOperatorModel("LIKE"));
                    AvailableOperators.Add(new ComparisonOperatorModel("NOT LIKE"));
                }

                SelectedOperator = AvailableOperators.FirstOrDefault(x => x.Symbol == currentlySelected);
                // Falls back to the first operator when the old symbol is not available. If the
                // list is empty, the selection becomes null.
                if (SelectedOperator == null && AvailableOperators.Count > 0)
                {
                    SelectedOperator = AvailableOperators[0];
                }

                IsBooleanComparison = columnType == typeof(bool);
                IsDateTimeComparison = columnType == typeof(DateTime) || columnType == typeof(TimeSpan);
                // Any type that is neither bool nor a date-time type, including an unresolved one,
                // uses the text input.
                IsTextComparison = !IsBooleanComparison && !IsDateTimeComparison;
            }
        }

        public ObservableCollection<ComparisonOperatorModel> AvailableOperators { get; private set; }

        public ComparisonOperatorModel SelectedOperator
        {
            get
            {
                return _selectedOperator;
            }

            set
            {
                if (_selectedOperator == value)
                {
                    return;
                }

                _selectedOperator = value;
                RaisePropertyChanged(() => SelectedOperator);
            }
        }

        public string FilterExpression
        {
            get
            {
                return _filterExpression;
            }

            set
            {
                // An unchanged value returns early, so bindings get no change notice for it; the
                // other setters below do the same.
                if (_filterExpression == value)
                {
                    return;
                }

                _filterExpression = value;
                RaisePropertyChanged(() => FilterExpression);
            }
        }

        public bool IsTextComparison
        {
            get
            {
                return _isTextComparison;
            }

            set
            {
                if (_isTextComparison == value)
                {
                    return;
                }

                _isTextComparison = value;
                RaisePropertyChanged(() => IsTextComparison);
            }
        }

        public string TextComparisonValue
        {
            get
            {
                return _textComparisonValue;
            }

            set
            {
                if (_textComparisonValue == value)
                {
                    return;
                }

                _textComparisonValue = value;
                RaisePropertyChanged(() => TextComparisonValue);
            }
        }

        public bool IsDateTimeComparison
        {
            get
            {
                return _isDateTimeComparison;
            }

            set
            {
                if (_isDateTimeComparison == value)
                {
                    return;
                }

                _isDateTimeComparison = value;
                RaisePropertyChanged(() => IsDateTimeComparison);
            }
        }

        public DateTime DateTimeComparisonValue
        {
            get
            {
                return _dateTimeComparisonValue;
            }

            set
            {
                if (_dateTimeComparisonValue == value)
                {
                    return;
                }

                _dateTimeComparisonValue = value;
                RaisePropertyChanged(() => DateTimeComparisonValue);
            }
        }

        public bool IsBooleanComparison
        {
            get
            {
                return _isBooleanComparison;
            }

            set
            {
                if (_isBooleanComparison == value)
                {
                    return;
                }

                _isBooleanComparison = value;
                RaisePropertyChanged(() => IsBooleanComparison);
            }
        }

        public bool BooleanComparisonValue
        {
            get
            {
                return _booleanComparisonValue;
            }

            set
            {
                if (_booleanComparisonValue == value)
                {
                    return;
                }

                _booleanComparisonValue = value;
                RaisePropertyChanged(() => BooleanComparisonValue);
            }
        }
    }
}
