using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using CF = GarbeNix.CarbonFramework;
using PW = GarbeNix.Common.Providers;
using PWSsrs = GarbeNix.Common.Providers.Ssrs;
using PWTypes = Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIEnumerable_OfGroup : PWSsrs.RdlomExtractBase
    {
        public static CF.ICarbonObject Read(System.Collections.Generic.IEnumerable<PWTypes.Group> originalObject, CF.ICarbonObject carbonObject, CF.IFilterProvider filterProvider, CF.Providers.IProgressReporter reporter, CF.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IEnumerable_OfGroup", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

        PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
