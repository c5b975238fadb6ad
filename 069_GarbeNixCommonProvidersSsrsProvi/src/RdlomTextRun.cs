/*
 * Maps a report TextRun onto a carbon object. Twelve scalar members go through CreateProperty,
 * while the culture, action and style sub-objects go through CreateObject, each with its own Rdlom
 * reader, so a single call covers the run's whole subtree. The filter provider goes to every call,
 * but the progress reporter and reference resolver are passed only with the three nested reads.
 * Each property name matches the TextRun member it is read from, including the underscore-prefixed
 * ones.
 */
namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
	using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;				
	using GarbeNix.Common.Providers.Ssrs;
	using System.Drawing;
using System.Globalization;
using System.Data.SqlTypes;
using Microsoft.ReportingServices.RdlObjectModel;
	
	[global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTextRun : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(TextRun originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// For a parent "Para1" and an object "Run1" this logs "Began Processing Object
			// Para1.Run1 : TextRun". Without a parent the line starts with ".Run1".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TextRun", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // Color comes from System.Drawing, which this file imports for this member.
            CreateProperty<Color>(carbonObject, "_Color", () => originalObject._Color, filterProvider);
				
            // Gives CreateObject the culture getter and RdlomCultureInfo.Read as the reader for
            // it. Unlike the scalar calls, this call also receives the reporter and the resolver.
            CreateObject<CultureInfo>(carbonObject, "_CultureInfo", () => originalObject._CultureInfo , RdlomCultureInfo.Read, filterProvider, reporter, referenceResolver);
				
            CreateProperty<String>(carbonObject, "_FontFamily", () => originalObject._FontFamily, filterProvider);
				
            CreateProperty<ReportSize>(carbonObject, "_FontSize", () => originalObject._FontSize, filterProvider);
				
            CreateProperty<FontStyles>(carbonObject, "_FontStyle", () => originalObject._FontStyle, filterProvider);
				
            CreateProperty<FontWeights>(carbonObject, "_FontWeight", () => originalObject._FontWeight, filterProvider);
				
            CreateProperty<TextDecorations>(carbonObject, "_TextDecoration", () => originalObject._TextDecoration, filterProvider);
				
            CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => originalObject.ActionInfo , RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
				
            CreateProperty<Int32>(carbonObject, "IndexInParagraph", () => originalObject.IndexInParagraph, filterProvider);
				
            CreateProperty<String>(carbonObject, "Label", () => originalObject.Label, filterProvider);
				
            // Kept as ReportExpression<MarkupType>, the member's declared type, rather than the
            // bare enum.
            CreateProperty<ReportExpression<MarkupType>>(carbonObject, "MarkupType", () => originalObject.MarkupType, filterProvider);
				
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style , RdlomStyle.Read, filterProvider, reporter, referenceResolver);
				
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
				
            CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);
				
            CreateProperty<String>(carbonObject, "ValueLocID", () => originalObject.ValueLocID, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Returns the caller's instance after all fifteen calls have run against it.
			return carbonObject;
		}
	}	
}
