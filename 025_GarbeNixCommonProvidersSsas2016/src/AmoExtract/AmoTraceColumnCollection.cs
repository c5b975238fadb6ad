namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTraceColumnCollection : AmoExtractBase
    {
        private static void ReadItem(Microsoft.AnalysisServices.TraceColumnCollection originalObject, ICarbonObject carbonObject)
        {
            CarbonObject toAdd;
            foreach (var item in originalObject)
            {
                toAdd = new CarbonObject(Convert.ToString(item, CultureInfo.CurrentCulture), typeof(Microsoft.AnalysisServices.TraceColumn));
                carbonObject.Add(toAdd);
            }
        }

        private static void PreProcessCarbonObject(
            ref Microsoft.AnalysisServices.TraceColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            ReadItem(originalObject, carbonObject);
        }

        public static ICarbonObject Read(Microsoft.AnalysisServices.TraceColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceColumnCollection", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // Pre process carbon object
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
                return carbonObject;
            }

            // Properties
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadCount(Microsoft.AnalysisServices.TraceColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "Count", () =>
            {
                return originalObject.Count;
            }, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.TraceColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool HasBrowsableProperties = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceColumnCollection", parent.ObjectName));
            if (!HasBrowsableProperties)
            {
                return nodes;
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
    }
}
