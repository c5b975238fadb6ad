namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using Ssas = Microsoft.AnalysisServices.Tabular;

    /// <summary>
    /// Extract reading methods for Ssas.NamedExpression.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularNamedExpression : AmoExtractBase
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
        public static ICarbonObject Read(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularNamedExpression", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

            Extract(() => ReadExpression(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));

            Extract(() => ReadKind(originalObject, carbonObject, filterProvider));

            Extract(() => ReadModel(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));

            Extract(() => ReadName(originalObject, carbonObject, filterProvider));

            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));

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
        private static void ReadAnnotations(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Ssas.NamedExpressionAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularNamedExpressionAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Read the Description property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadDescription(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        /// <summary>
        /// Read the Expression property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadExpression(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Expression", () => originalObject.Expression, filterProvider);
        }

        /// <summary>
        /// Read the IsRemoved property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadIsRemoved(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        /// <summary>
        /// Read the Kind property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadKind(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Ssas.ExpressionKind>(carbonObject, "Kind", () => originalObject.Kind, filterProvider);
        }

        /// <summary>
        /// Read the Model property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        /// <param name="reporter">Progress Reporter.</param>
        /// <param name="referenceResolver">Reference Resolver.</param>
        private static void ReadModel(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Ssas.Model>(carbonObject, "Model", () => originalObject.Model, AmoTabularModel.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Read the ModifiedTime property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadModifiedTime(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        /// <summary>
        /// Read the Name property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadName(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Read the ObjectType property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="carbonObject">Carbon Object.</param>
        /// <param name="filterProvider">Filter Provider.</param>
        private static void ReadObjectType(Ssas.NamedExpression originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Ssas.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        /// <summary>
        /// Read the CarbonNodes of this class.
        /// </summary>
        /// <param name="originalObject">Original Object</param>
        /// <param name="parent">Parent Node</param>
        /// <param name="excludedTypeNames">Excluded Type Names</param>
        /// <returns>Carbon Nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Ssas.NamedExpression originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularNamedExpression", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Extract(() => BrowseModel(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        /// <summary>
        /// Browse the Annotations collection
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="parent">Parent Node.</param>
        /// <param name="excludedTypeNames">Excluded Type Names.</param>
        /// <param name="nodes">Node list.</param>
        private static void BrowseAnnotations(Ssas.NamedExpression originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Ssas.NamedExpressionAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularNamedExpressionAnnotationCollection.ReadDynamicNodes);
        }

        /// <summary>
        /// Browse the Model property.
        /// </summary>
        /// <param name="originalObject">Original Object.</param>
        /// <param name="parent">Parent node.</param>
        /// <param name="excludedTypeNames">Excluded Type Names.</param>
        /// <param name="nodes">Node list.</param>
        private static void BrowseModel(Ssas.NamedExpression originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Ssas.Model>(parent, nodes, "Model", () => originalObject.Model, excludedTypeNames, AmoTabularModel.ReadDynamicNodes);
        }
    }
}
