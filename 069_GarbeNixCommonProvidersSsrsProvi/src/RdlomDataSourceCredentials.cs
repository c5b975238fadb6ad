namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using System.Linq;
    
    using log4net;
    
    using Microsoft.ReportingServices.RdlObjectModel;
    
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.UI;
    
    
    
    /// <summary>
    /// <para>Extracts the data from the RDL object model.</para>
    /// <para>Microsoft.ReportingServices.RdlObjectModel.DataSourceCredentials (Class) : RdlObjectModelAutoGenerator.RdlObjectModelAutoGenerator.RdlObjectModel.IInvalidatable, Microsoft.ReportingServices.RdlObjectModel.IObjectWithParent, Microsoft.ReportingServices.ReportIntrospection.IInspectedObject</para>
    /// <para>Gets or sets the credentials for accessing the underlying data source.</para>
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDataSourceCredentials : RdlomExtractBase
    {
        /// <summary>
        /// Creates a Carbon object from the original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The Carbon object to populate within this method.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter to provide feedback.</param>
        /// <param name="referenceResolver">The reference resolver to find references on the fly.</param>
        /// <param name="itemIndex">Index number of the current item, 0-based.</param>
        /// <param name="itemsCount">Total number of items.</param>
        /// <returns>A Carbon object.</returns>
        public static ICarbonObject Read(DataSourceCredentials originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourceCredentials", (carbonObject.Parent != null) ? carbonObject.Parent.ObjectName : string.Empty, carbonObject.ObjectName));

            ProviderExtractBase.CreateProperty<string>(carbonObject, "EncryptedPassword",
                () => { return originalObject.EncryptedPassword; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "EncryptedUserName",
                () => { return originalObject.EncryptedUserName; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Password",
                () => { return originalObject.Password; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "UserName",
                () => { return originalObject.UserName; }, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
