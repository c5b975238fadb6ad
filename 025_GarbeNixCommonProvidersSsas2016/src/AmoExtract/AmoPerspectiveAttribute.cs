using System;
using System.Collections.Generic;
using System.Globalization;
using System.ComponentModel.Composition;
using System.Data.SqlClient;
using Microsoft.AnalysisServices;

using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoPerspectiveAttribute : AmoExtractBase
	{
		public static ICarbonObject Read(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveAttribute", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAttribute(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadAttributeHierarchyVisible(originalObject, carbonObject, filterProvider));
			Extract(() => ReadAttributeID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadCubeAttribute(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadDefaultMember(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentPerspective(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}


		private static void ReadAnnotations(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}


		private static void ReadAttribute(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<DimensionAttribute>(() => originalObject.Attribute, "Attribute", "Direct", carbonObject, referenceResolver);
		}


		private static void ReadAttributeHierarchyVisible(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "AttributeHierarchyVisible", () => originalObject.AttributeHierarchyVisible, filterProvider);
		}


		private static void ReadAttributeID(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
		}


		private static void ReadCubeAttribute(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<CubeAttribute>(() => originalObject.CubeAttribute, "CubeAttribute", "Direct", carbonObject, referenceResolver);
		}


		private static void ReadDefaultMember(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "DefaultMember", () => originalObject.DefaultMember, filterProvider);
		}


		private static void ReadParentCube(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
		}


		private static void ReadParentDatabase(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}


		private static void ReadParentPerspective(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Perspective>(() => originalObject.ParentPerspective, "ParentPerspective", "Direct", carbonObject, referenceResolver);
		}


		private static void ReadParentServer(PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}


		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool returnResults = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveAttribute", parent.ObjectName));
			if (!returnResults)
			{
				return nodes;
			}

			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseAnnotations(PerspectiveAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}

	}
}
