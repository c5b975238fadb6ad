using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Hash
{
    /// <summary>
    /// Designer entry point for the hash transform; only Edit does work, the other interface
    /// members are left empty.
    /// </summary>
    public class HashTransformUI : IDtsComponentUI
    {
        #region Fields

        private Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 _metaData;
        private IServiceProvider _mServiceProvider;

        #endregion Fields

        #region Implementation of IDtsComponentUI

        /// <summary>
        /// Deletes the user interface (UI) for the component.
        /// </summary>
        /// <param name="parentWindow">An identifier defined by IWin32Window.</param>
        public void Delete(IWin32Window parentWindow)
        {
            // Nothing to do
        }

        /// <summary>
        /// Provides a user interface so the user can set properties on the component.
        /// </summary>
        /// <param name="parentWindow">An identifier defined by IWin32Window.</param>
        /// <param name="variables">The variables available to the component.</param>
        /// <param name="connections">An object that stores connections.</param>
        /// <returns></returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            // The form gets the metadata and service provider stored by Initialize, so Edit must
            // not run before Initialize or both are passed as null.
            var editor = new HashTransformForm(connections, variables, _metaData, _mServiceProvider);
            // Returns true only when the dialog closes with OK, so any other close reports to the
            // designer that nothing was changed.
            return editor.ShowDialog(parentWindow) == DialogResult.OK;
        }

        /// <summary>
        /// Displays help for the component.
        /// </summary>
        /// <param name="parentWindow">An identifier defined by IWin32Window.</param>
        public void Help(IWin32Window parentWindow)
        {
            // Nothing to do
        }

        /// <summary>
        /// Initializes the user interface (UI) for the component.
        /// </summary>
        /// <param name="dtsComponentMetadata">An object that implements IDTSComponentMetaData100.</param>
        /// <param name="serviceProvider">An object that implements IServiceProvider.</param>
        public void Initialize(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 dtsComponentMetadata,
                               IServiceProvider serviceProvider)
        {
            // Kept for the later Edit call, which opens the editor form on this component's
            // metadata.
            _metaData = dtsComponentMetadata;
            _mServiceProvider = serviceProvider;
        }

        /// <summary>
        /// Creates the user interface (UI) for the component.
        /// </summary>
        /// <param name="parentWindow">An identifier defined by IWin32Window.</param>
        public void New(IWin32Window parentWindow)
        {
		// Nothing to do
        }

        #endregion Implementation of IDtsComponentUI
    }
}
