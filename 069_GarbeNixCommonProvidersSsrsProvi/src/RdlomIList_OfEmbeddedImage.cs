using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.CarbonFramework;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    /// <summary>
    /// Extracts Item Collection from IList<EmbeddedImage> to ICarbonCollection<CarbonObject> 
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfEmbeddedImage : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<EmbeddedImage> originalObject, ICarbonObject carbonObject
            , IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver
            , int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}"
                , carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName
                , ((ICarbonObjectNameTree)carbonObject).ObjectName
                , "IList_OfEmbeddedImage"));

            CreateCollection(originalObject, carbonObject, (x, it, im, ic) => {return RdlomEmbeddedImage.Read(x, it, filterProvider, reporter, referenceResolver, im, ic);}
            	, item => {return item.Name;}
            	, filterProvider, reporter
            	, referenceResolver);

            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }        
    }
}
