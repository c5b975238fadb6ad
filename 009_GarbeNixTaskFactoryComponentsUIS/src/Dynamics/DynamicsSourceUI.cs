using System;
using System.Windows.Forms;
using Microsoft.DataTransformationServices.Design;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Pipeline.Design;
namespace GarbeNix.TaskFactory.Components.UI.Sources.Dynamics
{
    /// <summary>
    /// Marked serializable so rows can go through .NET serialization; every property is a bool, an
    /// enum or a string.
    /// </summary>
    [System.Serializable]
    public class DynamicsOutputRow
    {
        public bool IsTrackingChangesColumn { get; set; }
        /// <summary>
        /// New rows start included in output and typed as a Unicode string, with empty rather than
        /// null text, so readers need no null checks.
        /// </summary>
        public bool IncludeInOutput { get; set; } = true;
        public string Name { get; set; } = string.Empty;
        public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType { get; set; } = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;
        public string IdentificationString { get; set; } = string.Empty;
    }

    /// <summary>
    /// Design-time editor for the CRM source. SSIS calls Initialize before Edit, and Edit hands the
    /// stored metadata and service provider to the form.
    /// </summary>
    public class DynamicsSourceUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 metaData;
        IServiceProvider mServiceProvider;

        #region Implementation of IDtsComponentUI

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Delete(IWin32Window parentWindow)
        { 
        }

        /// <summary>
        /// Shows the editor dialog window in Visual Studio.
        /// </summary>
        /// <param name="parentWindow">The parent window object.</param>
        /// <param name="variables">The SSIS variables object.</param>
        /// <param name="connections">The SSIS connections object.</param>
        /// <returns>Returns true or false as to whether the user OK'd any changes made.</returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            // A fresh form is built on each Edit, so it reads the component's current metadata
            // every time it opens.
            DynamicsSourceForm frm = new DynamicsSourceForm(connections,variables, metaData, mServiceProvider);
            // Only OK counts as accepted. Cancel, closing the window or any other result returns
            // false.
            if (frm.ShowDialog(parentWindow) == DialogResult.OK)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Help(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Initialize the editor.
        /// </summary>
        /// <param name="dtsComponentMetadata">The component metadata.</param>
        /// <param name="serviceProvider">The service provider object.</param>
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            metaData = dtsComponentMetadata;
            mServiceProvider = serviceProvider;
        }

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void New(IWin32Window parentWindow)
        {
        }
        #endregion
    }
}
