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
	public class AmoCellPermission : AmoExtractBase
	{
		public static ICarbonObject Read(CellPermission originalObject, ICarbonObject carbonObject,
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver,
			int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CellPermission",
				carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			Extract(() => ReadAccess(originalObject, carbonObject, filterProvider));
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadExpression(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}

		private static void ReadAccess(CellPermission originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Access", () => originalObject.Access, filterProvider);
		}

		private static void ReadAnnotations(CellPermission originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(carbonObject, "Annotations",
				() => originalObject.Annotations,
				AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadDescription(CellPermission originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
		}

		private static void ReadExpression(CellPermission originalObject, ICarbonObject carbonObject,
			 IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Expression", () => originalObject.Expression, filterProvider);
		}

		private static void ReadParentCube(CellPermission originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadParentDatabase(CellPermission originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadParentServer(CellPermission originalObject, ICarbonObject carbonObject,
			 IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}


		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CellPermission originalObject,
			DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CellPermission",
				parent.ObjectName));

			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		private static void BrowseAnnotations(CellPermission originalObject, DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations",
				() => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}
	}

}
