/*
 * Builds WordprocessingML documents and their parts through static factory methods. CreateDocument
 * opens the package with a style part and an empty body. The other methods return detached
 * paragraphs, runs, tables, cells and hyperlinks that a caller appends to that body. Every method
 * that places caller text passes it through SanitizeXmlText, which reads the table filled by the
 * static constructor to replace control characters that XML 1.0 forbids. Grid columns and cells
 * divide the same 9000 total, so widths from both methods line up.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using GarbeNix.DocumentGen.Enumerations;
using System.Drawing;
using TableCellProperties = DocumentFormat.OpenXml.Wordprocessing.TableCellProperties;
using TableRow = DocumentFormat.OpenXml.Wordprocessing.TableRow;
using Text = DocumentFormat.OpenXml.Wordprocessing.Text;
using Color = DocumentFormat.OpenXml.Wordprocessing.Color;
using System.ComponentModel;
#pragma warning disable 1591

namespace App.Support
{
    [Localizable(false)]
    static class WordDocumentBuilder
    {
        /// <summary>
        /// Indexed by character code below 128. A true entry marks a character that cannot appear
        /// in XML text and must be replaced before it reaches a Text element.
        /// </summary>
        static readonly bool[] InvalidXmlChars;

        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline",
            Justification = "Makes for a very ugly initializer")]
        static WordDocumentBuilder()
        {
            // Only the ASCII range needs a table because every forbidden control character lies
            // below 32. Tab (9), line feed (10) and carriage return (13) stay false, so they pass
            // through unchanged.
            InvalidXmlChars = new bool[128];
            for (int i = 0; i <= 8; i++) InvalidXmlChars[i] = true;
            for (int i = 11; i <= 12; i++) InvalidXmlChars[i] = true;
            for (int i = 14; i <= 31; i++) InvalidXmlChars[i] = true;
        }

        public static WordprocessingDocument CreateDocument(string path)
        {
            // Declared outside the try so the catch can dispose a partly built package.
            WordprocessingDocument wordDocument = null;
            try
            {
                // The caller owns the returned document and must dispose it to write out and close
                // the file at path.
                wordDocument = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document);
                MainDocumentPart mainPart = wordDocument.AddMainDocumentPart();
                mainPart.AddNewPart<StyleDefinitionsPart>().Styles = DefaultStyleSheets.GetDefaultStyles();

                // The Ignorable list names the w14 and wp14 prefixes, so both must be declared on
                // this same element below, as they are.
                Document document = new Document
                {
                    MCAttributes = new MarkupCompatibilityAttributes { Ignorable = "w14 wp14" }
                };
                
                
                document.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
                document.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006");
                document.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office");
                document.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships");
                document.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math");
                document.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml");
                document.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
                document.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
                document.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word");
                document.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                document.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml");
                document.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup");
                document.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk");
                document.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml");
                document.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");

                mainPart.Document = document;
                // The body starts empty; callers append the paragraphs and tables built by the
                // other methods.
                mainPart.Document.Body = new Body();

                return wordDocument;
                
            }
            catch
            {
                // Disposing releases the file opened by Create before the exception is rethrown
                // unchanged to the caller.
                if (wordDocument != null) wordDocument.Dispose();
                throw;
            }
        }

        public static OpenXmlElement CreateLineBreak()
        {
            // A text-wrapping break starts a new line inside the current paragraph, unlike the
            // page break used by CreatePageBreakParagraph.
            return new Break { Type = BreakValues.TextWrapping };
        }

        public static Hyperlink CreateHyperlink(string text, string anchor)
        {
            // Anchor targets a bookmark inside the same document, so no relationship part is
            // added.
            Hyperlink hyperlink = new Hyperlink { Anchor = anchor };
            Run run = new Run();
            RunProperties runProperties = new RunProperties();
            RunStyle runStyle = new RunStyle { Val = "Hyperlink" };
            runProperties.AppendChild(runStyle);
            run.AppendChild(runProperties);
            run.AppendChild(new Text(SanitizeXmlText(text)) { Space = SpaceProcessingModeValues.Preserve });
            hyperlink.AppendChild(run);
            return hyperlink;
        }

        public static Paragraph CreateNumberedParagraph(int numberingId, int level)
        {
            Paragraph paragraph = new Paragraph();
            // level is taken as 1-based and converted to the 0-based numbering level, so level 1
            // becomes level reference 0.
            var numberingProperties = new NumberingProperties(new NumberingLevelReference { Val = level - 1 }, new NumberingId { Val = numberingId });
            paragraph.AppendChild(new ParagraphProperties(numberingProperties));
            return paragraph;
        }

        public static Table CreateTable()
        {
            Table table = new Table();
            var tableProperties = new TableProperties(new TableStyle { Val = "LightList-Accent5" }, new TableWidth { Width = "4978", Type = TableWidthUnitValues.Pct }, new TableLook { FirstRow = true, LastRow = false, FirstColumn = true, LastColumn = false, NoHorizontalBand = false, NoVerticalBand = true });
            table.AppendChild(tableProperties);
            return table;
        }

        public static Paragraph CreatePageBreakParagraph()
        {
            Paragraph paragraph = new Paragraph();
            paragraph.AppendChild(new Run(new Break { Type = BreakValues.Page }));
            return paragraph;
        }

        public static Paragraph CreateEmptyParagraph()
        {
            return new Paragraph();
        }

        public static Paragraph CreateTextParagraph(string text)
        {
            Paragraph paragraph = new Paragraph();
            paragraph.AppendChild(CreateRun(text));
            return paragraph;
        }

        public static Paragraph CreateParagraphFromElement(OpenXmlElement element)
        {
            return new Paragraph(new Run(element));
        }

        public static Paragraph CreateHeadingParagraph(string text, int level, Drawing image)
        {
            // Clamps to the nine built-in heading styles: level 0 or below gives Heading1, and
            // level 12 gives Heading9.
            level = Math.Max(Math.Min(level, 9), 1); 
            string styleId = "Heading" + level;
            return CreateStyledTextParagraph(text, styleId, image);
        }

        public static Paragraph CreateStyledParagraph(string styleId)
        {
            Paragraph paragraph = new Paragraph();
            var paragraphProperties = new ParagraphProperties(new ParagraphStyleId { Val = styleId });
            paragraph.AppendChild(paragraphProperties);
            return paragraph;
        }

        public static TableCell CreateTableCell(int columnCount)
        {
            TableCell cell = new TableCell();
            // Uses the same 9000 split as CreateTableGrid so each cell matches its grid column.
            // Integer division drops the remainder: 3 columns give 3000 each, 7 give 1285. A
            // columnCount of zero throws DivideByZeroException.
            TableCellProperties cellProperties = new TableCellProperties { TableCellWidth = new TableCellWidth { Width = (9000 / columnCount).ToString(CultureInfo.InvariantCulture) } };
            cell.AppendChild(cellProperties);
            return cell;
        }

        public static OpenXmlCompositeElement CreateTableGrid(int columnCount)
        {
            TableGrid grid = new TableGrid();
            // Computed once and shared by every column, so all columns are equal width.
            string columnWidth = (9000 / columnCount).ToString(CultureInfo.InvariantCulture);
            for (int i = 0; i < columnCount; i++)
            {
                grid.AppendChild(new GridColumn { Width = columnWidth });
            }
            return grid;
        }

        public static TableRow CreateTableRow()
        {
            return new TableRow();
        }

        public static Run CreateRun(string text)
        {
            // Preserve keeps leading, trailing and repeated spaces that would otherwise be
            // collapsed when the text is displayed.
            return new Run(new Text(SanitizeXmlText(text)) { Space = SpaceProcessingModeValues.Preserve });
        }

        public static Run CreateColoredRun(string text, System.Drawing.Color? color)
        {
            Run run = new Run();
            // With a null color the run gets no properties and keeps the color of its paragraph
            // style.
            if (color != null)
            {
                RunProperties runProperties = new RunProperties();
                // Formats as six uppercase hex digits and ignores alpha, so R 255, G 0, B 128
                // becomes FF0080.
                Color runColor = new Color { Val = String.Format(CultureInfo.InvariantCulture, "{0:X2}{1:X2}{2:X2}", color.Value.R, color.Value.G, color.Value.B) };
                runProperties.AppendChild(runColor);
                run.AppendChild(runProperties);
            }
            run.AppendChild(new Text(SanitizeXmlText(text)) { Space = SpaceProcessingModeValues.Preserve });
            return run;
        }

        private static string SanitizeXmlText(string text)
        {
            // A null input returns null instead of an empty string.
            if (text == null) return null;
            var builder = new StringBuilder();
            foreach (var character in text)
            {
                if (character < InvalidXmlChars.Length && InvalidXmlChars[character])
                {
                    builder.Append(' ');
                }
                else
                {
                    builder.Append(character);
                }
            }

            return builder.ToString();
        }
        
        private static Paragraph CreateStyledTextParagraph(string text, string styleId, Drawing image)
        {
            Paragraph paragraph = CreateStyledParagraph(styleId);
            Run run = CreateRun(text);
            // Inserting at index 0 places the drawing before the text inside the same run, so it
            // renders ahead of the heading text.
            if (image != null) run.InsertAt(image, 0);
            paragraph.AppendChild(run);
            return paragraph;
        }
    }
}
#pragma warning restore 1591
