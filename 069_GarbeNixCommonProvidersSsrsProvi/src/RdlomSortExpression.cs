using System;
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
    public class RdlomSortExpression : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.SortExpression originalObject,
            ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : SortExpression",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            //Direction
                //Microsoft.ReportingServices.RdlObjectModel.SortDirections
            CreateProperty(carbonObject, "Direction", () => originalObject.Direction, filterProvider);
            //Value
                //Microsoft.ReportingServices.RdlObjectModel.ReportExpression
            CreateProperty(carbonObject, "Value", () => originalObject.Value, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
