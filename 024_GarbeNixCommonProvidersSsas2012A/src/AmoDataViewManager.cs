namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Data;

    using GarbeNix.CarbonFramework;
    using Carbon = GarbeNix.CarbonFramework.Providers;
    using System.Globalization;

    /// <summary>
    /// AmoDataViewManager
    /// </summary>
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataViewManager : AmoExtractBase
    {

        public static ICarbonObject Read(
            System.Data.DataViewManager originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            Carbon.IProgressReporter reporter,
            Carbon.IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataViewManager", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadDataSet(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDataViewSettingCollectionString(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataViewSettings(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDesignMode(originalObject, carbonObject, filterProvider));
            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadDataSet(
            System.Data.DataViewManager originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            Carbon.IProgressReporter reporter,
            Carbon.IReferenceResolver referenceResolver)
        {

	        Carbon.ProviderExtractBase.CreateObject<System.Data.DataSet>(
			        carbonObject,
			        "DataSet",
			        () => { return originalObject.DataSet; },
			        AmoDataSet.Read,
			        filterProvider,
			        reporter,
			        referenceResolver
	        );
        }

        private static void ReadDataViewSettingCollectionString(
            System.Data.DataViewManager originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {

            Carbon.ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "DataViewSettingCollectionString",
                () => { return originalObject.DataViewSettingCollectionString; },
                filterProvider);
        }

        private static void ReadDataViewSettings(
            System.Data.DataViewManager originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            Carbon.IProgressReporter reporter,
            Carbon.IReferenceResolver referenceResolver)
        {

	        Carbon.ProviderExtractBase.CreateObject<System.Data.DataViewSettingCollection>(
			        carbonObject,
			        "DataViewSettings",
			        () => { return originalObject.DataViewSettings; },
			        AmoDataViewSettingCollection.Read,
			        filterProvider,
			        reporter,
			        referenceResolver
	        );
        }

        private static void ReadDesignMode(
            System.Data.DataViewManager originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {

            Carbon.ProviderExtractBase.CreateProperty<bool>(
                carbonObject,
                "DesignMode",
                () => { return originalObject.DesignMode; },
                filterProvider);
        }
        
        /// <summary>
        /// Reads dynamic nodes.
        /// </summary>
        /// <param name="originalObject">Original DataViewManager object.</param>
        /// <param name="parent">The parent node in the DynamicExtractTree.</param>
        /// <param name="excludedTypeNames">This list of type names must be checked before processing each dynamic node. If contained in this list, the particular node must be skipped.</param>
        /// <returns>The dynamic child nodes read from this DataViewManager.</returns>
        public static IEnumerable<Carbon.DynamicCarbonObjectNode> ReadDynamicNodes(
            System.Data.DataViewManager originalObject,
            Carbon.DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {

            var hasOutputDynamicChildren = true;
            var nodes = new List<Carbon.DynamicCarbonObjectNode>();

            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataViewManager", parent.ObjectName));

            if (!hasOutputDynamicChildren)
            {
                return nodes;
            }

            Extract(() => BrowseDataSet(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDataViewSettings(originalObject, parent, excludedTypeNames, nodes));
            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseDataSet(
            System.Data.DataViewManager originalObject,
            Carbon.DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<Carbon.DynamicCarbonObjectNode> nodes)
        {

            Carbon.ProviderExtractBase.AddDynamicNode<System.Data.DataSet>(
                parent,
                nodes,
                "DataSet",
                () => { return originalObject.DataSet; },
                excludedTypeNames,
                AmoDataSet.ReadDynamicNodes);
        }

        private static void BrowseDataViewSettings(
            System.Data.DataViewManager originalObject,
            Carbon.DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<Carbon.DynamicCarbonObjectNode> nodes)
        {

            Carbon.ProviderExtractBase.AddDynamicNode<System.Data.DataViewSettingCollection>(
                parent,
                nodes,
                "DataViewSettings",
                () => { return originalObject.DataViewSettings; },
                excludedTypeNames,
                AmoDataViewSettingCollection.ReadDynamicNodes);
        }
    }
}
