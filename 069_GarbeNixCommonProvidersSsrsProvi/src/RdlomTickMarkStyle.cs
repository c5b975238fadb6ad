/*
 * Maps a gauge TickMarkStyle onto a carbon object. Eight Double, Boolean or enum expressions go
 * through CreateProperty, and two sub-objects are read through CreateObject: the style by
 * RdlomStyle.Read and the tick mark image by RdlomTickMarkImage.Read. Only the nested reads
 * receive the reporter and the reference resolver. All ten calls take the same filter provider.
 */
namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
	using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;				
	using GarbeNix.Common.Providers.Ssrs;
using System.Globalization;
using System.Data.SqlTypes;
using Microsoft.ReportingServices.RdlObjectModel;
	
	[global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTickMarkStyle : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(TickMarkStyle originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// Example: parent "Scale1" and object "Major" log "Scale1.Major : TickMarkStyle".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TickMarkStyle", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // Numeric settings such as this distance are held as ReportExpression<Double>, not as
            // plain doubles.
            CreateProperty<ReportExpression<Double>>(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
				
            CreateProperty<ReportExpression<Boolean>>(carbonObject, "EnableGradient", () => originalObject.EnableGradient, filterProvider);
				
            CreateProperty<ReportExpression<Double>>(carbonObject, "GradientDensity", () => originalObject.GradientDensity, filterProvider);
				
            CreateProperty<ReportExpression<Boolean>>(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
				
            CreateProperty<ReportExpression<Double>>(carbonObject, "Length", () => originalObject.Length, filterProvider);
				
            CreateProperty<ReportExpression<Placements>>(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
				
            CreateProperty<ReportExpression<MarkerStyles>>(carbonObject, "Shape", () => originalObject.Shape, filterProvider);
				
            // The nested Style is read through a lambda, so the getter is passed on rather than
            // read here.
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style , RdlomStyle.Read, filterProvider, reporter, referenceResolver);
				
            // Calls into RdlomTickMarkImage.Read for the image, with the same filter provider,
            // reporter and resolver that this method received.
            CreateObject<TickMarkImage>(carbonObject, "TickMarkImage", () => originalObject.TickMarkImage , RdlomTickMarkImage.Read, filterProvider, reporter, referenceResolver);
				
            CreateProperty<ReportExpression<Double>>(carbonObject, "Width", () => originalObject.Width, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Returns the same carbonObject the caller passed in.
			return carbonObject;
		}
	}	
}
