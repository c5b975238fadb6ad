using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// The editor the component's UITypeName names: the designer hands it the component and asks
    /// it to edit; it opens the Dimension Merge SCD editor on the component's metadata.
    /// </summary>
    public class DimensionMergeSCDInterface : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _componentMetaData;
        private IServiceProvider _serviceProvider;

        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            _componentMetaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        /// <summary>Shows the editor; true when the user saved the settings.</summary>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            using (var editor = new DimensionMergeSCDEditor(connections, variables, _componentMetaData))
            {
                return editor.ShowDialog(parentWindow) == DialogResult.OK;
            }
        }

        public void New(IWin32Window parentWindow)
        {
        }

        public void Delete(IWin32Window parentWindow)
        {
        }

        public void Help(IWin32Window parentWindow)
        {
        }
    }
}
