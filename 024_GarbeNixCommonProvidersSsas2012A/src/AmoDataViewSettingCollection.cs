namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Extraction methods for the BIDS helper object System.Data.DataViewSettingCollection
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public partial class AmoDataViewSettingCollection : AmoExtractBase
    {
        /// <summary>
        /// Extracts a System.Data.DataViewSettingCollection.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper System.Data.DataViewSettingCollection to Read.</param>
        /// <param name="carbonObject">The parent Carbon Metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">Index of the item.</param>
        /// <param name="itemsCount">The items count.</param>
        /// <returns>System.Data.DataViewSettingCollection.</returns>
        /// <exception cref="System.ArgumentNullException">carbonObject</exception>
        public static CarbonFramework.ICarbonObject Read(System.Data.DataViewSettingCollection originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataViewSettingCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            AmoExtractBase.Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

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
        private static void ReadCount(System.Data.DataViewSettingCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        /// <summary>
        /// Extracts the IsReadOnly.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsReadOnly(System.Data.DataViewSettingCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        /// <summary>
        /// Extracts the IsSynchronized.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="carbonObject">The parent Carbon metadata.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadIsSynchronized(System.Data.DataViewSettingCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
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
        private static void ReadItem(System.Data.DataViewSettingCollection originalObject, CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            ProviderExtractBase.CreateCollection<System.Data.DataViewSetting>(originalObject, carbonObject, AmoDataViewSetting.Read, item => CarbonFramework.Providers.ProviderExtractBase.CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }
    }
}
