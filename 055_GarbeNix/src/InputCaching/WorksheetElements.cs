/*
 * Holds references to one worksheet's optional child elements from the Open XML SDK Spreadsheet
 * schema, plus one table definition part. Each element type has a private field exposed through a
 * get/set property that reads or stores the field directly, with no checks and no copying. Nothing
 * here reads a worksheet or fills the slots, so any caller decides which ones to set and in what
 * order. Every slot starts as null and stays null until assigned.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace InputCaching
{
    /// <summary>
    /// A plain container. Its fields stay independent of one another, so setting one never changes
    /// another.
    /// </summary>
    internal class WorksheetElements
    {
        /// <summary>
        /// Every backing field below defaults to null. A null slot means nothing has been stored
        /// for that element, and readers should test for it before use.
        /// </summary>
        private SheetProperties _SheetProperties;
        private SheetViews _SheetViews;
        private SheetFormatProperties _SheetFormatProperties;
        private SheetDimension _SheetDimension;
        private SheetCalculationProperties _SheetCalculationProperties;
        private SheetProtection _SheetProtection;
        private ProtectedRanges _ProtectedRanges;
        private Scenarios _Scenarios;
        private AutoFilter _AutoFilter;
        private SortState _SortState;
        private DataConsolidate _DataConsolidate;
        private CustomSheetViews _CustomSheetViews;
        private MergeCells _MergeCells;
        private PhoneticProperties _PhoneticProperties;
        /// <summary>
        /// This slot holds a single ConditionalFormatting element. Storing another one through the
        /// property replaces the earlier reference.
        /// </summary>
        private ConditionalFormatting _ConditionalFormatting;
        private DataValidations _DataValidations;
        private Hyperlinks _Hyperlinks;
        private PrintOptions _PrintOptions;
        private PageMargins _PageMargins;
        private PageSetup _PageSetup;
        private HeaderFooter _HeaderFooter;
        private RowBreaks _RowBreaks;
        private ColumnBreaks _ColumnBreaks;
        private CustomProperties _CustomProperties;
        private CellWatches _CellWatches;
        private IgnoredErrors _IgnoredErrors;
        /// <summary>
        /// The Drawing element is stored as given. Its link to the actual drawing part is not
        /// resolved or checked here.
        /// </summary>
        private Drawing _Drawing;
        private DrawingHeaderFooter _DrawingHeaderFooter;
        private Picture _Picture;
        private OleObjects _OleObjects;
        private Controls _Controls;
        private WebPublishItems _WebPublishItems;
        /// <summary>
        /// TableParts is the worksheet's list element of table references. The table content itself
        /// lives in a separate package part, held by the next field.
        /// </summary>
        private TableParts _TableParts;
        /// <summary>
        /// Unlike the other fields, this is an OpenXmlPart rather than an OpenXmlElement. It stays
        /// tied to the package it was obtained from.
        /// </summary>
        private TableDefinitionPart _TableDefinitionPart;

        /// <summary>
        /// Each property stores and returns the same object reference, not a clone. The SDK rejects
        /// appending an element that already has a parent, so placing a held element into another
        /// tree may require cloning or removing it first.
        /// </summary>
        public SheetProperties SheetProperties { get => _SheetProperties; set => _SheetProperties = value; }
        public SheetViews SheetViews { get => _SheetViews; set => _SheetViews = value; }
        public SheetFormatProperties SheetFormatProperties { get => _SheetFormatProperties; set => _SheetFormatProperties = value; }
        public SheetDimension SheetDimension { get => _SheetDimension; set => _SheetDimension = value; }
        public SheetCalculationProperties SheetCalculationProperties { get => _SheetCalculationProperties; set => _SheetCalculationProperties = value; }
        public SheetProtection SheetProtection { get => _SheetProtection; set => _SheetProtection = value; }
        public ProtectedRanges ProtectedRanges { get => _ProtectedRanges; set => _ProtectedRanges = value; }
        public Scenarios Scenarios { get => _Scenarios; set => _Scenarios = value; }
        public AutoFilter AutoFilter { get => _AutoFilter; set => _AutoFilter = value; }
        public SortState SortState { get => _SortState; set => _SortState = value; }
        public DataConsolidate DataConsolidate { get => _DataConsolidate; set => _DataConsolidate = value; }
        public CustomSheetViews CustomSheetViews { get => _CustomSheetViews; set => _CustomSheetViews = value; }
        public MergeCells MergeCells { get => _MergeCells; set => _MergeCells = value; }
        public PhoneticProperties PhoneticProperties { get => _PhoneticProperties; set => _PhoneticProperties = value; }
        public ConditionalFormatting ConditionalFormatting { get => _ConditionalFormatting; set => _ConditionalFormatting = value; }
        public DataValidations DataValidations { get => _DataValidations; set => _DataValidations = value; }
        public Hyperlinks Hyperlinks { get => _Hyperlinks; set => _Hyperlinks = value; }
        public PrintOptions PrintOptions { get => _PrintOptions; set => _PrintOptions = value; }
        public PageMargins PageMargins { get => _PageMargins; set => _PageMargins = value; }
        public PageSetup PageSetup { get => _PageSetup; set => _PageSetup = value; }
        public HeaderFooter HeaderFooter { get => _HeaderFooter; set => _HeaderFooter = value; }
        public RowBreaks RowBreaks { get => _RowBreaks; set => _RowBreaks = value; }
        public ColumnBreaks ColumnBreaks { get => _ColumnBreaks; set => _ColumnBreaks = value; }
        public CustomProperties CustomProperties { get => _CustomProperties; set => _CustomProperties = value; }
        public CellWatches CellWatches { get => _CellWatches; set => _CellWatches = value; }
        public IgnoredErrors IgnoredErrors { get => _IgnoredErrors; set => _IgnoredErrors = value; }
        /// <summary>
        /// Setting this property replaces any earlier reference without detaching the old element
        /// from its tree.
        /// </summary>
        public Drawing Drawing { get => _Drawing; set => _Drawing = value; }
        public DrawingHeaderFooter DrawingHeaderFooter { get => _DrawingHeaderFooter; set => _DrawingHeaderFooter = value; }
        public Picture Picture { get => _Picture; set => _Picture = value; }
        public OleObjects OleObjects { get => _OleObjects; set => _OleObjects = value; }
        public Controls Controls { get => _Controls; set => _Controls = value; }
        public WebPublishItems WebPublishItems { get => _WebPublishItems; set => _WebPublishItems = value; }
        public TableParts TableParts { get => _TableParts; set => _TableParts = value; }
        /// <summary>
        /// Holds at most one table definition part for the whole worksheet.
        /// </summary>
        public TableDefinitionPart TableDefinitionPart { get => _TableDefinitionPart; set => _TableDefinitionPart = value; }
        
    }
}
