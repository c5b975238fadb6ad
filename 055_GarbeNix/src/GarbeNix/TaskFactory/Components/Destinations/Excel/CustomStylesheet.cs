/*
 * Builds a SpreadsheetML stylesheet in which each distinct, non-empty column number-format string
 * gets its own custom number format and a matching cell format. The constructor first builds one
 * default font, three fills, three borders and one cell style format. It then numbers the column
 * styles, writing a numbering format and a cell format for each. Next it copies any numbering
 * formats from an existing styles part. Filters keeps each style string with the indexes assigned
 * to it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    [Serializable]
    public class CustomStylesheet : Stylesheet
    {
        public CustomStylesheet(IEnumerable<ExcelColumnInfo> columns, WorkbookStylesPart existing)
        {
            // Lets consumers that do not understand the x14ac and x16r2 prefixes ignore them; the
            // declarations below bind those prefixes and the mc prefix that the Ignorable
            // attribute belongs to.
            MCAttributes = new MarkupCompatibilityAttributes()
            {
                Ignorable = "x14ac x16r2"
            };
            AddNamespaceDeclaration("mc", @"http://schemas.openxmlformats.org/markup-compatibility/2006");
            AddNamespaceDeclaration("x14ac", @"http://schemas.microsoft.com/office/spreadsheetml/2009/9/ac");
            AddNamespaceDeclaration("x16r2", @"http://schemas.microsoft.com/office/spreadsheetml/2015/02/main");

            Fonts fonts1 = new Fonts();

            Font font1 = new Font();
            FontName fontName1 = new FontName() { Val = StringValue.FromString("Calibri") };
            FontSize fontSize1 = new FontSize() { Val = DoubleValue.FromDouble(11D) };

            font1.FontName = fontName1;
            font1.FontSize = fontSize1;

            fonts1.Append(font1);
            // Each Count attribute is set from the children actually appended, so it matches the
            // list even if entries are added or removed.
            fonts1.Count = UInt32Value.FromUInt32((uint)fonts1.ChildElements.Count);

            Fills fills1 = new Fills();

            // The none and gray125 fills sit at indexes 0 and 1, the positions SpreadsheetML
            // reserves for them, so the solid fill lands at index 2.
            Fill fill1 = new Fill();
            PatternFill patternFill1 = new PatternFill() { PatternType = PatternValues.None };

            fill1.PatternFill = patternFill1;

            fills1.Append(fill1);

            var fill2 = new Fill();
            var patternFill2 = new PatternFill() { PatternType = PatternValues.Gray125 };

            fill2.PatternFill = patternFill2;

            fills1.Append(fill2);

            var fill3 = new Fill();
            var patternFill3 = new PatternFill() { PatternType = PatternValues.Solid };
            var foregroundColor3 = new ForegroundColor() { Rgb = HexBinaryValue.FromString("00ff9728") };
            patternFill3.ForegroundColor = foregroundColor3;
            // The background reuses the foreground RGB value, so the solid fill carries a single
            // colour.
            var backgroundColor3 = new BackgroundColor() { Rgb = patternFill3.ForegroundColor.Rgb };
            patternFill3.BackgroundColor = backgroundColor3;

            fill3.PatternFill = patternFill3;
            fills1.Append(fill3);

            fills1.Count = UInt32Value.FromUInt32((uint)fills1.ChildElements.Count);

            Borders borders1 = new Borders();

            // Border 0 has empty sides, border 1 below is thin on all four sides, and border 2 is
            // thin on top and bottom only.
            Border border1 = new Border() {LeftBorder = new LeftBorder(), RightBorder = new RightBorder(), TopBorder = new TopBorder(), BottomBorder = new BottomBorder(), DiagonalBorder = new DiagonalBorder()};
            borders1.Append(border1);

            Border border2 = new Border(); 
            var leftBorder2 = new LeftBorder() { Style = BorderStyleValues.Thin };
            border2.LeftBorder = leftBorder2;
            var rightBorder2 = new RightBorder() { Style = BorderStyleValues.Thin };
            border2.RightBorder = rightBorder2;
            var topBorder2 = new TopBorder() { Style = BorderStyleValues.Thin };
            border2.TopBorder = topBorder2;
            var bottomBorder2 = new BottomBorder() { Style = BorderStyleValues.Thin };
            border2.BottomBorder = bottomBorder2;
            border2.DiagonalBorder = new DiagonalBorder();

            border1 = border2;
            borders1.Append(border1);
            var border3 = new Border() {LeftBorder = new LeftBorder(), RightBorder = new RightBorder()};
            var topBorder3 = new TopBorder() { Style = BorderStyleValues.Thin };
            border3.TopBorder = topBorder3;
            var bottomBorder3 = new BottomBorder() { Style = BorderStyleValues.Thin };
            border3.BottomBorder = bottomBorder3;
            border3.DiagonalBorder = new DiagonalBorder();

            border1 = border3;

            borders1.Append(border1);
            borders1.Count = UInt32Value.FromUInt32((uint)borders1.ChildElements.Count);

            CellStyleFormats cellStyleFormats1 = new CellStyleFormats();
            // This cell style format at index 0 is what FormatId 0 refers to on the cell formats
            // and on the Normal cell style.
            CellFormat cellFormat1 = new CellFormat() { NumberFormatId = UInt32Value.FromUInt32(0U), FontId = 0U, FillId = 0U, BorderId = 0U };

            cellStyleFormats1.Append(cellFormat1);
            cellStyleFormats1.Count = UInt32Value.FromUInt32((uint)cellStyleFormats1.ChildElements.Count);

            // Custom number format ids start at 164 because lower ids are reserved for built-in
            // formats, and after the highest id already in the existing workbook.
            uint numberingFormatIndex = Math.Max(164U, (existing?.Stylesheet?.NumberingFormats?.Elements<NumberingFormat>().Select(n => n.NumberFormatId?.Value ?? 0U).DefaultIfEmpty(0U).Max() ?? 0U) + 1U);

            NumberingFormats numberingFormats = new NumberingFormats();
            CellFormats cellFormats1 = new CellFormats();
            // Cell format 0 is the unstyled default, so column styles take cell-format indexes
            // from 1 upward.
            cellFormat1 = new CellFormat() { NumberFormatId = UInt32Value.FromUInt32(0U), FontId = 0U, FillId = 0U, BorderId = 0U, FormatId = 0U };

            cellFormats1.Append(cellFormat1);

            Filters = new List<ExcelStyle>();
            // Starts at 1 because position 0 of cellFormats1 is the default, so each style's first
            // value equals the position of the cell format appended for it in the next loop.
            uint counter = 1;
            // The query is lazy, so Filters.All sees entries added in earlier iterations and a
            // style repeated on several columns is added once; null or empty styles are skipped.
            foreach (var column in columns.Where(x => !string.IsNullOrEmpty(x.Style)).Where(column => Filters.All(style => style.Style != column.Style)))
            {
                // Example with no existing numbering formats and column styles "0.00", "0.00",
                // "#,##0": entries (1, 164, "0.00") and (2, 165, "#,##0"); had the existing part's
                // highest id been 170, the ids would be 171 and 172.
                Filters.Add(new ExcelStyle(counter++, numberingFormatIndex++, column.Style));
            }

            // Filters keeps the order in which it was filled, so each counter value stays equal to
            // the index of its cell format.
            foreach (var filter in Filters)
            {
                var numberingFormat = new NumberingFormat()
                {
                    NumberFormatId = UInt32Value.FromUInt32(filter.StyleIndex),
                    FormatCode = StringValue.FromString(filter.Style)
                };
                numberingFormats.Append(numberingFormat);
                // ApplyNumberFormat makes this cell format use its own NumberFormatId; font, fill,
                // border and cell style format all stay at index 0.
                cellFormat1 = new CellFormat()
                {
                    NumberFormatId = UInt32Value.FromUInt32(filter.StyleIndex),
                    FontId = 0U,
                    FillId = 0U,
                    BorderId = 0U,
                    FormatId = 0U,
                    ApplyNumberFormat = BooleanValue.FromBoolean(true)
                };

                cellFormats1.Append(cellFormat1);
            }

            // Formats copied from the existing workbook keep their own ids and get no matching
            // cell format. The formats numbered above start after their highest id.
            if (existing?.Stylesheet?.NumberingFormats != null)
            {
                foreach (OpenXmlElement element in existing.Stylesheet.NumberingFormats)
                {
                    // A deep clone is needed because an element still attached to the existing
                    // part's tree cannot be appended under a second parent.
                    var newElement = (NumberingFormat)element.CloneNode(true);
                    numberingFormats.Append(newElement);
                }
            }

            // Set after the copies, so numberingFormats counts both the new and the copied
            // formats, while cellFormats1 counts the default plus one per style.
            numberingFormats.Count = UInt32Value.FromUInt32((uint)numberingFormats.ChildElements.Count);
            cellFormats1.Count = UInt32Value.FromUInt32((uint)cellFormats1.ChildElements.Count);

            // Children are appended in the order the SpreadsheetML schema requires: numbering
            // formats, fonts, fills, borders, cell style formats, cell formats, cell styles,
            // differential formats, table styles.
            Append(numberingFormats);
            Append(fonts1);
            Append(fills1);
            Append(borders1);
            Append(cellStyleFormats1);
            Append(cellFormats1);

            var cellStyles1 = new CellStyles();
            // The Normal style with BuiltinId 0 is tied to cell style format 0.
            var cellStyle1 = new CellStyle() { Name = StringValue.FromString("Normal"), FormatId = 0U, BuiltinId = 0U };

            cellStyles1.Append(cellStyle1);
            cellStyles1.Count = UInt32Value.FromUInt32((uint)cellStyles1.ChildElements.Count);

            Append(cellStyles1);

            var differentialFormats1 = new DifferentialFormats() { Count = 0U };
            Append(differentialFormats1);

            var tableStyles1 = new TableStyles() { Count = 0U, DefaultTableStyle = StringValue.FromString("TableStyleMedium9"), DefaultPivotStyle = StringValue.FromString("PivotStyleLight16") };
            Append(tableStyles1);
        }

        /// <summary>
        /// Distinct column styles in order of first appearance, filled once by the constructor.
        /// </summary>
        public List<ExcelStyle> Filters { get; }
    }
}
