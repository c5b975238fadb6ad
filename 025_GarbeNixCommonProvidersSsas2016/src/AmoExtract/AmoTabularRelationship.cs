using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularRelationship : AmoExtractBase
    {
            private static void ReadFromTableName(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty<System.String>(carbonObject,"FromTableName",delegate { return originalObject.FromTable.Name; },filterProvider);
            }

            private static void ReadToTableName(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty<System.String>(carbonObject,"ToTableName",delegate { return originalObject.ToTable.Name; },filterProvider);
            }


        private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject,
               IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            var sourceAsSingleColumnRelationship = originalObject as Microsoft.AnalysisServices.Tabular.SingleColumnRelationship;
            if (sourceAsSingleColumnRelationship != null)
            {
                AmoTabularSingleColumnRelationship.Read(sourceAsSingleColumnRelationship, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                cancel = true; //we don't want the dynamic object reader only create a single object either
            }
            else
            {
                ReadFromTableName(originalObject, carbonObject, filterProvider);
                ReadToTableName(originalObject, carbonObject, filterProvider);
            }
        }

        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularRelationship", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            var cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            //a preprocessor step can result in a short-circuit which will return the object out of its own relevant methods
            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCrossFilteringBehavior(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFromTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadIsActive(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadJoinOnDateBehavior(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRefreshedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRelyOnReferentialIntegrity(originalObject, carbonObject, filterProvider));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadToTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.RelationshipAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularRelationshipAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCrossFilteringBehavior(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.CrossFilteringBehavior>(carbonObject,"CrossFilteringBehavior",delegate { return originalObject.CrossFilteringBehavior; },filterProvider);
        }

        private static void ReadFromTable(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(() => originalObject.FromTable,"FromTable","Direct", carbonObject, referenceResolver);
        }

        private static void ReadIsActive(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject,"IsActive",delegate { return originalObject.IsActive; },filterProvider);
        }

        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject,"IsRemoved",delegate { return originalObject.IsRemoved; },filterProvider);
        }

        private static void ReadJoinOnDateBehavior(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.DateTimeRelationshipBehavior>(carbonObject,"JoinOnDateBehavior",delegate { return originalObject.JoinOnDateBehavior; },filterProvider);
        }

        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject,"ModifiedTime",delegate { return originalObject.ModifiedTime; },filterProvider);
        }

        private static void ReadName(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject,"Name",delegate { return originalObject.Name; },filterProvider);
        }

        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject,"ObjectType",delegate { return originalObject.ObjectType; },filterProvider);
        }

        private static void ReadRefreshedTime(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject,"RefreshedTime",delegate { return originalObject.RefreshedTime; },filterProvider);
        }

        private static void ReadRelyOnReferentialIntegrity(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject,"RelyOnReferentialIntegrity",delegate { return originalObject.RelyOnReferentialIntegrity; },filterProvider);
        }

        private static void ReadState(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectState>(carbonObject,"State",delegate { return originalObject.State; },filterProvider);
        }

        private static void ReadToTable(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(() => originalObject.ToTable,"ToTable","Direct", carbonObject, referenceResolver);
        }

        private static void ReadType(Microsoft.AnalysisServices.Tabular.Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.RelationshipType>(carbonObject,"Type",delegate { return originalObject.Type; },filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularRelationship", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.RelationshipAnnotationCollection>(parent, nodes, "Annotations", delegate { return originalObject.Annotations; },
                excludedTypeNames, AmoTabularRelationshipAnnotationCollection.ReadDynamicNodes);
        }
    }
}
