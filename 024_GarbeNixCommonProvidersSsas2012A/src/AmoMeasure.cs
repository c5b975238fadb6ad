namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Generated code.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMeasure : AmoExtractBase
    {
        /// <summary>
        /// Used to parse data from an object.
        /// </summary>
        /// <param name="originalObject">Object parsed.</param>
        /// <param name="carbonObject">Object to be parsed into.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">The index of the item.</param>
        /// <param name="itemsCount">The count of items.</param>
        /// <returns>The converted carbon object.</returns>
        public static ICarbonObject Read(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Measure", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadAggregateFunction(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadBackColor(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadDataType(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadDescription(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadDisplayFolder(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadFontFlags(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadFontName(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadFontSize(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadForeColor(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadFormatString(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadID(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadIsLinked(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadMeasureExpression(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadName(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadParentCube(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadParentDatabase(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadParentServer(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadSiteID(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.ReadVisible(originalObject, carbonObject, filterProvider);
            });
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region clr specific        
        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.AggregateFunction"/> to <see cref="ICarbonObject.AggregateFunction"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadAggregateFunction(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<AggregationFunction>(carbonObject, "AggregateFunction", () => originalObject.AggregateFunction, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Annotations"/> to <see cref="ICarbonObject.Annotations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadAnnotations(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.BackColor"/> to <see cref="ICarbonObject.BackColor"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadBackColor(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "BackColor", () => originalObject.BackColor, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.DataType"/> to <see cref="ICarbonObject.DataType"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDataType(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<MeasureDataType>(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Description"/> to <see cref="ICarbonObject.Description"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDescription(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.DisplayFolder"/> to <see cref="ICarbonObject.DisplayFolder"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadDisplayFolder(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "DisplayFolder", () => originalObject.DisplayFolder, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.FontFlags"/> to <see cref="ICarbonObject.FontFlags"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadFontFlags(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "FontFlags", () => originalObject.FontFlags, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.FontName"/> to <see cref="ICarbonObject.FontName"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadFontName(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "FontName", () => originalObject.FontName, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.FontSize"/> to <see cref="ICarbonObject.FontSize"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadFontSize(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "FontSize", () => originalObject.FontSize, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.ForeColor"/> to <see cref="ICarbonObject.ForeColor"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadForeColor(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ForeColor", () => originalObject.ForeColor, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.FormatString"/> to <see cref="ICarbonObject.FormatString"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadFormatString(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.ID"/> to <see cref="ICarbonObject.ID"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadID(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.IsLinked"/> to <see cref="ICarbonObject.IsLinked"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsLinked(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsLinked", () => originalObject.IsLinked, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.MeasureExpression"/> to <see cref="ICarbonObject.MeasureExpression"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadMeasureExpression(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "MeasureExpression", () => originalObject.MeasureExpression, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Name"/> to <see cref="ICarbonObject.Name"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadName(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.ParentCube"/> to <see cref="ICarbonObject.ParentCube"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentCube(Measure originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.ParentDatabase"/> to <see cref="ICarbonObject.ParentDatabase"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentDatabase(Measure originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.ParentServer"/> to <see cref="ICarbonObject.ParentServer"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentServer(Measure originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.SiteID"/> to <see cref="ICarbonObject.SiteID"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadSiteID(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Source"/> to <see cref="ICarbonObject.Source"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadSource(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "Source", () => originalObject.Source, AmoDataItem.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Translations"/> to <see cref="ICarbonObject.Translations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadTranslations(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.Measure.Visible"/> to <see cref="ICarbonObject.Visible"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadVisible(Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
        }
        #endregion clr specific

        /// <summary>
        /// Gets the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The excluded types.</param>
        /// <returns>The collection of child nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var canDynamicLoad = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Measure", parent.ObjectName));
            if (!canDynamicLoad)
            {
                return nodes;
            }

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.BrowseSource(originalObject, parent, excludedTypeNames, nodes);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.BrowseTranslations(originalObject, parent, excludedTypeNames, nodes);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoMeasure.BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
            });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        #region clr specific
        /// <summary>
        /// Browses <see cref="Microsoft.AnalysisServices.Measure.Source"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The items to exclude.</param>
        /// <param name="nodes">The nodes to retrieve.</param>
        private static void BrowseSource(Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoDataItem.ReadDynamicNodes);
        }

        /// <summary>
        /// Browses <see cref="Microsoft.AnalysisServices.Measure.Translations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The items to exclude.</param>
        /// <param name="nodes">The nodes to retrieve.</param>
        private static void BrowseTranslations(Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

        /// <summary>
        /// Browses <see cref="Microsoft.AnalysisServices.Measure.Annotations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The items to exclude.</param>
        /// <param name="nodes">The nodes to retrieve.</param>
        private static void BrowseAnnotations(Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion clr specific
    }
}
