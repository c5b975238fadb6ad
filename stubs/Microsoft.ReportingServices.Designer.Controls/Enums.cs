// Stands in for the enumerations of the RDL object model (Microsoft.ReportingServices.RdlObjectModel): the values
// that the RDL schema allows for the elements the SSRS provider shell reads.
namespace Microsoft.ReportingServices.RdlObjectModel
{
    public enum AccentSensitivities
    {
        Auto,
        True,
        False
    }

    public enum BackgroundGradients
    {
        Default,
        None,
        LeftRight,
        TopBottom,
        Center,
        DiagonalLeft,
        DiagonalRight,
        HorizontalCenter,
        VerticalCenter
    }

    public enum BackgroundHatchTypes
    {
        Default,
        None,
        BackwardDiagonal,
        Cross,
        DarkDownwardDiagonal,
        DarkHorizontal,
        DarkUpwardDiagonal,
        DarkVertical,
        DashedDownwardDiagonal,
        DashedHorizontal,
        DashedUpwardDiagonal,
        DashedVertical,
        DiagonalBrick,
        DiagonalCross,
        Divot,
        DottedDiamond,
        DottedGrid,
        ForwardDiagonal,
        Horizontal,
        HorizontalBrick,
        LargeCheckerBoard,
        LargeConfetti,
        LargeGrid,
        LightDownwardDiagonal,
        LightHorizontal,
        LightUpwardDiagonal,
        LightVertical,
        NarrowHorizontal,
        NarrowVertical,
        OutlinedDiamond,
        Percent05,
        Percent10,
        Percent20,
        Percent25,
        Percent30,
        Percent40,
        Percent50,
        Percent60,
        Percent70,
        Percent75,
        Percent80,
        Percent90,
        Plaid,
        Shingle,
        SmallCheckerBoard,
        SmallConfetti,
        SmallGrid,
        SolidDiamond,
        Sphere,
        Trellis,
        Vertical,
        Wave,
        Weave,
        WideDownwardDiagonal,
        WideUpwardDiagonal,
        ZigZag
    }

    public enum BackgroundPositions
    {
        Default,
        Top,
        TopLeft,
        TopRight,
        Left,
        Center,
        Right,
        BottomRight,
        Bottom,
        BottomLeft
    }

    public enum BackgroundRepeatTypes
    {
        Default,
        Repeat,
        RepeatX,
        RepeatY,
        NoRepeat,
        Clip,
        Fit
    }

    public enum BorderStyles
    {
        Default,
        None,
        Dotted,
        Dashed,
        Solid,
        Double,
        DashDot,
        DashDotDot
    }

    public enum BreakLocations
    {
        None,
        Start,
        End,
        StartAndEnd,
        Between
    }

    public enum Calendars
    {
        Default,
        Gregorian,
        GregorianArabic,
        GregorianMiddleEastFrench,
        GregorianTransliteratedEnglish,
        GregorianTransliteratedFrench,
        GregorianUSEnglish,
        Hebrew,
        Hijri,
        Japanese,
        Korea,
        Julian,
        Taiwan,
        ThaiBuddhist
    }

    public enum CaseSensitivities
    {
        Auto,
        True,
        False
    }

    public enum ChartAlignOrientations
    {
        None,
        Vertical,
        Horizontal,
        All
    }

    public enum ChartAllowOutSidePlotAreaTypes
    {
        Partial,
        True,
        False
    }

    public enum ChartArrowsTypes
    {
        None,
        Triangle,
        SharpTriangle,
        Lines
    }

    public enum ChartAxisLocations
    {
        Default,
        Opposite
    }

    public enum ChartAxisMarginVisibleTypes
    {
        Auto,
        True,
        False
    }

    public enum ChartAxisTitlePositions
    {
        Center,
        Near,
        Far
    }

    public enum ChartBorderSkinTypes
    {
        None,
        Emboss,
        Raised,
        Sunken,
        FrameThin1,
        FrameThin2,
        FrameThin3,
        FrameThin4,
        FrameThin5,
        FrameThin6,
        FrameTitle1,
        FrameTitle2,
        FrameTitle3,
        FrameTitle4,
        FrameTitle5,
        FrameTitle6,
        FrameTitle7,
        FrameTitle8
    }

