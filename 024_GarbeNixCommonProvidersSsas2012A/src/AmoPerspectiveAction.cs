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
    public class AmoPerspectiveAction : AmoExtractBase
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
        public static ICarbonObject Read(PerspectiveAction originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveAction", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadAction(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadActionID(originalObject, carbonObject, filterProvider);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadParentCube(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadParentDatabase(originalObject, carbonObject, referenceResolver);
            });

            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.ReadParentServer(originalObject, carbonObject, referenceResolver);
            });
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region clr specific        
        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.Action"/> to <see cref="ICarbonObject.Action"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadAction(PerspectiveAction originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Action>(() => originalObject.Action, "Action", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.ActionID"/> to <see cref="ICarbonObject.ActionID"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        private static void ReadActionID(PerspectiveAction originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ActionID", () => originalObject.ActionID, filterProvider);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.Annotations"/> to <see cref="ICarbonObject.Annotations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadAnnotations(PerspectiveAction originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.ParentCube"/> to <see cref="ICarbonObject.ParentCube"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentCube(PerspectiveAction originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.ParentDatabase"/> to <see cref="ICarbonObject.ParentDatabase"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentDatabase(PerspectiveAction originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Utility method to convert <see cref="Microsoft.AnalysisServices.PerspectiveAction.ParentServer"/> to <see cref="ICarbonObject.ParentServer"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The target object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ReadParentServer(PerspectiveAction originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        #endregion clr specific

        /// <summary>
        /// Gets the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The excluded types.</param>
        /// <returns>The collection of child nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveAction originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var canDynamicLoad = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveAction", parent.ObjectName));
            if (!canDynamicLoad)
            {
                return nodes;
            }
            AmoExtractBase.Extract(() =>
            {
                AmoPerspectiveAction.BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
            });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        #region clr specific
        /// <summary>
        /// Browses <see cref="Microsoft.AnalysisServices.PerspectiveAction.Annotations"/>
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The items to exclude.</param>
        /// <param name="nodes">The nodes to retrieve.</param>
        private static void BrowseAnnotations(PerspectiveAction originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion clr specific
    }
}
