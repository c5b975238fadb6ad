namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    #region using
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework.Providers;
    using Microsoft.ReportingServices.RdlObjectModel;
    #endregion

	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomStyle : RdlomExtractBase
    {
              
        #region Converter
        public static ICarbonObject Read(Style originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Style", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateProperty<ReportExpression<ReportColor>>(carbonObject, "BackgroundColor", () => originalObject.BackgroundColor, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportColor>>(carbonObject, "BackgroundGradientEndColor", () => originalObject.BackgroundGradientEndColor, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<BackgroundGradients>>(carbonObject, "BackgroundGradientType", () => originalObject.BackgroundGradientType, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<BackgroundHatchTypes>>(carbonObject, "BackgroundHatchType", () => originalObject.BackgroundHatchType, filterProvider);
			ProviderExtractBase.CreateObject<BackgroundImage>(carbonObject, "BackgroundImage", () => originalObject.BackgroundImage, RdlomBackgroundImage.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateObject<Border>(carbonObject, "Border", () => originalObject.Border, RdlomBorder.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateObject<Border>(carbonObject, "BottomBorder", () => originalObject.BottomBorder, RdlomBorder.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<Calendars>>(carbonObject, "Calendar", () => originalObject.Calendar, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportColor>>(carbonObject, "Color", () => originalObject.Color, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<TextDirections>>(carbonObject, "Direction", () => originalObject.Direction, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "FontFamily", () => originalObject.FontFamily, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "FontSize", () => originalObject.FontSize, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<FontStyles>>(carbonObject, "FontStyle", () => originalObject.FontStyle, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<FontWeights>>(carbonObject, "FontWeight", () => originalObject.FontWeight, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Format", () => originalObject.Format, filterProvider);
			ProviderExtractBase.CreateProperty<string>(carbonObject, "FormatSymbolCulture", () => originalObject.FormatSymbolCulture, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Language", () => originalObject.Language, filterProvider);
			ProviderExtractBase.CreateObject<Border>(carbonObject, "LeftBorder", () => originalObject.LeftBorder, RdlomBorder.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "LineHeight", () => originalObject.LineHeight, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "NumeralLanguage", () => originalObject.NumeralLanguage, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<Int32>>(carbonObject, "NumeralVariant", () => originalObject.NumeralVariant, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "PaddingBottom", () => originalObject.PaddingBottom, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "PaddingLeft", () => originalObject.PaddingLeft, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "PaddingRight", () => originalObject.PaddingRight, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "PaddingTop", () => originalObject.PaddingTop, filterProvider);
			ProviderExtractBase.CreateObject<Border>(carbonObject, "RightBorder", () => originalObject.RightBorder, RdlomBorder.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportColor>>(carbonObject, "ShadowColor", () => originalObject.ShadowColor, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<ReportSize>>(carbonObject, "ShadowOffset", () => originalObject.ShadowOffset, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<TextAlignments>>(carbonObject, "TextAlign", () => originalObject.TextAlign, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<TextDecorations>>(carbonObject, "TextDecoration", () => originalObject.TextDecoration, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<TextEffects>>(carbonObject, "TextEffect", () => originalObject.TextEffect, filterProvider);
			ProviderExtractBase.CreateObject<Border>(carbonObject, "TopBorder", () => originalObject.TopBorder, RdlomBorder.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty<ReportExpression<UnicodeBiDiTypes>>(carbonObject, "UnicodeBiDi", () => originalObject.UnicodeBiDi, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<VerticalAlignments>>(carbonObject, "VerticalAlign", () => originalObject.VerticalAlign, filterProvider);
			ProviderExtractBase.CreateProperty<ReportExpression<WritingModes>>(carbonObject, "WritingMode", () => originalObject.WritingMode, filterProvider);

			


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        #endregion
    }
}
