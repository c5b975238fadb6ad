namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Extracts information from a Microsoft.AnalysisServices.Tabular.QueryPartitionSource and inserts it into a carbon object
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularQueryPartitionSource : AmoExtractBase
    {

        #region Property Extractors

        /// <summary>
        /// Reads the 'DataSourceName' property from an Microsoft.AnalysisServices.Tabular.QueryPartitionSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadDataSourceName(QueryPartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "DataSourceName", () => originalObject.DataSource.Name, filterProvider);
        }

        #endregion

        #region Object Extractors

        /// <summary>
        /// Allows for a query partition to be modified before it is parsed
        /// </summary>
        /// <param name="originalObject">
        /// the Microsoft.AnalysisServices.Tabular.QueryPartitionSource to parse
        /// </param>
        /// <param name="carbonObject">
        /// the carbonObject that represents the QueryPartitionSource
        /// </param>
        /// <param name="filterProvider">
        /// the provider that filters carbon objects
        /// </param>
        /// <param name="reporter">
        /// the progress reporter
        /// </param>
        /// <param name="referenceResolver">
        /// handles entity references
        /// </param>
        /// <param name="itemIndex">
        /// the item index of the current extraction (index of currently processing table)
        /// </param>
        /// <param name="itemsCount">
        /// the item count of the current extraction (number of tables)
        /// </param>
        /// <param name="cancel">
        /// True if the carbon object does not need to be read (it has been modified in the preprocessing
        /// </param>
        private static void PreProcessCarbonObject(ref QueryPartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            ReadDataSourceName(originalObject, carbonObject, filterProvider);
        }

        /// <summary>
        /// Extracts the data from the given Microsoft.AnalysisServices.Tabular.QueryPartitionSource using the given carbonObject.
        /// </summary>
        /// <param name="originalObject">
        /// The source AMO analysis services object
        /// </param>
        /// <param name="carbonObject">
        /// The Carbon data, null if object can't be found
        /// </param>
        /// <param name="filterProvider">
        /// Filter properties that shouldn't be extracted
        /// </param>
        /// <param name="reporter">
        /// Processing details
        /// </param>
        /// <param name="referenceResolver">
        /// Resolve references to other carbon items
        /// </param>
        /// <param name="itemIndex">
        /// Represents the number of this entity relative to the main entity that is being staged
        /// </param>
        /// <param name="itemsCount">
        /// Represents the total number of this entity relative to the main entity that is being staged
        /// </param>
        /// <returns>
        /// The extracted Carbon data
        /// </returns>
             public static ICarbonObject Read(QueryPartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
             {
                 if (carbonObject == null)
                 {
                     throw new ArgumentNullException("carbonObject");
                 }

                 ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularQueryPartitionSource", carbonObject.Parent == null ? string.Empty : ((carbonObject.Parent.ObjectName)), ((carbonObject.ObjectName))));

                 var cancel = false;
                 PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

                 if (cancel)
                 {
                     ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((carbonObject.ObjectName))));
                     return carbonObject;
                 }

    Extract(() => ReadDataSource(originalObject, carbonObject, referenceResolver));
    Extract(() => ReadPartition(originalObject, carbonObject, referenceResolver));
    Extract(() => ReadQuery(originalObject, carbonObject, filterProvider));

                 ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((carbonObject.ObjectName))));
                 return carbonObject;
             }

        #region Object Extractors

        /// <summary>
        /// Extracts the "DataSource" object references from the passed object and adds it to the correct carbon object
        /// </summary>
        /// <param name="originalObject">The object to extract references from.</param>
        /// <param name="carbonObject">The carbon object to add the reference to.</param>
        /// <param name="referenceResolver">Allows us to link with other objects</param>
        private static void ReadDataSource(QueryPartitionSource originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<DataSource>(() => originalObject.DataSource, "DataSource", "Direct", carbonObject, referenceResolver);
        }

        #endregion

        #region Object Extractors

        /// <summary>
        /// Extracts the "Partition" object references from the passed object and adds it to the correct carbon object
        /// </summary>
        /// <param name="originalObject">The object to extract references from.</param>
        /// <param name="carbonObject">The carbon object to add the reference to.</param>
        /// <param name="referenceResolver">Allows us to link with other objects</param>
        private static void ReadPartition(QueryPartitionSource originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Partition>(() => originalObject.Partition, "Partition", "Direct", carbonObject, referenceResolver);
        }

        #endregion

        #region Property Extractors

        /// <summary>
        /// Reads the 'Query' property from an Microsoft.AnalysisServices.Tabular.QueryPartitionSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadQuery(QueryPartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Query", () => originalObject.Query, filterProvider);
        }

        #endregion
        #endregion

        #region Dynamic Extractors

        /// <summary>
        /// Considers the current AMO object for conversion to Carbon
        /// </summary> 
        /// <param name="originalObject">
        /// The object to extract
        /// </param>
        /// <param name="parent">
        /// The parent nodes
        /// </param>
        /// <param name="excludedTypeNames">
        /// A list of entities to exclude from the extraction process
        /// </param>
        /// <returns>
        /// An enumerable set of dynamic nodes
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(QueryPartitionSource originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool UseDynamic = true;

            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularQueryPartitionSource", parent.ObjectName));
            
            if (!UseDynamic)
            {
                return nodes;
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
        #endregion
    }
}
