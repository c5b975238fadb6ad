using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.Collections;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Diagnostics.SymbolStore;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularTableAnnotationCollection : AmoExtractBase
	{
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTableAnnotationCollection", new object[]
			{
				(carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName,
				carbonObject.ObjectName
			}));
			AmoExtractBase.Extract(delegate
			{
				AmoTabularTableAnnotationCollection.ReadCount(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularTableAnnotationCollection.ReadIsReadOnly(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularTableAnnotationCollection.ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", new[]
			{
				carbonObject.ObjectName
			}));
			return carbonObject;
		}

		private static void ReadCount(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", delegate
			{
				return originalObject.Count;
			}, filterProvider);
		}

		private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", delegate
			{
				return originalObject.IsReadOnly;
			}, filterProvider);
		}

		private static void ReadItem(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Microsoft.AnalysisServices.Tabular.Annotation>(originalObject, carbonObject, new CarbonConverter<Microsoft.AnalysisServices.Tabular.Annotation>(AmoTabularAnnotation.Read), new Func<Microsoft.AnalysisServices.Tabular.Annotation, string>((Microsoft.AnalysisServices.Tabular.Annotation item) => item.Name), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTableAnnotationCollection", new[]
			{
				parent.ObjectName
			}));
			AmoExtractBase.Extract(delegate
			{
				AmoTabularTableAnnotationCollection.BrowseItem(originalObject, parent, excludedTypeNames, nodes);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", new[]
			{
				parent.ObjectName
			}));
			return nodes;
		}

		private static void BrowseItem(Microsoft.AnalysisServices.Tabular.TableAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<Microsoft.AnalysisServices.Tabular.Annotation>(originalObject, parent, nodes, (Microsoft.AnalysisServices.Tabular.Annotation item) => item.Name, excludedTypeNames, new DynamicObjectReader<Microsoft.AnalysisServices.Tabular.Annotation>(AmoTabularAnnotation.ReadDynamicNodes));
		}
	}
}
