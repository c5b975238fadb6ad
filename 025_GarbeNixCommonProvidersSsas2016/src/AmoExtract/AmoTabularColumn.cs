using System;
using System.Collections.Generic;
using System.Globalization;

using Microsoft.AnalysisServices.Tabular;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public partial class AmoTabularColumn : AmoExtractBase
	{
        #region PreProcessCarbonObject
        /// <summary>
        ///     Checks to see what sub type this object is
        /// </summary>
        /// <param name="originalObject">The original TOM object.</param>
        /// <param name="carbonObject">The loaded Carbon-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">The one-based index of the current item under processing.</param>
        /// <param name="itemsCount">The count of items to process.</param>
        /// <param name="cancel">When this method returns, contains a value of true if the caller should cancel 
        ///     processing after the return of this method, otherwise contains a value of false. This parameter is 
        ///     passed uninitialized.</param>
        private static void PreProcessCarbonObject(
            ref Microsoft.AnalysisServices.Tabular.Column originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            ref IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount,
            ref bool cancel)
        {
            var calcCol = originalObject as CalculatedColumn;
            if (calcCol != null)
            {
                AmoTabularCalculatedColumn.Read(
                    calcCol,
                    carbonObject,
                    filterProvider,
                    reporter,
                    referenceResolver,
                    itemIndex,
                    itemsCount
                );

                cancel = true;
                return;
            }

            var calcTableCol = originalObject as CalculatedTableColumn;
            if (calcTableCol != null)
            {
                AmoTabularCalculatedTableColumn.Read(
                    calcTableCol,
                    carbonObject,
                    filterProvider,
                    reporter,
                    referenceResolver,
                    itemIndex,
                    itemsCount
                );

                cancel = true;
                return;
            }

            var dataCol = originalObject as DataColumn;
            if (dataCol != null)
            {
                AmoTabularDataColumn.Read(
                    dataCol,
                    carbonObject,
                    filterProvider,
                    reporter,
                    referenceResolver,
                    itemIndex,
                    itemsCount
                );

                cancel = true;
                return;
            }

            var rowNumCol = originalObject as RowNumberColumn;
            if (rowNumCol != null)
            {
                AmoTabularRowNumberColumn.Read(
                    rowNumCol,
                    carbonObject,
                    filterProvider,
                    reporter,
                    referenceResolver,
                    itemIndex,
                    itemsCount
                );

                cancel = true;
                return;
            }
        }
        #endregion PreProcessCarbonObject

		/// <summary>
		///     Reads column objects
		/// </summary>
		/// <param name="originalObject">The original Column object.</param>
		/// <param name="carbonObject">The loaded Column-framework object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The progress reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">The one-based index of the current item under processing.</param>
		/// <param name="itemsCount">The count of items to process.</param>
		/// <returns>An extracted Column-framework object.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// Validate parameters
			if (carbonObject == null) throw new ArgumentNullException(nameof(carbonObject));
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularColumn", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			
			// If object processing was delegated, get out
			if (cancel)
			{
				Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject;
			}

			// Process properties
            Extract(() => ReadAlignment(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttributeHierarchy(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDataCategory(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayOrdinal(originalObject, carbonObject, filterProvider));
            Extract(() => ReadErrorMessage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFormatString(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsAvailableInMDX(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultImage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultLabel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsHidden(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsKey(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsNullable(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsUnique(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeepUniqueRows(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRefreshedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSortByColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSourceProviderType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSummarizeBy(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadTableDetailPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		#region Properties
        #region Alignment
        /// <summary>
        /// Reads the value of the Alignment property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadAlignment(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Alignment>(carbonObject, "Alignment", () => originalObject.Alignment, filterProvider);
        }

        #endregion Alignment
        #region Annotations
        /// <summary>
        /// Reads the value of the Annotations property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			CreateObject<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularColumnAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        #endregion Annotations
        #region AttributeHierarchy
        /// <summary>
        /// Reads the value of the AttributeHierarchy property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadAttributeHierarchy(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			CreateObject<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(carbonObject, "AttributeHierarchy", () => originalObject.AttributeHierarchy, AmoTabularAttributeHierarchy.Read, filterProvider, reporter, referenceResolver);
        }

        #endregion AttributeHierarchy
        #region DataCategory
        /// <summary>
        /// Reads the value of the DataCategory property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDataCategory(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "DataCategory", () => originalObject.DataCategory, filterProvider);
        }

        #endregion DataCategory
        #region DataType
        /// <summary>
        /// Reads the value of the DataType property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDataType(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<DataType>(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }

        #endregion DataType
        #region Description
        /// <summary>
        /// Reads the value of the Description property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        #endregion Description
        #region DisplayOrdinal
        /// <summary>
        /// Reads the value of the DisplayOrdinal property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDisplayOrdinal(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Int32>(carbonObject, "DisplayOrdinal", () => originalObject.DisplayOrdinal, filterProvider);
        }

        #endregion DisplayOrdinal
        #region ErrorMessage
        /// <summary>
        /// Reads the value of the ErrorMessage property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadErrorMessage(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
        }

        #endregion ErrorMessage
        #region FormatString
        /// <summary>
        /// Reads the value of the FormatString property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadFormatString(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
        }

        #endregion FormatString
        #region IsAvailableInMDX
        /// <summary>
        /// Reads the value of the IsAvailableInMDX property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsAvailableInMDX(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsAvailableInMDX", () => originalObject.IsAvailableInMDX, filterProvider);
        }

        #endregion IsAvailableInMDX
        #region IsDefaultImage
        /// <summary>
        /// Reads the value of the IsDefaultImage property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsDefaultImage(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsDefaultImage", () => originalObject.IsDefaultImage, filterProvider);
        }

        #endregion IsDefaultImage
        #region IsDefaultLabel
        /// <summary>
        /// Reads the value of the IsDefaultLabel property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsDefaultLabel(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsDefaultLabel", () => originalObject.IsDefaultLabel, filterProvider);
        }

        #endregion IsDefaultLabel
        #region IsHidden
        /// <summary>
        /// Reads the value of the IsHidden property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
        }

        #endregion IsHidden
        #region IsKey
        /// <summary>
        /// Reads the value of the IsKey property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsKey(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsKey", () => originalObject.IsKey, filterProvider);
        }

        #endregion IsKey
        #region IsNullable
        /// <summary>
        /// Reads the value of the IsNullable property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsNullable(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsNullable", () => originalObject.IsNullable, filterProvider);
        }

        #endregion IsNullable
        #region IsRemoved
        /// <summary>
        /// Reads the value of the IsRemoved property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        #endregion IsRemoved
        #region IsUnique
        /// <summary>
        /// Reads the value of the IsUnique property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsUnique(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "IsUnique", () => originalObject.IsUnique, filterProvider);
        }

        #endregion IsUnique
        #region KeepUniqueRows
        /// <summary>
        /// Reads the value of the KeepUniqueRows property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadKeepUniqueRows(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Boolean>(carbonObject, "KeepUniqueRows", () => originalObject.KeepUniqueRows, filterProvider);
        }

        #endregion KeepUniqueRows
        #region ModifiedTime
        /// <summary>
        /// Reads the value of the ModifiedTime property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        #endregion ModifiedTime
        #region Name
        /// <summary>
        /// Reads the value of the Name property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadName(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        #endregion Name
        #region ObjectType
        /// <summary>
        /// Reads the value of the ObjectType property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        #endregion ObjectType
        #region RefreshedTime
        /// <summary>
        /// Reads the value of the RefreshedTime property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadRefreshedTime(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<DateTime>(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
        }

        #endregion RefreshedTime
        #region SortByColumn
        /// <summary>
        /// Reads the value of the SortByColumn property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadSortByColumn(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			CreateObject<Microsoft.AnalysisServices.Tabular.Column>(carbonObject, "SortByColumn", () => originalObject.SortByColumn, Read, filterProvider, reporter, referenceResolver);
        }

        #endregion SortByColumn
        #region SourceProviderType
        /// <summary>
        /// Reads the value of the SourceProviderType property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadSourceProviderType(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<String>(carbonObject, "SourceProviderType", () => originalObject.SourceProviderType, filterProvider);
        }

        #endregion SourceProviderType
        #region State
        /// <summary>
        /// Reads the value of the State property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadState(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<ObjectState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        #endregion State
        #region StructureModifiedTime
        /// <summary>
        /// Reads the value of the StructureModifiedTime property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<DateTime>(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }

        #endregion StructureModifiedTime
        #region SummarizeBy
        /// <summary>
        /// Reads the value of the SummarizeBy property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadSummarizeBy(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<AggregateFunction>(carbonObject, "SummarizeBy", () => originalObject.SummarizeBy, filterProvider);
        }

        #endregion SummarizeBy
        #region Table
        /// <summary>
        /// Reads the value of the Table property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadTable(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
			CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }

        #endregion Table
        #region TableDetailPosition
        /// <summary>
        /// Reads the value of the TableDetailPosition property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadTableDetailPosition(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<Int32>(carbonObject, "TableDetailPosition", () => originalObject.TableDetailPosition, filterProvider);
        }

        #endregion TableDetailPosition
        #region Type
        /// <summary>
        /// Reads the value of the Type property.
        /// </summary>
        /// <param name="originalObject">The original Column object.</param>
        /// <param name="carbonObject">The loaded Column-framework object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadType(Microsoft.AnalysisServices.Tabular.Column originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			CreateProperty<ColumnType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        #endregion Type
        #endregion Properties

		#region reading dynamic objects

		static partial void DynamicPreprocessing(Microsoft.AnalysisServices.Tabular.Column originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, ref bool continueProcessing);

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Column originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{		
		    var continueProcessing = true;

            DynamicPreprocessing(originalObject, parent, excludedTypeNames, ref continueProcessing);

            var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularColumn", parent.ObjectName));

			if (!continueProcessing)
			{
				// No Dynamic Processing
				return nodes;
			}

			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseSortByColumn(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAttributeHierarchy(originalObject, parent, excludedTypeNames, nodes));		
	
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		#region Annotations
		/// <summary>
		/// Browses the value of the Annotations property.
		/// </summary>
		/// <param name="originalObject">The original Column object.</param>
		/// <param name="parent">The parent for the created nodes.</param>
		/// <param name="excludedTypeNames">The collection of excluded type names.</param>
		/// <param name="nodes">The collections of nodes found by the browse method.</param>
		private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Column originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularColumnAnnotationCollection.ReadDynamicNodes);
		}
		#endregion Annotations
		#region SortByColumn
		/// <summary>
		/// Browses the value of the SortByColumn property.
		/// </summary>
		/// <param name="originalObject">The original Column object.</param>
		/// <param name="parent">The parent for the created nodes.</param>
		/// <param name="excludedTypeNames">The collection of excluded type names.</param>
		/// <param name="nodes">The collections of nodes found by the browse method.</param>
		private static void BrowseSortByColumn(Microsoft.AnalysisServices.Tabular.Column originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.Tabular.Column>(parent, nodes, "SortByColumn", () => originalObject.SortByColumn, excludedTypeNames, ReadDynamicNodes);
		}
		#endregion SortByColumn
		#region AttributeHierarchy
		/// <summary>
		/// Browses the value of the AttributeHierarchy property.
		/// </summary>
		/// <param name="originalObject">The original Column object.</param>
		/// <param name="parent">The parent for the created nodes.</param>
		/// <param name="excludedTypeNames">The collection of excluded type names.</param>
		/// <param name="nodes">The collections of nodes found by the browse method.</param>
		private static void BrowseAttributeHierarchy(Microsoft.AnalysisServices.Tabular.Column originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(parent, nodes, "AttributeHierarchy", () => originalObject.AttributeHierarchy, excludedTypeNames, AmoTabularAttributeHierarchy.ReadDynamicNodes);
		}
		#endregion AttributeHierarchy
		#endregion reading dynamic objects
	}
}
