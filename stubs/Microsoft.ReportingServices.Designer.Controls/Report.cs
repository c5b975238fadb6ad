// Stands in for Report.Load of the RDL object model (Microsoft.ReportingServices.RdlObjectModel) and for the
// members it works out from what it read: the first report section's body, width and page (RDL 2010 and later
// keep them under ReportSections, RDL 2008 under Report), each query's data source, the items contained in
// rectangles and tablix cells, the groups of data regions, the reference flags of data sets and data sources,
// the embedded images and the effective text formats of paragraphs and text runs.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    public partial class Report
    {
        public IList<ReportSection> ReportSections { get; set; }

        /// <summary>Reads a report definition (.rdl) file.</summary>
        public static Report Load(string fileName)
        {
            var document = XDocument.Load(fileName);
            if (document.Root == null || document.Root.Name.LocalName != "Report")
            {
                throw new InvalidDataException("The file is no report definition: " + fileName);
            }

            var report = new Report();
            report.Load(document.Root);
            return report;
        }

        internal override void Load(XElement element)
        {
            base.Load(element);
            var section = ReportSections == null ? null : ReportSections.FirstOrDefault();
            if (section != null)
            {
                Body = Body ?? section.Body;
                Page = Page ?? section.Page;
                if (RdlReader.Child(element, "Width") == null)
                {
                    Width = section.Width;
                }
            }

            if (DataSets != null)
            {
                foreach (var query in DataSets.Where(x => x.Query != null).Select(x => x.Query))
                {
                    query.DataSource = DataSources == null ? null : DataSources.FirstOrDefault(x => x.Name == query.DataSourceName);
                }
            }
        }
    }

    public class ReportSection : ReportObject
    {
        public Body Body { get; set; }

        public ReportSize Width { get; set; }

        public Page Page { get; set; }
    }

    public abstract partial class ReportItem
    {
        public virtual IEnumerable<ReportItem> ContainedReportItems
        {
            get { return new List<ReportItem>(); }
        }
    }

    public partial class Rectangle
    {
        public override IEnumerable<ReportItem> ContainedReportItems
        {
            get { return (ReportItems ?? Enumerable.Empty<ReportItem>()).ToList(); }
        }
    }

    public abstract partial class DataRegion
    {
        public virtual IEnumerable<Group> AllGroups
        {
            get { return new List<Group>(); }
        }
    }

    public partial class Tablix
    {
        /// <summary>The row and column members, at every level, that have a group.</summary>
        public IEnumerable<TablixMember> AllDynamicMembers
        {
            get { return AllMembers.Where(x => x.Group != null).ToList(); }
        }

        public override IEnumerable<Group> AllGroups
        {
            get { return AllDynamicMembers.Select(x => x.Group).ToList(); }
        }

        /// <summary>The items in the body's cells and in the member headers.</summary>
        public override IEnumerable<ReportItem> ContainedReportItems
        {
            get
            {
                var cells = TablixBody == null || TablixBody.TablixRows == null
                    ? Enumerable.Empty<CellContents>()
                    : TablixBody.TablixRows.Where(r => r.TablixCells != null).SelectMany(r => r.TablixCells).Where(c => c != null).Select(c => c.CellContents);
                var headers = AllMembers.Where(x => x.TablixHeader != null).Select(x => x.TablixHeader.CellContents);
                return cells.Concat(headers).Where(c => c != null && c.ReportItem != null).Select(c => c.ReportItem).ToList();
            }
        }

        private IEnumerable<TablixMember> AllMembers
        {
            get { return Flatten(TablixRowHierarchy).Concat(Flatten(TablixColumnHierarchy)); }
        }

        private static IEnumerable<TablixMember> Flatten(TablixHierarchy hierarchy)
        {
            return hierarchy == null ? Enumerable.Empty<TablixMember>() : Flatten(hierarchy.TablixMembers);
        }

        private static IEnumerable<TablixMember> Flatten(IList<TablixMember> members)
        {
            return members == null ? Enumerable.Empty<TablixMember>() : members.SelectMany(x => new[] { x }.Concat(Flatten(x.TablixMembers)));
        }
    }

    public partial class Chart
    {
        public enum DesignerModes
        {
            Chart,
            Sparkline
        }

        /// <summary>The groups of the category and series members, at every level.</summary>
        public override IEnumerable<Group> AllGroups
        {
            get
            {
                var members = Flatten(ChartCategoryHierarchy == null ? null : ChartCategoryHierarchy.ChartMembers)
                    .Concat(Flatten(ChartSeriesHierarchy == null ? null : ChartSeriesHierarchy.ChartMembers));
                return members.Where(x => x.Group != null).Select(x => x.Group).ToList();
            }
        }

        private static IEnumerable<ChartMember> Flatten(IList<ChartMember> members)
        {
            return members == null ? Enumerable.Empty<ChartMember>() : members.SelectMany(x => new[] { x }.Concat(Flatten(x.ChartMembers)));
        }
    }

    public partial class GaugePanel
    {
        public override IEnumerable<Group> AllGroups
        {
            get
            {
                var groups = new List<Group>();
                for (var member = GaugeMember; member != null; member = member.ChildGaugeMember)
                {
                    if (member.Group != null)
                    {
                        groups.Add(member.Group);
                    }
                }

                return groups;
            }
        }
    }

    public partial class CustomData
    {
        public IEnumerable<Group> AllGroups
        {
            get
            {
                return Flatten(DataColumnHierarchy == null ? null : DataColumnHierarchy.DataMembers)
                    .Concat(Flatten(DataRowHierarchy == null ? null : DataRowHierarchy.DataMembers))
                    .Where(x => x.Group != null).Select(x => x.Group).ToList();
            }
        }

        private static IEnumerable<DataMember> Flatten(IList<DataMember> members)
        {
            return members == null ? Enumerable.Empty<DataMember>() : members.SelectMany(x => new[] { x }.Concat(Flatten(x.DataMembers)));
        }
    }

    /// <summary>One value of a custom report item's data cell.</summary>
    public class DataValue : ReportObject
    {
        public ReportExpression Name { get; set; }

        public ReportExpression Value { get; set; }
    }

    public class TablixCorner : ReportObject
    {
    }

    public partial class CellContents
    {
        internal override void Load(XElement element)
        {
            base.Load(element);
            ReportItem = RdlReader.ReadReportItem(element);
        }
    }

    public partial class AltReportItem
    {
        internal override void Load(XElement element)
        {
            base.Load(element);
            ReportItem = RdlReader.ReadReportItem(element);
        }
    }

    public partial class DataSet
    {
        /// <summary>True when the data set refers to a shared data set.</summary>
        public bool IsReference
        {
            get { return SharedDataSet != null; }
        }
    }

    public partial class DataSource
    {
        /// <summary>True when the data source refers to a shared data source.</summary>
        public bool IsReference
        {
            get { return DataSourceReference != null; }
        }

        public bool IsShared
        {
            get { return IsReference; }
        }
    }

    public partial class EmbeddedImage
    {
        /// <summary>The decoded image data (base64 in the RDL).</summary>
        public System.Drawing.Image Image
        {
            get
            {
                return string.IsNullOrEmpty(ImageData)
                    ? null
                    : System.Drawing.Image.FromStream(new MemoryStream(Convert.FromBase64String(ImageData)));
            }
        }

        public int Height
        {
            get { return Image == null ? 0 : Image.Height; }
        }

        public int Width
        {
            get { return Image == null ? 0 : Image.Width; }
        }

        public System.Drawing.Size Size
        {
            get { return Image == null ? System.Drawing.Size.Empty : Image.Size; }
        }
    }

    public partial class Paragraph
    {
        public ReportSize _HangingIndent
        {
            get { return HangingIndent.Value; }
        }

        public ReportSize _LeftIndent
        {
            get { return LeftIndent.Value; }
        }

        public ReportSize _RightIndent
        {
            get { return RightIndent.Value; }
        }

        public ReportSize _SpaceAfter
        {
            get { return SpaceAfter.Value; }
        }

        public ReportSize _SpaceBefore
        {
            get { return SpaceBefore.Value; }
        }

        public int _ListLevel
        {
            get { return ListLevel; }
        }

        public ListStyle _ListStyle
        {
            get { return ListStyle; }
        }

        public TextAlignments _TextAlign
        {
            get { return Style == null ? TextAlignments.Default : Style.TextAlign.Value; }
        }
    }

    /// <summary>The effective formats of a text run: its style's constants, else the RDL defaults (Arial, 10pt, Black).</summary>
    public partial class TextRun
    {
        public System.Drawing.Color _Color
        {
            get { return Style == null || Style.Color.IsExpression || Style.Color.Value.ToString().Length == 0 ? System.Drawing.Color.Black : Style.Color.Value.Color; }
        }

        public CultureInfo _CultureInfo
        {
            get
            {
                var language = Style == null ? string.Empty : Style.Language.Value;
                return language.Length == 0 || language.StartsWith("=", StringComparison.Ordinal) ? CultureInfo.InvariantCulture : CultureInfo.GetCultureInfo(language);
            }
        }

        public string _FontFamily
        {
            get { return Style == null || Style.FontFamily.Value.Length == 0 || Style.FontFamily.IsExpression ? "Arial" : Style.FontFamily.Value; }
        }

        public ReportSize _FontSize
        {
            get { return Style == null || Style.FontSize.IsExpression || Style.FontSize.Value.Value == 0 ? new ReportSize(10, SizeTypes.Point) : Style.FontSize.Value; }
        }

        public FontStyles _FontStyle
        {
            get { return Style == null ? FontStyles.Default : Style.FontStyle.Value; }
        }

        public FontWeights _FontWeight
        {
            get { return Style == null ? FontWeights.Default : Style.FontWeight.Value; }
        }

        public TextDecorations _TextDecoration
        {
            get { return Style == null ? TextDecorations.Default : Style.TextDecoration.Value; }
        }
    }
}