    public enum ChartBreakLineTypes
    {
        Ragged,
        None,
        Straight,
        Wave
    }

    public enum ChartCalloutLineAnchorTypes
    {
        Arrow,
        Diamond,
        Square,
        Round,
        None
    }

    public enum ChartCalloutLineStyles
    {
        Solid,
        Dotted,
        Dashed,
        Double,
        DashDot,
        DashDotDot,
        None
    }

    public enum ChartCalloutStyles
    {
        Underline,
        Box,
        None
    }

    public enum ChartDataLabelPositions
    {
        Auto,
        Top,
        TopLeft,
        TopRight,
        Left,
        Center,
        Right,
        BottomRight,
        Bottom,
        BottomLeft,
        Outside
    }

    public enum ChartIncludeZeroTypes
    {
        True,
        False,
        Auto
    }

    public enum ChartIntervalOffsetTypes
    {
        Default,
        Auto,
        Number,
        Years,
        Months,
        Weeks,
        Days,
        Hours,
        Minutes,
        Seconds,
        Milliseconds
    }

    public enum ChartIntervalTypes
    {
        Default,
        Auto,
        Number,
        Years,
        Months,
        Weeks,
        Days,
        Hours,
        Minutes,
        Seconds,
        Milliseconds
    }

    public enum ChartLabelRotationTypes
    {
        None,
        Rotate15,
        Rotate30,
        Rotate45,
        Rotate90
    }

    public enum ChartPaletteHatchBehaviorTypes
    {
        Default,
        None,
        Always
    }

    public enum ChartPalettes
    {
        Default,
        EarthTones,
        Excel,
        GrayScale,
        Light,
        Pastel,
        SemiTransparent,
        Berry,
        Chocolate,
        Fire,
        SeaGreen,
        BrightPastel,
        Pacific,
        PacificLight,
        PacificSemiTransparent,
        Custom
    }

    public enum ChartPositions
    {
        TopCenter,
        TopLeft,
        TopRight,
        LeftTop,
        LeftCenter,
        LeftBottom,
        RightTop,
        RightCenter,
        RightBottom,
        BottomLeft,
        BottomCenter,
        BottomRight
    }

    public enum ChartProjectionModes
    {
        Oblique,
        Perspective
    }

    public enum ChartShadings
    {
        None,
        Simple,
        Real
    }

    public enum ChartStripWidthTypes
    {
        Auto,
        Number,
        Years,
        Months,
        Weeks,
        Days,
        Hours,
        Minutes,
        Seconds,
        Milliseconds
    }

    public enum ChartSubtypes
    {
        Plain,
        Stacked,
        PercentStacked,
        Smooth,
        Stepped,
        Exploded,
        Line,
        SmoothLine,
        Doughnut,
        ExplodedDoughnut,
        Funnel,
        Pyramid,
        Bubble,
        Candlestick,
        Stock,
        Bar,
        Column,
        BoxPlot,
        ErrorBar,
        Polar,
        Radar,
        TreeMap,
        Sunburst
    }

    public enum ChartTickMarkTypes
    {
        None,
        Inside,
        Outside,
        Cross
    }

    public enum ChartTickMarksEnabledTypes
    {
        Auto,
        True,
        False
    }

    public enum ChartTypes
    {
        Area,
        Bar,
        Column,
        Line,
        Polar,
        Range,
        Scatter,
        Shape
    }

    public enum ChartVisibleTypes
    {
        Auto,
        True,
        False
    }

    public enum CommandTypes
    {
        Text,
        StoredProcedure,
        TableDirect
    }

    public enum DataElementOutputTypes
    {
        Auto,
        Output,
        NoOutput,
        ContentsOnly
    }

    public enum DataElementStyles
    {
        Auto,
        Attribute,
        Element
    }

    public enum DataTypes
    {
        String,
        Boolean,
        DateTime,
        Integer,
        Float
    }

