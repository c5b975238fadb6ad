/*
 * Connects the transform to the designer. Initialize stores the metadata and service provider, and
 * each Edit later passes them to a new editing form shown modally. Delete, Help and New do
 * nothing.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification
{
    public class AddressVerificationTransformUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        #region IDTSComponentUI Members

        public void Delete(IWin32Window parentWindow)
        {
            
        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Microsoft.SqlServer.Dts.Runtime.Connections connections)
        {
            var transformForm = new AddressVerificationTransformForm(connections, variables, _metaData, _serviceProvider);
            // A true dialog result returns true, and a false or null result returns false.
            return transformForm.ShowDialog().GetValueOrDefault();
        }

        public void Help(IWin32Window parentWindow)
        {
            
        }

        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        public void New(IWin32Window parentWindow)
        {
            
        }
        #endregion
    }
}
