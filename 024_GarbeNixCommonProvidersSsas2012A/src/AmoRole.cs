namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas;

    /// <summary>
    /// Reads the carbon object from the supplied original object
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRole : AmoExtractBase
    {
        /// <summary>
        /// Converts the value of the original object to the carbonObject
        /// </summary>
        /// <param name="originalObject">original object</param>
        /// <param name="carbonObject">carbon object</param>
        /// <param name="filterProvider">filter configuration for the operation</param>
        /// <param name="reporter">progress reporter</param>
        /// <param name="referenceResolver">link resolver</param>
        /// <param name="itemIndex">Index of Item Being Processed</param>
        /// <param name="itemsCount">Total Items that need to be processed</param>
        /// <returns>carbon object</returns>
        public static ICarbonObject Read(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Validate the Inputs
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // Log the object type string
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "Role"));
            #region Read Objects

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExternalMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            #endregion

            // Log the object type string
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region Read Object Members
        private static void ReadAnnotations(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCreatedTimestamp(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }
        private static void ReadDescription(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        private static void ReadExternalMembers(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.ExternalRoleMemberCollection>(carbonObject, "ExternalMembers", () => originalObject.ExternalMembers, AmoExternalRoleMemberCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadID(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        private static void ReadIsLoaded(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }
        private static void ReadLastSchemaUpdate(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }
        private static void ReadMembers(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.RoleMemberCollection>(carbonObject, "Members", () => originalObject.Members, AmoRoleMemberCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadName(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadSiteID(Microsoft.AnalysisServices.Role originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        #endregion
        #region Read Dynamic Nodes

        /// <summary>
        /// Discovers dynamic nodes to be added as children
        /// </summary>
        /// <param name="originalObject">Original Object</param>
        /// <param name="parent">Parent Node</param>
        /// <param name="excludedTypeNames">Types to exclude when discovering nodes</param>
        /// <returns>enumerable dynamic nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Role originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            #region  Dynamic Members

            var isDynamic = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "Role"));
            #region Read Objects

            if (!isDynamic)
            {
                return nodes;
            }
            Extract(() => BrowseMembers(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseExternalMembers(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            #endregion

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
            #endregion
        }

        private static void BrowseMembers(Microsoft.AnalysisServices.Role originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.RoleMemberCollection>(parent, nodes, "Members", () => originalObject.Members, excludedTypeNames, AmoRoleMemberCollection.ReadDynamicNodes);

        }
        private static void BrowseExternalMembers(Microsoft.AnalysisServices.Role originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.ExternalRoleMemberCollection>(parent, nodes, "ExternalMembers", () => originalObject.ExternalMembers, excludedTypeNames, AmoExternalRoleMemberCollection.ReadDynamicNodes);

        }
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Role originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);

        }
        #endregion
    }
}