    public enum FontStyles
    {
        Default,
        Normal,
        Italic
    }

    public enum FontWeights
    {
        Default,
        Thin,
        ExtraLight,
        Light,
        Normal,
        Medium,
        SemiBold,
        Bold,
        ExtraBold,
        Heavy
    }

    public enum FormulaTypes
    {
        Average,
        Linear,
        Max,
        Min,
        Median,
        OpenClose,
        Percentile,
        Variance,
        RateOfChange,
        Integral
    }

    public enum FrameShapes
    {
        Default,
        Circular,
        Rectangular,
        RoundedRectangular,
        AutoShape,
        CustomCircular1,
        CustomCircular2,
        CustomCircular3,
        CustomCircular4,
        CustomCircular5,
        CustomCircular6,
        CustomCircular7,
        CustomCircular8,
        CustomCircular9,
        CustomCircular10,
        CustomCircular11,
        CustomCircular12,
        CustomCircular13,
        CustomCircular14,
        CustomCircular15,
        CustomSemiCircularN1,
        CustomSemiCircularN2,
        CustomSemiCircularN3,
        CustomSemiCircularN4,
        CustomSemiCircularS1,
        CustomSemiCircularS2,
        CustomSemiCircularS3,
        CustomSemiCircularS4,
        CustomSemiCircularE1,
        CustomSemiCircularE2,
        CustomSemiCircularE3,
        CustomSemiCircularE4,
        CustomSemiCircularW1,
        CustomSemiCircularW2,
        CustomSemiCircularW3,
        CustomSemiCircularW4,
        CustomQuarterCircularNE1,
        CustomQuarterCircularNE2,
        CustomQuarterCircularNE3,
        CustomQuarterCircularNE4,
        CustomQuarterCircularNW1,
        CustomQuarterCircularNW2,
        CustomQuarterCircularNW3,
        CustomQuarterCircularNW4,
        CustomQuarterCircularSE1,
        CustomQuarterCircularSE2,
        CustomQuarterCircularSE3,
        CustomQuarterCircularSE4,
        CustomQuarterCircularSW1,
        CustomQuarterCircularSW2,
        CustomQuarterCircularSW3,
        CustomQuarterCircularSW4
    }

    public enum FrameStyles
    {
        None,
        Simple,
        Edged
    }

    public enum GaugeShowSigns
    {
        NegativeOnly,
        Both,
        None
    }

    public enum GaugeStateIndicatorStyles
    {
        None,
        Circle,
        Flag,
        ArrowDown,
        ArrowDownIncline,
        ArrowSide,
        ArrowUp,
        ArrowUpIncline,
        BoxesAllFilled,
        BoxesNoneFilled,
        BoxesOneFilled,
        BoxesTwoFilled,
        BoxesThreeFilled,
        LightArrowDown,
        LightArrowDownIncline,
        LightArrowSide,
        LightArrowUp,
        LightArrowUpIncline,
        QuartersAllFilled,
        QuartersNoneFilled,
        QuartersOneFilled,
        QuartersTwoFilled,
        QuartersThreeFilled,
        SignalMeterFourFilled,
        SignalMeterNoneFilled,
        SignalMeterOneFilled,
        SignalMeterThreeFilled,
        SignalMeterTwoFilled,
        StarQuartersAllFilled,
        StarQuartersNoneFilled,
        StarQuartersOneFilled,
        StarQuartersTwoFilled,
        StarQuartersThreeFilled,
        ThreeSignsCircle,
        ThreeSignsDiamond,
        ThreeSignsTriangle,
        ThreeSymbolCheck,
        ThreeSymbolCross,
        ThreeSymbolExclamation,
        ThreeSymbolUnCircledCheck,
        ThreeSymbolUnCircledCross,
        ThreeSymbolUnCircledExclamation,
        TrafficLight,
        TrafficLightUnrimmed,
        Image
    }

    public enum GaugeTransformationType
    {
        None,
        Percentage
    }

    public enum GlassEffects
    {
        None,
        Simple
    }

    public enum InterpretSubtotalsAsDetailsTypes
    {
        Auto,
        True,
        False
    }

