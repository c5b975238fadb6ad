namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Globalization;
    using global::System.CodeDom.Compiler;
    using global::System.Reflection;
    using global::System.Text;
    using global::GarbeNix.CarbonFramework;
    using global::GarbeNix.CarbonFramework.Providers;
    using global::Microsoft.AnalysisServices;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAttributeTranslation : AmoExtractBase
    {
        public static ICarbonObject Read(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
        
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributeTranslation", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
                  
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCaptionColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCollectionCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayFolder(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLanguage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMembersWithDataCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDimension(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSourceDescription(originalObject, carbonObject, filterProvider));
                     
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
                
        private static void ReadAnnotations(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>(carbonObject
                                             , "Annotations"
                                             , () => originalObject.Annotations
                                             , new CarbonConverter<AnnotationCollection>(AmoAnnotationCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "Caption"
                                 , () => originalObject.Caption
                                 , filterProvider);
        }
        
        private static void ReadCaptionColumn(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<DataItem>(carbonObject
                                 , "CaptionColumn"
                                 , () => originalObject.CaptionColumn
                                 , new CarbonConverter<DataItem>(AmoDataItem.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadCollectionCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "CollectionCaption"
                                 , () => originalObject.CollectionCaption
                                 , filterProvider);
        }
        
        private static void ReadDescription(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "Description"
                                 , () => originalObject.Description
                                 , filterProvider);
        }
        
        private static void ReadDisplayFolder(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "DisplayFolder"
                                 , () => originalObject.DisplayFolder
                                 , filterProvider);
        }
        
        private static void ReadLanguage(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject
                                 , "Language"
                                 , () => originalObject.Language
                                 , filterProvider);
        }
        
        private static void ReadMembersWithDataCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "MembersWithDataCaption"
                                 , () => originalObject.MembersWithDataCaption
                                 , filterProvider);
        }
        
        private static void ReadParentDatabase(AttributeTranslation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<global::Microsoft.AnalysisServices.Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadParentDimension(AttributeTranslation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<global::Microsoft.AnalysisServices.Dimension>(() => originalObject.ParentDimension, "ParentDimension", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadSourceDescription(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject
                                 , "SourceDescription"
                                 , () => originalObject.SourceDescription
                                 , filterProvider);
        }
        
        #region Dynamic Children
        public static global::System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            bool acceptingChildren = true;
            
            var nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributeTranslation", parent.ObjectName));
            if (acceptingChildren == false) { return nodes; }
            
            Extract(() => BrowseCaptionColumn(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
                        
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseCaptionColumn(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DataItem>(parent
                                      , nodes
                                      , "CaptionColumn"
                                      , () => originalObject.CaptionColumn
                                      , excludedTypeNames, AmoDataItem.ReadDynamicNodes);
        }
        
        private static void BrowseAnnotations(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AnnotationCollection>(parent
                                               , nodes
                                               , "Annotations"
                                               , () => originalObject.Annotations
                                               , excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        
        #endregion
    }
}
