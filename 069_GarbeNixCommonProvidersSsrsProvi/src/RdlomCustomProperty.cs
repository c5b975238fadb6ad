namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using log4net;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using MASTER = GarbeNix.Common.Providers.Ssrs;

    /// <summary>
    ///	This class extracts data to a SIFCustomProperty
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCustomProperty : RdlomExtractBase
    {
        /// <summary>
        ///	Reads all properties of object CustomProperty, into a SIFCustomProperty
        /// </summary>
        /// <param name="originalObject">The strogly typed object being parsed</param>
        /// <param name="carbonObject">The parent SIF object</param>
        /// <param name="filterProvider">Contains rules about what to include in the results</param>
        /// <param name="reporter">Reporting for progress UI</param>
        /// <param name="referenceResolver">Allows for linking of outside tables</param>
        public static ICarbonObject Read(CustomProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CustomProperty", (carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName), ((ICarbonObjectNameTree)carbonObject).ObjectName));

            ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Name", () => originalObject.Name, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
