using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.AnalysisServices;
using System.ComponentModel.Composition;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoKpi : AmoExtractBase
    {
        static public ICarbonObject Read(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Kpi", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadAssociatedMeasureGroup(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadAssociatedMeasureGroupID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadCurrentTimeMember(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadDescription(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadDisplayFolder(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadGoal(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadName(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadParentDatabase(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadParentKpiID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadParentServer(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadSiteID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadStatus(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadStatusGraphic(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadTrend(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadTrendGraphic(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadValue(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadWeight(originalObject, carbonObject, filterProvider); });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        static void ReadAnnotations(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => { return originalObject.Annotations; }, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        static void ReadAssociatedMeasureGroup(Kpi originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.AssociatedMeasureGroup; }, "AssociatedMeasureGroup", "Direct", carbonObject, referenceResolver);
        }
        static void ReadAssociatedMeasureGroupID(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AssociatedMeasureGroupID", () => originalObject.AssociatedMeasureGroupID, filterProvider);
        }
        static void ReadCurrentTimeMember(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CurrentTimeMember", () => originalObject.CurrentTimeMember, filterProvider);
        }
        static void ReadDescription(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        static void ReadDisplayFolder(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DisplayFolder", () => originalObject.DisplayFolder, filterProvider);
        }
        static void ReadGoal(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Goal", () => originalObject.Goal, filterProvider);
        }
        static void ReadID(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        static void ReadName(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        static void ReadParentDatabase(Kpi originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentDatabase; }, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        static void ReadParentKpiID(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ParentKpiID", () => originalObject.ParentKpiID, filterProvider);
        }
        static void ReadParentServer(Kpi originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentServer; }, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        static void ReadSiteID(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        static void ReadStatus(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Status", () => originalObject.Status, filterProvider);
        }
        static void ReadStatusGraphic(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StatusGraphic", () => originalObject.StatusGraphic, filterProvider);
        }
        static void ReadTranslations(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Translations", () => { return originalObject.Translations; }, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        static void ReadTrend(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Trend", () => originalObject.Trend, filterProvider);
        }
        static void ReadTrendGraphic(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "TrendGraphic", () => originalObject.TrendGraphic, filterProvider);
        }
        static void ReadValue(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Value", () => originalObject.Value, filterProvider);
        }
        static void ReadWeight(Kpi originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Weight", () => originalObject.Weight, filterProvider);
        }


        static public IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Kpi originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> list = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Kpi", parent.ObjectName));

            Extract(() => { BrowseTranslations(originalObject, parent, excludedTypeNames, list); });
            Extract(() => { BrowseAnnotations(originalObject, parent, excludedTypeNames, list); });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return list;
        }


        static void BrowseTranslations(Kpi originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Translations", () => { return originalObject.Translations; }, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }
        static void BrowseAnnotations(Kpi originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => { return originalObject.Annotations; }, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
