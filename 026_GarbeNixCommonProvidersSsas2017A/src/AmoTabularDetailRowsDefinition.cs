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
	public class AmoTabularDetailRowsDefinition : AmoExtractBase
	{
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularDetailRowsDefinition", new object[]
			{
				(carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName,
				carbonObject.ObjectName
			}));
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadErrorMessage(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadExpression(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadIsRemoved(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadModel(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadModifiedTime(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadObject(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadObjectType(originalObject, carbonObject, filterProvider);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.ReadState(originalObject, carbonObject, filterProvider);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", new[]
			{
				carbonObject.ObjectName
			}));
			return carbonObject;
		}

		private static void ReadErrorMessage(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<string>(carbonObject, "ErrorMessage", delegate
			{
				return originalObject.ErrorMessage;
			}, filterProvider);
		}

		private static void ReadExpression(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<string>(carbonObject, "Expression", delegate
			{
				return originalObject.Expression;
			}, filterProvider);
		}

		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsRemoved", delegate
			{
				return originalObject.IsRemoved;
			}, filterProvider);
		}

		private static void ReadModel(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.Model>(carbonObject, "Model", () => originalObject.Model, new CarbonConverter<Microsoft.AnalysisServices.Tabular.Model>(AmoTabularModel.Read), filterProvider, reporter, referenceResolver);
		}

		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "ModifiedTime", delegate
			{
				return originalObject.ModifiedTime;
			}, filterProvider);
		}

		private static void ReadObject(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.MetadataObject>(carbonObject, "Object", delegate
			{
				MetadataObject @object = originalObject.Object;
				return @object;
			}, new CarbonConverter<Microsoft.AnalysisServices.Tabular.MetadataObject>(AmoTabularMetadataObject.Read), filterProvider, reporter, referenceResolver);
		}

		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<ObjectType>(carbonObject, "ObjectType", delegate
			{
				return originalObject.ObjectType;
			}, filterProvider);
		}

		private static void ReadState(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<ObjectState>(carbonObject, "State", delegate
			{
				return originalObject.State;
			}, filterProvider);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularDetailRowsDefinition", new[]
			{
				parent.ObjectName
			}));
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.BrowseObject(originalObject, parent, excludedTypeNames, nodes);
			});
			AmoExtractBase.Extract(delegate
			{
				AmoTabularDetailRowsDefinition.BrowseModel(originalObject, parent, excludedTypeNames, nodes);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", new[]
			{
				parent.ObjectName
			}));
			return nodes;
		}

		private static void BrowseObject(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode<Microsoft.AnalysisServices.Tabular.MetadataObject>(parent, nodes, "Object", delegate
			{
				MetadataObject @object = originalObject.Object;
				return @object;
			}, excludedTypeNames, new DynamicObjectReader<Microsoft.AnalysisServices.Tabular.MetadataObject>(AmoTabularMetadataObject.ReadDynamicNodes));
		}

		private static void BrowseModel(Microsoft.AnalysisServices.Tabular.DetailRowsDefinition originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode<Microsoft.AnalysisServices.Tabular.Model>(parent, nodes, "Model", () => originalObject.Model, excludedTypeNames, new DynamicObjectReader<Microsoft.AnalysisServices.Tabular.Model>(AmoTabularModel.ReadDynamicNodes));
		}
	}
}
