using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using Microsoft.ReportingServices.RdlObjectModel;
namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	/// <summary>
	/// This type transforms the Microsoft.ReportingServices.RdlObjectModel.Subreport OM Type into a carbon
	/// Subreport.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomSubreport : RdlomExtractBase
	{
		/// <summary>
		/// Populates the specified carbon object with information from the original object using
		/// the specified filter provider.
		/// </summary>
		/// <param name="originalObject">Microsoft.ReportingServices.RdlObjectModel.Subreport which is the OM Type read from the original object (RDL file).</param>
		/// <param name="carbonObject">
		/// The carbon GarbeNix.CarbonFramework.ICarbonObject object which needs the information from the original object transformed
		/// into its property values.
		/// </param>
		/// <param name="filterProvider">
		/// GarbeNix.CarbonFramework.IFilterProvider which contains the user provided filters to either exclude or 
		/// replace extracted string values with.
		/// </param>
		/// <param name="reporter">GarbeNix.CarbonFramework.Providers.IProgressReporter on which to publish progress updates on the extract.</param>
		/// <param name="referenceResolver">GarbeNix.CarbonFramework.Providers.IReferenceResolver object used by children objects.</param>
		/// <param name="itemIndex">Current index of the item being processed in the current iteration.</param>
		/// <param name="itemsCount">Total count of the items to be processed in the current iteration.</param>
		/// <returns>
		/// The passed in carbon object populated with information from the original object according to
		/// the values defined in the filter provider.
		/// </returns>
		public static ICarbonObject Read(Subreport originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Subreport", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
			CreateObject(carbonObject, "ActionInfo", () => { return ((ReportItem)originalObject).ActionInfo; }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "AllowInHeaderFooter", () => { return ((ReportItem)originalObject).AllowInHeaderFooter; }, filterProvider);
			CreateProperty(carbonObject, "Bookmark", () => { return ((ReportItem)originalObject).Bookmark; }, filterProvider);
			CreateObject(carbonObject, "ContainedReportItems", () => { return ((ReportItem)originalObject).ContainedReportItems; }, RdlomIEnumerable_OfReportItem.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "CustomProperties", () => { return ((ReportItem)originalObject).CustomProperties; }, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "DataElementName", () => { return ((ReportItem)originalObject).DataElementName; }, filterProvider);
			CreateProperty(carbonObject, "DataElementOutput", () => { return ((ReportItem)originalObject).DataElementOutput; }, filterProvider);
			CreateProperty(carbonObject, "DocumentMapLabel", () => { return ((ReportItem)originalObject).DocumentMapLabel; }, filterProvider);
			CreateProperty(carbonObject, "DocumentMapLabelLocID", () => { return ((ReportItem)originalObject).DocumentMapLabelLocID; }, filterProvider);
			CreateProperty(carbonObject, "Height", () => { return ((ReportItem)originalObject).Height; }, filterProvider);
			CreateProperty(carbonObject, "KeepTogether", () => { return originalObject.KeepTogether; }, filterProvider);
			CreateProperty(carbonObject, "Left", () => { return ((ReportItem)originalObject).Left; }, filterProvider);
			CreateProperty(carbonObject, "MergeTransactions", () => { return originalObject.MergeTransactions; }, filterProvider);
			CreateProperty(carbonObject, "Name", () => { return ((ReportItem)originalObject).Name; }, filterProvider);
			CreateProperty(carbonObject, "NoRowsMessage", () => { return originalObject.NoRowsMessage; }, filterProvider);
			CreateProperty(carbonObject, "OmitBorderOnPageBreak", () => { return originalObject.OmitBorderOnPageBreak; }, filterProvider);
			CreateObject(carbonObject, "Parameters", () => { return originalObject.Parameters; }, RdlomIList_OfParameter.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "RepeatWith", () => { return ((ReportItem)originalObject).RepeatWith; }, filterProvider);
			CreateProperty(carbonObject, "ReportName", () => { return originalObject.ReportName; }, filterProvider);
			CreateObject(carbonObject, "Style", () => { return ((ReportElement)originalObject).Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "ToolTip", () => { return ((ReportItem)originalObject).ToolTip; }, filterProvider);
			CreateProperty(carbonObject, "ToolTipLocID", () => { return ((ReportItem)originalObject).ToolTipLocID; }, filterProvider);
			CreateProperty(carbonObject, "Top", () => { return ((ReportItem)originalObject).Top; }, filterProvider);
			CreateObject(carbonObject, "Visibility", () => { return ((ReportItem)originalObject).Visibility; }, RdlomVisibility.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "Width", () => { return ((ReportItem)originalObject).Width; }, filterProvider);
			CreateProperty(carbonObject, "ZIndex", () => { return ((ReportItem)originalObject).ZIndex; }, filterProvider);
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
	}
}
