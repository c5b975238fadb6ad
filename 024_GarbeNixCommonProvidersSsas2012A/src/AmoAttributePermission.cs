namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssas2012.AmoExtract;
    using GarbeNix.CarbonFramework.Providers;
    using log4net;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Reflection;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAttributePermission : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributePermission",carbonObject.Parent == null ? string.Empty : (carbonObject.Parent as ICarbonObjectNameTree).ObjectName,(carbonObject as ICarbonObjectNameTree).ObjectName));
            
            Extract(() => ReadAllowedSet(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttribute(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadAttributeID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultMember(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDeniedSet(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadVisualTotals(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", (carbonObject as ICarbonObjectNameTree).ObjectName));
                        
            return carbonObject;
        }
                
        private static void ReadAllowedSet(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AllowedSet", () => originalObject.AllowedSet, filterProvider);
        }
        
        private static void ReadAnnotations(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadAttribute(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Attribute, "Attribute", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadAttributeID(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
        }

        private static void ReadDefaultMember(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DefaultMember", () => originalObject.DefaultMember, filterProvider);
        }
        
        private static void ReadDeniedSet(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DeniedSet", () => originalObject.DeniedSet, filterProvider);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        
        private static void ReadVisualTotals(Microsoft.AnalysisServices.AttributePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "VisualTotals", () => originalObject.VisualTotals, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.AttributePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
			bool enabled = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributePermission", parent.ObjectName));
			
            if (enabled)
            {
                Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            }
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
            return nodes;
        }
        
        private static void BrowseAnnotations(Microsoft.AnalysisServices.AttributePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);    
        }
    }
}
