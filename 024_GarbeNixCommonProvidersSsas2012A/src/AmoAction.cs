namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    /// <summary>
    /// Auto Generated extract file|
    /// Not to be altered.
    /// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAction : AmoExtractBase
    {
        /// <summary>
        /// Auto Generated method to read object|
        /// Not to be altered.
        /// </summary>
        public static ICarbonObject Read(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Action", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Extract(() => ReadApplication(originalObject, carbonObject, filterProvider));

			Extract(() => ReadCaption(originalObject, carbonObject, filterProvider));

			Extract(() => ReadCaptionIsMdx(originalObject, carbonObject, filterProvider));

			Extract(() => ReadCondition(originalObject, carbonObject, filterProvider));

			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

			Extract(() => ReadID(originalObject, carbonObject, filterProvider));

			Extract(() => ReadInvocation(originalObject, carbonObject, filterProvider));

			Extract(() => ReadName(originalObject, carbonObject, filterProvider));

			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));

			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

			Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));

			Extract(() => ReadTarget(originalObject, carbonObject, filterProvider));

			Extract(() => ReadTargetType(originalObject, carbonObject, filterProvider));

			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

		/// <summary>
        /// Property: Annotations|AnnotationCollection
		/// </summary>
        private static void ReadAnnotations(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => ((ModelComponent)originalObject).Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
        /// Property: Application|String
		/// </summary>
        private static void ReadApplication(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Application",() => originalObject.Application, filterProvider);
		}

		/// <summary>
        /// Property: Caption|String
		/// </summary>
        private static void ReadCaption(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Caption",() => originalObject.Caption, filterProvider);
		}

		/// <summary>
        /// Property: CaptionIsMdx|Boolean
		/// </summary>
        private static void ReadCaptionIsMdx(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "CaptionIsMdx",() => originalObject.CaptionIsMdx, filterProvider);
		}

		/// <summary>
        /// Property: Condition|String
		/// </summary>
        private static void ReadCondition(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Condition",() => originalObject.Condition, filterProvider);
		}

		/// <summary>
        /// Property: Description|String
		/// </summary>
        private static void ReadDescription(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Description",() => ((NamedComponent)originalObject).Description, filterProvider);
		}

		/// <summary>
        /// Property: ID|String
		/// </summary>
        private static void ReadID(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ID",() => ((NamedComponent)originalObject).ID, filterProvider);
		}

		/// <summary>
        /// Property: Invocation|ActionInvocation
		/// </summary>
        private static void ReadInvocation(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ActionInvocation>(carbonObject, "Invocation",() => originalObject.Invocation, filterProvider);
		}

		/// <summary>
        /// Property: Name|String
		/// </summary>
        private static void ReadName(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name",() => ((NamedComponent)originalObject).Name, filterProvider);
		}

		/// <summary>
        /// Property: ParentDatabase|Database
		/// </summary>
        private static void ReadParentDatabase(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}

		/// <summary>
        /// Property: ParentServer|Server
		/// </summary>
        private static void ReadParentServer(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}

		/// <summary>
        /// Property: SiteID|String
		/// </summary>
        private static void ReadSiteID(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "SiteID",() => ((NamedComponent)originalObject).SiteID, filterProvider);
		}

		/// <summary>
        /// Property: Target|String
		/// </summary>
        private static void ReadTarget(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "Target",() => originalObject.Target, filterProvider);
		}

		/// <summary>
        /// Property: TargetType|ActionTargetType
		/// </summary>
        private static void ReadTargetType(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ActionTargetType>(carbonObject, "TargetType",() => originalObject.TargetType, filterProvider);
		}

		/// <summary>
        /// Property: Translations|TranslationCollection
		/// </summary>
        private static void ReadTranslations(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
        /// Property: Type|ActionType
		/// </summary>
        private static void ReadType(Microsoft.AnalysisServices.Action originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ActionType>(carbonObject, "Type",() => originalObject.Type, filterProvider);
		}

        /// <summary>
        /// Reads the dynamic nodes.
        /// </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Action originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var doDynamicLoading = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Action", parent.ObjectName));

            if (doDynamicLoading == false)
            {
                return nodes;
            }
            
			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

		private static void BrowseTranslations(Microsoft.AnalysisServices.Action originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

		private static void BrowseAnnotations(Microsoft.AnalysisServices.Action originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => ((ModelComponent)originalObject).Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
