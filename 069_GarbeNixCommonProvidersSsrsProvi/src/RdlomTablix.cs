using System;
using System.CodeDom.Compiler;
using Microsoft.ReportingServices.RdlObjectModel;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    /// <summary>
    /// This is an extractor of type Microsoft.ReportingServices.RdlObjectModel.Tablix.
    /// This file was generated from original type . DO NOT modify the contents of this file,
    /// subsequent generation will overwrite the contents of this file.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTablix : RdlomExtractBase
	{
		/// <summary>
		/// Reads the originalObject to the carbonObject.
		/// We assign the values of the original object into the carbonObject.
		/// We use the filterProvider to determine with properties to collect
		/// We use the progress reporter to report progress and warnings.
		/// </summary>
		public static ICarbonObject Read
		(
            Microsoft.ReportingServices.RdlObjectModel.Tablix originalObject, ICarbonObject carbonObject, 
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount
		)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Tablix",
			    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


            #region Action Info
            CreateObject(carbonObject,"ActionInfo",()=>originalObject.ActionInfo,RdlomActionInfo.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region All Dynamic Members
			CreateObject(carbonObject,"AllDynamicMembers",()=>originalObject.AllDynamicMembers,RdlomIEnumerable_OfTablixMember.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region All Groups
			CreateObject(carbonObject,"AllGroups",()=>originalObject.AllGroups,RdlomIEnumerable_OfGroup.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Allow In Header Footer
			CreateProperty(carbonObject,"AllowInHeaderFooter",()=>originalObject.AllowInHeaderFooter,filterProvider);
			#endregion

			#region Bookmark
			CreateProperty(carbonObject,"Bookmark",()=>originalObject.Bookmark,filterProvider);
			#endregion

			#region Contained Report Items
			CreateObject(carbonObject,"ContainedReportItems",()=>originalObject.ContainedReportItems,RdlomIEnumerable_OfReportItem.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Custom Properties
			CreateObject(carbonObject,"CustomProperties",()=>originalObject.CustomProperties,RdlomIList_OfCustomProperty.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Data Element Name
			CreateProperty(carbonObject,"DataElementName",()=>originalObject.DataElementName,filterProvider);
			#endregion

			#region Data Element Output
			CreateProperty(carbonObject,"DataElementOutput",()=>originalObject.DataElementOutput,filterProvider);
			#endregion

			#region Data Set Name
			CreateProperty(carbonObject,"DataSetName",()=>originalObject.DataSetName,filterProvider);
			#endregion

			#region Document Map Label
			CreateProperty(carbonObject,"DocumentMapLabel",()=>originalObject.DocumentMapLabel,filterProvider);
			#endregion

			#region Document Map Label Loc Id
			CreateProperty(carbonObject,"DocumentMapLabelLocID",()=>originalObject.DocumentMapLabelLocID,filterProvider);
			#endregion

			#region Filters
			CreateObject(carbonObject,"Filters",()=>originalObject.Filters,RdlomIList_OfFilter.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Fixed Column Headers
			CreateProperty(carbonObject,"FixedColumnHeaders",()=>originalObject.FixedColumnHeaders,filterProvider);
			#endregion

			#region Fixed Row Headers
			CreateProperty(carbonObject,"FixedRowHeaders",()=>originalObject.FixedRowHeaders,filterProvider);
			#endregion

			#region Groups Before Row Headers
			CreateProperty(carbonObject,"GroupsBeforeRowHeaders",()=>originalObject.GroupsBeforeRowHeaders,filterProvider);
			#endregion

			#region Height
			CreateProperty(carbonObject,"Height",()=>originalObject.Height,filterProvider);
			#endregion

			#region Is Fragment
			CreateProperty(carbonObject,"IsFragment",()=>originalObject.IsFragment,filterProvider);
			#endregion

			#region Keep Together
			CreateProperty(carbonObject,"KeepTogether",()=>originalObject.KeepTogether,filterProvider);
			#endregion

			#region Layout Direction
			CreateProperty(carbonObject,"LayoutDirection",()=>originalObject.LayoutDirection,filterProvider);
			#endregion

			#region Left
			CreateProperty(carbonObject,"Left",()=>originalObject.Left,filterProvider);
			#endregion

			#region Name
			CreateProperty(carbonObject,"Name",()=>originalObject.Name,filterProvider);
			#endregion

			#region No Rows Message
			CreateProperty(carbonObject,"NoRowsMessage",()=>originalObject.NoRowsMessage,filterProvider);
			#endregion

			#region Omit Border On Page Break
			CreateProperty(carbonObject,"OmitBorderOnPageBreak",()=>originalObject.OmitBorderOnPageBreak,filterProvider);
			#endregion

			#region Page Break
			CreateObject(carbonObject,"PageBreak",()=>originalObject.PageBreak,RdlomPageBreak.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Page Name
			CreateProperty(carbonObject,"PageName",()=>originalObject.PageName,filterProvider);
			#endregion

			#region Repeat Column Headers
			CreateProperty(carbonObject,"RepeatColumnHeaders",()=>originalObject.RepeatColumnHeaders,filterProvider);
			#endregion

			#region Repeat Row Headers
			CreateProperty(carbonObject,"RepeatRowHeaders",()=>originalObject.RepeatRowHeaders,filterProvider);
			#endregion

			#region Repeat With
			CreateProperty(carbonObject,"RepeatWith",()=>originalObject.RepeatWith,filterProvider);
			#endregion

			#region Sort Expressions
			CreateObject(carbonObject,"SortExpressions",()=>originalObject.SortExpressions,RdlomIList_OfSortExpression.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Style
			CreateObject(carbonObject,"Style",()=>originalObject.Style,RdlomStyle.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region TablixBody
			CreateObject(carbonObject,"TablixBody",()=>originalObject.TablixBody,RdlomTablixBody.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region TablixColumnHierarchy
			CreateObject(carbonObject,"TablixColumnHierarchy",()=>originalObject.TablixColumnHierarchy,RdlomTablixHierarchy.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region TablixCorner
			CreateObject(carbonObject,"TablixCorner",()=>originalObject.TablixCorner,RdlomTablixCorner.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region TablixRowHierarchy
			CreateObject(carbonObject,"TablixRowHierarchy",()=>originalObject.TablixRowHierarchy,RdlomTablixHierarchy.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Tool Tip
			CreateProperty(carbonObject,"ToolTip",()=>originalObject.ToolTip,filterProvider);
			#endregion

			#region Tool Tip Loc Id
			CreateProperty(carbonObject,"ToolTipLocID",()=>originalObject.ToolTipLocID,filterProvider);
			#endregion

			#region Top
			CreateProperty(carbonObject,"Top",()=>originalObject.Top,filterProvider);
			#endregion

			#region Visibility
			CreateObject(carbonObject,"Visibility",()=>originalObject.Visibility,RdlomVisibility.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Width
			CreateProperty(carbonObject,"Width",()=>originalObject.Width,filterProvider);
			#endregion

			#region Z Index
			CreateProperty(carbonObject,"ZIndex",()=>originalObject.ZIndex,filterProvider);
			#endregion

			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}
	}

	/// <summary>
	/// This is an extractor of type Microsoft.ReportingServices.RdlObjectModel.TablixBody.
	/// This file was generated from original type . DO NOT modify the contents of this file,
	/// subsequent generation will overwrite the contents of this file.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTablixBody : RdlomExtractBase
	{
		/// <summary>
		/// Reads the originalObject to the carbonObject.
		/// We assign the values of the original object into the carbonObject.
		/// We use the filterProvider to determine with properties to collect
		/// We use the progress reporter to report progress and warnings.
		/// </summary>
		public static ICarbonObject Read
		(
			Microsoft.ReportingServices.RdlObjectModel.TablixBody originalObject, ICarbonObject carbonObject, 
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount
		)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TablixBody",
			    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			#region Tablix Columns
			CreateObject(carbonObject,"TablixColumns",()=>originalObject.TablixColumns,RdlomIList_OfTablixColumn.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Tablix Rows
			CreateObject(carbonObject,"TablixRows",()=>originalObject.TablixRows,RdlomIList_OfTablixRow.Read,filterProvider,reporter,referenceResolver);
			#endregion

			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}
	}

	/// <summary>
	/// This is an extractor of type Microsoft.ReportingServices.RdlObjectModel.TablixCell.
	/// This file was generated from original type . DO NOT modify the contents of this file,
	/// subsequent generation will overwrite the contents of this file.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTablixCell : RdlomExtractBase
	{
		/// <summary>
		/// Reads the originalObject to the carbonObject.
		/// We assign the values of the original object into the carbonObject.
		/// We use the filterProvider to determine with properties to collect
		/// We use the progress reporter to report progress and warnings.
		/// </summary>
		public static ICarbonObject Read
		(
			Microsoft.ReportingServices.RdlObjectModel.TablixCell originalObject, ICarbonObject carbonObject, 
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount
		)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TablixCell",
			    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			#region Cell Contents
			CreateObject(carbonObject,"CellContents",()=>originalObject.CellContents,RdlomCellContents.Read,filterProvider,reporter,referenceResolver);
			#endregion

			#region Data Element Name
			CreateProperty(carbonObject,"DataElementName",()=>originalObject.DataElementName,filterProvider);
			#endregion

			#region Data Element Output
			CreateProperty(carbonObject,"DataElementOutput",()=>originalObject.DataElementOutput,filterProvider);
			#endregion

			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}
	}

	/// <summary>
	/// This is an extractor of type Microsoft.ReportingServices.RdlObjectModel.TablixColumn.
	/// This file was generated from original type . DO NOT modify the contents of this file,
	/// subsequent generation will overwrite the contents of this file.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTablixColumn : RdlomExtractBase
	{
		/// <summary>
		/// Reads the originalObject to the carbonObject.
		/// We assign the values of the original object into the carbonObject.
		/// We use the filterProvider to determine with properties to collect
		/// We use the progress reporter to report progress and warnings.
		/// </summary>
		public static ICarbonObject Read
		(
			Microsoft.ReportingServices.RdlObjectModel.TablixColumn originalObject, ICarbonObject carbonObject, 
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount
		)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TablixColumn",
			    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			#region Width
			CreateProperty(carbonObject,"Width",()=>originalObject.Width,filterProvider);
			#endregion

			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}
	}

	/// <summary>
	/// This is an extractor of type Microsoft.ReportingServices.RdlObjectModel.TablixCorner.
	/// This file was generated from original type . DO NOT modify the contents of this file,
	/// subsequent generation will overwrite the contents of this file.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomTablixCorner : RdlomExtractBase
	{
		/// <summary>
		/// Reads the originalObject to the carbonObject.
		/// We assign the values of the original object into the carbonObject.
		/// We use the filterProvider to determine with properties to collect
		/// We use the progress reporter to report progress and warnings.
		/// </summary>
		public static ICarbonObject Read
		(
            Microsoft.ReportingServices.RdlObjectModel.TablixCorner originalObject, ICarbonObject carbonObject, 
			IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount
		)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TablixCorner",
			    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}
	}

}
