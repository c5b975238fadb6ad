namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using Ssas = Microsoft.AnalysisServices.Tabular;

    /// <summary>
    /// Extract reading methods for Ssas.Culture.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularCulture : AmoExtractBase
    {
        /// <summary>
        /// Read this class and all its children.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        /// <param name="reporter">Reporter.</param>
        /// <param name="referenceResolver">Reference Resolver.</param>
        /// <param name="itemIndex">Index of this item within its parent.</param>
        /// <param name="itemsCount">Total number of siblings.</param>
        /// <returns>Carbon Object.</returns>
        public static ICarbonObject Read(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularCulture", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));

            Extract(() => ReadLinguisticMetadata(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));

            Extract(() => ReadName(originalObject, carbonObject, filterProvider));

            Extract(() => ReadObjectTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));

            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        /// <summary>
        /// Read the Annotations property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        /// <param name="reporter">Progress Reporter.</param>
        /// <param name="referenceResolver">Reference Resolver.</param>
        private static void ReadAnnotations(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Ssas.CultureAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularCultureAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Read the IsRemoved property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadIsRemoved(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        /// <summary>
        /// Read the LinguisticMetadata property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        /// <param name="reporter">Progress Reporter.</param>
        /// <param name="referenceResolver">Reference Resolver.</param>
        private static void ReadLinguisticMetadata(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Ssas.LinguisticMetadata>(carbonObject, "LinguisticMetadata", () => originalObject.LinguisticMetadata, AmoTabularLinguisticMetadata.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Read the ModifiedTime property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadModifiedTime(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        /// <summary>
        /// Read the Name property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadName(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Read the ObjectTranslations property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        /// <param name="reporter">Progress Reporter.</param>
        /// <param name="referenceResolver">Reference Resolver.</param>
        private static void ReadObjectTranslations(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Ssas.ObjectTranslationCollection>(carbonObject, "ObjectTranslations", () => originalObject.ObjectTranslations, AmoTabularObjectTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Read the ObjectType property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadObjectType(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Ssas.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        /// <summary>
        /// Read the StructureModifiedTime property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadStructureModifiedTime(Ssas.Culture originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }

        /// <summary>
        /// Read the CarbonNodes of this class.
        /// </summary>
        /// <param name="originalObject">Original Object</param>
        /// <param name="parent">Parent Node</param>
        /// <param name="excludedTypeNames">Excluded Type Names</param>
        /// <returns>Carbon Nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Ssas.Culture originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularCulture", parent.ObjectName));

            Extract(() => BrowseObjectTranslations(originalObject, parent, excludedTypeNames, nodes));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Extract(() => BrowseLinguisticMetadata(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        /// <summary>
        /// Browse the ObjectTranslations collection
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="parent">Parent Node.</param>
        /// <param name="excludedTypeNames">Excluded Type Names.</param>
        /// <param name="nodes">Node list.</param>
        private static void BrowseObjectTranslations(Ssas.Culture originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Ssas.ObjectTranslationCollection>(parent, nodes, "ObjectTranslations", () => originalObject.ObjectTranslations, excludedTypeNames, AmoTabularObjectTranslationCollection.ReadDynamicNodes);
        }

        /// <summary>
        /// Browse the Annotations collection
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="parent">Parent Node.</param>
        /// <param name="excludedTypeNames">Excluded Type Names.</param>
        /// <param name="nodes">Node list.</param>
        private static void BrowseAnnotations(Ssas.Culture originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Ssas.CultureAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularCultureAnnotationCollection.ReadDynamicNodes);
        }

        /// <summary>
        /// Browse the LinguisticMetadata property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="parent">Parent node.</param>
        /// <param name="excludedTypeNames">Excluded Type Names.</param>
        /// <param name="nodes">Node list.</param>
        private static void BrowseLinguisticMetadata(Ssas.Culture originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Ssas.LinguisticMetadata>(parent, nodes, "LinguisticMetadata", () => originalObject.LinguisticMetadata, excludedTypeNames, AmoTabularLinguisticMetadata.ReadDynamicNodes);
        }
    }
}
