/*
 * Groups one reference for each of a set of worksheet child element types from the Open XML
 * spreadsheet schema, plus a table definition part from the package, in plain settable properties.
 * The class has no logic: nothing here fills the properties, and each stays null until assigned,
 * so any consumer must treat every one as optional.
 */
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
	internal class ExistingSheetData
	{
		#region Properties

		public SheetProperties SheetProperties { get; set; }
		public SheetViews SheetViews { get; set; }
		public SheetFormatProperties SheetFormatProperties { get; set; }
		public SheetDimension SheetDimension { get; set; }
		public SheetCalculationProperties SheetCalculationProperties { get; set; }
		public SheetProtection SheetProtection { get; set; }
		public ProtectedRanges ProtectedRanges { get; set; }
		public Scenarios Scenarios { get; set; }
		public AutoFilter AutoFilter { get; set; }
		public SortState SortState { get; set; }
		public DataConsolidate DataConsolidate { get; set; }
		public CustomSheetViews CustomSheetViews { get; set; }
		public MergeCells MergeCells { get; set; }
		public PhoneticProperties PhoneticProperties { get; set; }
		/// <summary>
		/// The schema allows several conditional formatting elements in one worksheet, but this
		/// property holds only one.
		/// </summary>
		public ConditionalFormatting ConditionalFormatting { get; set; }
		public DataValidations DataValidations { get; set; }
		public Hyperlinks Hyperlinks { get; set; }
		public PrintOptions PrintOptions { get; set; }
		public PageMargins PageMargins { get; set; }
		public PageSetup PageSetup { get; set; }
		public HeaderFooter HeaderFooter { get; set; }
		public RowBreaks RowBreaks { get; set; }
		public ColumnBreaks ColumnBreaks { get; set; }
		public CustomProperties CustomProperties { get; set; }
		public CellWatches CellWatches { get; set; }
		public IgnoredErrors IgnoredErrors { get; set; }
		public Drawing Drawing { get; set; }
		public DrawingHeaderFooter DrawingHeaderFooter { get; set; }
		public Picture Picture { get; set; }
		public OleObjects OleObjects { get; set; }
		public Controls Controls { get; set; }
		public WebPublishItems WebPublishItems { get; set; }
		public TableParts TableParts { get; set; }
		/// <summary>
		/// Unlike the rest, this is a package part rather than an element of the worksheet XML.
		/// </summary>
		public TableDefinitionPart TableDefinitionPart { get; set; }

		#endregion Properties
	}
}
