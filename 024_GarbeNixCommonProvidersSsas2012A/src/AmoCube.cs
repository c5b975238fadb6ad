namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using CarbonFramework;
    using CarbonFramework.Providers;
    using Collections.Generic;
    using Common.Messages;
    using Microsoft.AnalysisServices;
    using Ssas.Properties;
    using Ssas.Helpers;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCube : AmoExtractBase
    {
        /// <summary>
        /// Handle for scanning cubes with potentially lots of custom mdx scripts to get a complete measure inventory 
        /// while still not blowing up the extract.
        /// </summary>
        /// <param name="originalObject">Cube</param>
        /// <param name="carbonObject">Carbon cube</param>
        /// <param name="reporter">Progress reporter</param>
        /// <returns>true if it processed otherwise false</returns>
        private static bool ExtractCalculatedMeasuresViaQuery(Cube originalObject, ICarbonObject carbonObject, IProgressReporter reporter)
        {
            // If the cube has not been processed, measures will not be retrieved
            if (originalObject.State != AnalysisState.Processed)
            {
                reporter.RootMessageNode.Add(string.Format(
                    System.Globalization.CultureInfo.CurrentCulture, 
                    Resources.AmoCube_PostProcessCarbonObject_Cube___0_____has_not_been_processed__Calculated_measures_will_not_be_extracted_, 
                    originalObject.Name), 
                    StatusMessageType.Warning);
                return false;
            }

            originalObject.ParentServer.ConnectionInfo.ExtendedProperties["Catalog"] = ((MajorObject)originalObject.Parent).Name;
            var results = originalObject.ParentServer.Execute(string.Format(System.Globalization.CultureInfo.InvariantCulture, Resources.XmlaMeasuresQuery, originalObject.Name));

            if (results.Count <= 0)
            {
                Logger.ErrorFormat("Could not get a query result while attempting store measures for cube {0}", originalObject.Name);
                return false;
            }

            originalObject.ParentServer.ConnectionInfo.ExtendedProperties.Remove("Catalog");
            var actual = results[0];
            var errors = actual.Messages.OfType<XmlaError>().ToList();

            if (errors.Any())
            {
                Logger.ErrorFormat("Error returned from query while attempting store measures for cube {0}", originalObject.Name);
                foreach (var error in errors)
                {
                    Logger.ErrorFormat(
                        "Code: {0}\r\nSource: {1}\r\nDescription: {2}\r\nCall stack: {3}\r\n",
                        error.ErrorCode, error.Source, error.Description, error.CallStack);
                }

                return false;
            }

            if (string.IsNullOrEmpty(actual.Value))
            {
                Logger.ErrorFormat("No result value returned from query while attempting store measures for cube {0}", originalObject.Name);

                // messages is a list of XmlaWarnings
                foreach (var message in actual.Messages)
                {
                    if (message != null)
                    {
                        Logger.Error(message.ToString());
                    }
                }
            }

            var rowElements = XElement.Parse("<Envelope>" + actual.Value + "</Envelope>").Elements()
                .Where(x => string.Equals(x.Name.LocalName, "row", StringComparison.OrdinalIgnoreCase))
                .ToList();

            if (rowElements.Count == 0)
            {
                // No measures discovered, this could be due to errors or cubes w/o calculated measures
                // Since we need to reorganize the fallback algorithym to prefer measures, this cannot
                // currently be a definitive rule to throw out extracted measures.
                return false;
            }

            var calculatedMeasureList = new CarbonObject("CalculatedMeasures", "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasureCollection");
            calculatedMeasureList.Properties.Set("Count", rowElements.Count);
            carbonObject.Add(calculatedMeasureList);
            foreach (var rowElement in rowElements)
            {
                var bareName = GetRowElementValue(rowElement, "MEASURE_NAME");
                var fqName = GetRowElementValue(rowElement, "MEASURE_UNIQUE_NAME");
                var caption = GetRowElementValue(rowElement, "MEASURE_CAPTION");
                var description = GetRowElementValue(rowElement, "DESCRIPTION");
                var expression = GetRowElementValue(rowElement, "EXPRESSION");
                var measureGroup = GetRowElementValue(rowElement, "MEASUREGROUP_NAME");
                var displayFolder = GetRowElementValue(rowElement, "MEASURE_DISPLAY_FOLDER");
                var formatString = GetRowElementValue(rowElement, "DEFAULT_FORMAT_STRING");

                calculatedMeasureList.Add(CalculatedMeasureExtractor.CreateCalculatedMeasureObject(fqName, measureGroup, caption, description, displayFolder, expression, formatString, bareName));
            }

            return true;
        }

        private static string GetRowElementValue(XContainer rowElement, string elementName)
        {
            if (rowElement == null)
            {
                return string.Empty;
            }

            return rowElement.Elements()
                .FirstOrDefault(x => string.Equals(x.Name.LocalName, elementName, StringComparison.OrdinalIgnoreCase))?.Value ?? string.Empty;
        }

        private static void PreProcessCarbonObject(ref Cube originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            reporter.RootMessageNode.Add(String.Format(
                System.Globalization.CultureInfo.CurrentCulture, 
                Resources.AmoCube_Reading_cube___0_____1__of__2_____, 
                originalObject.Name, itemIndex + 1, itemsCount), 
                StatusMessageType.Information);
        }

        /// <summary>
        /// Processes a cube after AMO properties have been read into the Carbon Object
        /// </summary>
        private static void PostProcessCarbonObject(ref Cube originalObject,
                                                    ICarbonObject carbonObject,
                                                    IFilterProvider filterProvider,
                                                    ref IProgressReporter reporter,
                                                    IReferenceResolver referenceResolver,
                                                    int itemIndex,
                                                    int itemsCount)
        {
            var queryProcess = false;
            try
            {
                queryProcess = ExtractCalculatedMeasuresViaQuery(originalObject, carbonObject, reporter);
            }
            catch (Exception ex)
            {
                // We want to swallow any exceptions because we don't want to blow up
                // the extraction, we will fall back to the regex anyhow
                Logger.ErrorFormat("Error while attempting to store measures via query for cube {0}", originalObject.Name);
                Logger.Error(ex);
            }

            if (queryProcess)
            {
                return;
            }
            
            Logger.ErrorFormat("Falling back to regular expression based calculated measure extraction for cube {0}", originalObject.Name);
            try
            {
                // Go grab the mdx script, parse it for calc members and associate them
                var mdxScripts = carbonObject.GetObjectByPath("./DefaultMdxScript/Commands/*");

                if (mdxScripts == null)
                {
                    Logger.ErrorFormat("Could not find default mdx script object for cube {0}", originalObject.Name);
                    return;
                }

                if (!mdxScripts.Properties.TryGetString("Text", out var mdxScript))
                {
                    Logger.ErrorFormat("Could not find default mdx script for cube {0}", originalObject.Name);
                    return;
                }

                // This is spotty at best, but it works for simple cases that the query extractor
                // chokes on.
                CalculatedMeasureExtractor.ExtractCalculatedMeasuresViaRegex(carbonObject, mdxScript);
            }
            catch (Exception ex)
            {
                // We want to swallow any exceptions because we don't want to blow up
                // the extraction
                Logger.ErrorFormat("Error while attempting to store measures via regex for cube {0}", originalObject.Name);
                Logger.Error(ex);
            }
        }

        /// <summary>
        /// Handles conversion of Cube AMO objects into Carbon Objects.
        /// </summary>
        /// <param name="originalObject">AMO Cube object to convert</param>
        /// <param name="carbonObject">Carbon Cube object to be converted</param>
        /// <param name="filterProvider">Provides the filtering of properties which are not needed thus not extracted.  AKA GUIDS</param>
        /// <param name="reporter">Handles error and progress reporting</param>
        /// <param name="referenceResolver">Stores and provides the ability to connect nodes together through their original reference paths</param>
        public static ICarbonObject Read(Cube originalObject,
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

            // Preprocess the Object
            Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture,
                                      "Began Processing Object {0}.{1} : Cube",
                                      carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                                      carbonObject.ObjectName));

            bool cancel = false;
            PreProcessCarbonObject(ref originalObject,
                                   carbonObject,
                                   filterProvider,
                                   ref reporter,
                                   referenceResolver,
                                   itemIndex,
                                   itemsCount,
                                   ref cancel);

            if (cancel)
            {
                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture,
                                          "Finished Processing Object {0}",
                                          carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() => ReadActions(originalObject,
                                      carbonObject,
                                      filterProvider,
                                      reporter,
                                      referenceResolver));
            Extract(() => ReadAggregationPrefix(originalObject,
                                                carbonObject,
                                                filterProvider));
            Extract(() => ReadAnnotations(originalObject,
                                          carbonObject,
                                          filterProvider,
                                          reporter,
                                          referenceResolver));
            Extract(() => ReadCollation(originalObject,
                                        carbonObject,
                                        filterProvider));
            Extract(() => ReadCreatedTimestamp(originalObject,
                                               carbonObject,
                                               filterProvider));
            Extract(() => ReadCubePermissions(originalObject,
                                              carbonObject,
                                              filterProvider,
                                              reporter,
                                              referenceResolver));
            Extract(() => ReadDataSource(originalObject,
                                         carbonObject,
                                         referenceResolver));
            Extract(() => ReadDataSourceView(originalObject,
                                             carbonObject,
                                             referenceResolver));
            Extract(() => ReadDefaultMdxScript(originalObject,
                                               carbonObject,
                                               filterProvider,
                                               reporter,
                                               referenceResolver));
            Extract(() => ReadDefaultMeasure(originalObject,
                                             carbonObject,
                                             filterProvider));
            Extract(() => ReadDescription(originalObject,
                                          carbonObject,
                                          filterProvider));
            Extract(() => ReadDimensions(originalObject,
                                         carbonObject,
                                         filterProvider,
                                         reporter,
                                         referenceResolver));
            Extract(() => ReadErrorConfiguration(originalObject,
                                                 carbonObject,
                                                 filterProvider,
                                                 reporter,
                                                 referenceResolver));
            Extract(() => ReadEstimatedRows(originalObject,
                                            carbonObject,
                                            filterProvider));
            Extract(() => ReadID(originalObject,
                                 carbonObject,
                                 filterProvider));
            Extract(() => ReadIsLoaded(originalObject,
                                       carbonObject,
                                       filterProvider));
            Extract(() => ReadKpis(originalObject,
                                   carbonObject,
                                   filterProvider,
                                   reporter,
                                   referenceResolver));
            Extract(() => ReadLanguage(originalObject,
                                       carbonObject,
                                       filterProvider));
            Extract(() => ReadLastProcessed(originalObject,
                                            carbonObject,
                                            filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject,
                                               carbonObject,
                                               filterProvider));
            Extract(() => ReadMdxScripts(originalObject,
                                         carbonObject,
                                         filterProvider,
                                         reporter,
                                         referenceResolver));
            Extract(() => ReadMeasureGroups(originalObject,
                                            carbonObject,
                                            filterProvider,
                                            reporter,
                                            referenceResolver));
            Extract(() => ReadName(originalObject,
                                   carbonObject,
                                   filterProvider));
            Extract(() => ReadParentServer(originalObject,
                                           carbonObject,
                                           referenceResolver));
            Extract(() => ReadPerspectives(originalObject,
                                           carbonObject,
                                           filterProvider,
                                           reporter,
                                           referenceResolver));
            Extract(() => ReadProactiveCaching(originalObject,
                                               carbonObject,
                                               filterProvider,
                                               reporter,
                                               referenceResolver));
            Extract(() => ReadProcessingMode(originalObject,
                                             carbonObject,
                                             filterProvider));
            Extract(() => ReadProcessingPriority(originalObject,
                                                 carbonObject,
                                                 filterProvider));
            Extract(() => ReadScriptCacheProcessingMode(originalObject,
                                                        carbonObject,
                                                        filterProvider));
            Extract(() => ReadScriptErrorHandlingMode(originalObject,
                                                      carbonObject,
                                                      filterProvider));
            Extract(() => ReadSiteID(originalObject,
                                     carbonObject,
                                     filterProvider));
            Extract(() => ReadSource(originalObject,
                                     carbonObject,
                                     filterProvider,
                                     reporter,
                                     referenceResolver));
            Extract(() => ReadState(originalObject,
                                    carbonObject,
                                    filterProvider));
            Extract(() => ReadStorageLocation(originalObject,
                                              carbonObject,
                                              filterProvider));
            Extract(() => ReadStorageMode(originalObject,
                                          carbonObject,
                                          filterProvider));
            Extract(() => ReadTranslations(originalObject,
                                           carbonObject,
                                           filterProvider,
                                           reporter,
                                           referenceResolver));
            Extract(() => ReadVisible(originalObject,
                                      carbonObject,
                                      filterProvider));

            // Post-processing of the object
            PostProcessCarbonObject(ref originalObject,
                                    carbonObject,
                                    filterProvider,
                                    ref reporter,
                                    referenceResolver,
                                    itemIndex,
                                    itemsCount);

            Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture,
                                      "Finished Processing Object {0}",
                                      carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadActions(Cube originalObject, 
                                        ICarbonObject carbonObject, 
                                        IFilterProvider filterProvider, 
                                        IProgressReporter reporter,
                                        IReferenceResolver referenceResolver)
        {
            CreateObject<ActionCollection>(carbonObject,
                                           "Actions",
                                           () => originalObject.Actions,
                                           AmoActionCollection.Read,
                                           filterProvider,
                                           reporter,
                                           referenceResolver);
        }

        private static void ReadAggregationPrefix(Cube originalObject,
                                                  ICarbonObject carbonObject,
                                                  IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "AggregationPrefix",
                                   () => originalObject.AggregationPrefix,
                                   filterProvider);
        }

        private static void ReadAnnotations(Cube originalObject, 
                                                     ICarbonObject carbonObject, 
                                                     IFilterProvider filterProvider, 
                                                     IProgressReporter reporter,
                                                     IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>(carbonObject,
                                               "Annotations",
                                               () => originalObject.Annotations,
                                               AmoAnnotationCollection.Read,
                                               filterProvider,
                                               reporter,
                                               referenceResolver);
        }

        private static void ReadCollation(Cube originalObject,
                                          ICarbonObject carbonObject,
                                          IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "Collation",
                                   () => originalObject.Collation,
                                   filterProvider);
        }

        private static void ReadCreatedTimestamp(Cube originalObject,
                                                 ICarbonObject carbonObject,
                                                 IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject,
                                     "CreatedTimestamp",
                                     () => originalObject.CreatedTimestamp,
                                     filterProvider);
        }

        private static void ReadCubePermissions(Cube originalObject, 
                                                ICarbonObject carbonObject, 
                                                IFilterProvider filterProvider, 
                                                IProgressReporter reporter,
                                                IReferenceResolver referenceResolver)
        {
            CreateObject<CubePermissionCollection>(carbonObject,
                                                   "CubePermissions",
                                                   () => originalObject.CubePermissions,
                                                   AmoCubePermissionCollection.Read,
                                                   filterProvider,
                                                   reporter,
                                                   referenceResolver);
        }

        private static void ReadDataSource(Cube originalObject,
                                           ICarbonObject carbonObject,
                                           IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<DataSource>(() => originalObject.DataSource,
                                                "DataSource",
                                                "Direct",
                                                carbonObject,
                                                referenceResolver);
        }

        private static void ReadDataSourceView(Cube originalObject,
                                               ICarbonObject carbonObject,
                                               IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<DataSourceView>(() => originalObject.DataSourceView,
                                                "DataSourceView",
                                                "Direct",
                                                carbonObject,
                                                referenceResolver);
        }

        private static void ReadDefaultMdxScript(Cube originalObject, 
                                                 ICarbonObject carbonObject, 
                                                 IFilterProvider filterProvider, 
                                                 IProgressReporter reporter,
                                                 IReferenceResolver referenceResolver)
        {
            CreateObject<MdxScript>(carbonObject,
                                    "DefaultMdxScript",
                                    () => originalObject.DefaultMdxScript,
                                    AmoMdxScript.Read,
                                    filterProvider,
                                    reporter,
                                    referenceResolver);
        }

        private static void ReadDefaultMeasure(Cube originalObject,
                                               ICarbonObject carbonObject,
                                               IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "DefaultMeasure",
                                   () => originalObject.DefaultMeasure,
                                   filterProvider);
        }

        private static void ReadDescription(Cube originalObject,
                                            ICarbonObject carbonObject,
                                            IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "Description",
                                   () => originalObject.Description,
                                   filterProvider);
        }

        private static void ReadDimensions(Cube originalObject, 
                                           ICarbonObject carbonObject, 
                                           IFilterProvider filterProvider, 
                                           IProgressReporter reporter,
                                           IReferenceResolver referenceResolver)
        {
            CreateObject<CubeDimensionCollection>(carbonObject,
                                                  "Dimensions",
                                                  () => originalObject.Dimensions,
                                                  AmoCubeDimensionCollection.Read,
                                                  filterProvider,
                                                  reporter,
                                                  referenceResolver);
        }

        private static void ReadErrorConfiguration(Cube originalObject, 
                                                   ICarbonObject carbonObject, 
                                                   IFilterProvider filterProvider, 
                                                   IProgressReporter reporter,
                                                   IReferenceResolver referenceResolver)
        {
            CreateObject<ErrorConfiguration>(carbonObject,
                                             "ErrorConfiguration",
                                             () => originalObject.ErrorConfiguration,
                                             AmoErrorConfiguration.Read,
                                             filterProvider,
                                             reporter,
                                             referenceResolver);
        }

        private static void ReadEstimatedRows(Cube originalObject,
                                              ICarbonObject carbonObject,
                                              IFilterProvider filterProvider)
        {
            CreateProperty<Int64>(carbonObject,
                                  "EstimatedRows",
                                  () => originalObject.EstimatedRows,
                                  filterProvider);
        }

        private static void ReadID(Cube originalObject,
                                   ICarbonObject carbonObject,
                                   IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "ID",
                                   () => originalObject.ID,
                                   filterProvider);
        }

        private static void ReadIsLoaded(Cube originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject,
                                    "IsLoaded",
                                    () => originalObject.IsLoaded,
                                    filterProvider);
        }

        private static void ReadKpis(Cube originalObject, 
                                     ICarbonObject carbonObject, 
                                     IFilterProvider filterProvider, 
                                     IProgressReporter reporter,
                                     IReferenceResolver referenceResolver)
        {
            CreateObject<KpiCollection>(carbonObject,
                                        "Kpis",
                                        () => originalObject.Kpis,
                                        AmoKpiCollection.Read,
                                        filterProvider,
                                        reporter,
                                        referenceResolver);
        }

        private static void ReadLanguage(Cube originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject,
                                  "Language",
                                  () => originalObject.Language,
                                  filterProvider);
        }

        private static void ReadLastProcessed(Cube originalObject,
                                              ICarbonObject carbonObject,
                                              IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject,
                                     "LastProcessed",
                                     () => originalObject.LastProcessed,
                                     filterProvider);
        }

        private static void ReadLastSchemaUpdate(Cube originalObject,
                                                 ICarbonObject carbonObject,
                                                 IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject,
                                     "LastSchemaUpdate",
                                     () => originalObject.LastSchemaUpdate,
                                     filterProvider);
        }

        private static void ReadMdxScripts(Cube originalObject,
                                           ICarbonObject carbonObject,
                                           IFilterProvider filterProvider,
                                           IProgressReporter reporter,
                                           IReferenceResolver referenceResolver)
        {
            CreateObject<MdxScriptCollection>(carbonObject,
                                              "MdxScripts",
                                              () => originalObject.MdxScripts,
                                              AmoMdxScriptCollection.Read,
                                              filterProvider,
                                              reporter,
                                              referenceResolver);
        }

        private static void ReadMeasureGroups(Cube originalObject, 
                                              ICarbonObject carbonObject, 
                                              IFilterProvider filterProvider, 
                                              IProgressReporter reporter,
                                              IReferenceResolver referenceResolver)
        {
            CreateObject<MeasureGroupCollection>(carbonObject,
                                                 "MeasureGroups",
                                                 () => originalObject.MeasureGroups,
                                                 AmoMeasureGroupCollection.Read,
                                                 filterProvider,
                                                 reporter,
                                                 referenceResolver);
        }

        private static void ReadName(Cube originalObject,
                                     ICarbonObject carbonObject,
                                     IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "Name",
                                   () => originalObject.Name,
                                   filterProvider);
        }

        private static void ReadParentServer(Cube originalObject,
                                             ICarbonObject carbonObject,
                                             IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Server>(() => originalObject.ParentServer,
                                                "ParentServer",
                                                "Direct",
                                                carbonObject,
                                                referenceResolver);
        }

        private static void ReadPerspectives(Cube originalObject, 
                                             ICarbonObject carbonObject, 
                                             IFilterProvider filterProvider, 
                                             IProgressReporter reporter,
                                             IReferenceResolver referenceResolver)
        {
            CreateObject<PerspectiveCollection>(carbonObject,
                                                "Perspectives",
                                                () => originalObject.Perspectives,
                                                AmoPerspectiveCollection.Read,
                                                filterProvider,
                                                reporter,
                                                referenceResolver);
        }

        private static void ReadProactiveCaching(Cube originalObject, 
                                                 ICarbonObject carbonObject, 
                                                 IFilterProvider filterProvider, 
                                                 IProgressReporter reporter,
                                                 IReferenceResolver referenceResolver)
        {
            CreateObject<ProactiveCaching>(carbonObject,
                                           "ProactiveCaching",
                                           () => originalObject.ProactiveCaching,
                                           AmoProactiveCaching.Read,
                                           filterProvider,
                                           reporter,
                                           referenceResolver);
        }

        private static void ReadProcessingMode(Cube originalObject,
                                               ICarbonObject carbonObject,
                                               IFilterProvider filterProvider)
        {
            CreateProperty<ProcessingMode>(carbonObject,
                                           "ProcessingMode",
                                           () => originalObject.ProcessingMode,
                                           filterProvider);
        }

        private static void ReadProcessingPriority(Cube originalObject,
                                                   ICarbonObject carbonObject,
                                                   IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject,
                                  "ProcessingPriority",
                                  () => originalObject.ProcessingPriority,
                                  filterProvider);
        }

        private static void ReadScriptCacheProcessingMode(Cube originalObject,
                                                          ICarbonObject carbonObject,
                                                          IFilterProvider filterProvider)
        {
            CreateProperty<ScriptCacheProcessingMode>(carbonObject,
                                                      "ScriptCacheProcessingMode",
                                                      () => originalObject.ScriptCacheProcessingMode,
                                                      filterProvider);
        }

        private static void ReadScriptErrorHandlingMode(Cube originalObject,
                                                        ICarbonObject carbonObject,
                                                        IFilterProvider filterProvider)
        {
            CreateProperty<ScriptErrorHandlingMode>(carbonObject,
                                                    "ScriptErrorHandlingMode",
                                                    () => originalObject.ScriptErrorHandlingMode,
                                                    filterProvider);
        }

        private static void ReadSiteID(Cube originalObject,
                                       ICarbonObject carbonObject,
                                       IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "SiteID",
                                   () => originalObject.SiteID,
                                   filterProvider);
        }

        private static void ReadSource(Cube originalObject, 
                                       ICarbonObject carbonObject, 
                                       IFilterProvider filterProvider, 
                                       IProgressReporter reporter,
                                       IReferenceResolver referenceResolver)
        {
            CreateObject<DataSourceViewBinding>(carbonObject,
                                                "Source",
                                                () => originalObject.Source,
                                                AmoDataSourceViewBinding.Read,
                                                filterProvider,
                                                reporter,
                                                referenceResolver);
        }

        private static void ReadState(Cube originalObject,
                                      ICarbonObject carbonObject,
                                      IFilterProvider filterProvider)
        {
            CreateProperty<AnalysisState>(carbonObject,
                                          "State",
                                          () => originalObject.State,
                                          filterProvider);
        }

        private static void ReadStorageLocation(Cube originalObject,
                                                ICarbonObject carbonObject,
                                                IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject,
                                   "StorageLocation",
                                   () => originalObject.StorageLocation,
                                   filterProvider);
        }

        private static void ReadStorageMode(Cube originalObject,
                                            ICarbonObject carbonObject,
                                            IFilterProvider filterProvider)
        {
            CreateProperty<StorageMode>(carbonObject,
                                        "StorageMode",
                                        () => originalObject.StorageMode,
                                        filterProvider);
        }

        private static void ReadTranslations(Cube originalObject, 
                                             ICarbonObject carbonObject, 
                                             IFilterProvider filterProvider, 
                                             IProgressReporter reporter,
                                             IReferenceResolver referenceResolver)
        {
            CreateObject<TranslationCollection>(carbonObject,
                                                "Translations",
                                                () => originalObject.Translations,
                                                AmoTranslationCollection.Read,
                                                filterProvider,
                                                reporter,
                                                referenceResolver);
        }

        private static void ReadVisible(Cube originalObject,
                                        ICarbonObject carbonObject,
                                        IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject,
                                    "Visible",
                                    () => originalObject.Visible,
                                    filterProvider);
        }

        /// <summary>
        /// Handles browsing of Cube AMO objects for dynamic CarbonObjectNode's.
        /// </summary>
        /// <param name="originalObject">AMO Cube object to browse</param>
        /// <param name="parent">Dynamic parent node to load the dynamic nodes onto</param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Cube originalObject,
                                                                            DynamicCarbonObjectNode parent,
                                                                            ISet<string> excludedTypeNames)
        {
            var shouldCancel = false;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Cube",
                                        parent.ObjectName));

            // Preprocess the Object
            if (shouldCancel)
            {
                return nodes;
            }

            Extract(() => BrowseDefaultMdxScript(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCubePermissions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePerspectives(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMeasureGroups(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMdxScripts(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseKpis(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseErrorConfiguration(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseActions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseProactiveCaching(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}",
                                        parent.ObjectName));
            
            return nodes;
        }

        private static void BrowseDefaultMdxScript(Cube originalObject,
                                               DynamicCarbonObjectNode parent,
                                               ISet<string> excludedTypeNames,
                                               IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "DefaultMdxScript",
                           () => originalObject.DefaultMdxScript,
                           excludedTypeNames,
                           AmoMdxScript.ReadDynamicNodes);
        }

        private static void BrowseTranslations(Cube originalObject,
                                               DynamicCarbonObjectNode parent,
                                               ISet<string> excludedTypeNames,
                                               IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Translations",
                           () => originalObject.Translations,
                           excludedTypeNames,
                           AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseDimensions(Cube originalObject,
                                            DynamicCarbonObjectNode parent,
                                            ISet<string> excludedTypeNames,
                                            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Dimensions",
                           () => originalObject.Dimensions,
                           excludedTypeNames,
                           AmoCubeDimensionCollection.ReadDynamicNodes);
        }

        private static void BrowseCubePermissions(Cube originalObject,
                                               DynamicCarbonObjectNode parent,
                                               ISet<string> excludedTypeNames,
                                               IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "CubePermissions",
                           () => originalObject.CubePermissions,
                           excludedTypeNames,
                           AmoCubePermissionCollection.ReadDynamicNodes);
        }

        private static void BrowsePerspectives(Cube originalObject,
                                               DynamicCarbonObjectNode parent,
                                               ISet<string> excludedTypeNames,
                                               IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Perspectives",
                           () => originalObject.Perspectives,
                           excludedTypeNames,
                           AmoPerspectiveCollection.ReadDynamicNodes);
        }

        private static void BrowseMeasureGroups(Cube originalObject,
                                             DynamicCarbonObjectNode parent,
                                             ISet<string> excludedTypeNames,
                                             IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "MeasureGroups",
                           () => originalObject.MeasureGroups,
                           excludedTypeNames,
                           AmoMeasureGroupCollection.ReadDynamicNodes);
        }

        private static void BrowseSource(Cube originalObject,
                                      DynamicCarbonObjectNode parent,
                                      ISet<string> excludedTypeNames,
                                      IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Source",
                           () => originalObject.Source,
                           excludedTypeNames,
                           AmoDataSourceViewBinding.ReadDynamicNodes);
        }

        private static void BrowseMdxScripts(Cube originalObject,
                                          DynamicCarbonObjectNode parent,
                                          ISet<string> excludedTypeNames,
                                          IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "MdxScripts",
                           () => originalObject.MdxScripts,
                           excludedTypeNames,
                           AmoMdxScriptCollection.ReadDynamicNodes);
        }

        private static void BrowseKpis(Cube originalObject,
                                    DynamicCarbonObjectNode parent,
                                    ISet<string> excludedTypeNames,
                                    IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Kpis",
                           () => originalObject.Kpis,
                           excludedTypeNames,
                           AmoKpiCollection.ReadDynamicNodes);
        }

        private static void BrowseErrorConfiguration(Cube originalObject,
                                                  DynamicCarbonObjectNode parent,
                                                  ISet<string> excludedTypeNames,
                                                  IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "ErrorConfiguration",
                           () => originalObject.ErrorConfiguration,
                           excludedTypeNames,
                           AmoErrorConfiguration.ReadDynamicNodes);
        }

        private static void BrowseActions(Cube originalObject,
                                       DynamicCarbonObjectNode parent,
                                       ISet<string> excludedTypeNames,
                                       IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Actions",
                           () => originalObject.Actions,
                           excludedTypeNames,
                           AmoActionCollection.ReadDynamicNodes);
        }

        private static void BrowseProactiveCaching(Cube originalObject,
                                                DynamicCarbonObjectNode parent,
                                                ISet<string> excludedTypeNames,
                                                IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "ProactiveCaching",
                           () => originalObject.ProactiveCaching,
                           excludedTypeNames,
                           AmoProactiveCaching.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Cube originalObject,
                                                  DynamicCarbonObjectNode parent,
                                                  ISet<string> excludedTypeNames,
                                                  IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent,
                           nodes,
                           "Annotations",
                           () => originalObject.Annotations,
                           excludedTypeNames,
                           AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
