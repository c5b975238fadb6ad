namespace App.Support
{
    using System.Globalization;
    using DocumentFormat.OpenXml.Wordprocessing;

    /// <summary>
    /// The style sheet of new Word documents: the styles WordDocumentBuilder names (Normal,
    /// Heading1-9, PlainText, Hyperlink and the LightList-Accent5 table style).
    /// </summary>
    internal static class DefaultStyleSheets
    {
        internal static Styles GetDefaultStyles()
        {
            var styles = new Styles();
            styles.AppendChild(new Style(
                new StyleName { Val = "Normal" },
                new PrimaryStyle(),
                new StyleRunProperties(new RunFonts { Ascii = "Calibri", HighAnsi = "Calibri" }, new FontSize { Val = "22" }))
                { Type = StyleValues.Paragraph, StyleId = "Normal", Default = true });

            // Heading sizes step down from 16 pt to 10 pt; each heading carries its outline level.
            for (int level = 1; level <= 9; level++)
            {
                var size = (34 - (2 * level > 24 ? 24 : 2 * level)).ToString(CultureInfo.InvariantCulture);
                styles.AppendChild(new Style(
                    new StyleName { Val = "heading " + level.ToString(CultureInfo.InvariantCulture) },
                    new BasedOn { Val = "Normal" },
                    new NextParagraphStyle { Val = "Normal" },
                    new PrimaryStyle(),
                    new StyleParagraphProperties(new KeepNext(), new SpacingBetweenLines { Before = "240", After = "60" }, new OutlineLevel { Val = level - 1 }),
                    new StyleRunProperties(new Bold(), new Color { Val = "1F4E79" }, new FontSize { Val = size }))
                    { Type = StyleValues.Paragraph, StyleId = "Heading" + level.ToString(CultureInfo.InvariantCulture) });
            }

            styles.AppendChild(new Style(
                new StyleName { Val = "Plain Text" },
                new BasedOn { Val = "Normal" },
                new StyleRunProperties(new RunFonts { Ascii = "Consolas", HighAnsi = "Consolas" }, new FontSize { Val = "18" }))
                { Type = StyleValues.Paragraph, StyleId = "PlainText" });

            styles.AppendChild(new Style(
                new StyleName { Val = "Hyperlink" },
                new StyleRunProperties(new Color { Val = "0000FF" }, new Underline { Val = UnderlineValues.Single }))
                { Type = StyleValues.Character, StyleId = "Hyperlink" });

            var border = new TableBorders(
                new TopBorder { Val = BorderValues.Single, Size = 8, Color = "4BACC6" },
                new LeftBorder { Val = BorderValues.Single, Size = 8, Color = "4BACC6" },
                new BottomBorder { Val = BorderValues.Single, Size = 8, Color = "4BACC6" },
                new RightBorder { Val = BorderValues.Single, Size = 8, Color = "4BACC6" });
            styles.AppendChild(new Style(
                new StyleName { Val = "Light List Accent 5" },
                new StyleTableProperties(border),
                new TableStyleProperties(
                    new RunPropertiesBaseStyle(new Bold()),
                    new TableStyleConditionalFormattingTableCellProperties(new Shading { Val = ShadingPatternValues.Clear, Fill = "4BACC6" }))
                    { Type = TableStyleOverrideValues.FirstRow })
                { Type = StyleValues.Table, StyleId = "LightList-Accent5" });

            return styles;
        }
    }
}
