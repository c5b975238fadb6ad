/*
 * Hosts the design-time editor for the REST source: the host calls Initialize to hand over the
 * component metadata and service provider, which are kept in fields, and Edit later passes them
 * with the connections and variables to a RestSourceForm shown modally.
 */
#region Namespaces

using System;
using System.Windows;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Views;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Models;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest
{
    public class RestSourceUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        public void Delete(System.Windows.Forms.IWin32Window parentWindow) {}

        /// <summary>
        /// Returns the form's dialog result; Initialize must have run first, or the form is given
        /// null metadata and a null service provider.
        /// </summary>
        public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Variables variables,
                         Connections connections)
        {
            var form = new RestSourceForm(connections, variables, _metaData, _serviceProvider);
            return form.ShowDialog().Value;
        }

        public void Help(System.Windows.Forms.IWin32Window parentWindow) {}

        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata,
                               IServiceProvider serviceProvider)
        {
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        public void New(System.Windows.Forms.IWin32Window parentWindow) {}
    }
}
