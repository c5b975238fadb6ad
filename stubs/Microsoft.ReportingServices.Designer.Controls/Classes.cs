// Stands in for the classes of the RDL object model (Microsoft.ReportingServices.RdlObjectModel) that the SSRS
// provider shell reads: report, body, page, report items, tablix, chart, gauge, map, data sources, data sets,
// parameters, styles. Each property holds the RDL element of the same name (see ReportObject.cs); members are
// those the shell's extractors read.
using System;
using System.Collections.Generic;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    public partial class Action : ReportObject
    {
        public ReportExpression BookmarkLink { get; set; }
        public Drillthrough Drillthrough { get; set; }
        public ReportExpression Hyperlink { get; set; }
    }

    public partial class ActionInfo : ReportObject
    {
        public IList<Action> Actions { get; set; }
    }

    public partial class AltReportItem : ReportObject
    {
        public ReportItem ReportItem { get; set; }
    }

    public partial class BackFrame : ReportObject
    {
        public FrameBackground FrameBackground { get; set; }
        public FrameImage FrameImage { get; set; }
        public ReportExpression<FrameShapes> FrameShape { get; set; }
        public ReportExpression<FrameStyles> FrameStyle { get; set; }
        public ReportExpression<double> FrameWidth { get; set; }
        public ReportExpression<GlassEffects> GlassEffect { get; set; }
        public Style Style { get; set; }
    }

    public partial class BackgroundImage : ReportObject
    {
        public ReportExpression<BackgroundRepeatTypes> BackgroundRepeat { get; set; }
        public ReportExpression MIMEType { get; set; }
        public ReportExpression<BackgroundPositions> Position { get; set; }
        public SourceType Source { get; set; }
        public ReportExpression<ReportColor> TransparentColor { get; set; }
        public ReportExpression Value { get; set; }
    }

    public abstract partial class BaseGaugeImage : ReportObject
    {
        public ReportExpression MIMEType { get; set; }
        public ReportExpression<SourceType> Source { get; set; }
        public ReportExpression<ReportColor> TransparentColor { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class Body : ReportElement
    {
        public ReportSize Height { get; set; }
        public IList<ReportItem> ReportItems { get; set; }
    }

    public partial class Border : ReportObject
    {
        public ReportExpression<ReportColor> Color { get; set; }
        public ReportExpression<BorderStyles> Style { get; set; }
        public ReportExpression<ReportSize> Width { get; set; }
    }

    public partial class CellContents : ReportObject
    {
        public int ColSpan { get; set; }
        public ReportItem ReportItem { get; set; }
        public int RowSpan { get; set; }
        public bool Selected { get; set; }
    }

    public partial class Chart : DataRegion
    {
        public IList<ChartArea> ChartAreas { get; set; }
        public ChartBorderSkin ChartBorderSkin { get; set; }
        public ChartCategoryHierarchy ChartCategoryHierarchy { get; set; }
        public IList<ReportExpression<ReportColor>> ChartCustomPaletteColors { get; set; }
        public ChartData ChartData { get; set; }
        public IList<ChartLegend> ChartLegends { get; set; }
        public ChartTitle ChartNoDataMessage { get; set; }
        public ChartSeriesHierarchy ChartSeriesHierarchy { get; set; }
        public IList<ChartTitle> ChartTitles { get; set; }
        public Chart.DesignerModes DesignerMode { get; set; }
        public ReportExpression<ReportSize> DynamicHeight { get; set; }
        public ReportExpression<ReportSize> DynamicWidth { get; set; }
        public ReportExpression<ChartPalettes> Palette { get; set; }
        public ReportExpression<ChartPaletteHatchBehaviorTypes> PaletteHatchBehavior { get; set; }
    }

    public partial class ChartAlignType : ReportObject
    {
        public ReportExpression<bool> AxesView { get; set; }
        public ReportExpression<bool> Cursor { get; set; }
        public ReportExpression<bool> InnerPlotPosition { get; set; }
        public ReportExpression<bool> Position { get; set; }
    }

    public partial class ChartArea : ReportObject
    {
        public ReportExpression<ChartAlignOrientations> AlignOrientation { get; set; }
        public string AlignWithChartArea { get; set; }
        public ChartAlignType ChartAlignType { get; set; }
        public IList<ChartAxis> ChartCategoryAxes { get; set; }
        public ChartElementPosition ChartElementPosition { get; set; }
        public ChartElementPosition ChartInnerPlotPosition { get; set; }
        public ChartThreeDProperties ChartThreeDProperties { get; set; }
        public IList<ChartAxis> ChartValueAxes { get; set; }
        public ReportExpression<bool> EquallySizedAxesFont { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public string Name { get; set; }
        public Style Style { get; set; }
    }

    public partial class ChartAxis : ReportObject
    {
        public ReportExpression<ChartLabelRotationTypes> AllowLabelRotation { get; set; }
        public ReportExpression<double> Angle { get; set; }
        public ReportExpression<ChartArrowsTypes> Arrows { get; set; }
        public ChartAxisScaleBreak ChartAxisScaleBreak { get; set; }
        public ChartAxisTitle ChartAxisTitle { get; set; }
        public ChartGridLines ChartMajorGridLines { get; set; }
        public ChartTickMarks ChartMajorTickMarks { get; set; }
        public ChartGridLines ChartMinorGridLines { get; set; }
        public ChartTickMarks ChartMinorTickMarks { get; set; }
        public IList<ChartStripLine> ChartStripLines { get; set; }
        public ReportExpression CrossAt { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public ReportExpression<bool> HideEndLabels { get; set; }
        public ReportExpression<bool> HideLabels { get; set; }
        public ReportExpression<bool> IncludeZero { get; set; }
        public ReportExpression<bool> Interlaced { get; set; }
        public ReportExpression<ReportColor> InterlacedColor { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression<ChartIntervalOffsetTypes> IntervalOffsetType { get; set; }
        public ReportExpression<ChartIntervalTypes> IntervalType { get; set; }
        public ReportExpression<double> LabelInterval { get; set; }
        public ReportExpression<double> LabelIntervalOffset { get; set; }
        public ReportExpression<ChartIntervalOffsetTypes> LabelIntervalOffsetType { get; set; }
        public ReportExpression<ChartIntervalTypes> LabelIntervalType { get; set; }
        public ReportExpression<bool> LabelsAutoFitDisabled { get; set; }
        public ReportExpression<ChartAxisLocations> Location { get; set; }
        public ReportExpression<double> LogBase { get; set; }
        public ReportExpression<bool> LogScale { get; set; }
        public ReportExpression<ChartAxisMarginVisibleTypes> Margin { get; set; }
        public ReportExpression<bool> MarksAlwaysAtPlotEdge { get; set; }
        public ReportExpression<ReportSize> MaxFontSize { get; set; }
        public ReportExpression Maximum { get; set; }
        public ReportExpression<ReportSize> MinFontSize { get; set; }
        public ReportExpression Minimum { get; set; }
        public string Name { get; set; }
        public ReportExpression<bool> OffsetLabels { get; set; }
        public ReportExpression<bool> PreventFontGrow { get; set; }
        public ReportExpression<bool> PreventFontShrink { get; set; }
        public ReportExpression<bool> PreventLabelOffset { get; set; }
        public ReportExpression<bool> PreventWordWrap { get; set; }
        public ReportExpression<bool> Reverse { get; set; }
        public bool Scalar { get; set; }
        public Style Style { get; set; }
        public bool SyncMaximum { get; set; }
        public bool SyncMinimum { get; set; }
        public string SyncScope { get; set; }
        public ReportExpression<bool> VariableAutoInterval { get; set; }
        public ReportExpression<ChartVisibleTypes> Visible { get; set; }
    }

    public partial class ChartAxisScaleBreak : ReportObject
    {
        public ReportExpression<ChartBreakLineTypes> BreakLineType { get; set; }
        public ReportExpression<int> CollapsibleSpaceThreshold { get; set; }
        public ReportExpression<bool> Enabled { get; set; }
        public ReportExpression<ChartIncludeZeroTypes> IncludeZero { get; set; }
        public ReportExpression<int> MaxNumberOfBreaks { get; set; }
        public ReportExpression<double> Spacing { get; set; }
        public Style Style { get; set; }
    }

    public partial class ChartAxisTitle : ReportObject
    {
        public ReportExpression Caption { get; set; }
        public string CaptionLocID { get; set; }
        public ReportExpression<ChartAxisTitlePositions> Position { get; set; }
        public Style Style { get; set; }
        public ReportExpression<TextOrientations> TextOrientation { get; set; }
    }

    public partial class ChartBorderSkin : ReportObject
    {
        public ReportExpression<ChartBorderSkinTypes> ChartBorderSkinType { get; set; }
        public Style Style { get; set; }
    }

    public partial class ChartCategoryHierarchy : ReportObject
    {
        public IList<ChartMember> ChartMembers { get; set; }
    }

    public partial class ChartData : ReportObject
    {
        public IList<ChartDerivedSeries> ChartDerivedSeriesCollection { get; set; }
        public IList<ChartSeries> ChartSeriesCollection { get; set; }
    }

    public partial class ChartDataLabel : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression Label { get; set; }
        public string LabelLocID { get; set; }
        public ReportExpression<ChartDataLabelPositions> Position { get; set; }
        public ReportExpression<int> Rotation { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<bool> UseValueAsLabel { get; set; }
        public ReportExpression<bool> Visible { get; set; }
    }

    public partial class ChartDataPoint : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression AxisLabel { get; set; }
        public ChartDataLabel ChartDataLabel { get; set; }
        public ChartDataPointValues ChartDataPointValues { get; set; }
        public ChartItemInLegend ChartItemInLegend { get; set; }
        public ChartMarker ChartMarker { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public ReportExpression ToolTip { get; set; }
    }

    public partial class ChartDataPointValues : ReportObject
    {
        public ReportExpression End { get; set; }
        public ReportExpression High { get; set; }
        public ReportExpression Low { get; set; }
        public ReportExpression Mean { get; set; }
        public ReportExpression Median { get; set; }
        public ReportExpression Size { get; set; }
        public ReportExpression Start { get; set; }
        public ReportExpression X { get; set; }
        public ReportExpression Y { get; set; }
    }

    public partial class ChartDerivedSeries : ReportObject
    {
        public IList<ChartFormulaParameter> ChartFormulaParameters { get; set; }
        public ChartSeries ChartSeries { get; set; }
        public ReportExpression DerivedSeriesFormula { get; set; }
        public string SourceChartSeriesName { get; set; }
    }

    public partial class ChartElementPosition : ReportObject
    {
        public ReportExpression<double> Height { get; set; }
        public ReportExpression<double> Left { get; set; }
        public ReportExpression<double> Top { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class ChartEmptyPoints : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression AxisLabel { get; set; }
        public ChartDataLabel ChartDataLabel { get; set; }
        public ChartMarker ChartMarker { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public ReportExpression ToolTip { get; set; }
    }

    public partial class ChartFormulaParameter : ReportObject
    {
        public string Name { get; set; }
        public string Source { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class ChartGridLines : ReportObject
    {
        public ReportExpression<bool> Enabled { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression IntervalOffsetType { get; set; }
        public ReportExpression IntervalType { get; set; }
        public Style Style { get; set; }
    }

    public partial class ChartItemInLegend : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression LegendText { get; set; }
        public ReportExpression ToolTip { get; set; }
    }

    public partial class ChartLegend : ReportObject
    {
        public ReportExpression<bool> AutoFitTextDisabled { get; set; }
        public ChartElementPosition ChartElementPosition { get; set; }
        public IList<ChartLegendColumn> ChartLegendColumns { get; set; }
        public ChartLegendTitle ChartLegendTitle { get; set; }
        public ReportExpression ColumnSeparator { get; set; }
        public ReportExpression<ReportColor> ColumnSeparatorColor { get; set; }
        public ReportExpression<ReportSize> ColumnSpacing { get; set; }
        public ReportExpression<bool> DockOutsideChartArea { get; set; }
        public string DockToChartArea { get; set; }
        public ReportExpression<bool> EquallySpacedItems { get; set; }
        public ReportExpression HeaderSeparator { get; set; }
        public ReportExpression<ReportColor> HeaderSeparatorColor { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<bool> InterlacedRows { get; set; }
        public ReportExpression<ReportColor> InterlacedRowsColor { get; set; }
        public ReportExpression Layout { get; set; }
        public ReportExpression<ReportSize> MaxAutoSize { get; set; }
        public ReportExpression<ReportSize> MinFontSize { get; set; }
        public string Name { get; set; }
        public ReportExpression Position { get; set; }
        public ReportExpression<bool> Reversed { get; set; }
        public Style Style { get; set; }
        public ReportExpression<double> TextWrapThreshold { get; set; }
    }

    public partial class ChartLegendColumn : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression ColumnType { get; set; }
        public ReportExpression<ReportSize> MaximumWidth { get; set; }
        public ReportExpression<ReportSize> MinimumWidth { get; set; }
        public string Name { get; set; }
        public ReportExpression<ReportSize> SeriesSymbolHeight { get; set; }
        public ReportExpression<ReportSize> SeriesSymbolWidth { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
        public string ToolTipLocID { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class ChartLegendTitle : ReportObject
    {
        public ReportExpression Caption { get; set; }
        public string CaptionLocID { get; set; }
        public Style Style { get; set; }
        public ReportExpression TitleSeparator { get; set; }
    }

    public partial class ChartMarker : ReportObject
    {
        public ReportExpression<ReportSize> Size { get; set; }
        public ReportExpression Type { get; set; }
    }

    public partial class ChartMember : HierarchyMember
    {
        public IList<ChartMember> ChartMembers { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public ReportExpression Label { get; set; }
        public string LabelLocID { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public partial class ChartNoMoveDirections : ReportObject
    {
        public ReportExpression<bool> Down { get; set; }
        public ReportExpression<bool> DownLeft { get; set; }
        public ReportExpression<bool> DownRight { get; set; }
        public ReportExpression<bool> Left { get; set; }
        public ReportExpression<bool> Right { get; set; }
        public ReportExpression<bool> Up { get; set; }
        public ReportExpression<bool> UpLeft { get; set; }
        public ReportExpression<bool> UpRight { get; set; }
    }

    public partial class ChartSeries : ReportObject
    {
        public string CategoryAxisName { get; set; }
        public string ChartAreaName { get; set; }
        public ChartDataLabel ChartDataLabel { get; set; }
        public IList<ChartDataPoint> ChartDataPoints { get; set; }
        public ChartEmptyPoints ChartEmptyPoints { get; set; }
        public ChartItemInLegend ChartItemInLegend { get; set; }
        public ChartMarker ChartMarker { get; set; }
        public ChartSmartLabel ChartSmartLabel { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public string LegendName { get; set; }
        public string Name { get; set; }
        public ReportExpression<ChartSubtypes> Subtype { get; set; }
        public ReportExpression<ChartTypes> Type { get; set; }
        public string ValueAxisName { get; set; }
    }

    public partial class ChartSeriesHierarchy : ReportObject
    {
        public IList<ChartMember> ChartMembers { get; set; }
    }

    public partial class ChartSmartLabel : ReportObject
    {
        public ReportExpression<ChartAllowOutSidePlotAreaTypes> AllowOutSidePlotArea { get; set; }
        public ReportExpression<ReportColor> CalloutBackColor { get; set; }
        public ReportExpression<ChartCalloutLineAnchorTypes> CalloutLineAnchor { get; set; }
        public ReportExpression<ReportColor> CalloutLineColor { get; set; }
        public ReportExpression<ChartCalloutLineStyles> CalloutLineStyle { get; set; }
        public ReportExpression<ReportSize> CalloutLineWidth { get; set; }
        public ReportExpression<ChartCalloutStyles> CalloutStyle { get; set; }
        public ChartNoMoveDirections ChartNoMoveDirections { get; set; }
        public ReportExpression<bool> Disabled { get; set; }
        public ReportExpression<bool> MarkerOverlapping { get; set; }
        public ReportExpression<ReportSize> MaxMovingDistance { get; set; }
        public ReportExpression<ReportSize> MinMovingDistance { get; set; }
        public ReportExpression<bool> ShowOverlapped { get; set; }
    }

    public partial class ChartStripLine : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression<ChartIntervalOffsetTypes> IntervalOffsetType { get; set; }
        public ReportExpression<ChartIntervalTypes> IntervalType { get; set; }
        public ReportExpression<double> StripWidth { get; set; }
        public ReportExpression<ChartStripWidthTypes> StripWidthType { get; set; }
        public Style Style { get; set; }
        public ReportExpression<TextOrientations> TextOrientation { get; set; }
        public ReportExpression Title { get; set; }
        public ReportExpression ToolTip { get; set; }
        public string ToolTipLocID { get; set; }
    }

    public partial class ChartThreeDProperties : ReportObject
    {
        public ReportExpression<bool> Clustered { get; set; }
        public ReportExpression<int> DepthRatio { get; set; }
        public ReportExpression<bool> Enabled { get; set; }
        public ReportExpression<int> GapDepth { get; set; }
        public ReportExpression<int> Inclination { get; set; }
        public ReportExpression<int> Perspective { get; set; }
        public ReportExpression<ChartProjectionModes> ProjectionMode { get; set; }
        public ReportExpression<int> Rotation { get; set; }
        public ReportExpression<ChartShadings> Shading { get; set; }
        public ReportExpression<int> WallThickness { get; set; }
    }

    public partial class ChartTickMarks : ReportObject
    {
        public ReportExpression<ChartTickMarksEnabledTypes> Enabled { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression<ChartIntervalOffsetTypes> IntervalOffsetType { get; set; }
        public ReportExpression<ChartIntervalTypes> IntervalType { get; set; }
        public ReportExpression<double> Length { get; set; }
        public Style Style { get; set; }
        public ReportExpression<ChartTickMarkTypes> Type { get; set; }
    }

    public partial class ChartTitle : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression Caption { get; set; }
        public string CaptionLocID { get; set; }
        public ChartElementPosition ChartElementPosition { get; set; }
        public ReportExpression<int> DockOffset { get; set; }
        public ReportExpression<bool> DockOutsideChartArea { get; set; }
        public string DockToChartArea { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public string Name { get; set; }
        public ReportExpression<ChartPositions> Position { get; set; }
        public Style Style { get; set; }
        public ReportExpression<TextOrientations> TextOrientation { get; set; }
        public ReportExpression ToolTip { get; set; }
        public string ToolTipLocID { get; set; }
    }

    public partial class Class : ReportObject
    {
        public string ClassName { get; set; }
        public string InstanceName { get; set; }
    }

    public partial class ConnectionProperties : ReportObject
    {
        public ReportExpression ConnectString { get; set; }
        public string DataProvider { get; set; }
        public bool IntegratedSecurity { get; set; }
        public string Prompt { get; set; }
        public string PromptLocID { get; set; }
    }

    public partial class CustomData : ReportObject
    {
        public DataHierarchy DataColumnHierarchy { get; set; }
        public DataHierarchy DataRowHierarchy { get; set; }
        public IList<IList<IList<DataValue>>> DataRows { get; set; }
        public string DataSetName { get; set; }
        public IList<Filter> Filters { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public partial class CustomLabel : ReportObject
    {
        public ReportExpression<bool> AllowUpsideDown { get; set; }
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<double> FontAngle { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public string Name { get; set; }
        public ReportExpression<Placements> Placement { get; set; }
        public ReportExpression<bool> RotateLabel { get; set; }
        public Style Style { get; set; }
        public ReportExpression Text { get; set; }
        public TickMarkStyle TickMarkStyle { get; set; }
        public ReportExpression<bool> UseFontPercent { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class CustomProperty : ReportObject
    {
        public ReportExpression Name { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class CustomReportItem : ReportItem
    {
        public AltReportItem AltReportItem { get; set; }
        public CustomData CustomData { get; set; }
        public string Type { get; set; }
    }

    public partial class DataHierarchy : ReportObject
    {
        public IList<DataMember> DataMembers { get; set; }
    }

    public partial class DataMember : HierarchyMember
    {
        public IList<CustomProperty> CustomProperties { get; set; }
        public IList<DataMember> DataMembers { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public abstract partial class DataRegion : ReportItem
    {
        public string DataSetName { get; set; }
        public IList<Filter> Filters { get; set; }
        public bool KeepTogether { get; set; }
        public ReportExpression NoRowsMessage { get; set; }
        public PageBreak PageBreak { get; set; }
        public ReportExpression PageName { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public partial class DataRegionPlaceholder : ReportItem
    {
    }

    public partial class DataSet : ReportObject
    {
        public AccentSensitivities AccentSensitivity { get; set; }
        public CaseSensitivities CaseSensitivity { get; set; }
        public string Collation { get; set; }
        public DataSetInfo DataSetInfo { get; set; }
        public IList<Field> Fields { get; set; }
        public IList<Filter> Filters { get; set; }
        public InterpretSubtotalsAsDetailsTypes InterpretSubtotalsAsDetails { get; set; }
        public bool IsModifiedSincePreview { get; set; }
        public KanatypeSensitivities KanatypeSensitivity { get; set; }
        public string Name { get; set; }
        public Query Query { get; set; }
        public SharedDataSet SharedDataSet { get; set; }
        public WidthSensitivities WidthSensitivity { get; set; }
    }

    public partial class DataSetInfo : ReportObject
    {
        public string DataSetName { get; set; }
        public string ObjectDataSourceSelectMethod { get; set; }
        public string ObjectDataSourceSelectMethodSignature { get; set; }
        public string ObjectDataSourceType { get; set; }
        public string SchemaPath { get; set; }
        public string TableAdapterFillMethod { get; set; }
        public string TableAdapterGetDataMethod { get; set; }
        public string TableAdapterName { get; set; }
        public string TableName { get; set; }
    }

    public partial class DataSetReference : ReportObject
    {
        public string DataSetName { get; set; }
        public string LabelField { get; set; }
        public string ValueField { get; set; }
    }

    public partial class DataSource : ReportObject
    {
        public ConnectionProperties ConnectionProperties { get; set; }
        public DataSourceCredentials Credentials { get; set; }
        public Guid DataSourceID { get; set; }
        public string DataSourceReference { get; set; }
        public global::Microsoft.ReportDesigner.Data.CachedCredentials DesignTimeCredentials { get; set; }
        public bool ImpersonateUser { get; set; }
        public bool IsModel { get; set; }
        public bool IsModified { get; set; }
        public bool IsModifiedSincePreview { get; set; }
        public string Name { get; set; }
        public global::Microsoft.ReportDesigner.Data.CachedCredentials RunTimeCredentials { get; set; }
        public SecurityTypeEnum SecurityType { get; set; }
        public bool ShouldSaveCredentials { get; set; }
        public bool Transaction { get; set; }
        public bool WindowsCredentials { get; set; }
    }

    public partial class DataSourceCredentials : ReportObject
    {
        public string EncryptedPassword { get; set; }
        public string EncryptedUserName { get; set; }
        public string Password { get; set; }
        public string UserName { get; set; }
    }

    public partial class DefaultValue : ReportObject
    {
        public DataSetReference DataSetReference { get; set; }
        public IList<ReportExpression?> Values { get; set; }
    }

    public partial class Drillthrough : ReportObject
    {
        public IList<Parameter> Parameters { get; set; }
        public string ReportName { get; set; }
    }

    public partial class EmbeddedImage : ReportObject
    {
        public string ImageData { get; set; }
        public string MIMEType { get; set; }
        public string Name { get; set; }
    }

    public partial class Field : ReportObject
    {
        public string Caption { get; set; }
        public string DataField { get; set; }
        public string DefaultAggregateExpression { get; set; }
        public bool IsCalculatedField { get; set; }
        public string Name { get; set; }
        public bool TreatAsNumeric { get; set; }
        public string TypeName { get; set; }
        public bool UserDefined { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class Filter : ReportObject
    {
        public ReportExpression FilterExpression { get; set; }
        public IList<ReportExpression> FilterValues { get; set; }
        public Operators Operator { get; set; }
    }

    public partial class FrameBackground : ReportObject
    {
        public Style Style { get; set; }
    }

    public partial class FrameImage : BaseGaugeImage
    {
        public ReportExpression<bool> ClipImage { get; set; }
        public ReportExpression<ReportColor> HueColor { get; set; }
        public ReportExpression<double> Transparency { get; set; }
    }

    public partial class GaugeImage : GaugePanelItem
    {
        public ReportExpression<double> Angle { get; set; }
        public ReportExpression MIMEType { get; set; }
        public ReportExpression<ResizeModes> ResizeMode { get; set; }
        public ReportExpression<SourceType> Source { get; set; }
        public ReportExpression<double> Transparency { get; set; }
        public ReportExpression<ReportColor> TransparentColor { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class GaugeInputValue : ReportObject
    {
        public ReportExpression<double> AddConstant { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public ReportExpression<FormulaTypes> Formula { get; set; }
        public ReportExpression<double> MaxPercent { get; set; }
        public ReportExpression<double> MinPercent { get; set; }
        public ReportExpression<double> Multiplier { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class GaugeLabel : GaugePanelItem
    {
        public ReportExpression<double> Angle { get; set; }
        public ReportExpression<ResizeModes> ResizeMode { get; set; }
        public ReportExpression Text { get; set; }
        public ReportExpression<ReportSize> TextShadowOffset { get; set; }
        public ReportExpression<bool> UseFontPercent { get; set; }
    }

    public partial class GaugeMember : HierarchyMember
    {
        public GaugeMember ChildGaugeMember { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public partial class GaugePanel : DataRegion
    {
        public ReportExpression AntiAliasing { get; set; }
        public bool AutoLayout { get; set; }
        public BackFrame BackFrame { get; set; }
        public IList<GaugeImage> GaugeImages { get; set; }
        public IList<GaugeLabel> GaugeLabels { get; set; }
        public GaugeMember GaugeMember { get; set; }
        public IList<LinearGauge> LinearGauges { get; set; }
        public IList<NumericIndicator> NumericIndicators { get; set; }
        public IList<RadialGauge> RadialGauges { get; set; }
        public ReportExpression<double> ShadowIntensity { get; set; }
        public IList<StateIndicator> StateIndicators { get; set; }
        public ReportExpression TextAntiAliasingQuality { get; set; }
        public TopImage TopImage { get; set; }
    }

    public abstract partial class GaugePanelItem : ReportElement
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<double> Height { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Left { get; set; }
        public string Name { get; set; }
        public string ParentItem { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<double> Top { get; set; }
        public ReportExpression<double> Width { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class GaugePointer : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<double> BarStart { get; set; }
        public ReportExpression<double> DistanceFromScale { get; set; }
        public GaugeInputValue GaugeInputValue { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> MarkerLength { get; set; }
        public ReportExpression MarkerStyle { get; set; }
        public string Name { get; set; }
        public ReportExpression Placement { get; set; }
        public PointerImage PointerImage { get; set; }
        public ReportExpression<bool> SnappingEnabled { get; set; }
        public ReportExpression<double> SnappingInterval { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class GaugeScale : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public IList<CustomLabel> CustomLabels { get; set; }
        public GaugeTickMarks GaugeMajorTickMarks { get; set; }
        public GaugeTickMarks GaugeMinorTickMarks { get; set; }
        public IList<GaugePointer> GaugePointers { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression<bool> Logarithmic { get; set; }
        public ReportExpression<double> LogarithmicBase { get; set; }
        public ScalePin MaximumPin { get; set; }
        public GaugeInputValue MaximumValue { get; set; }
        public ScalePin MinimumPin { get; set; }
        public GaugeInputValue MinimumValue { get; set; }
        public ReportExpression<double> Multiplier { get; set; }
        public string Name { get; set; }
        public ReportExpression<bool> Reversed { get; set; }
        public ScaleLabels ScaleLabels { get; set; }
        public IList<ScaleRange> ScaleRanges { get; set; }
        public Style Style { get; set; }
        public ReportExpression<bool> TickMarksOnTop { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class GaugeTickMarks : ReportObject
    {
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<bool> EnableGradient { get; set; }
        public ReportExpression<double> GradientDensity { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression<double> Length { get; set; }
        public ReportExpression<Placements> Placement { get; set; }
        public ReportExpression<MarkerStyles> Shape { get; set; }
        public Style Style { get; set; }
        public TickMarkImage TickMarkImage { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class Group : ReportObject
    {
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public ReportExpression DocumentMapLabel { get; set; }
        public string DocumentMapLabelLocID { get; set; }
        public string DomainScope { get; set; }
        public IList<Filter> Filters { get; set; }
        public IList<ReportExpression> GroupExpressions { get; set; }
        public string Name { get; set; }
        public PageBreak PageBreak { get; set; }
        public global::Microsoft.ReportDesigner.PageBreakProperties PageBreakProperties { get; set; }
        public ReportExpression PageName { get; set; }
        public IList<ReportExpression> ReGroupExpressions { get; set; }
        public IList<Variable> Variables { get; set; }
    }

    public abstract partial class HierarchyMember : ReportObject
    {
        public Group Group { get; set; }
    }

    public partial class IndicatorImage : BaseGaugeImage
    {
        public ReportExpression<ReportColor> HueColor { get; set; }
        public ReportExpression<double> Transparency { get; set; }
    }

    public partial class IndicatorState : ReportObject
    {
        public ReportExpression<ReportColor> Color { get; set; }
        public GaugeInputValue EndValue { get; set; }
        public IndicatorImage IndicatorImage { get; set; }
        public ReportExpression IndicatorStyle { get; set; }
        public string Name { get; set; }
        public ReportExpression<double> ScaleFactor { get; set; }
        public GaugeInputValue StartValue { get; set; }
    }

    public partial class Line : ReportItem
    {
    }

    public partial class LinearGauge : GaugePanelItem
    {
        public ReportExpression<double> AspectRatio { get; set; }
        public BackFrame BackFrame { get; set; }
        public ReportExpression<bool> ClipContent { get; set; }
        public IList<GaugeScale> GaugeScales { get; set; }
        public ReportExpression Orientation { get; set; }
        public TopImage TopImage { get; set; }
    }

    public partial class Map : ReportItem
    {
        public ReportExpression AntiAliasing { get; set; }
        public MapBorderSkin MapBorderSkin { get; set; }
        public MapColorScale MapColorScale { get; set; }
        public IList<MapDataRegion> MapDataRegions { get; set; }
        public MapDistanceScale MapDistanceScale { get; set; }
        public IList<MapLayer> MapLayers { get; set; }
        public IList<MapLegend> MapLegends { get; set; }
        public IList<MapTitle> MapTitles { get; set; }
        public MapViewport MapViewport { get; set; }
        public ReportExpression<double> MaximumSpatialElementCount { get; set; }
        public ReportExpression<double> MaximumTotalPointCount { get; set; }
        public PageBreak PageBreak { get; set; }
        public ReportExpression PageName { get; set; }
        public ReportExpression<double> ShadowIntensity { get; set; }
        public ReportExpression TextAntiAliasingQuality { get; set; }
        public string TileLanguage { get; set; }
    }

    public partial class MapBorderSkin : ReportObject
    {
        public ReportExpression MapBorderSkinType { get; set; }
        public Style Style { get; set; }
    }

    public partial class MapColorScale : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<ReportSize> BottomMargin { get; set; }
        public ReportExpression<ReportColor> ColorBarBorderColor { get; set; }
        public ReportExpression<bool> DockOutsideViewport { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<bool> HideEndLabels { get; set; }
        public ReportExpression LabelBehavior { get; set; }
        public ReportExpression LabelFormat { get; set; }
        public ReportExpression<double> LabelInterval { get; set; }
        public ReportExpression LabelPlacement { get; set; }
        public ReportExpression<ReportSize> LeftMargin { get; set; }
        public MapColorScaleTitle MapColorScaleTitle { get; set; }
        public MapLocation MapLocation { get; set; }
        public MapSize MapSize { get; set; }
        public ReportExpression NoDataText { get; set; }
        public ReportExpression Position { get; set; }
        public ReportExpression<ReportColor> RangeGapColor { get; set; }
        public ReportExpression<ReportSize> RightMargin { get; set; }
        public Style Style { get; set; }
        public ReportExpression<ReportSize> TickMarkLength { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<ReportSize> TopMargin { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class MapColorScaleTitle : ReportObject
    {
        public ReportExpression Caption { get; set; }
        public Style Style { get; set; }
    }

    public partial class MapDataRegion : ReportObject
    {
        public string DataSetName { get; set; }
        public IList<Filter> Filters { get; set; }
        public MapMember MapMember { get; set; }
        public string Name { get; set; }
    }

    public partial class MapDistanceScale : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<ReportSize> BottomMargin { get; set; }
        public ReportExpression<bool> DockOutsideViewport { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<ReportSize> LeftMargin { get; set; }
        public MapLocation MapLocation { get; set; }
        public MapSize MapSize { get; set; }
        public ReportExpression Position { get; set; }
        public ReportExpression<ReportSize> RightMargin { get; set; }
        public ReportExpression<ReportColor> ScaleBorderColor { get; set; }
        public ReportExpression<ReportColor> ScaleColor { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<ReportSize> TopMargin { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class MapGridLines : ReportObject
    {
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<MapLabelPositions> LabelPosition { get; set; }
        public ReportExpression<bool> ShowLabels { get; set; }
        public Style Style { get; set; }
    }

    public partial class MapLayer : ReportObject
    {
        public ReportExpression<double> MaximumZoom { get; set; }
        public ReportExpression<double> MinimumZoom { get; set; }
        public string Name { get; set; }
        public ReportExpression<double> Transparency { get; set; }
        public ReportExpression<MapVisibilityModes> VisibilityMode { get; set; }
    }

    public partial class MapLegend : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<bool> AutoFitTextDisabled { get; set; }
        public ReportExpression<ReportSize> BottomMargin { get; set; }
        public ReportExpression<bool> DockOutsideViewport { get; set; }
        public ReportExpression<bool> EquallySpacedItems { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<bool> InterlacedRows { get; set; }
        public ReportExpression<ReportColor> InterlacedRowsColor { get; set; }
        public ReportExpression<MapLegendLayouts> Layout { get; set; }
        public ReportExpression<ReportSize> LeftMargin { get; set; }
        public MapLegendTitle MapLegendTitle { get; set; }
        public MapLocation MapLocation { get; set; }
        public MapSize MapSize { get; set; }
        public ReportExpression<ReportSize> MinFontSize { get; set; }
        public string Name { get; set; }
        public ReportExpression<MapPositions> Position { get; set; }
        public ReportExpression<ReportSize> RightMargin { get; set; }
        public Style Style { get; set; }
        public ReportExpression<int> TextWrapThreshold { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<ReportSize> TopMargin { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class MapLegendTitle : ReportObject
    {
        public ReportExpression Caption { get; set; }
        public Style Style { get; set; }
        public ReportExpression<MapLegendTitleSeparators> TitleSeparator { get; set; }
        public ReportExpression<ReportColor> TitleSeparatorColor { get; set; }
    }

    public partial class MapLimits : ReportObject
    {
        public ReportExpression<double> MaximumX { get; set; }
        public ReportExpression<double> MaximumY { get; set; }
        public ReportExpression<double> MinimumX { get; set; }
        public ReportExpression<double> MinimumY { get; set; }
    }

    public partial class MapLocation : ReportObject
    {
        public ReportExpression<double> Left { get; set; }
        public ReportExpression<double> Top { get; set; }
        public ReportExpression<MapUnits> Unit { get; set; }
    }

    public partial class MapMember : HierarchyMember
    {
        public MapMember ChildMapMember { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
    }

    public partial class MapSize : ReportObject
    {
        public ReportExpression<double> Height { get; set; }
        public ReportExpression<MapUnits> Unit { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class MapTitle : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression<double> Angle { get; set; }
        public ReportExpression<ReportSize> BottomMargin { get; set; }
        public ReportExpression<bool> DockOutsideViewport { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<ReportSize> LeftMargin { get; set; }
        public MapLocation MapLocation { get; set; }
        public MapSize MapSize { get; set; }
        public string Name { get; set; }
        public ReportExpression<MapPositions> Position { get; set; }
        public ReportExpression<ReportSize> RightMargin { get; set; }
        public Style Style { get; set; }
        public ReportExpression Text { get; set; }
        public ReportExpression<ReportSize> TextShadowOffset { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression<ReportSize> TopMargin { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class MapView : ReportObject
    {
        public ReportExpression<double> Zoom { get; set; }
    }

    public partial class MapViewport : ReportObject
    {
        public ReportExpression<ReportSize> BottomMargin { get; set; }
        public ReportExpression<ReportSize> ContentMargin { get; set; }
        public ReportExpression<bool> GridUnderContent { get; set; }
        public ReportExpression<ReportSize> LeftMargin { get; set; }
        public ReportExpression<MapCoordinateSystems> MapCoordinateSystem { get; set; }
        public MapLimits MapLimits { get; set; }
        public MapLocation MapLocation { get; set; }
        public MapGridLines MapMeridians { get; set; }
        public MapGridLines MapParallels { get; set; }
        public ReportExpression<MapProjections> MapProjection { get; set; }
        public MapSize MapSize { get; set; }
        public MapView MapView { get; set; }
        public ReportExpression<double> MaximumZoom { get; set; }
        public ReportExpression<double> MinimumZoom { get; set; }
        public ReportExpression<double> ProjectionCenterX { get; set; }
        public ReportExpression<double> ProjectionCenterY { get; set; }
        public ReportExpression<ReportSize> RightMargin { get; set; }
        public ReportExpression<double> SimplificationResolution { get; set; }
        public Style Style { get; set; }
        public ReportExpression<ReportSize> TopMargin { get; set; }
        public ReportExpression<int> ZIndex { get; set; }
    }

    public partial class NumericIndicator : GaugePanelItem
    {
        public ReportExpression<ReportColor> DecimalDigitColor { get; set; }
        public ReportExpression<int> DecimalDigits { get; set; }
        public ReportExpression<ReportColor> DigitColor { get; set; }
        public ReportExpression<int> Digits { get; set; }
        public GaugeInputValue GaugeInputValue { get; set; }
        public ReportExpression<NumericIndicatorStyles> IndicatorStyle { get; set; }
        public ReportExpression<ReportColor> LedDimColor { get; set; }
        public GaugeInputValue MaximumValue { get; set; }
        public GaugeInputValue MinimumValue { get; set; }
        public ReportExpression<double> Multiplier { get; set; }
        public ReportExpression NonNumericString { get; set; }
        public IList<NumericIndicatorRange> NumericIndicatorRanges { get; set; }
        public ReportExpression OutOfRangeString { get; set; }
        public ReportExpression<ResizeModes> ResizeMode { get; set; }
        public ReportExpression<ReportColor> SeparatorColor { get; set; }
        public ReportExpression<double> SeparatorWidth { get; set; }
        public ReportExpression<bool> ShowDecimalPoint { get; set; }
        public ReportExpression<bool> ShowLeadingZeros { get; set; }
        public ReportExpression<GaugeShowSigns> ShowSign { get; set; }
        public ReportExpression<bool> SnappingEnabled { get; set; }
        public ReportExpression<double> SnappingInterval { get; set; }
        public ReportExpression<bool> UseFontPercent { get; set; }
    }

    public partial class NumericIndicatorRange : ReportObject
    {
        public ReportExpression<ReportColor> DecimalDigitColor { get; set; }
        public ReportExpression<ReportColor> DigitColor { get; set; }
        public GaugeInputValue EndValue { get; set; }
        public string Name { get; set; }
        public GaugeInputValue StartValue { get; set; }
    }

    public partial class Page : ReportObject
    {
        public ReportSize BottomMargin { get; set; }
        public ReportSize ColumnSpacing { get; set; }
        public int Columns { get; set; }
        public ReportSize InteractiveHeight { get; set; }
        public ReportSize InteractiveWidth { get; set; }
        public ReportSize LeftMargin { get; set; }
        public PageSection PageFooter { get; set; }
        public PageSection PageHeader { get; set; }
        public ReportSize PageHeight { get; set; }
        public ReportSize PageWidth { get; set; }
        public ReportSize RightMargin { get; set; }
        public Style Style { get; set; }
        public ReportSize TopMargin { get; set; }
    }

    public partial class PageBreak : ReportObject
    {
        public BreakLocations BreakLocation { get; set; }
        public ReportExpression<bool> Disabled { get; set; }
        public ReportExpression<bool> ResetPageNumber { get; set; }
    }

    public partial class PageSection : ReportObject
    {
        public ReportSize Height { get; set; }
        public bool PrintBetweenSections { get; set; }
        public bool PrintOnFirstPage { get; set; }
        public bool PrintOnLastPage { get; set; }
        public IList<ReportItem> ReportItems { get; set; }
        public Style Style { get; set; }
    }

    public partial class Paragraph : ReportObject
    {
        public ReportExpression<ReportSize> HangingIndent { get; set; }
        public ReportExpression<ReportSize> LeftIndent { get; set; }
        public int ListLevel { get; set; }
        public ListStyle ListStyle { get; set; }
        public int ParagraphNumber { get; set; }
        public ReportExpression<ReportSize> RightIndent { get; set; }
        public ReportExpression<ReportSize> SpaceAfter { get; set; }
        public ReportExpression<ReportSize> SpaceBefore { get; set; }
        public Style Style { get; set; }
        public IList<TextRun> TextRuns { get; set; }
    }

    public partial class Parameter : ReportObject
    {
        public string Name { get; set; }
        public ReportExpression<bool> Omit { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class ParameterValue : ReportObject
    {
        public ReportExpression Label { get; set; }
        public string LabelLocID { get; set; }
        public ReportExpression? Value { get; set; }
    }

    public partial class PinLabel : ReportObject
    {
        public ReportExpression<bool> AllowUpsideDown { get; set; }
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<double> FontAngle { get; set; }
        public ReportExpression<Placements> Placement { get; set; }
        public ReportExpression<bool> RotateLabel { get; set; }
        public Style Style { get; set; }
        public ReportExpression Text { get; set; }
        public ReportExpression<bool> UseFontPercent { get; set; }
    }

    public partial class PointerImage : BaseGaugeImage
    {
        public ReportExpression<ReportColor> HueColor { get; set; }
        public ReportExpression<ReportSize> OffsetX { get; set; }
        public ReportExpression<ReportSize> OffsetY { get; set; }
        public ReportExpression<double> Transparency { get; set; }
    }

    public partial class Query : ReportObject
    {
        public bool AutoGenerated { get; set; }
        public ReportExpression CommandText { get; set; }
        public CommandTypes CommandType { get; set; }
        public DataSource DataSource { get; set; }
        public string DataSourceName { get; set; }
        public bool Hidden { get; set; }
        public IList<QueryParameter> QueryParameters { get; set; }
        public bool SuppressAutoUpdate { get; set; }
        public int Timeout { get; set; }
        public bool UseGenericDesigner { get; set; }
    }

    public partial class QueryParameter : ReportObject
    {
        public bool? AllowBlank { get; set; }
        public string Caption { get; set; }
        public System.Data.DbType? DbType { get; set; }
        public DefaultValue DefaultValue { get; set; }
        public bool? IsMultiValued { get; set; }
        public bool? IsNullable { get; set; }
        public string Name { get; set; }
        public bool UserDefined { get; set; }
        public DataSet ValidValuesDataSet { get; set; }
        public string ValidValuesDataSetLabelField { get; set; }
        public string ValidValuesDataSetQueryParameterReference { get; set; }
        public string ValidValuesDataSetValueField { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class RadialGauge : GaugePanelItem
    {
        public ReportExpression<double> AspectRatio { get; set; }
        public BackFrame BackFrame { get; set; }
        public ReportExpression<bool> ClipContent { get; set; }
        public IList<GaugeScale> GaugeScales { get; set; }
        public ReportExpression<double> PivotX { get; set; }
        public ReportExpression<double> PivotY { get; set; }
        public TopImage TopImage { get; set; }
    }

    public partial class Rectangle : ReportItem
    {
        public bool KeepTogether { get; set; }
        public string LinkToChild { get; set; }
        public bool OmitBorderOnPageBreak { get; set; }
        public PageBreak PageBreak { get; set; }
        public ReportExpression PageName { get; set; }
        public IList<ReportItem> ReportItems { get; set; }
    }

    public partial class Report : ReportObject
    {
        public string Author { get; set; }
        public ReportExpression<int> AutoRefresh { get; set; }
        public Body Body { get; set; }
        public IList<Class> Classes { get; set; }
        public string Code { get; set; }
        public IList<string> CodeModules { get; set; }
        public bool ConsumeContainerWhitespace { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public string DataElementName { get; set; }
        public DataElementStyles DataElementStyle { get; set; }
        public string DataSchema { get; set; }
        public IList<DataSet> DataSets { get; set; }
        public IList<DataSource> DataSources { get; set; }
        public string DataTransform { get; set; }
        public bool DeferVariableEvaluation { get; set; }
        public string Description { get; set; }
        public string DescriptionLocID { get; set; }
        public IList<EmbeddedImage> EmbeddedImages { get; set; }
        public string ExpressionDialog { get; set; }
        public ReportExpression InitialPageName { get; set; }
        public ReportExpression Language { get; set; }
        public Page Page { get; set; }
        public Guid ReportID { get; set; }
        public IList<ReportParameter> ReportParameters { get; set; }
        public string ReportServerUrl { get; set; }
        public bool ReportTemplate { get; set; }
        public SizeTypes ReportUnitType { get; set; }
        public IList<Variable> Variables { get; set; }
        public ReportSize Width { get; set; }
    }

    public abstract partial class ReportElement : ReportObject
    {
        public Style Style { get; set; }
    }

    public abstract partial class ReportItem : ReportElement
    {
        public ActionInfo ActionInfo { get; set; }
        public bool AllowInHeaderFooter { get; set; }
        public ReportExpression Bookmark { get; set; }
        public IList<CustomProperty> CustomProperties { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public ReportExpression DocumentMapLabel { get; set; }
        public string DocumentMapLabelLocID { get; set; }
        public ReportSize Height { get; set; }
        public ReportSize Left { get; set; }
        public string Name { get; set; }
        public string RepeatWith { get; set; }
        public ReportExpression ToolTip { get; set; }
        public string ToolTipLocID { get; set; }
        public ReportSize Top { get; set; }
        public Visibility Visibility { get; set; }
        public ReportSize Width { get; set; }
        public int ZIndex { get; set; }
    }

    public partial class ReportParameter : ReportObject
    {
        public bool AllowBlank { get; set; }
        public DataTypes DataType { get; set; }
        public DefaultValue DefaultValue { get; set; }
        public bool Hidden { get; set; }
        public bool MultiValue { get; set; }
        public string Name { get; set; }
        public bool Nullable { get; set; }
        public ReportExpression Prompt { get; set; }
        public string PromptLocID { get; set; }
        public UsedInQueryTypes UsedInQuery { get; set; }
        public ValidValues ValidValues { get; set; }
    }

    public partial class ScaleLabels : ReportObject
    {
        public ReportExpression<bool> AllowUpsideDown { get; set; }
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<double> FontAngle { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Interval { get; set; }
        public ReportExpression<double> IntervalOffset { get; set; }
        public ReportExpression Placement { get; set; }
        public ReportExpression<bool> RotateLabels { get; set; }
        public ReportExpression<bool> ShowEndLabels { get; set; }
        public Style Style { get; set; }
        public ReportExpression<bool> UseFontPercent { get; set; }
    }

    public partial class ScalePin : ReportObject
    {
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<bool> Enable { get; set; }
        public ReportExpression<bool> EnableGradient { get; set; }
        public ReportExpression<double> GradientDensity { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Length { get; set; }
        public ReportExpression<double> Location { get; set; }
        public PinLabel PinLabel { get; set; }
        public ReportExpression Placement { get; set; }
        public ReportExpression Shape { get; set; }
        public Style Style { get; set; }
        public TickMarkImage TickMarkImage { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class ScaleRange : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public ReportExpression BackgroundGradientType { get; set; }
        public ReportExpression<double> DistanceFromScale { get; set; }
        public GaugeInputValue EndValue { get; set; }
        public ReportExpression<double> EndWidth { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<ReportColor> InRangeBarPointerColor { get; set; }
        public ReportExpression<ReportColor> InRangeLabelColor { get; set; }
        public ReportExpression<ReportColor> InRangeTickMarksColor { get; set; }
        public string Name { get; set; }
        public ReportExpression Placement { get; set; }
        public GaugeInputValue StartValue { get; set; }
        public ReportExpression<double> StartWidth { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
    }

    public partial class SharedDataSet : ReportObject
    {
        public IList<QueryParameter> QueryParameters { get; set; }
        public string ReportServerUrl { get; set; }
        public string SharedDataSetReference { get; set; }
    }

    public partial class SortExpression : ReportObject
    {
        public ReportExpression<SortDirections> Direction { get; set; }
        public ReportExpression Value { get; set; }
    }

    public partial class StateIndicator : GaugePanelItem
    {
        public ReportExpression<double> Angle { get; set; }
        public GaugeInputValue GaugeInputValue { get; set; }
        public StateIndicatorIconsSet IconsSet { get; set; }
        public IndicatorImage IndicatorImage { get; set; }
        public IList<IndicatorState> IndicatorStates { get; set; }
        public ReportExpression<GaugeStateIndicatorStyles> IndicatorStyle { get; set; }
        public GaugeInputValue MaximumValue { get; set; }
        public GaugeInputValue MinimumValue { get; set; }
        public ReportExpression<ResizeModes> ResizeMode { get; set; }
        public ReportExpression<double> ScaleFactor { get; set; }
        public string StateDataElementName { get; set; }
        public DataElementOutputTypes StateDataElementOutput { get; set; }
        public string TransformationScope { get; set; }
        public ReportExpression<GaugeTransformationType> TransformationType { get; set; }
    }

    public partial class Style : ReportObject
    {
        public ReportExpression<ReportColor> BackgroundColor { get; set; }
        public ReportExpression<ReportColor> BackgroundGradientEndColor { get; set; }
        public ReportExpression<BackgroundGradients> BackgroundGradientType { get; set; }
        public ReportExpression<BackgroundHatchTypes> BackgroundHatchType { get; set; }
        public BackgroundImage BackgroundImage { get; set; }
        public Border Border { get; set; }
        public Border BottomBorder { get; set; }
        public ReportExpression<Calendars> Calendar { get; set; }
        public ReportExpression<ReportColor> Color { get; set; }
        public ReportExpression<TextDirections> Direction { get; set; }
        public ReportExpression FontFamily { get; set; }
        public ReportExpression<ReportSize> FontSize { get; set; }
        public ReportExpression<FontStyles> FontStyle { get; set; }
        public ReportExpression<FontWeights> FontWeight { get; set; }
        public ReportExpression Format { get; set; }
        public string FormatSymbolCulture { get; set; }
        public ReportExpression Language { get; set; }
        public Border LeftBorder { get; set; }
        public ReportExpression<ReportSize> LineHeight { get; set; }
        public ReportExpression NumeralLanguage { get; set; }
        public ReportExpression<int> NumeralVariant { get; set; }
        public ReportExpression<ReportSize> PaddingBottom { get; set; }
        public ReportExpression<ReportSize> PaddingLeft { get; set; }
        public ReportExpression<ReportSize> PaddingRight { get; set; }
        public ReportExpression<ReportSize> PaddingTop { get; set; }
        public Border RightBorder { get; set; }
        public ReportExpression<ReportColor> ShadowColor { get; set; }
        public ReportExpression<ReportSize> ShadowOffset { get; set; }
        public ReportExpression<TextAlignments> TextAlign { get; set; }
        public ReportExpression<TextDecorations> TextDecoration { get; set; }
        public ReportExpression<TextEffects> TextEffect { get; set; }
        public Border TopBorder { get; set; }
        public ReportExpression<UnicodeBiDiTypes> UnicodeBiDi { get; set; }
        public ReportExpression<VerticalAlignments> VerticalAlign { get; set; }
        public ReportExpression<WritingModes> WritingMode { get; set; }
    }

    public partial class Subreport : ReportItem
    {
        public bool KeepTogether { get; set; }
        public bool MergeTransactions { get; set; }
        public ReportExpression NoRowsMessage { get; set; }
        public bool OmitBorderOnPageBreak { get; set; }
        public IList<Parameter> Parameters { get; set; }
        public string ReportName { get; set; }
    }

    public partial class Tablix : DataRegion
    {
        public bool FixedColumnHeaders { get; set; }
        public bool FixedRowHeaders { get; set; }
        public int GroupsBeforeRowHeaders { get; set; }
        public bool IsFragment { get; set; }
        public LayoutDirections LayoutDirection { get; set; }
        public bool OmitBorderOnPageBreak { get; set; }
        public bool RepeatColumnHeaders { get; set; }
        public bool RepeatRowHeaders { get; set; }
        public TablixBody TablixBody { get; set; }
        public TablixHierarchy TablixColumnHierarchy { get; set; }
        public TablixCorner TablixCorner { get; set; }
        public TablixHierarchy TablixRowHierarchy { get; set; }
    }

    public partial class TablixBody : ReportObject
    {
        public IList<TablixColumn> TablixColumns { get; set; }
        public IList<TablixRow> TablixRows { get; set; }
    }

    public partial class TablixCell : ReportObject
    {
        public CellContents CellContents { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
    }

    public partial class TablixColumn : ReportObject
    {
        public ReportSize Width { get; set; }
    }

    public partial class TablixHeader : ReportObject
    {
        public CellContents CellContents { get; set; }
        public ReportSize Size { get; set; }
    }

    public partial class TablixHierarchy : ReportObject
    {
        public IList<TablixMember> TablixMembers { get; set; }
    }

    public partial class TablixMember : HierarchyMember
    {
        public IList<CustomProperty> CustomProperties { get; set; }
        public string DataElementName { get; set; }
        public DataElementOutputTypes DataElementOutput { get; set; }
        public bool FixedData { get; set; }
        public bool Hidden { get; set; }
        public bool HideIfNoRows { get; set; }
        public bool KeepTogether { get; set; }
        public KeepWithGroupTypes KeepWithGroup { get; set; }
        public bool RepeatOnNewPage { get; set; }
        public IList<SortExpression> SortExpressions { get; set; }
        public TablixHeader TablixHeader { get; set; }
        public IList<TablixMember> TablixMembers { get; set; }
        public string ToggleItem { get; set; }
        public Visibility Visibility { get; set; }
    }

    public partial class TablixRow : ReportObject
    {
        public ReportSize Height { get; set; }
        public IList<TablixCell> TablixCells { get; set; }
    }

    public partial class TextRun : ReportObject
    {
        public ActionInfo ActionInfo { get; set; }
        public int IndexInParagraph { get; set; }
        public string Label { get; set; }
        public ReportExpression<MarkupType> MarkupType { get; set; }
        public Style Style { get; set; }
        public ReportExpression ToolTip { get; set; }
        public ReportExpression Value { get; set; }
        public string ValueLocID { get; set; }
    }

    public partial class Textbox : ReportItem
    {
        public bool CanGrow { get; set; }
        public bool CanShrink { get; set; }
        public DataElementStyles DataElementStyle { get; set; }
        public string DefaultName { get; set; }
        public string HideDuplicates { get; set; }
        public bool KeepTogether { get; set; }
        public IList<Paragraph> Paragraphs { get; set; }
        public ToggleImage ToggleImage { get; set; }
        public UserSort UserSort { get; set; }
        public bool WatermarkTextbox { get; set; }
    }

    public partial class TickMarkImage : BaseGaugeImage
    {
        public ReportExpression<ReportColor> HueColor { get; set; }
    }

    public partial class TickMarkStyle : ReportObject
    {
        public ReportExpression<double> DistanceFromScale { get; set; }
        public ReportExpression<bool> EnableGradient { get; set; }
        public ReportExpression<double> GradientDensity { get; set; }
        public ReportExpression<bool> Hidden { get; set; }
        public ReportExpression<double> Length { get; set; }
        public ReportExpression<Placements> Placement { get; set; }
        public ReportExpression<MarkerStyles> Shape { get; set; }
        public Style Style { get; set; }
        public TickMarkImage TickMarkImage { get; set; }
        public ReportExpression<double> Width { get; set; }
    }

    public partial class ToggleImage : ReportObject
    {
        public ReportExpression<bool> InitialState { get; set; }
    }

    public partial class TopImage : BaseGaugeImage
    {
        public ReportExpression<ReportColor> HueColor { get; set; }
    }

    public partial class UserSort : ReportObject
    {
        public ReportExpression SortExpression { get; set; }
        public string SortExpressionScope { get; set; }
        public string SortTarget { get; set; }
    }

    public partial class ValidValues : ReportObject
    {
        public DataSetReference DataSetReference { get; set; }
        public IList<ParameterValue> ParameterValues { get; set; }
        public ReportExpression ValidationExpression { get; set; }
    }

    public partial class Variable : ReportObject
    {
        public string Name { get; set; }
        public ReportExpression Value { get; set; }
        public bool Writable { get; set; }
    }

    public partial class Visibility : ReportObject
    {
        public ReportExpression<bool> Hidden { get; set; }
        public string ToggleItem { get; set; }
    }
}

namespace Microsoft.ReportDesigner
{
    using Microsoft.ReportingServices.RdlObjectModel;

    public partial class PageBreakProperties : Microsoft.ReportingServices.RdlObjectModel.ReportObject
    {
        public BreakLocations BreakLocation { get; set; }
        public ReportExpression<bool> Disabled { get; set; }
        public PageBreak PageBreak { get; set; }
        public ReportExpression<bool> ResetPageNumber { get; set; }
    }
}

namespace Microsoft.ReportDesigner.Data
{
    using Microsoft.ReportingServices.RdlObjectModel;

    public partial class CachedCredentials : Microsoft.ReportingServices.RdlObjectModel.ReportObject
    {
        public DataSourceCredentialsType CredentialsType { get; set; }
        public Guid DataSourceId { get; set; }
        public string EncryptedPassword { get; set; }
        public string EncryptedUserName { get; set; }
        public string Password { get; set; }
        public bool UseWindowsCredentials { get; set; }
        public string UserName { get; set; }
    }

    public enum DataSourceCredentialsType
    {
        Prompt,
        Integrated,
        Store,
        None
    }
}
