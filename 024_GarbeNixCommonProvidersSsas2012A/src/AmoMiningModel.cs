using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Amo = Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    ///  Provides logic for reading a AMO object into the carbon object model. 
    /// </summary>
    /// <remarks>
    /// This code has been machine generated.  Modifications to this file will 
    /// be lost during subsequent builds.
    /// </remarks>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMiningModel : AmoExtractBase
    {
        /// <summary>
        /// Reads information from a AMO MiningModel object into
        /// a ICarbonObject representation.
        /// </summary>
        /// <param name="originalObject">The original AMO object. It must not be null.</param>
        /// <param name="carbonObject">The target carbon object. It must not be null.</param>
        /// <param name="filterProvider">A filter provider to control the translation. May be null.</param>
        /// <param name="reporter">A progress reporter instance to be used for progressively returning results. May be null.</param>
        /// <param name="referenceResolver">A reference resolver instance to be used for providing dereferenced objects on the fly. May be null.</param>
        /// <param name="itemIndex">The index representing the current item.</param>
        /// <param name="itemsCount">The total number of items to be processed.</param>
        /// <returns>The carbon object parameter.</returns>
        /// <exception cref="System.ArgumentNullException">carbonObject is null.</exception>
        public static ICarbonObject Read(Amo.MiningModel originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            ProviderExtractBase.Logger.Info(string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        "Began Processing Object {0}.{1} : MiningModel",
                        (carbonObject.Parent == null) ? string.Empty : ((ICarbonObjectNameTree) carbonObject.Parent).ObjectName,
                        ((ICarbonObjectNameTree) carbonObject).ObjectName));

            
            // Algorithm
            Extract(() => ReadAlgorithm(originalObject, carbonObject, filterProvider)); 
            
            // AlgorithmParameters
            Extract(() => ReadAlgorithmParameters(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 
            
            
            // AllowDrillThrough
            Extract(() => ReadAllowDrillThrough(originalObject, carbonObject, filterProvider)); 
            
            // Annotations
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 
            
            
            // Collation
            Extract(() => ReadCollation(originalObject, carbonObject, filterProvider)); 
            
            
            // Columns
            Extract(() => ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 
            
            // CreatedTimestamp
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider)); 
            
            // Description
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider)); 
            
            // Filter
            Extract(() => ReadFilter(originalObject, carbonObject, filterProvider)); 
            
            // FoldingParameters
            Extract(() => ReadFoldingParameters(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 
            
            // ID
            Extract(() => ReadID(originalObject, carbonObject, filterProvider)); 
            
            // IsLoaded
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider)); 
            
            // Language
            Extract(() => ReadLanguage(originalObject, carbonObject, filterProvider)); 
            
            // LastProcessed
            Extract(() => ReadLastProcessed(originalObject, carbonObject, filterProvider)); 
            
            // LastSchemaUpdate
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider)); 
            
            // MiningModelPermissions
            Extract(() => ReadMiningModelPermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 
            
            // Name
            Extract(() => ReadName(originalObject, carbonObject, filterProvider)); 
            
            // ParentDatabase
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver)); 
            
            // ParentServer
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver)); 
            
            // SiteID
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider)); 
            
            // State
            Extract(() => ReadState(originalObject, carbonObject, filterProvider)); 
            
            // Translations
            Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); 

        #region Wrap Up

            ProviderExtractBase.Logger.Info(string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        "Finished Processing Object {0}",
                        ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        #endregion
        }

        #region Generated Amo Object Translation

        #region Algorithm
            
        static void ReadAlgorithm(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Algorithm",
                ()=>originalObject.Algorithm,
                filterProvider);
        }
        #endregion

        #region AlgorithmParameters
            
        static void ReadAlgorithmParameters(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "AlgorithmParameters",
                () => originalObject.AlgorithmParameters,
                AmoAlgorithmParameterCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion

        #region AllowDrillThrough

        static void ReadAllowDrillThrough(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "AllowDrillThrough",
                () => originalObject.AllowDrillThrough,
                filterProvider);
        }
        #endregion

        #region Annotations
            
        static void ReadAnnotations(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "Annotations",
                () => originalObject.Annotations,
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion

        #region Collation

        static void ReadCollation(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Collation",
                ()=>originalObject.Collation,
                filterProvider);
        }
        #endregion

        #region Columns
            
        static void ReadColumns(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "Columns",
                () => originalObject.Columns,
                AmoMiningModelColumnCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion
        #region CreatedTimestamp

        static void ReadCreatedTimestamp(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "CreatedTimestamp",
                ()=>originalObject.CreatedTimestamp,
                filterProvider);
        }
        #endregion

        #region Description

        static void ReadDescription(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Description",
                ()=>originalObject.Description,
                filterProvider);
        }
        #endregion

        #region Filter

        static void ReadFilter(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Filter",
                ()=>originalObject.Filter,
                filterProvider);
        }
        #endregion

        #region FoldingParameters
            
        static void ReadFoldingParameters(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "FoldingParameters",
                () => originalObject.FoldingParameters,
                AmoFoldingParameters.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion

        #region ID

        static void ReadID(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "ID",
                ()=>originalObject.ID,
                filterProvider);
        }
        #endregion

        #region IsLoaded

        static void ReadIsLoaded(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsLoaded",
                ()=>originalObject.IsLoaded,
                filterProvider);
        }
        #endregion

        #region Language

        static void ReadLanguage(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Language",
                ()=>originalObject.Language,
                filterProvider);
        }
        #endregion
        #region LastProcessed

        static void ReadLastProcessed(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "LastProcessed",
                ()=>originalObject.LastProcessed,
                filterProvider);
        }
        #endregion
        #region LastSchemaUpdate

        static void ReadLastSchemaUpdate(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "LastSchemaUpdate",
                ()=>originalObject.LastSchemaUpdate,
                filterProvider);
        }
        #endregion

        #region MiningModelPermissions
            
        static void ReadMiningModelPermissions(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "MiningModelPermissions",
                () => originalObject.MiningModelPermissions,
                AmoMiningModelPermissionCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion

        #region Name

        static void ReadName(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Name",
                ()=>originalObject.Name,
                filterProvider);
        }
        #endregion
        #region ParentDatabase

        static void ReadParentDatabase(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentDatabase,
                "ParentDatabase",
                "Direct",
                carbonObject,
                referenceResolver);
        }
        #endregion
        #region ParentServer

        static void ReadParentServer(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentServer,
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }
        #endregion
        #region SiteID

        static void ReadSiteID(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "SiteID",
                ()=>originalObject.SiteID,
                filterProvider);
        }
        #endregion

        #region State

        static void ReadState(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "State",
                ()=>originalObject.State,
                filterProvider);
        }
        #endregion

        #region Translations
            
        static void ReadTranslations(
                Amo.MiningModel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                carbonObject,
                "Translations",
                () => originalObject.Translations,
                AmoTranslationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion
        #endregion

        /// <summary>
        /// Browse dynamics from a AMO MiningModel object into
        /// a ICarbonObject representation.
        /// </summary>
        /// <param name="originalObject">The original AMO object. It must not be null.</param>
        /// <param name="parent">The parent OOM node. Must not be null.</param>
        /// <param name="excludedTypeNames">A set containing all the type names to exclude (case insensitive).</param>
        /// <returns>A collection of dynamic nodes to be OOM matched against a deployed database.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Amo.MiningModel originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
			var extractDynamics = true;
            
            var nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(
                    System.Globalization.CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : MiningModel",
                    parent.ObjectName));
            

			if(!extractDynamics)
				return nodes;

            // AlgorithmParameters
            Extract(()=>BrowseAlgorithmParameters(originalObject, parent, excludedTypeNames, nodes)); 

            // Translations
            Extract(()=>BrowseTranslations(originalObject, parent, excludedTypeNames, nodes)); 

            // Columns
            Extract(()=>BrowseColumns(originalObject, parent, excludedTypeNames, nodes)); 

            // FoldingParameters
            Extract(()=>BrowseFoldingParameters(originalObject, parent, excludedTypeNames, nodes)); 

            // MiningModelPermissions
            Extract(()=>BrowseMiningModelPermissions(originalObject, parent, excludedTypeNames, nodes)); 

            // Annotations
            Extract(()=>BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes)); 

            ProviderExtractBase.Logger.Info(string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        "Finished loading from dynamic object {0}",
                        parent.ObjectName));

            return nodes;
        }

        #region Sub Dynamics Translation
            
		static void BrowseAlgorithmParameters(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"AlgorithmParameters",
				() => originalObject.AlgorithmParameters,
				excludedTypeNames,
				AmoAlgorithmParameterCollection.ReadDynamicNodes);
		}

		static void BrowseTranslations(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"Translations",
				() => originalObject.Translations,
				excludedTypeNames,
				AmoTranslationCollection.ReadDynamicNodes);
		}

		static void BrowseColumns(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"Columns",
				() => originalObject.Columns,
				excludedTypeNames,
				AmoMiningModelColumnCollection.ReadDynamicNodes);
		}

		static void BrowseFoldingParameters(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"FoldingParameters",
				() => originalObject.FoldingParameters,
				excludedTypeNames,
				AmoFoldingParameters.ReadDynamicNodes);
		}

		static void BrowseMiningModelPermissions(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"MiningModelPermissions",
				() => originalObject.MiningModelPermissions,
				excludedTypeNames,
				AmoMiningModelPermissionCollection.ReadDynamicNodes);
		}

		static void BrowseAnnotations(
			Amo.MiningModel originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent,
				nodes,
				"Annotations",
				() => originalObject.Annotations,
				excludedTypeNames,
				AmoAnnotationCollection.ReadDynamicNodes);
		}
        #endregion
    }
}
