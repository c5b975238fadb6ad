namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;

    using System;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Extraction of Microsoft.AnalysisServices.PartitionCollection
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public partial class AmoPartitionCollection : AmoExtractBase
    {
        /// <summary>
        /// Extracts a Microsoft.AnalysisServices.PartitionCollection.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Microsoft.AnalysisServices.PartitionCollection to Read.</param>
        /// <param name="carbonObject">The parent Carbon Metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">Index of the item.</param>
        /// <param name="itemsCount">The items count.</param>
        /// <returns>Microsoft.AnalysisServices.PartitionCollection.</returns>
        /// <exception cref="System.ArgumentNullException">carbonObject</exception>
        public static CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PartitionCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            AmoExtractBase.Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            AmoExtractBase.Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));

            AmoExtractBase.Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

            AmoExtractBase.Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));

            AmoExtractBase.Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        /// <summary>
        /// Extracts the Count.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadCount(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        /// <summary>
        /// Extracts the IsFixedSize.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsFixedSize(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        /// <summary>
        /// Extracts the IsReadOnly.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsReadOnly(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        /// <summary>
        /// Extracts the IsSynchronized.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsSynchronized(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        /// <summary>
        /// Extracts the Item.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadItem(Microsoft.AnalysisServices.PartitionCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection<Partition>(originalObject, carbonObject, AmoPartition.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
    }
}
