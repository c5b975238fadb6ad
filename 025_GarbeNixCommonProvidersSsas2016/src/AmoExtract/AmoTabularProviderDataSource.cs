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
    /// Extracts information from a Microsoft.AnalysisServices.Tabular.ProviderDataSource and inserts it into a carbon object
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularProviderDataSource : AmoExtractBase
    {
        /// <summary>
        /// Extracts the data from the given Microsoft.AnalysisServices.Tabular.ProviderDataSource using the given carbonObject.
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
             public static ICarbonObject Read(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
             {
                 if (carbonObject == null)
                 {
                     throw new ArgumentNullException("carbonObject");
                 }

                 ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularProviderDataSource", carbonObject.Parent == null ? string.Empty : ((carbonObject.Parent.ObjectName)), ((carbonObject.ObjectName))));

    Extract(() => ReadAccount(originalObject, carbonObject, filterProvider));
    Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
    Extract(() => ReadConnectionString(originalObject, carbonObject, filterProvider));
    Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
    Extract(() => ReadImpersonationMode(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsolation(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
    Extract(() => ReadMaxConnections(originalObject, carbonObject, filterProvider));
    Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
    Extract(() => ReadName(originalObject, carbonObject, filterProvider));
    Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
    Extract(() => ReadPassword(originalObject, carbonObject, filterProvider));
    Extract(() => ReadProvider(originalObject, carbonObject, filterProvider));
    Extract(() => ReadTimeout(originalObject, carbonObject, filterProvider));
    Extract(() => ReadType(originalObject, carbonObject, filterProvider));

                 ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((carbonObject.ObjectName))));
                 return carbonObject;
             }

        #region Property Extractors

        /// <summary>
        /// Reads the 'Account' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadAccount(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Account", () => originalObject.Account, filterProvider);
        }

        #endregion

        #region Object Extractors

        /// <summary>
        /// Extracts the "Annotations" object references from the passed object and adds it to the correct carbon object
        /// </summary>
        /// <param name="originalObject">The object to extract references from.</param>
        /// <param name="carbonObject">The carbon object to add the reference to.</param>
        /// <param name="referenceResolver">Allows us to link with other objects</param>
        private static void ReadAnnotations(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<DataSourceAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularDataSourceAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        #endregion

        #region Property Extractors

        /// <summary>
        /// Reads the 'ConnectionString' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadConnectionString(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ConnectionString", () => originalObject.ConnectionString, filterProvider);
        }

        /// <summary>
        /// Reads the 'Description' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadDescription(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        /// <summary>
        /// Reads the 'ImpersonationMode' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadImpersonationMode(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ImpersonationMode>(carbonObject, "ImpersonationMode", () => originalObject.ImpersonationMode, filterProvider);
        }

        /// <summary>
        /// Reads the 'Isolation' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadIsolation(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DatasourceIsolation>(carbonObject, "Isolation", () => originalObject.Isolation, filterProvider);
        }

        /// <summary>
        /// Reads the 'IsRemoved' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadIsRemoved(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        /// <summary>
        /// Reads the 'MaxConnections' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadMaxConnections(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<int>(carbonObject, "MaxConnections", () => originalObject.MaxConnections, filterProvider);
        }

        /// <summary>
        /// Reads the 'ModifiedTime' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadModifiedTime(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        /// <summary>
        /// Reads the 'Name' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadName(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Reads the 'ObjectType' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadObjectType(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        /// <summary>
        /// Reads the 'Password' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadPassword(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Password", () => originalObject.Password, filterProvider);
        }

        /// <summary>
        /// Reads the 'Provider' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadProvider(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Provider", () => originalObject.Provider, filterProvider);
        }

        /// <summary>
        /// Reads the 'Timeout' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadTimeout(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<int>(carbonObject, "Timeout", () => originalObject.Timeout, filterProvider);
        }

        /// <summary>
        /// Reads the 'Type' property from an Microsoft.AnalysisServices.Tabular.ProviderDataSource
        /// and adds it to the given carbon object.
        /// </summary> 
        private static void ReadType(ProviderDataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DataSourceType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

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
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ProviderDataSource originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool UseDynamic = true;

            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularProviderDataSource", parent.ObjectName));
            
            if (!UseDynamic)
            {
                return nodes;
            }
    Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes ));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
            private static void BrowseAnnotations(ProviderDataSource originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
            {

                ProviderExtractBase.AddDynamicNode<DataSourceAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularDataSourceAnnotationCollection.ReadDynamicNodes);
            }
        #endregion
    }
}
