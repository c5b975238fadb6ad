using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;

using GarbeNix.Common.Sql;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Extract methods for the MdxScript type.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMdxScript : AmoExtractBase
    {
        private static void PostProcessCarbonObject(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            ref Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider, 
            ref CarbonFramework.Providers.IProgressReporter reporter, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver, 
            int itemIndex, 
            int itemsCount)
        {
            // Get a lookup dictionary of calculation names to corresponding objects
            var calculationsLookup = new Dictionary<string, CarbonFramework.ICarbonObject>(StringComparer.OrdinalIgnoreCase);
            foreach (var calculationObject in CarbonFramework.ObjectPathResolver.FindObjectsByPath(carbonObject, @"CalculationProperties/"))
            {
                if (calculationObject.Properties.TryGetString("CalculationReference", out string calculationReference))
                {
                    if (calculationReference.StartsWith("[", StringComparison.Ordinal) && calculationReference.EndsWith("]", StringComparison.Ordinal) && calculationReference.Length > 2)
                    {
                        calculationReference = calculationReference.Substring(1, calculationReference.Length - 2);
                    }
                    calculationsLookup[calculationReference] = calculationObject;
                }
            }

            // Since order is important in .Annotations, look for each command object's FullName annotation. If an associated calculation object
            // with the same name exists, copy the calculation VisualizationProperties object onto the end of the command object and append
            // the calculation's annotations to the command's annotations
            
            foreach (var commandObject in CarbonFramework.ObjectPathResolver.FindObjectsByPath(carbonObject, @"Commands/[./Annotations/[@Name==""FullName""]]"))
            {
                var originalAnnotationCount = CarbonFramework.ObjectPathResolver.FindObjectsByPath(commandObject, "Annotations/").Count();
                var fullNameAnnotation = commandObject.GetObjectByPath(@"Annotations/[@Name==""FullName""]");

                if (fullNameAnnotation != null && fullNameAnnotation.Properties.TryGetString("Value", out string fullNameValue))
                {
                    // If we have a correspondingly named calculation to command object...
                    if (calculationsLookup.TryGetValue(fullNameValue, out var calculationObject))
                    {
                        var calculationVisualizationProperties = calculationObject.GetObjectByPath("VisualizationProperties");
                        if (calculationVisualizationProperties != null)
                        {
                            var newObject = new CarbonFramework.CarbonObject(calculationVisualizationProperties.ObjectName, calculationVisualizationProperties.ObjectType);
                            foreach (var property in calculationVisualizationProperties.Properties)
                            {
                                newObject.Properties.Set(property);
                            }
                            commandObject.Add(newObject);
                        }

                        var calculationAnnotations = commandObject.GetObjectByPath("Annotations");
                        if (calculationAnnotations != null)
                        {
                            var index = originalAnnotationCount;
                            foreach (var calculationAnnotation in CarbonFramework.ObjectPathResolver.FindObjectsByPath(calculationObject, @"Annotations/"))
                            {
                                var newObject = new CarbonFramework.CarbonObject(string.Format(CultureInfo.InvariantCulture, @"Item Value {0}", index), calculationAnnotation.ObjectType);
                                foreach (var prop in calculationAnnotation.Properties)
                                {
                                    newObject.Properties.Set(prop);
                                }
                                calculationAnnotations.Add(newObject);
                                index++;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads a MdxScript object into a carbon object.
        /// </summary>
        /// <param name="originalObject">The MdxScript object to read from.</param>
        /// <param name="carbonObject">The carbon object to write to.</param>
        /// <param name="filterProvider">Filters values read from object.</param>
        /// <param name="reporter">Cancels the operation if needed.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">Index of the current item.</param>
        /// <param name="itemsCount">Total items to read.</param>
        /// <returns>
        /// Carbon object that contains extracted data.
        /// </returns>
        /// <exception cref="ArgumentNullException">Thrown if carbonObject parameter is null.</exception>
        public static CarbonFramework.ICarbonObject Read(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider, 
            CarbonFramework.Providers.IProgressReporter reporter, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver, 
            int itemIndex, 
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MdxScript", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCalculationProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCommands(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultScript(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
                
        private static void ReadAnnotations(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider, 
            CarbonFramework.Providers.IProgressReporter reporter, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "Annotations",
                () => originalObject.Annotations,
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        
        private static void ReadCalculationProperties(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider, 
            CarbonFramework.Providers.IProgressReporter reporter, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "CalculationProperties",
                () => originalObject.CalculationProperties,
                AmoCalculationPropertyCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        
        private static void ReadCommands(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider, 
            CarbonFramework.Providers.IProgressReporter reporter, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "Commands",
                () => originalObject.Commands,
                AmoCommandCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        
        private static void ReadCreatedTimestamp(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadDefaultScript(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DefaultScript", () => originalObject.DefaultScript, filterProvider);
        }

        private static void ReadDescription(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadID(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLoaded(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadLastSchemaUpdate(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadName(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadParentDatabase(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadParentServer(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadSiteID(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.ICarbonObject carbonObject, 
            CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        /// <summary>
        /// Reads dynamic child nodes from a MdxScript object.
        /// </summary>
        /// <param name="originalObject">The MdxScript object to read from.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">The set of names of types that should not be read.</param>
        /// <returns>
        /// Read-only list of child dynamic nodes.
        /// </returns>
        public static IEnumerable<CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject, 
            CarbonFramework.Providers.DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<CarbonFramework.Providers.DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MdxScript", parent.ObjectName));

            Extract(() => BrowseCommands(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCalculationProperties(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseCommands(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject,
            CarbonFramework.Providers.DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames, 
            IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "Commands",
                () => originalObject.Commands,
                excludedTypeNames,
                AmoCommandCollection.ReadDynamicNodes);
        }

        private static void BrowseCalculationProperties(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject,
            CarbonFramework.Providers.DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames, 
            IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "CalculationProperties",
                () => originalObject.CalculationProperties,
                excludedTypeNames,
                AmoCalculationPropertyCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(
            [SuppressMessage("Microsoft.Design","CA1062:ValidateArgumentsOfPublicMethods")] 
            Microsoft.AnalysisServices.MdxScript originalObject,
            CarbonFramework.Providers.DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames, 
            IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }

    }
}
