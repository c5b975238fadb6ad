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
    
    using Microsoft.ReportDesigner.Data;
    
    
    /// <summary>
    /// <para>Extracts the data from the RDL object model.</para>
    /// <para>Microsoft.ReportingServices.RdlObjectModel.DataSource (Class) : Microsoft.ReportingServices.RdlObjectModel.DataSourceBase, Microsoft.ReportingServices.RdlObjectModel.IMultipleExpressionContext, Microsoft.ReportingServices.ReportProcessing.IDataSource, Microsoft.ReportingServices.ReportIntrospection.IInspectedObject</para>
    /// <para>Represents a shared data source.</para>
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDataSource : RdlomExtractBase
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
        public static ICarbonObject Read(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSource", (carbonObject.Parent != null) ? carbonObject.Parent.ObjectName : string.Empty, carbonObject.ObjectName));

            ProviderExtractBase.CreateObject<ConnectionProperties>(carbonObject, "ConnectionProperties",
                () => { return originalObject.ConnectionProperties; }, RdlomConnectionProperties.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<DataSourceCredentials>(carbonObject, "Credentials",
                () => { return originalObject.Credentials; }, RdlomDataSourceCredentials.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<Guid>(carbonObject, "DataSourceID",
                () => { return originalObject.DataSourceID; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "DataSourceReference",
                () => { return originalObject.DataSourceReference; }, filterProvider);

            ProviderExtractBase.CreateObject<CachedCredentials>(carbonObject, "DesignTimeCredentials",
                () => { return originalObject.DesignTimeCredentials; }, RdlomCachedCredentials.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "ImpersonateUser",
                () => { return originalObject.ImpersonateUser; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsModel",
                () => { return originalObject.IsModel; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsModified",
                () => { return originalObject.IsModified; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsModifiedSincePreview",
                () => { return originalObject.IsModifiedSincePreview; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReference",
                () => { return originalObject.IsReference; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsShared",
                () => { return originalObject.IsShared; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name",
                () => { return originalObject.Name; }, filterProvider);

            ProviderExtractBase.CreateObject<CachedCredentials>(carbonObject, "RunTimeCredentials",
                () => { return originalObject.RunTimeCredentials; }, RdlomCachedCredentials.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<SecurityTypeEnum>(carbonObject, "SecurityType",
                () => { return originalObject.SecurityType; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "ShouldSaveCredentials",
                () => { return originalObject.ShouldSaveCredentials; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "Transaction",
                () => { return originalObject.Transaction; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "WindowsCredentials",
                () => { return originalObject.WindowsCredentials; }, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
