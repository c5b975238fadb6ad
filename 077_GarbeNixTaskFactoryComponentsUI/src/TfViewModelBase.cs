/*
 * Provides shared helpers for SSIS component editor view models. It builds bindable connection
 * manager lists that begin with placeholder entries. It opens the designer's new-connection dialog
 * through the IDtsConnectionService taken from ServiceProvider and can bind a chosen manager to a
 * component's runtime connection. It reads custom properties, adding a default when a property is
 * missing, and turns enum values into display items. To validate columns, ValidateOutputColumns
 * passes each column to ValidateForDatatype, which checks the column against per-type rules and
 * against the three type arrays held in fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using GalaSoft.MvvmLight;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Models;
using GarbeNix.TaskFactory;
using mdw = Microsoft.SqlServer.Dts.Runtime;
using mdp = Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using wr = Microsoft.SqlServer.Dts.Runtime.Wrapper;
using m = Microsoft.SqlServer.Dts.Runtime;
using w = System.Windows;
using ven = Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.UI
{
    /// <summary>
    /// Derived classes must assign ServiceProvider before calling CreateConnectionManager, which
    /// uses it without a null check.
    /// </summary>
    public class TfViewModelBase : ViewModelBase
    {
        protected IServiceProvider ServiceProvider { get; set; }

        /// <summary>
        /// Types allowed a nonzero precision; any other type with Precision != 0 gets a
        /// must-be-zero message at the end of ValidateForDatatype.
        /// </summary>
        private wr.DataType[] _canHavePrecision = new[] { wr.DataType.DT_DECIMAL, wr.DataType.DT_NUMERIC };
        /// <summary>
        /// Types allowed a nonzero length; used the same way for Length.
        /// </summary>
        private wr.DataType[] _canHaveLength = new[] { wr.DataType.DT_STR, wr.DataType.DT_WSTR, wr.DataType.DT_BYTES };
        /// <summary>
        /// Types allowed a nonzero scale; used the same way for Scale.
        /// </summary>
        private wr.DataType[] _canHaveScale = new[] { wr.DataType.DT_NUMERIC, wr.DataType.DT_DECIMAL, wr.DataType.DT_DBTIMESTAMPOFFSET, wr.DataType.DT_DBTIMESTAMP2, wr.DataType.DT_DBTIME2 };

        #region Accessor functions

        /// <summary>
        /// Creates one display item per value of enumType, using the text of the field's first
        /// DescriptionAttribute or else the member name. Each value is compared with itemsToExclude
        /// after Convert.ToInt32, so exclusions are given as integers. A null array excludes
        /// nothing.
        /// </summary>
        protected List<ListItem> GetListOfItemsFromEnum(Type enumType, int[] itemsToExclude = null)
        {
            var items = new List<ListItem>();

            var names = Enum.GetValues(enumType);

            foreach (var o in names)
            {
                if (itemsToExclude == null || !itemsToExclude.Contains(Convert.ToInt32(o)))
                {
                    var attributes = (DescriptionAttribute[])o.GetType().GetField(o.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
                    var text = string.Empty;

                    if (attributes.Length > 0)
                    {
                        text = attributes[0].Description;
                    }
                    else
                    {
                        text = Enum.GetName(enumType, o);
                    }

                    items.Add(new ListItem
                    {
                        Value = o,
                        Text = text
                    });
                }
            }

            return items;
        }

        /// <summary>
        /// Returns the value of the first property named propertyName. If there is none, it appends
        /// a new property holding defaultObjectValue to the list and returns that value, so later
        /// calls find it. The cast throws InvalidCastException when the stored value is not a T.
        /// </summary>
        protected T GetValueFromProperties<T>(IList<CustomProperty> properties, string propertyName, T defaultObjectValue)
        {
            CustomProperty property = properties.FirstOrDefault(x => x.Name == propertyName);

            if (property != null)
            {
                return (T)property.Value;
            }

            property = new CustomProperty
            {
                Name = propertyName,
                Value = defaultObjectValue
            };


            properties.Add(property);

            return (T)property.Value;
        }
        #endregion

        /// <summary>
        /// Text of the second placeholder entry in the single-type connection lists.
        /// </summary>
        protected const string CreateNewConnectionManager = "<Create New Connection...>";

        #region Helper functions

        /// <summary>
        /// The result starts with two placeholders, followed by every wrapper whose CreationName
        /// contains connectionType as a substring, in input order. Wrappers with a null
        /// CreationName are skipped.
        /// </summary>
        protected ObservableCollection<ConnectionManagerWrapper> BuildConnectionManagersCollection(
            IEnumerable<ConnectionManagerWrapper> connections,
            string connectionType)
        {
            var connectionWrappers = new ObservableCollection<ConnectionManagerWrapper>();

            connectionWrappers.Add(new ConnectionManagerWrapper("<Select Connection Manager>", string.Empty));
            connectionWrappers.Add(new ConnectionManagerWrapper(CreateNewConnectionManager, string.Empty));

            foreach (var connectionManager in connections)
            {
                if (connectionManager.CreationName != null
                    && connectionManager.CreationName.Contains(connectionType))
                {
                    connectionWrappers.Add(connectionManager);
                }
            }

            return connectionWrappers;
        }

        /// <summary>
        /// Placeholders after the select entry come from newConnections, and each manager is tested
        /// against every entry of connectionTypes. A manager is added once per matching entry, so
        /// with types {"A","AB"} a CreationName of "AB" appears twice.
        /// </summary>
        protected ObservableCollection<ConnectionManagerWrapper> BuildConnectionManagersCollection(
            IEnumerable<ConnectionManagerWrapper> connections,
            string[] connectionTypes,
            string[] newConnections)
        {
            var connectionWrappers = new ObservableCollection<ConnectionManagerWrapper>();

            connectionWrappers.Add(new ConnectionManagerWrapper("<Select Connection Manager>", string.Empty));

            foreach (var newConnection in newConnections)
            {
                connectionWrappers.Add(new ConnectionManagerWrapper(newConnection, string.Empty));
            }

            foreach (var manager in connections)
            {
                if (manager.CreationName != null)
                {
                    foreach (var type in connectionTypes)
                    {
                        if (manager.CreationName.Contains(type))
                        {
                            connectionWrappers.Add(manager);
                        }
                    }
                }
            }

            return connectionWrappers;
        }
        /// <summary>
        /// Wraps the first connection manager returned by the designer's create-connection dialog.
        /// Returns null when the service is unavailable or no manager comes back. Any exception is
        /// rethrown as a plain Exception that carries only the original message.
        /// </summary>
        protected ConnectionManagerWrapper CreateConnectionManager(string connectionType)
        {
            try
            {
                var dtsUIService = ServiceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                if (dtsUIService != null)
                {
                    ArrayList managers = dtsUIService.CreateConnection(connectionType);

                    if (managers != null
                        && managers.Count > 0)
                    {
                        var connManager = managers[0] as ConnectionManager;

                        return new ConnectionManagerWrapper(connManager);
                    }

                    return null;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Could not create connection manager. Error was '{0}'", ex.Message));
            }

            return null;
        }

        /// <summary>
        /// Gives the same result shape as the first overload, but reads a runtime Connections
        /// collection and wraps each matching ConnectionManager in a new ConnectionManagerWrapper.
        /// </summary>
        protected ObservableCollection<ConnectionManagerWrapper> BuildConnectionManagersCollection(
          Connections connections,
          string connectionType)
        {
            var connectionWrappers = new ObservableCollection<ConnectionManagerWrapper>
                                         {
                                             new ConnectionManagerWrapper("<Select Connection Manager>", string.Empty),
                                             new ConnectionManagerWrapper(CreateNewConnectionManager, string.Empty)
                                         };

            var enumerator = connections.GetEnumerator();

            while (enumerator.MoveNext())
            {
                var connectionManager = enumerator.Current;

                if (connectionManager.CreationName != null
                    && connectionManager.CreationName.Contains(connectionType))
                {
                    connectionWrappers.Add(new ConnectionManagerWrapper(connectionManager));
                }
            }

            return connectionWrappers;
        }
        #endregion

        /// <summary>
        /// Points the runtime connection found by nameOfRuntimeConnection at manager, storing both
        /// the extended interface and the manager's ID. A null manager leaves that connection
        /// unchanged.
        /// </summary>
        protected void SaveConnectionManager(ConnectionManager manager, object nameOfRuntimeConnection,
                                                          mdp.IDTSComponentMetaData100 metaData)
        {
            if (manager == null)
            {
                return;
            }

            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManager = DtsConvert.GetExtendedInterface(manager);
            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManagerID = manager.ID;

        }
        #region Validation code

        /// <summary>
        /// Returns the integer values of the DT_BYREF_* types plus the values 0 and 1, in the int
        /// form that the itemsToExclude parameter of GetListOfItemsFromEnum takes.
        /// </summary>
        protected int[] GetDataTypesToExclude()
        {
            return new[]
                           {
                               (int)wr.DataType.DT_BYREF_BOOL, (int)wr.DataType.DT_BYREF_CY, (int)wr.DataType.DT_BYREF_DATE,
                               (int)wr.DataType.DT_BYREF_DBDATE, (int)wr.DataType.DT_BYREF_DBTIME,
                               (int)wr.DataType.DT_BYREF_DBTIME2, (int)wr.DataType.DT_BYREF_DBTIMESTAMP,
                               (int)wr.DataType.DT_BYREF_DBTIMESTAMP2, (int)wr.DataType.DT_BYREF_DBTIMESTAMPOFFSET,
                               (int)wr.DataType.DT_BYREF_DECIMAL, (int)wr.DataType.DT_BYREF_FILETIME,
                               (int)wr.DataType.DT_BYREF_GUID, (int)wr.DataType.DT_BYREF_I1, (int)wr.DataType.DT_BYREF_I2,
                               (int)wr.DataType.DT_BYREF_I4, (int)wr.DataType.DT_BYREF_I8, (int)wr.DataType.DT_BYREF_NUMERIC,
                               (int)wr.DataType.DT_BYREF_R4, (int)wr.DataType.DT_BYREF_R8, (int)wr.DataType.DT_BYREF_UI1,
                               (int)wr.DataType.DT_BYREF_UI2, (int)wr.DataType.DT_BYREF_UI4, (int)wr.DataType.DT_BYREF_UI8,
                               0, 1
                           };
        }

        /// <summary>
        /// Joins the ValidateForDatatype messages of all columns, so an empty result means every
        /// column passed. The first column with a null or empty name stops the loop and returns
        /// only that message, dropping any messages already gathered for earlier columns.
        /// </summary>
        protected string ValidateOutputColumns(IEnumerable<IOutputColumn> columns)
        {
            var errorText = string.Empty;

            foreach (var exprCol in columns)
            {
                if (string.IsNullOrEmpty(exprCol.Name))
                {
                    return "Column names cannot be empty.\n";
                }

                errorText += ValidateForDatatype(exprCol);
            }

            return errorText;
        }

        /// <summary>
        /// Runs each rule group on its own and appends a message for each failure, so one column
        /// can collect several. Example: a DT_WSTR column with Length 5000 and CodePage 1252 gets
        /// the 1 to 4000 length message plus the must-be-zero message from the general code page
        /// rule.
        /// </summary>
        protected string ValidateForDatatype(IOutputColumn exprCol)
        {
            string output = string.Empty;

            if (exprCol.DataType == wr.DataType.DT_DBTIME2 || exprCol.DataType == wr.DataType.DT_DBTIMESTAMP2 || exprCol.DataType == wr.DataType.DT_DBTIMESTAMPOFFSET)
            {
                // For these three time types the scale, which is the number of fractional-second
                // digits, must lie between 0 and 7.
                if (exprCol.Scale < 0 || exprCol.Scale > 7)
                {
                    output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a scale between 0 and 7.\n", exprCol.Name);
                }

            }

            if (exprCol.DataType == wr.DataType.DT_NUMERIC || exprCol.DataType == wr.DataType.DT_DECIMAL)
            {
                if (exprCol.DataType == wr.DataType.DT_NUMERIC)
                {
                    // For DT_NUMERIC the scale is compared only once the precision is valid:
                    // precision 10 with scale 12 fails, while precision 0 reports only the
                    // precision message.
                    if (exprCol.Precision <= 0 || exprCol.Precision > 38)
                    {
                        output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a precision between 1 and 38.\n", exprCol.Name);
                    }
                    else if (exprCol.Scale > exprCol.Precision)
                    {
                        output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a scale between 0 and " + exprCol.Precision + " because the precision is set to " + exprCol.Precision, exprCol.Name);
                    }
                }
                else if (exprCol.DataType == wr.DataType.DT_DECIMAL)
                {
                    // For DT_DECIMAL only the scale is bounded here. The precision rule at the end
                    // accepts any decimal precision because DT_DECIMAL is in _canHavePrecision.
                    if (exprCol.Scale < 0 || exprCol.Scale > 28)
                    {
                        output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a scale between 1 and 28.\n", exprCol.Name);
                    }
                }
            }

            if (exprCol.DataType == wr.DataType.DT_STR || exprCol.DataType == wr.DataType.DT_WSTR || exprCol.DataType == wr.DataType.DT_BYTES)
            {

                // This else-if chain reports at most one problem. A DT_STR code page is checked
                // only once its length is within 1 to 8000, so Length 0 with CodePage 0 reports
                // just the length.
                if ((exprCol.DataType == wr.DataType.DT_STR || exprCol.DataType == wr.DataType.DT_BYTES)
                    && (exprCol.Length <= 0 || exprCol.Length > 8000))
                {
                    output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a length between 1 and 8000.\n", exprCol.Name);
                }
                else if (exprCol.DataType == wr.DataType.DT_WSTR
                    && (exprCol.Length <= 0 || exprCol.Length > 4000))
                {
                    output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a length between 1 and 4000.\n", exprCol.Name);
                }
                else if (exprCol.DataType == wr.DataType.DT_STR && exprCol.CodePage <= 0)
                {
                    output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a code page greater than zero. The default is 1252.\n", exprCol.Name);
                }
            }

            // DT_TEXT requires a positive code page.
            if (exprCol.CodePage <= 0 && exprCol.DataType == wr.DataType.DT_TEXT)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' must have a code page greater than zero. The default is 1252.\n", exprCol.Name);
            }

            // A DT_NTEXT column with a positive code page also fails the general rule below, so it
            // gets the must-be-zero message twice.
            if (exprCol.CodePage > 0 && exprCol.DataType == wr.DataType.DT_NTEXT)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid code page. Must be zero.\n", exprCol.Name);

            }

            // Only DT_STR and DT_TEXT may carry a code page; every other type must have 0.
            if (exprCol.CodePage != 0 && exprCol.DataType != wr.DataType.DT_STR && exprCol.DataType != wr.DataType.DT_TEXT)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid code page. Must be zero.\n", exprCol.Name);
            }

            // The last three rules reject a nonzero length, precision or scale on any type outside
            // the matching field array.
            if (!_canHaveLength.Contains(exprCol.DataType)
                    && exprCol.Length != 0)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid length. Must be zero.\n", exprCol.Name);
            }

            if (!_canHavePrecision.Contains(exprCol.DataType)
                && exprCol.Precision != 0)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid precision. Must be zero.\n", exprCol.Name);
            }

            if (!_canHaveScale.Contains(exprCol.DataType)
                && exprCol.Scale != 0)
            {
                output += string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid scale. Must be zero.\n", exprCol.Name);
            }

            return output;
        }
        #endregion
    }
}
