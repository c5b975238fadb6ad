/*
 * Base WPF window for SSIS data flow component editors. Its protected helpers write the editor's
 * model of inputs, outputs, columns and custom properties back into the component's pipeline
 * metadata, and its public properties supply licence and help text to the UI. SaveInputs and
 * SaveOutputs find each metadata input or output by ID and pass the work to column and property
 * helpers. Those helpers match entries by lineage ID or name, update or create them, and then
 * delete metadata entries that the model no longer lists. Saving outputs also writes new lineage
 * IDs back into the model's columns. The licence properties combine ComponentLevel with the
 * Licensing trial and edition checks.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Documents;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.TaskFactory.Models;

using GarbeNix.TaskFactory;

namespace GarbeNix.TaskFactory.Components.UI.TFClasses
{
    public class BaseWindow : Window
    {
        /// <summary>
        /// Prefix for the help link; HelpLinkUrl appends HelpId to it.
        /// </summary>
        private const string BaseRedirectorUrlHelp =
            "http://www.help-redirect.example/pages/?src=taskfactory-help&id=";

        /// <summary>
        /// Prefix for the video help link; VideoLinkUrl appends HelpId to it.
        /// </summary>
        private const string BaseRedirectorUrlVideohelp =
            "http://www.help-redirect.example/pages/?src=taskfactory-videohelp&id=";

        /// <summary>
        /// Wraps each connection manager whose CreationName is non-null, in enumeration order.
        /// Managers with a null CreationName are skipped, and an empty collection gives an empty
        /// list.
        /// </summary>
        protected List<ConnectionManagerWrapper> BuildConnectionManagersCollection(Connections connections)
        {
            List<ConnectionManagerWrapper> connectionManagers = new List<ConnectionManagerWrapper>();
            ConnectionEnumerator connectionEnumerator = connections.GetEnumerator();
            while (connectionEnumerator.MoveNext())
            {
                ConnectionManager connectionManager = connectionEnumerator.Current;
                if (connectionManager.CreationName != null)
                {
                    connectionManagers.Add(new ConnectionManagerWrapper(connectionManager));
                }
            }

            return connectionManagers;
        }

        /// <summary>
        /// Binds a runtime connection slot, found by name or index, to the manager by setting both
        /// the extended interface and the ID. A null manager leaves the slot unchanged.
        /// </summary>
        protected void SaveConnectionManager(ConnectionManager manager, object nameOfRuntimeConnection,
            IDTSComponentMetaData100 metaData)
        {
            if (manager == null)
            {
                return;
            }

            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManager = DtsConvert.GetExtendedInterface(
                manager);
            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManagerID = manager.ID;
        }

        /// <summary>
        /// Each model output is matched to the metadata output with the same ID, and outputs with
        /// no match are skipped.
        /// </summary>
        protected void SaveOutputs(IDTSComponentMetaData100 metadata, ref IList<GarbeNix.TaskFactory.Models.Output> outputs)
        {
            foreach (GarbeNix.TaskFactory.Models.Output output in outputs)
            {
                IDTSOutput100 metaOutput = metadata.OutputCollection.OfType<IDTSOutput100>().FirstOrDefault(x => x.ID == output.ID);

                if (metaOutput != null)
                {
                    SaveCustomProperties(metaOutput.CustomPropertyCollection, output.Properties);

                    // A property can't be passed by ref, so the list is put in a local. It is the
                    // same list object, so the lineage IDs written by SaveOutputColumns land in
                    // the model's columns.
                    var columns = output.OutputColumns;
                    SaveOutputColumns(metaOutput.OutputColumnCollection, ref columns);
                }
            }
        }

        /// <summary>
        /// Order matters: custom properties, then virtual column usage types, then input columns.
        /// Setting a usage type is what creates or removes the input columns that SaveInputColumns
        /// then looks up by lineage ID.
        /// </summary>
        protected void SaveInputs(IDTSComponentMetaData100 metadata, IList<GarbeNix.TaskFactory.Models.Input> inputs)
        {
            foreach (GarbeNix.TaskFactory.Models.Input input in inputs)
            {
                var metaInput = metadata.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.ID == input.ID);

                if (metaInput != null)
                {
                    SaveCustomProperties(metaInput.CustomPropertyCollection, input.Properties);

                    SaveVirtualInputColumns(metadata, metaInput, metaInput.GetVirtualInput(), input.VirtualInput.VirtualInputColumns);

                    var columns = input.InputColumns;
                    SaveInputColumns(metaInput.InputColumnCollection, columns);
                }
            }
        }

        private void SaveVirtualInputColumns(IDTSComponentMetaData100 metadata, IDTSInput100 input, IDTSVirtualInput100 virtualInput, IList<GarbeNix.TaskFactory.Models.VirtualInputColumn> virtualColumns)
        {
            // The design-time component is created once and used for every column, so the
            // component's own SetUsageType logic runs instead of the input column collection being
            // edited directly.
            var designTimeComponent = metadata.Instantiate();
            foreach (var vColumn in virtualColumns)
            {
                // Get the corresponding VirtualInputColumn
                var dtsVirtualColumn =
                    virtualInput.VirtualInputColumnCollection.OfType<IDTSVirtualInputColumn100>()
                                    .FirstOrDefault(x => x.LineageID == vColumn.LineageID);

                designTimeComponent.SetUsageType(input.ID, virtualInput, dtsVirtualColumn.LineageID,
                    vColumn.UsageType);
            }
        }

        /// <summary>
        /// Input columns that are not in the metadata are skipped, because they appear only through
        /// SetUsageType. Matched columns get their external metadata column ID and their custom
        /// properties.
        /// </summary>
        private void SaveInputColumns(IDTSInputColumnCollection100 inputColumnCollection,
            IList<GarbeNix.TaskFactory.Models.InputColumn> inputColumns)
        {
            foreach (var column in inputColumns)
            {
                var metaColumn =
                    inputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.LineageID == column.LineageID);

                if (metaColumn != null)
                {
                    metaColumn.ExternalMetadataColumnID = column.ExternalMetadataColumnID;
                    SaveCustomProperties(metaColumn.CustomPropertyCollection, column.Properties);
                }
            }
        }

        /// <summary>
        /// Makes the metadata output columns mirror the model list. Example: the model has lineage
        /// 10 and a new column "A" with lineage 0, and the metadata has 10 and 12 named "A". Column
        /// 10 is updated. For "A" no lineage matches, so column 12 is removed by name and a new
        /// column is created, say with lineage 15, which the model then takes. The removal pass
        /// finds nothing left over.
        /// </summary>
        protected void SaveOutputColumns(IDTSOutputColumnCollection100 outputColumnCollection, ref IList<GarbeNix.TaskFactory.Models.OutputColumn> outputColumns)
        {
            foreach (var column in outputColumns)
            {
                var metaColumn =
                    outputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.LineageID == column.LineageID);

                if (metaColumn == null)
                {
                    var colWithMatchingName =
                        outputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.Name == column.Name);

                    // Removing a same-named column first avoids two metadata columns with one name
                    // once the new column is named.
                    if (colWithMatchingName != null)
                        outputColumnCollection.RemoveObjectByID(colWithMatchingName.ID);

                    metaColumn = outputColumnCollection.New();
                }

                // Written back so that the removal pass below keeps this column. Without it, a
                // newly created column would be deleted at once because the model still held its
                // old lineage ID.
                column.LineageID = metaColumn.LineageID;

                metaColumn.Name = column.Name;

                try
                {
                    metaColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);
                }
                catch (COMException ex)
                {
                    // Only the COM message is carried over, inside a plain Exception that names
                    // the column.
                    throw new Exception(string.Format("Could not save column '{0}' while setting the column properties. This usually occurs when an invalid codepage, precision, length or scale is set. \r\n\r\n Original error was '{1}'", column.Name, ex.Message));
                }
                
                SaveCustomProperties(metaColumn.CustomPropertyCollection, column.Properties);
            }

            // remove deleted columns
            var idsToRemove = new List<int>();
            foreach (IDTSOutputColumn100 column in outputColumnCollection)
            {
                if (outputColumns.FirstOrDefault(x => x.LineageID == column.LineageID) == null)
                {
                    idsToRemove.Add(column.ID);
                }
            }

            foreach (var id in idsToRemove)
                outputColumnCollection.RemoveObjectByID(id);
        }

        /// <summary>
        /// Syncs custom properties by name. Existing properties get the new value, missing ones are
        /// created, and metadata properties whose name the model lacks are removed. A null list
        /// throws, and an empty list removes every property.
        /// </summary>
        protected void SaveCustomProperties(IDTSCustomPropertyCollection100 metaProperties, IEnumerable<CustomProperty> properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            foreach (GarbeNix.TaskFactory.Models.CustomProperty property in properties)
            {
                var metaProperty = metaProperties.OfType<IDTSCustomProperty100>().FirstOrDefault(x => x.Name == property.Name);

                if (metaProperty == null)
                {
                    metaProperty = metaProperties.New();

                    metaProperty.Name = property.Name;
                    // ContainsID is set only when the property is created; an existing property
                    // keeps its current flag.
                    metaProperty.ContainsID = property.ContainsID;                        
                }

                metaProperty.Value = property.Value;
            }

            // remove deleted properties
            var idsToRemove = new List<int>();
            foreach (IDTSCustomProperty100 dtsProperty in metaProperties)
            {
                if (!properties.Any(x => x.Name == dtsProperty.Name))
                {
                    idsToRemove.Add(dtsProperty.ID);
                }
            }

            foreach (var id in idsToRemove)
                metaProperties.RemoveObjectByID(id);
        }

        public BaseWindow()
        {
            // A theme is set only when none is applied yet, so a theme already chosen is kept.
            if (Telerik.Windows.Controls.StyleManager.ApplicationTheme == null)
            {
                Telerik.Windows.Controls.StyleManager.ApplicationTheme = new Telerik.Windows.Controls.Office_BlackTheme();
            }

            HelpId = string.Empty;
            ComponentLevel = ComponentLevelEnum.Standard;

            // Appends the executing assembly's file version to the current title.
            Title = this.Title + " - " + FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
        }

        /// <summary>
        /// Identifier appended to both link prefixes; empty until set.
        /// </summary>
        protected string HelpId { get; set; }

        /// <summary>
        /// Is this a Standard or Professional level
        /// </summary>
        public ComponentLevelEnum ComponentLevel { get; protected set; }

        /// <summary>
        /// Trial or unregistered installs get a developer-mode label chosen by level. Otherwise a
        /// Professional component shows developer mode when the edition name contains "Standard",
        /// and every other level falls through to the plain Standard label. Example: a registered
        /// Standard licence with a Professional component gives "Professional Edition Task" with
        /// the developer-mode suffix.
        /// </summary>
        public string LicenseEditionText
        {
            get
            {
                if (Licensing.IsTrialOrNotRegistered())
                {
                    if (this.ComponentLevel == ComponentLevelEnum.Free)
                    {
                        return "Community Edition Task";
                    }
                    else if (this.ComponentLevel == ComponentLevelEnum.Professional)
                    {
                        return "Professional Edition Task (Developer Mode – BIDS Only)";
                    }
                    else
                    {
                        return "Standard Edition Task (Developer Mode – BIDS Only)";
                    }
                }
                if (this.ComponentLevel == ComponentLevelEnum.Professional)
                {
                    string edition = "Professional Edition Task";
                    if (Licensing.GetEditionName().Contains("Standard"))
                        edition += " (Developer Mode – BIDS Only)";

                    return edition;
                }

                return "Standard Edition Task";
            }
        }

        public bool ShouldShowExplainLink
        {
            get
            {
                // True only for trial or unregistered installs, and never for Free components.
                return Licensing.IsTrialOrNotRegistered() && this.ComponentLevel != ComponentLevelEnum.Free;
            }
        }

        public bool ShouldShowUpgradeLink
        {
            get
            {
                // True for any trial or unregistered install, and for a registered Standard
                // edition viewing a Professional component.
                if (Licensing.IsTrialOrNotRegistered())
                    return true;
                if (this.ComponentLevel == ComponentLevelEnum.Professional && Licensing.GetEditionName().Contains("Standard"))
                    return true;
               
                return false;
            }
        }

        public string UpgradeLinkText
        {
            get
            {
                // Uses the same two tests as ShouldShowUpgradeLink in the same order, so the text
                // is empty exactly when that property is false.
                string editionName = string.Empty;

                if (Licensing.IsTrialOrNotRegistered())
                    editionName = "Upgrade To Standard Version";
                else if (this.ComponentLevel == ComponentLevelEnum.Professional && Licensing.GetEditionName().Contains("Standard"))
                    editionName = "Upgrade To Professional Edition";


                return editionName;
            }
        }

        public string VideoLinkUrl
        {
            get
            {
                // Built on each read from the current HelpId, so setting HelpId later changes the
                // link.
                return BaseRedirectorUrlVideohelp + this.HelpId;
            }
        }

        public string HelpLinkUrl
        {
            get
            {
                return BaseRedirectorUrlHelp + this.HelpId;
            }
        }

        /// <summary>
        /// Has an event handler signature so it can be wired to a control. Setting DialogResult to
        /// true lets a ShowDialog caller see success; WPF accepts this only for a window shown with
        /// ShowDialog.
        /// </summary>
        protected void Close(object sender, EventArgs e)
        {
            this.DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Indicates what type of Task Factory component this is
        /// </summary>
        public enum ComponentLevelEnum
        {
            Standard = 0,
            Free = 1,
            Professional = 2
        }
    }
}
