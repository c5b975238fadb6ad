namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using GarbeNix.Common.Providers.Ssrs;

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomReport : RdlomExtractBase
  	{  
  		public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.Report originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
  		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Report", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			ProviderExtractBase.CreateProperty<string>(carbonObject, "Author", () => { return originalObject.Author; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<int>>(carbonObject, "AutoRefresh", () => { return originalObject.AutoRefresh; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Body>(carbonObject, "Body", () => { return originalObject.Body; }, RdlomBody.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.Class>>(carbonObject, "Classes", () => { return originalObject.Classes; }, RdlomIList_OfClass.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "Code", () => { return originalObject.Code; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<string>>(carbonObject, "CodeModules", () => { return originalObject.CodeModules; }, RdlomIList_OfString.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "ConsumeContainerWhitespace", () => { return originalObject.ConsumeContainerWhitespace; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(carbonObject, "CustomProperties", () => { return originalObject.CustomProperties; }, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DataElementName", () => { return originalObject.DataElementName; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataElementStyles>(carbonObject, "DataElementStyle", () => { return originalObject.DataElementStyle; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DataSchema", () => { return originalObject.DataSchema; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.DataSet>>(carbonObject, "DataSets", () => { return originalObject.DataSets; }, RdlomIList_OfDataSet.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.DataSource>>(carbonObject, "DataSources", () => { return originalObject.DataSources; }, RdlomIList_OfDataSource.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DataTransform", () => { return originalObject.DataTransform; }, filterProvider);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "DeferVariableEvaluation", () => { return originalObject.DeferVariableEvaluation; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "Description", () => { return originalObject.Description; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DescriptionLocID", () => { return originalObject.DescriptionLocID; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.EmbeddedImage>>(carbonObject, "EmbeddedImages", () => { return originalObject.EmbeddedImages; }, RdlomIList_OfEmbeddedImage.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "ExpressionDialog", () => { return originalObject.ExpressionDialog; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "InitialPageName", () => { return originalObject.InitialPageName; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Language", () => { return originalObject.Language; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Page>(carbonObject, "Page", () => { return originalObject.Page; }, RdlomPage.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<Guid>(carbonObject, "ReportID", () => { return originalObject.ReportID; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.ReportParameter>>(carbonObject, "ReportParameters", () => { return originalObject.ReportParameters; }, RdlomIList_OfReportParameter.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "ReportServerUrl", () => { return originalObject.ReportServerUrl; }, filterProvider);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "ReportTemplate", () => { return originalObject.ReportTemplate; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.SizeTypes>(carbonObject, "ReportUnitType", () => { return originalObject.ReportUnitType; }, filterProvider);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.Variable>>(carbonObject, "Variables", () => { return originalObject.Variables; }, RdlomIList_OfVariable.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

  			return carbonObject;
  		}
  	}

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomReportItem : RdlomExtractBase
  	{  
  		private static void PreProcessCarbonObject(ref Microsoft.ReportingServices.RdlObjectModel.ReportItem originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
			bool handledBySubtype = originalObject is Microsoft.ReportingServices.RdlObjectModel.Textbox || originalObject is Microsoft.ReportingServices.RdlObjectModel.Rectangle || originalObject is Microsoft.ReportingServices.RdlObjectModel.Tablix || originalObject is Microsoft.ReportingServices.RdlObjectModel.Chart || originalObject is Microsoft.ReportingServices.RdlObjectModel.Subreport;

			TryConvertAndProcess<Microsoft.ReportingServices.RdlObjectModel.Textbox>(ref originalObject, carbonObject, RdlomTextbox.Read, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			TryConvertAndProcess<Microsoft.ReportingServices.RdlObjectModel.Rectangle>(ref originalObject, carbonObject, RdlomRectangle.Read, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			TryConvertAndProcess<Microsoft.ReportingServices.RdlObjectModel.Tablix>(ref originalObject, carbonObject, RdlomTablix.Read, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			TryConvertAndProcess<Microsoft.ReportingServices.RdlObjectModel.Chart>(ref originalObject, carbonObject, RdlomChart.Read, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			TryConvertAndProcess<Microsoft.ReportingServices.RdlObjectModel.Subreport>(ref originalObject, carbonObject, RdlomSubreport.Read, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			cancel = handledBySubtype;
        }

  		public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ReportItem originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
  		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ReportItem", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			if (cancel)
			{
				ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject;
			}

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ActionInfo>(carbonObject, "ActionInfo", () => { return originalObject.ActionInfo; }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "AllowInHeaderFooter", () => { return originalObject.AllowInHeaderFooter; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Bookmark", () => { return originalObject.Bookmark; }, filterProvider);

			ProviderExtractBase.CreateObject<IEnumerable<Microsoft.ReportingServices.RdlObjectModel.ReportItem>>(carbonObject, "ContainedReportItems", () => { return originalObject.ContainedReportItems; }, RdlomIEnumerable_OfReportItem.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateObject<IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(carbonObject, "CustomProperties", () => { return originalObject.CustomProperties; }, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DataElementName", () => { return originalObject.DataElementName; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataElementOutputTypes>(carbonObject, "DataElementOutput", () => { return originalObject.DataElementOutput; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "DocumentMapLabel", () => { return originalObject.DocumentMapLabel; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "DocumentMapLabelLocID", () => { return originalObject.DocumentMapLabelLocID; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Height", () => { return originalObject.Height; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Left", () => { return originalObject.Left; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "RepeatWith", () => { return originalObject.RepeatWith; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "ToolTip", () => { return originalObject.ToolTip; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "ToolTipLocID", () => { return originalObject.ToolTipLocID; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Top", () => { return originalObject.Top; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Visibility>(carbonObject, "Visibility", () => { return originalObject.Visibility; }, RdlomVisibility.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);

			ProviderExtractBase.CreateProperty<int>(carbonObject, "ZIndex", () => { return originalObject.ZIndex; }, filterProvider);

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

  			return carbonObject;
  		}
  	}

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomReportParameter : RdlomExtractBase
  	{  
  		public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ReportParameter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
  		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ReportParameter", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "AllowBlank", () => { return originalObject.AllowBlank; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataTypes>(carbonObject, "DataType", () => { return originalObject.DataType; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.DefaultValue>(carbonObject, "DefaultValue", () => { return originalObject.DefaultValue; }, RdlomDefaultValue.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "Hidden", () => { return originalObject.Hidden; }, filterProvider);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "MultiValue", () => { return originalObject.MultiValue; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);

			ProviderExtractBase.CreateProperty<bool>(carbonObject, "Nullable", () => { return originalObject.Nullable; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Prompt", () => { return originalObject.Prompt; }, filterProvider);

			ProviderExtractBase.CreateProperty<string>(carbonObject, "PromptLocID", () => { return originalObject.PromptLocID; }, filterProvider);

			ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.UsedInQueryTypes>(carbonObject, "UsedInQuery", () => { return originalObject.UsedInQuery; }, filterProvider);

			ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ValidValues>(carbonObject, "ValidValues", () => { return originalObject.ValidValues; }, RdlomValidValues.Read, filterProvider, reporter, referenceResolver);

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

  			return carbonObject;
  		}
  	}
}
