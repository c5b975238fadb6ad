using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Defines extraction components from "AMO.Translation" type.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTranslation : AmoExtractBase
    {
        #region Methods

        /// <summary>
        /// Extracts <see cref="Translation"/> from original object into <see cref="ICarbonObject"/>. 
        /// All the Read methods accept optional <see cref="IFilterProvider"/>, <see cref="IProgressReporter"/> and initialized <see cref="IReferenceResolver"/> 
        /// for the location of original source object in the schema tree.
        /// </summary>
        public static ICarbonObject Read(
            Translation originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Translation",
                                                                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // read common properties
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCollectionCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayFolder(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLanguage(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            // return created object
            return carbonObject;
        }

        /// <summary>
        /// Reads property Annotations on server itself
        /// </summary>
        private static void ReadAnnotations(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // read sub-object properties
            CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => ((ModelComponent)originalObject).Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Reads property Caption on server itself
        /// </summary>
        private static void ReadCaption(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "Caption", () => originalObject.Caption, filterProvider);
        }

        /// <summary>
        /// Reads property CollectionCaption on server itself
        /// </summary>
        private static void ReadCollectionCaption(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "CollectionCaption", () => originalObject.CollectionCaption, filterProvider);
        }

        /// <summary>
        /// Reads property Description on server itself
        /// </summary>
        private static void ReadDescription(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        /// <summary>
        /// Reads property DisplayFolder on server itself
        /// </summary>
        private static void ReadDisplayFolder(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "DisplayFolder", () => originalObject.DisplayFolder, filterProvider);
        }

        /// <summary>
        /// Reads property Language on server itself
        /// </summary>
        private static void ReadLanguage(Translation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<Int32>(carbonObject, "Language", () => originalObject.Language, filterProvider);
        }

        /// <summary>
        /// Reads dynamic child nodes specified db, (server is specified with object itself)
        /// </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Translation originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            // This can be set to a type specific predicate if need arises...
            Boolean process = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Translation", parent.ObjectName));

            if (!process)
                return nodes;

            // read children if child type has dynamic nodes
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAnnotations(Translation originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => ((ModelComponent)originalObject).Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }

        #endregion
    }
}
