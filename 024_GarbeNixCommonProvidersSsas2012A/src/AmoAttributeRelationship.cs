using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using AmoModel = Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
   [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
   public class AmoAttributeRelationship : AmoExtractBase
   {
      
      #region Read Methods
      
      public static ICarbonObject Read(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
      {
         if (carbonObject == null)
         {
            throw new ArgumentNullException("carbonObject");
         }
		
         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributeRelationship", 
            carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

         Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
         Extract(() => ReadAttribute(originalObject, carbonObject, referenceResolver));
         Extract(() => ReadAttributeID(originalObject, carbonObject, filterProvider));
         Extract(() => ReadCardinality(originalObject, carbonObject, filterProvider));
         Extract(() => ReadName(originalObject, carbonObject, filterProvider));
         Extract(() => ReadOptionality(originalObject, carbonObject, filterProvider));
         Extract(() => ReadOverrideBehavior(originalObject, carbonObject, filterProvider));
         Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
         Extract(() => ReadParentDimension(originalObject, carbonObject, referenceResolver));
         Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
         Extract(() => ReadRelationshipType(originalObject, carbonObject, filterProvider));
         Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
         Extract(() => ReadVisible(originalObject, carbonObject, filterProvider));

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
         return carbonObject;
      }

      #region Property Readers

      private static void ReadName(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
      }

      private static void ReadOptionality(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<AmoModel.Optionality>(carbonObject, "Optionality", () => originalObject.Optionality, filterProvider);
      }

      private static void ReadOverrideBehavior(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<AmoModel.OverrideBehavior>(carbonObject, "OverrideBehavior", () => originalObject.OverrideBehavior, filterProvider);
      }

      private static void ReadVisible(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
      }

      private static void ReadAttributeID(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<String>(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
      }

      private static void ReadCardinality(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<AmoModel.Cardinality>(carbonObject, "Cardinality", () => originalObject.Cardinality, filterProvider);
      }

      private static void ReadRelationshipType(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<AmoModel.RelationshipType>(carbonObject, "RelationshipType", () => originalObject.RelationshipType, filterProvider);
      }

      #endregion

      #region Object Readers

      private static void ReadAnnotations(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateObject<AmoModel.AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
      }

      private static void ReadTranslations(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateObject<AmoModel.TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
      }

      #endregion

      #region Reference Readers

      private static void ReadAttribute(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateDeferredReference<AmoModel.DimensionAttribute>(() => originalObject.Attribute, "Attribute", "Direct", carbonObject, referenceResolver);
      }

      private static void ReadParentDatabase(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateDeferredReference<AmoModel.Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
      }

      private static void ReadParentDimension(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateDeferredReference<AmoModel.Dimension>(() => originalObject.ParentDimension, "ParentDimension", "Direct", carbonObject, referenceResolver);
      }

      private static void ReadParentServer(AmoModel.AttributeRelationship originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
      {
         ProviderExtractBase.CreateDeferredReference<AmoModel.Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
      }

      #endregion

      #endregion
      #region ReadDynamicNodes Methods
      
      public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AmoModel.AttributeRelationship originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
      {
         Boolean IncludeThisObjectType = true;
         List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributeRelationship", parent.ObjectName));
         if (IncludeThisObjectType == false)
         {
            return nodes;
         }
         
         Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
         Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
         return nodes;
      }

      #region Collection Browsers

      #endregion

      #region Object Browsers

      private static void BrowseTranslations(AmoModel.AttributeRelationship originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
      {
         AddDynamicNode<AmoModel.TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
      }

      private static void BrowseAnnotations(AmoModel.AttributeRelationship originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
      {
         AddDynamicNode<AmoModel.AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
      }

      #endregion

      #endregion
   }
}
