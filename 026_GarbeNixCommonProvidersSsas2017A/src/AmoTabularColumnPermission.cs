namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using System;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas;
    using System.Collections.Generic;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularColumnPermission : AmoExtractBase
    {
        /// <summary>
        /// Instantiates a carbon object and populates it with values extracted
        /// from the input object.
        /// </summary>
        /// <param name="originalObject">The amo object from which the extraction occurs.</param>
        /// <param name="carbonObject">The carbon object from which the parameters of the extraction are read.</param>
        /// <param name="filterProvider">A reference to the filter manager that controls the extraction.</param>
		/// <param name="reporter">Tool to relate progress of executing operations.</param>
		/// <param name="referenceResolver">Tool that extracts only references between objects. Used to avoid infinite recursion loops.</param>
        /// <param name="itemIndex">The ordinal position of the object representation within the containing collection.</param>
        /// <param name="itemsCount">The total number of objects within the containing collection.</param>
        /// <returns>A reference to the partially populated carbon object.</returns>
        public static ICarbonObject Read(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularColumnPermission", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMetadataPermission(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModel(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTablePermission(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Reads the Annotations property and assigns it to the carbon object.
        /// </summary>
        private static void ReadAnnotations(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
				"Annotations",
                ()=> originalObject.Annotations,
                AmoTabularColumnPermissionAnnotationCollection.Read,
		        filterProvider,
				reporter,
				referenceResolver);
        }

        /// <summary>
        /// Reads the Column property and assigns it to the carbon object.
        /// </summary>
        private static void ReadColumn(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
			IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
				"Column",
                ()=> originalObject.Column,
                AmoTabularColumn.Read,
		        filterProvider,
				reporter,
				referenceResolver);
        }

        /// <summary>
        /// Reads the IsRemoved property and assigns it to the carbon object.
        /// </summary>
        private static void ReadIsRemoved(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"IsRemoved",
                ()=> originalObject.IsRemoved,
		        filterProvider);
        }

        /// <summary>
        /// Reads the MetadataPermission property and assigns it to the carbon object.
        /// </summary>
        private static void ReadMetadataPermission(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"MetadataPermission",
                ()=> originalObject.MetadataPermission,
		        filterProvider);
        }

        /// <summary>
        /// Reads the Model property and assigns it to the carbon object.
        /// </summary>
        private static void ReadModel(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
			IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
				"Model",
                ()=> originalObject.Model,
                AmoTabularModel.Read,
		        filterProvider,
				reporter,
				referenceResolver);
        }

        /// <summary>
        /// Reads the ModifiedTime property and assigns it to the carbon object.
        /// </summary>
        private static void ReadModifiedTime(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"ModifiedTime",
                ()=> originalObject.ModifiedTime,
		        filterProvider);
        }

        /// <summary>
        /// Reads the Name property and assigns it to the carbon object.
        /// </summary>
        private static void ReadName(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"Name",
                ()=> originalObject.Name,
		        filterProvider);
        }

        /// <summary>
        /// Reads the ObjectType property and assigns it to the carbon object.
        /// </summary>
        private static void ReadObjectType(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"ObjectType",
                ()=> originalObject.ObjectType,
		        filterProvider);
        }

        /// <summary>
        /// Reads the TablePermission property and assigns it to the carbon object.
        /// </summary>
        private static void ReadTablePermission(
            ColumnPermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
			IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
				"TablePermission",
                ()=> originalObject.TablePermission,
                AmoTabularTablePermission.Read,
		        filterProvider,
				reporter,
				referenceResolver);
        }

		/// <summary>
		/// Populates a list of representations of the dynamic children of this object.
		/// </summary>
		/// <remarks>
		/// This help populate the object browser.
		/// </remarks>
		/// <param name="originalObject">The amo object from which the extraction occurs.</param>
		/// <param name="parent">The node of the object browser to which this children will be attached.</param>
		/// <param name="excludedTypeNames">A set of names that determine the children that should be excluded from the object browser.</param>
		/// <returns>Returns a list of representations of the dynamic children of this object.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			ColumnPermission originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularColumnPermission", parent.ObjectName));

			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseTablePermission(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseColumn(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseModel(originalObject, parent, excludedTypeNames, nodes));


			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseAnnotations(
			ColumnPermission originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularColumnPermissionAnnotationCollection.ReadDynamicNodes);
		}

		private static void BrowseTablePermission(
			ColumnPermission originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "TablePermission", () => originalObject.TablePermission, excludedTypeNames, AmoTabularTablePermission.ReadDynamicNodes);
		}

		private static void BrowseColumn(
			ColumnPermission originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Column", () => originalObject.Column, excludedTypeNames, AmoTabularColumn.ReadDynamicNodes);
		}

		private static void BrowseModel(
			ColumnPermission originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Model", () => originalObject.Model, excludedTypeNames, AmoTabularModel.ReadDynamicNodes);
		}
    }
}
