using System;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;
using Microsoft.ReportingServices.RdlObjectModel;
using GarbeNix.CarbonFramework;
using GarbeNix.Common;
using GarbeNix.Common.Providers;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomSharedDataSet : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.SharedDataSet originalObject,
            ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : SharedDataSet",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            //QueryParameters
                //System.Collections.Generic.IList`1<Microsoft.ReportingServices.RdlObjectModel.QueryParameter>
            CreateObject(carbonObject, "QueryParameters", () => originalObject.QueryParameters, RdlomIList_OfQueryParameter.Read, filterProvider, reporter, referenceResolver);
            //ReportServerUrl
                //System.String
            CreateProperty(carbonObject, "ReportServerUrl", () => originalObject.ReportServerUrl, filterProvider);
            //SharedDataSetReference
                //System.String
            CreateProperty(carbonObject, "SharedDataSetReference", () => originalObject.SharedDataSetReference, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
