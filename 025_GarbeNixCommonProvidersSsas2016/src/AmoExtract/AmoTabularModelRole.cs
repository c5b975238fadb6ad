/*
 * Copies a tabular model role into its equivalent Carbon object, and lists the role's child nodes
 * for dynamic browsing. Read checks the target, then passes each scalar property and the two child
 * collections, Members and TablePermissions, to base-class helpers under fixed names. Each
 * collection is handed to its own extractor class's Read or ReadDynamicNodes, so extraction walks
 * down the object tree through matching classes. ReadDynamicNodes builds one list that the two
 * Browse helpers fill in turn, and returns it.
 */
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using Microsoft.AnalysisServices.Tabular;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    ///<summary>
    /// This class represents the extraction logic for the ModelRole object in the Tabular extraction process. The properties and relationships selected have been given alias assignments that populat the Carbon objects properties and relationships.
    ///</summary>
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularModelRole : AmoExtractBase
    {
        #region Methods

        #region Public

        ///<summary>
        /// This method performs Extraction for a Tabult ModelRole object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM ModelRole object.</param>
        /// <param name="carbonObject">The equivalent Carbon TabularModelRole object.</param>
        /// <param name="filterProvider">. The provider to handle any filtering operations that may be applied.</param>
        /// <param name="reporter">. The progress reporter to pass along status to.</param>
        /// <param name="referenceResolver">. The resolver for object references.</param>
        ///<exception cref="System.ArgumentNullException">The well defined object carbonObject parameter is <c>null</c>.</exception>
        public static ICarbonObject Read
            (ModelRole originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver
            , int itemIndex
            , int itemsCount
            )
        {
            // Only the Carbon target is checked here; the role and the three service objects go on
            // to the helpers unchecked.
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            // With a null parent the prefix is empty, so a role "Readers" logs ".Readers"; under a
            // parent "Model" it logs "Model.Readers".
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularModelRole"
                , carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Each step goes to Extract as its own delegate, so the base class handles the
            // properties one at a time in the order listed here.
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            // Only the two collection steps get the reporter and resolver, because they pass them
            // on to the child extractors.
            Extract(() => ReadMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadModelPermission(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTablePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The same instance that came in is returned, now carrying the properties and child
            // objects added above.
            return carbonObject;
        }
        #endregion

        #region Private
        /// <summary>
        /// Like the other single-property readers below, this passes a lambda rather than the
        /// value, so the role's property is read only when CreateProperty calls it.
        /// </summary>
        private static void ReadDescription(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The string is the name the value takes on the Carbon object; the other readers use
            // the role property's own name in the same way.
            CreateProperty(carbonObject, "Description", () => { return originalObject.Description; }, filterProvider);
        }
        private static void ReadIsRemoved(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => { return originalObject.IsRemoved; }, filterProvider);
        }
        /// <summary>
        /// Maps the role's Members collection to a child object named "Members".
        /// </summary>
        private static void ReadMembers
            (ModelRole originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // AmoTabularModelRoleMemberCollection.Read takes the same parameters as Read above, so
            // the member collection is extracted by the same pattern one level down, with the
            // filter, reporter and resolver passed on.
            CreateObject(
                carbonObject
                , "Members"
                , () => { return originalObject.Members; }
                , AmoTabularModelRoleMemberCollection.Read
                , filterProvider
                , reporter
                , referenceResolver
                );
        }
        private static void ReadModelPermission(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModelPermission", () => { return originalObject.ModelPermission; }, filterProvider);
        }
        private static void ReadModifiedTime(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => { return originalObject.ModifiedTime; }, filterProvider);
        }
        private static void ReadName(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
        }
        private static void ReadObjectType(ModelRole originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => { return originalObject.ObjectType; }, filterProvider);
        }
        /// <summary>
        /// Same pattern as ReadMembers, for the role's table permissions under the name
        /// "TablePermissions".
        /// </summary>
        private static void ReadTablePermissions
            (ModelRole originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // The collection is read through AmoTabularTablePermissionCollection.Read, so each
            // permission is extracted by that class rather than here.
            CreateObject(
                carbonObject
                , "TablePermissions"
                , () => { return originalObject.TablePermissions; }
                , AmoTabularTablePermissionCollection.Read
                , filterProvider
                , reporter
                , referenceResolver
                );
        }

        #endregion

        #region Dynamic Object Navigation
        ///<summary>
        /// This method is the dynamic object navigation entry point for the ModelRole class. It navigates through the reference and collection properties of the Tabular object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM ModelRole object.</param>
        /// <param name="excludedTypeNames"></param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ModelRole originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames)
        {
            const bool isAttributeExpression = true;

            // The two Browse helpers below add to this one list, so Members nodes come before
            // TablePermissions nodes in the result.
            var nodes = new List<DynamicCarbonObjectNode>();
            // The parent is dereferenced here before any other work, so it must not be null.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularModelRole", parent.ObjectName));

            if (!isAttributeExpression)
            {
                return nodes;
            }

            // Both Browse steps go to Extract separately, as the Read steps do, in the order
            // shown.
            Extract(() => BrowseMembers(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTablePermissions(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            // Holds whatever nodes the Browse helpers added; with no helper adding one, the list
            // is empty.
            return nodes;
        }

        /// <summary>
        /// Adds a node named "Members" to the shared list, along with the excluded type names and
        /// the member collection's own ReadDynamicNodes for browsing further down.
        /// </summary>
        private static void BrowseMembers
            (ModelRole originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames
            , IList<DynamicCarbonObjectNode> nodes)
        {
            // The collection is passed as a lambda, so it is read only when AddDynamicNode calls
            // it.
            AddDynamicNode(
                parent
                , nodes
                , "Members"
                , () => { return originalObject.Members; }
                , excludedTypeNames
                , AmoTabularModelRoleMemberCollection.ReadDynamicNodes
                );
        }

        /// <summary>
        /// Same as BrowseMembers, for the table permissions.
        /// </summary>
        private static void BrowseTablePermissions
            (ModelRole originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames
            , IList<DynamicCarbonObjectNode> nodes)
        {
            // Uses AmoTabularTablePermissionCollection.ReadDynamicNodes to browse the permissions
            // one level down.
            AddDynamicNode(
                parent
                , nodes
                , "TablePermissions"
                , () => { return originalObject.TablePermissions; }
                , excludedTypeNames
                , AmoTabularTablePermissionCollection.ReadDynamicNodes
                );
        }
        #endregion

        #endregion
    }
}