    public enum KanatypeSensitivities
    {
        Auto,
        True,
        False
    }

    public enum KeepWithGroupTypes
    {
        None,
        Before,
        After
    }

    public enum LayoutDirections
    {
        LTR,
        RTL
    }

    public enum ListStyle
    {
        None,
        Numbered,
        Bulleted
    }

    public enum MapCoordinateSystems
    {
        Planar,
        Geographic
    }

    public enum MapLabelPositions
    {
        Near,
        OneQuarter,
        Center,
        ThreeQuarters,
        Far
    }

    public enum MapLegendLayouts
    {
        AutoTable,
        Column,
        Row,
        WideTable,
        TallTable
    }

    public enum MapLegendTitleSeparators
    {
        None,
        Line,
        ThickLine,
        DoubleLine,
        DashLine,
        DotLine,
        GradientLine,
        ThickGradientLine
    }

    public enum MapPositions
    {
        TopCenter,
        TopLeft,
        TopRight,
        LeftTop,
        LeftCenter,
        LeftBottom,
        RightTop,
        RightCenter,
        RightBottom,
        BottomRight,
        BottomCenter,
        BottomLeft
    }

    public enum MapProjections
    {
        Equirectangular,
        Mercator,
        Robinson,
        Fahey,
        Eckert1,
        Eckert3,
        HammerAitoff,
        WagnerVI,
        Bonne
    }

    public enum MapUnits
    {
        Percentage,
        Inch,
        Point,
        Centimeter,
        Millimeter,
        Pica
    }

    public enum MapVisibilityModes
    {
        Visible,
        Hidden,
        ZoomBased
    }

    public enum MarkerStyles
    {
        None,
        Rectangle,
        Circle,
        Diamond,
        Triangle,
        Trapezoid,
        Star,
        Wedge,
        Pentagon
    }

    public enum MarkupType
    {
        None,
        HTML
    }

    public enum NumericIndicatorStyles
    {
        Mechanical,
        Digital7Segment,
        Digital14Segment
    }

    public enum Operators
    {
        Equal,
        Like,
        NotEqual,
        GreaterThan,
        GreaterThanOrEqual,
        LessThan,
        LessThanOrEqual,
        TopN,
        BottomN,
        TopPercent,
        BottomPercent,
        In,
        Between
    }

    public enum Placements
    {
        Inside,
        Outside,
        Cross
    }

    public enum ResizeModes
    {
        AutoFit,
        None
    }

    public enum SecurityTypeEnum
    {
        None,
        Integrated,
        Windows,
        DataBase
    }

    public enum SizeTypes
    {
        Invalid,
        Inch,
        Cm,
        Mm,
        Point,
        Pica
    }

    public enum SortDirections
    {
        Ascending,
        Descending
    }

    public enum SourceType
    {
        External,
        Embedded,
        Database
    }

    public enum StateIndicatorIconsSet
    {
        Custom,
        ThreeSignsCircle,
        TrafficLight,
        ArrowDown
    }

    public enum TextAlignments
    {
        Default,
        General,
        Left,
        Center,
        Right
    }

    public enum TextDecorations
    {
        Default,
        None,
        Underline,
        Overline,
        LineThrough
    }

    public enum TextDirections
    {
        Default,
        LTR,
        RTL
    }

    public enum TextEffects
    {
        Default,
        None,
        Shadow,
        Emboss,
        Embed,
        Frame
    }

    public enum TextOrientations
    {
        Auto,
        Horizontal,
        Rotated90,
        Rotated270,
        Stacked
    }

    public enum UnicodeBiDiTypes
    {
        Normal,
        Embed,
        BidiOverride
    }

    public enum UsedInQueryTypes
    {
        Auto,
        False,
        True
    }

    public enum VerticalAlignments
    {
        Default,
        Top,
        Middle,
        Bottom
    }

    public enum WidthSensitivities
    {
        Auto,
        True,
        False
    }

    public enum WritingModes
    {
        Default,
        Horizontal,
        Vertical,
        Rotate270
    }
}
