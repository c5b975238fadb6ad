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
    public class AmoTabularPerspectiveColumnCollection : AmoExtractBase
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
            PerspectiveColumnCollection originalObject,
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

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveColumnCollection", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Reads the Count property and assigns it to the carbon object.
        /// </summary>
        private static void ReadCount(
            PerspectiveColumnCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"Count",
                ()=> originalObject.Count,
		        filterProvider);
        }

        /// <summary>
        /// Reads the IsReadOnly property and assigns it to the carbon object.
        /// </summary>
        private static void ReadIsReadOnly(
            PerspectiveColumnCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
				"IsReadOnly",
                ()=> originalObject.IsReadOnly,
		        filterProvider);
        }

        /// <summary>
        /// Reads the Item collection and adds any number of new children carbon objects to the carbon object.
        /// </summary>
        private static void ReadItem(
            PerspectiveColumnCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
			IReferenceResolver referenceResolver)
        {
            CreateCollection(
                originalObject,
                carbonObject,
                AmoTabularPerspectiveColumn.Read,
                item => item.Name,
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
			PerspectiveColumnCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveColumnCollection", parent.ObjectName));

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseItem(
			PerspectiveColumnCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularPerspectiveColumn.ReadDynamicNodes);
		}
    }
}
