namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    #region using
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework.Providers;
    using Microsoft.ReportingServices.RdlObjectModel;
    #endregion

	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomStateIndicator : RdlomExtractBase
    {
              
        #region Converter
        public static ICarbonObject Read(StateIndicator originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : StateIndicator", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => ((GaugePanelItem)originalObject).ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "Angle", () => originalObject.Angle, filterProvider);
			ProviderExtractBase.CreateObject<GaugeInputValue>(carbonObject, "GaugeInputValue", () => originalObject.GaugeInputValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "Height", () => ((GaugePanelItem)originalObject).Height, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Boolean>>(carbonObject, "Hidden", () => ((GaugePanelItem)originalObject).Hidden, filterProvider);
			ProviderExtractBase.CreateProperty<StateIndicatorIconsSet>(carbonObject, "IconsSet", () => originalObject.IconsSet, filterProvider);
			ProviderExtractBase.CreateObject<IndicatorImage>(carbonObject, "IndicatorImage", () => originalObject.IndicatorImage, RdlomIndicatorImage.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateObject<IList<IndicatorState>>(carbonObject, "IndicatorStates", () => originalObject.IndicatorStates, RdlomIList_OfIndicatorState.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<GaugeStateIndicatorStyles>>(carbonObject, "IndicatorStyle", () => originalObject.IndicatorStyle, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "Left", () => ((GaugePanelItem)originalObject).Left, filterProvider);
			ProviderExtractBase.CreateObject<GaugeInputValue>(carbonObject, "MaximumValue", () => originalObject.MaximumValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateObject<GaugeInputValue>(carbonObject, "MinimumValue", () => originalObject.MinimumValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => ((GaugePanelItem)originalObject).Name, filterProvider);
			ProviderExtractBase.CreateProperty<string>(carbonObject, "ParentItem", () => ((GaugePanelItem)originalObject).ParentItem, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ResizeModes>>(carbonObject, "ResizeMode", () => originalObject.ResizeMode, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "ScaleFactor", () => originalObject.ScaleFactor, filterProvider);
			ProviderExtractBase.CreateProperty<string>(carbonObject, "StateDataElementName", () => originalObject.StateDataElementName, filterProvider);
			ProviderExtractBase.CreateProperty<DataElementOutputTypes>(carbonObject, "StateDataElementOutput", () => originalObject.StateDataElementOutput, filterProvider);
			ProviderExtractBase.CreateObject<Style>(carbonObject, "Style", () => ((GaugePanelItem)originalObject).Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => ((GaugePanelItem)originalObject).ToolTip, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "Top", () => ((GaugePanelItem)originalObject).Top, filterProvider);
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TransformationScope", () => originalObject.TransformationScope, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<GaugeTransformationType>>(carbonObject, "TransformationType", () => originalObject.TransformationType, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "Width", () => ((GaugePanelItem)originalObject).Width, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Int32>>(carbonObject, "ZIndex", () => ((GaugePanelItem)originalObject).ZIndex, filterProvider);

			


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        #endregion
    }
}
