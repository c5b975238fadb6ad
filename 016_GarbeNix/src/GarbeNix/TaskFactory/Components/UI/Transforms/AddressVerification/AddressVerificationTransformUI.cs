namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification
{
    using System;
    using System.Windows.Forms;

    using Microsoft.SqlServer.Dts.Pipeline.Design;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;

    /// <summary>
    /// Class allowing the Data Flow Component to create a User Interface that 
    /// is hosted within the SQL Server Designer.
    /// </summary>
    public class AddressVerificationTransformUI : IDtsComponentUI
    {
        /// <summary>
        /// Stores the Component metadata information.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;

        /// <summary>
        /// Stores the reference to the service provider.
        /// </summary>
        private IServiceProvider _serviceProvider;

        /// <summary>
        /// Called when the component is deleted from the designer.
        /// </summary>
        /// <param name="parentWindow">The base window.</param>
        public void Delete(IWin32Window parentWindow)
        {
        }
        
        /// <summary>
        /// Edit the properties of an element.
        /// </summary>
        /// <param name="parentWindow">A dialog window wrapper.</param>
        /// <param name="variables">A collection that contains variables.</param>
        /// <param name="connections">A collection that contains connection managers.</param>
        /// <returns>Returns true if changes made or false if changes canceled.</returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            // A new form and view model are built on every edit, so dialog state never outlives
            // one Edit call and is read from the metadata each time.
            var frm = new AddressVerificationTransformForm(connections, variables, this._metaData, this._serviceProvider);

            // ShowDialog returns a nullable bool; reading Value throws if the dialog closes with a
            // null result, so the form must always set a true or false result.
            return frm.ShowDialog().Value;
        }

        /// <summary>
        /// Routine that is executed when F1 is pressed within the window.
        /// </summary>
        /// <param name="parentWindow">The base class.</param>
        public void Help(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Initializes component property values of the user interface.
        /// </summary>
        /// <param name="dtsComponentMetadata">A ComponentMetaData object used to notify client applications of design-time events.</param>
        /// <param name="serviceProvider">The GUI host service provider.</param>
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            // The designer calls Initialize before Edit; Edit passes these fields on unchecked, so
            // they must be set by then.
            this._metaData = dtsComponentMetadata;
            // Only stored here and handed to the form; this class makes no service lookups of its
            // own.
            this._serviceProvider = serviceProvider;
        }
        
        /// <summary>
        /// Performs custom actions when creating a new component.
        /// </summary>
        /// <param name="parentWindow">A dialog window host.</param>
        public void New(IWin32Window parentWindow)
        {
        }
    }
}
