namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Security.Permissions;

	/// <summary>
	/// Generates a Carbon object.
	/// </summary>
	[GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoUserDefinedGroupBinding : AmoExtractBase
    {
        #region Reader Delegate Implementation

        public static ICarbonObject Read(Microsoft.AnalysisServices.UserDefinedGroupBinding originalObject, ICarbonObject carbonObject, 
            IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver,
            int itemIndex, int itemsCount)
        {
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

            ProviderExtractBase.Logger.Info(
                    String.Format(CultureInfo.CurrentCulture, 
                    "Began Processing Object {0}.{1} : UserDefinedGroupBinding", 
                                  carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName,
                                  carbonObject.ObjectName));

                        Extract(() =>
                ReadAttributeID(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadGroups(originalObject, carbonObject, filterProvider, reporter, referenceResolver)
                        );
            
            ProviderExtractBase.Logger.Info(
                    String.Format(CultureInfo.CurrentCulture, 
                                  "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        #endregion Reader Delegate Implementation

        #region Provider Reader Methods

        private static void ReadAttributeID(Microsoft.AnalysisServices.UserDefinedGroupBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "AttributeID",
                          () => originalObject.AttributeID,
                          filterProvider);
        }
        
        private static void ReadGroups(Microsoft.AnalysisServices.UserDefinedGroupBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                             carbonObject,
                             "Groups",
                             () => originalObject.Groups,
                             AmoGroupCollection.Read,
                             filterProvider, reporter, referenceResolver);
        }

        #endregion Provider Reader Methods

        #region Dynamic Children Members

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.UserDefinedGroupBinding originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(
                String.Format(CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : UserDefinedGroupBinding",
                parent.ObjectName));

            Extract(() => BrowseGroups(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(
                String.Format(CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseGroups(Microsoft.AnalysisServices.UserDefinedGroupBinding originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "Groups",
                () => originalObject.Groups,
                excludedTypeNames, AmoGroupCollection.ReadDynamicNodes);
        }

        #endregion Dynamic Children Members
    }
}
