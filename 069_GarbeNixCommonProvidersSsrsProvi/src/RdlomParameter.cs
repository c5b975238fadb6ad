namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomParameter
        : RdlomExtractBase
    {

        #region Methods
        private static void PreProcessCarbonObject(ref global::Microsoft.ReportingServices.RdlObjectModel.Parameter originalObject,
                                                   ICarbonObject carbonObject,
                                                   IFilterProvider filterProvider,
                                                   ref global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                                   global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                                   int itemIndex,
                                                   int itemsCount,
                                                   ref bool cancel)
        {
            carbonObject.UniqueifyName(itemIndex.ToString(CultureInfo.InvariantCulture));
        }

        public static ICarbonObject Read(global::Microsoft.ReportingServices.RdlObjectModel.Parameter originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider,
                                         global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                         global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                         int itemIndex,
                                         int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Parameter",
                           carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            var cancel = false;
            // Allow the user to perform additional operations (like renaming and/or categorizing) on the carbon object before
            // writing values to it.
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                    ((ICarbonObjectNameTree)carbonObject).ObjectName));

                return carbonObject;
            }

            CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Omit", () => { return originalObject.Omit; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Value", () => { return originalObject.Value; }, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        #endregion Methods
    }
}
