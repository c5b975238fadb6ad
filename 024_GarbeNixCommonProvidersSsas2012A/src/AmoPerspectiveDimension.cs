using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;

using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoPerspectiveDimension : AmoExtractBase
	{
		public static ICarbonObject Read(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver,
			int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveDimension",
				carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadCubeDimension(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadCubeDimensionID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDimension(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}

		private static void ReadAnnotations(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(carbonObject, "Annotations",
				() => originalObject.Annotations,
				AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadAttributes(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(carbonObject, "Attributes",
				() => originalObject.Attributes,
				AmoPerspectiveAttributeCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadCubeDimension(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<CubeDimension>(() => originalObject.CubeDimension, "CubeDimension", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadCubeDimensionID(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "CubeDimensionID", () => originalObject.CubeDimensionID, filterProvider);
		}

		private static void ReadDimension(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Dimension>(() => originalObject.Dimension, "Dimension", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadHierarchies(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(carbonObject, "Hierarchies",
				() => originalObject.Hierarchies,
				AmoPerspectiveHierarchyCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadParentCube(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadParentDatabase(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadParentServer(PerspectiveDimension originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}


		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveDimension originalObject,
			DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveDimension",
				parent.ObjectName));

			Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseHierarchies(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		private static void BrowseAttributes(PerspectiveDimension originalObject, DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(parent, nodes, "Attributes",
				() => originalObject.Attributes, excludedTypeNames, AmoPerspectiveAttributeCollection.ReadDynamicNodes);
		}
		private static void BrowseHierarchies(PerspectiveDimension originalObject, DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(parent, nodes, "Hierarchies",
				() => originalObject.Hierarchies, excludedTypeNames, AmoPerspectiveHierarchyCollection.ReadDynamicNodes);
		}
		private static void BrowseAnnotations(PerspectiveDimension originalObject, DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations",
				() => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}
	}

}
