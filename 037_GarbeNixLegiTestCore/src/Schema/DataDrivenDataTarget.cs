/*
 * Holds the settings a test uses to pull sample data from a grid data provider: the provider's id,
 * a query, an action, the resulting columns and a one-row sample grid. SetColumnData derives the
 * columns and the sample from a fetched grid. When no sample is held, ApplySampleValues first
 * fetches one through the owning test's suite assets, then hands a dictionary of column names and
 * values to a parameter provider. ToXElement and FromXElement round-trip the settings, the columns
 * and a Base64 copy of the sample. RequiresUpdate reads true only while the target is enabled.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.HostIntegration;

namespace GarbeNix.LegiTest.Core.Schema
{
    public class DataDrivenDataTarget : ViewModelBase, IDataDrivenDataTarget, GarbeNix.Common.Serialization.IXElementSerializable
    {
        #region Constants
        internal const string TypeElementName = nameof(GarbeNix.LegiTest.Core.Schema.DataDrivenDataTarget);
        internal const string ColumnsElementName = "Columns";
        internal const string GridDataProviderAttributeName = "gridDataProvider";
        internal const string GridAttributeName = "grid";
        internal const string IsEnabledAttributeName = "isEnabled";
        internal const string ActionElementName = nameof(Action);
        internal const string QueryElementName = nameof(Query);
        #endregion

        #region Private members
        Guid _gridDataProviderId;    
        ITestStepAction _action;
        string _query;
        bool _isEnabled;
        /// <summary>
        /// Raw flag only; the public getter combines it with IsEnabled, so a leftover true stays
        /// hidden while the target is disabled.
        /// </summary>
        bool _requiresUpdate;
        IGrid _sampleGrid;

        /// <summary>
        /// SetColumnData replaces this list, but FromXElement clears and refills it in place, and
        /// Columns hands out this same object.
        /// </summary>
        List<GridColumn> _columns = new List<GridColumn>();
        readonly ITest _owningTest;
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDrivenDataTarget"/> class.
        /// </summary>
        /// <param name="owningTest">The owning test.</param>
        public DataDrivenDataTarget(ITest owningTest)
        {
            if (owningTest == null)
                throw new ArgumentNullException(nameof(owningTest));

            _owningTest = owningTest;
        }

        #region Public properties

        public Guid GridDataProviderId
        {
            get { return _gridDataProviderId; }
            set
            {
                // The equality guard keeps repeated assignments from raising change notifications.
                if (_gridDataProviderId == value)
                    return;

                _gridDataProviderId = value;
                RaisePropertyChanged(nameof(GridDataProviderId));
            }
        }

        public ITestStepAction Action
        {
            get { return _action; }
            set
            {
                if (_action == value)
                    return;

                _action = value;
                RaisePropertyChanged(ActionElementName);
            }
        }

        public string Query
        {
            get { return _query; }
            set
            {
                if (_query == value)
                    return;

                _query = value;
                RaisePropertyChanged(QueryElementName);
            }
        }

        public bool IsEnabled
        {
            get { return _isEnabled; }
            set
            {
                if (_isEnabled == value)
                    return;

                _isEnabled = value;
                // Enabling sets the raw update flag and disabling clears it. The setter raises its
                // own notification only when the raw flag changes. The getter's result also
                // depends on IsEnabled, so the notification is raised again below.
                RequiresUpdate = IsEnabled;
                RaisePropertyChanged(nameof(IsEnabled));
                RaisePropertyChanged(nameof(RequiresUpdate));
            }
        }

        public bool RequiresUpdate
        {
            // For example, a raw flag of true with IsEnabled false reads as false.
            get { return _requiresUpdate && IsEnabled; }
            set
            {
                if (_requiresUpdate == value)
                    return;

                _requiresUpdate = value;
                RaisePropertyChanged(nameof(RequiresUpdate));
            }
        }

        public IEnumerable<GridColumn> Columns
        {
            get { return _columns; }
        }

        public void SetColumnData(IGrid sampleGrid)
        {
            if (sampleGrid == null)
            {
                _columns = new List<GridColumn>();
                _sampleGrid = null;
            }
            else
            {
                // Only the first row is kept: Take(1) yields at most one row, and that row seeds a
                // compatible grid.
                _sampleGrid = sampleGrid.CreateCompatibleGrid(sampleGrid.Take(1).ToList());
                // Builds one column per type handler and stores the column type as its ToString
                // name, which ConvertColumns later resolves back with Type.GetType.
                _columns = sampleGrid.TypeHandlers.Select(x => new GridColumn(x.ColumnIndex, x.ColumnName, x.ColumnType.ToString())).ToList();
            }

            // An empty column set, from a null grid or a grid without handlers, marks the target
            // as needing an update; any columns clear the flag.
            RequiresUpdate = !_columns.Any();
        }

        public ITest OwningTest
        {
            get { return _owningTest; }
        }
        #endregion

        /// <summary>
        /// Injects the values from the sample grid into the parameter provider,
        /// loading the sample grid through the query first when it is missing.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Composed exceptions unknown.")]
        public void ApplySampleValues(IParameterProvider parameterProvider)
        {
            // Does nothing when the target is disabled or no provider is given.
            if (!IsEnabled || parameterProvider == null)
                return;

            // Fetches only when no sample is held, so a sample from FromXElement or from an
            // earlier fetch is reused.
            if (_sampleGrid == null)
            {
                // Any exception during lookup or execution is swallowed. The columns and sample
                // stay as they were, and the values below are built from them.
                try
                {

                    // Searches the effective suite's assets for one whose UniqueId matches
                    // GridDataProviderId. A missing asset, or one that is not an
                    // IGridDataProvider, yields null here.
                    var sampleDataProvider =
                        OwningTest?.EffectiveOwningSuite()
                            ?.GetAllAssets()
                            .FirstOrDefault(x => x.UniqueId == GridDataProviderId) as IGridDataProvider;

                    // A null provider skips execution, so a null grid reaches SetColumnData, which
                    // clears the columns and the sample.
                    var grid = sampleDataProvider?.Execute(Query, Action, 0, false);
                    SetColumnData(grid);
                }
                catch { }
            }

            // Without a sample grid, each value falls back to its type's default.
            parameterProvider.SetResourcesSource(ConvertColumns(_columns, _sampleGrid));
        }

        /// <summary>
        /// This method takes existing columns and converts them to a Dictionary of column names and the
        /// value taken from the first row of the supplied sample grid, or the type's default value
        /// </summary>
        /// <param name="columns">The columns.</param>
        /// <param name="sampleGrid">The sample grid.</param>
        /// <exception cref="ArgumentNullException">columns</exception>
        private static IDictionary<string, object> ConvertColumns(IEnumerable<GridColumn> columns, IGrid sampleGrid)
        {
            if (columns == null)
                throw new ArgumentNullException(nameof(columns));

            var hash = new Dictionary<string, object>();
            // Copies the columns into an array so they can be indexed by position.
            var cols = columns as GridColumn[] ?? columns.ToArray();
            var row = sampleGrid?.FirstOrDefault();
            for (var i = 0; i < cols.Length; i++)
            {
                // A type name that Type.GetType cannot resolve skips its column. The index still
                // advances, so later columns stay aligned with the row's cells.
                var t = Type.GetType(cols[i].TypeName);
                if (t == null) continue;

                // With columns Id (System.Int32) and Name (System.String) and no row, the result
                // is Id=0 and Name=null; with row [5, "a"] it is Id=5 and Name="a". A duplicate
                // column name keeps the later value.
                var val = row != null ? row[i] : GetDefault(t);
                hash[cols[i].ColumnName] = Convert.ChangeType(val, t, CultureInfo.CurrentCulture);
            }

            return hash;
        }

        public static object GetDefault(Type type)
        {
            if (type == null)
                throw new ArgumentNullException(nameof(type));

            // Reference types default to null; value types are created with their parameterless
            // constructor, for example 0 for Int32.
            if (!type.IsValueType) return null;
            return Activator.CreateInstance(type);
        }

        #region External Definition Handling (IXElementSerializable)
        /// <summary>
        /// Converts the native object data to one or more XElements for flat-file serialization.
        /// </summary>
        public XElement ToXElement()
        {
            // The provider id, the enabled flag and the columns are always written; the action,
            // query and sample are added only when present.
            var me = new XElement(TypeElementName,
                _gridDataProviderId.ToXAttribute(GridDataProviderAttributeName),
                _isEnabled.ToXAttribute(IsEnabledAttributeName),
                Columns.ToXElement(ColumnsElementName));
            if(Action != null)
                me.Add(Action.ToXElement(ActionElementName));
            if(!String.IsNullOrWhiteSpace(Query))
                me.Add(new XElement(QueryElementName, Query));

            if (_sampleGrid != null)
            {
                // The serialized sample grid is Base64-encoded so the binary data fits in an XML
                // attribute.
                var str = Convert.ToBase64String(SerializationHandler.Serialize(_sampleGrid));
                me.Add(str.ToXAttribute(GridAttributeName));
            }

            return me;
        }

        /// <summary>
        /// Sets the native object's data from a flat-file serialized form.
        /// </summary>
        /// <param name="element">The element.</param>
        public void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException(nameof(element));

            // Clearing in place means any caller that is holding the Columns list sees the
            // reloaded contents.
            _columns.Clear();
            element.DeserializeChildElements(ColumnsElementName, _columns);

            // The action is the first child inside the Action element. The factory chooses its
            // type from that element, and the created action then reads its own data from it.
            var actionElement = element.Elements().FirstOrDefault(x => x.Name.LocalName == ActionElementName)?.Elements().FirstOrDefault();
            if (actionElement != null)
            {
                Action = InstantiableComponentFactory.CreateTestStepFor(actionElement);
                Action?.FromXElement(actionElement);
            }

            var queryElement = element.Elements().FirstOrDefault(x => x.Name.LocalName == QueryElementName);
            if (queryElement != null)
                Query = queryElement.Value;

			element.ParseChildAttribute(GridDataProviderAttributeName, XAttributeParsers.Guid(x => GridDataProviderId = x));
			// Setting IsEnabled through the property also changes RequiresUpdate, but that value
			// is overwritten at the end of this method.
			element.ParseChildAttribute(IsEnabledAttributeName, XAttributeParsers.Boolean(x => IsEnabled = x));

            var gridValue = element.GetChildAttributeValue(GridAttributeName);
            // A missing attribute leaves any existing sample untouched. Bad Base64 or undecodable
            // data clears the sample, and other exceptions propagate.
            if (gridValue != null)
            {
                try
                {
                    var val = Convert.FromBase64String(gridValue);
                    _sampleGrid = SerializationHandler.Deserialize(val, typeof(Grid)) as IGrid;
                }
                catch (FormatException)
                {
                    _sampleGrid = null;
                }
                catch (InvalidDataException)
                {
                    _sampleGrid = null;
                }
            }

            // The update state is decided by whether any columns were loaded, regardless of the
            // sample grid.
            RequiresUpdate = !_columns.Any();
        }
        #endregion
    }
}
