#pragma warning disable 0105
using log4net;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

#pragma warning restore 0105
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    /// <summary>
    /// Class of static methods to read a SingleColumnRelationship object from an Amo provider
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularSingleColumnRelationship : AmoExtractBase
    {
        private static void ReadFromTableName(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "FromTableName", () => originalObject.FromTable.Name, filterProvider);
        }

        private static void ReadToTableName(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "ToTableName", () => originalObject.ToTable.Name, filterProvider);
        }

        private static void ReadFromColumnName(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "FromColumnName", () => originalObject.FromColumn.Name, filterProvider);
        }

        private static void ReadToColumnName(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "ToColumnName", () => originalObject.ToColumn.Name, filterProvider);
        }

        #region Pre
        /// <summary>
        /// Gets a chance at derived objects, derived from the original AMO object, to do preprocessing in cancelable process
        /// </summary>
        /// <param name="originalObject">The AMO object being shadowed</param>
        /// <param name="carbonObject">The shadow Carbon object to create the properties and references from.</param>
        /// <param name="filterProvider">Provides logic to block the creation of properties</param>
        /// <param name="reporter">Used to report on the progress of the extraction.</param>
        /// <param name="referenceResolver">Provides the ability to create deferred references</param>
        /// <param name="itemIndex">The current position in the list of objects</param>
        /// <param name="itemsCount">The count of objects in the list of objects</param>
        /// <param name="cancel">Token representing the canceled state of the extraction</param>
        static void PreProcessCarbonObject(ref SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            ReadFromTableName(originalObject, carbonObject, filterProvider);
            ReadToTableName(originalObject, carbonObject, filterProvider);
            ReadFromColumnName(originalObject, carbonObject, filterProvider);
            ReadToColumnName(originalObject, carbonObject, filterProvider);
        }
#endregion Pre
        /// <summary>
        /// Reads from a SingleColumnRelationship AMO object inside the try catch block of the Extract call.
        /// </summary> 
        /// <param name="originalObject">The AMO object being shadowed</param>
        /// <param name="carbonObject">The shadow Carbon object to create the properties and references from.</param>
        /// <param name="filterProvider">Provides logic to block the creation of properties</param>
        /// <param name="reporter">Used to report on the progress of the extraction.</param>
        /// <param name="referenceResolver">Provides the ability to create deferred references</param>
        /// <param name="itemIndex">The current position in the list of objects</param>
        /// <param name="itemsCount">The count of objects in the list of objects</param>
        /// <returns>Carbon object that has a shadow of the original object</returns>
        public static ICarbonObject Read(SingleColumnRelationship originalObject, ICarbonObject carbonObject, 
            IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info((string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularSingleColumnRelationship",
                        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName)));

            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter,
            referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel == true)
            {
                Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName)); 
                return carbonObject;
            }
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCrossFilteringBehavior(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFromCardinality(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFromColumn(originalObject, carbonObject, referenceResolver));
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
            Extract(() => ReadToCardinality(originalObject, carbonObject, filterProvider));
            Extract(() => ReadToColumn(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadToTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName)); 
            return carbonObject;
        }


        private static void ReadAnnotations(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<RelationshipAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations,
                AmoTabularRelationshipAnnotationCollection.Read,
                filterProvider, reporter, referenceResolver);
        }

        private static void ReadCrossFilteringBehavior(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<CrossFilteringBehavior>(carbonObject, "CrossFilteringBehavior", () => originalObject.CrossFilteringBehavior, filterProvider);
        }

        private static void ReadFromCardinality(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<RelationshipEndCardinality>(carbonObject, "FromCardinality", () => originalObject.FromCardinality, filterProvider);
        }

        private static void ReadFromColumn(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Column>(() => originalObject.FromColumn, "FromColumn", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadFromTable(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Table>(() => originalObject.FromTable, "FromTable", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadIsActive(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsActive", () => originalObject.IsActive, filterProvider);
        }

        private static void ReadIsRemoved(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadJoinOnDateBehavior(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTimeRelationshipBehavior>(carbonObject, "JoinOnDateBehavior", () => originalObject.JoinOnDateBehavior, filterProvider);
        }

        private static void ReadModifiedTime(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadRefreshedTime(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
        }

        private static void ReadRelyOnReferentialIntegrity(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "RelyOnReferentialIntegrity", () => originalObject.RelyOnReferentialIntegrity, filterProvider);
        }

        private static void ReadState(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ObjectState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        private static void ReadToCardinality(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<RelationshipEndCardinality>(carbonObject, "ToCardinality", () => originalObject.ToCardinality, filterProvider);
        }

        private static void ReadToColumn(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Column>(() => originalObject.ToColumn, "ToColumn", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadToTable(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Table>(() => originalObject.ToTable, "ToTable", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadType(SingleColumnRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<RelationshipType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }


        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(SingleColumnRelationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
   			bool proceed = true;
			var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info((string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularSingleColumnRelationship", parent.ObjectName)));

			if (!proceed)
			{
				return nodes;
			}

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));         
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
        }

        private static void BrowseAnnotations(SingleColumnRelationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<RelationshipAnnotationCollection>(parent, nodes, "Annotations",
                    () => originalObject.Annotations, excludedTypeNames,
                    AmoTabularRelationshipAnnotationCollection.ReadDynamicNodes);       }
    }
}
