using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using AmoModel = Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
   [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
   public class AmoAttributePermissionCollection : AmoExtractBase
   {
      
      #region Read Methods
      
      public static ICarbonObject Read(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
      {
         if (carbonObject == null)
         {
            throw new ArgumentNullException("carbonObject");
         }
		
         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributePermissionCollection", 
            carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

         Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
         Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
         Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
         Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
         Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
         return carbonObject;
      }

      #region Property Readers

      private static void ReadCount(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
      }

      private static void ReadIsFixedSize(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
      }

      private static void ReadIsReadOnly(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
      }

      private static void ReadIsSynchronized(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
      {
         ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
      }

      #endregion

      #region Object Readers

      private static void ReadItem(AmoModel.AttributePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
      {
         Int32 ItemIndex = 0;
         ProviderExtractBase.CreateCollection<AmoModel.AttributePermission>(originalObject, carbonObject, AmoAttributePermission.Read, item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
      }
      
      #endregion

      #endregion
      #region ReadDynamicNodes Methods
      
      public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AmoModel.AttributePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
      {
         Boolean IncludeThisObjectType = true;
         List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributePermissionCollection", parent.ObjectName));
         if (IncludeThisObjectType == false)
         {
            return nodes;
         }
         
         Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

         Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
         return nodes;
      }

      #region Collection Browsers

      private static void BrowseItem(AmoModel.AttributePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
      {
         Int32 ItemIndex = 0;
         AddDynamicCollectionNodes<AmoModel.AttributePermission>(originalObject, parent, nodes, item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoAttributePermission.ReadDynamicNodes);
      }
      
      #endregion

      #endregion
   }
}
