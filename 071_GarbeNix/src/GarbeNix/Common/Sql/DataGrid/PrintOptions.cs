namespace GarbeNix.Common.Sql.DataGrid
{
    using System;
    using System.Drawing;
    using GarbeNix.Common.Sql.DataGrid.Formatting;

    /// <summary>
    /// Options for printing a dataset.
    /// </summary>
    public class PrintOptions : IDisposable
    {
        private CellColorGroup dataColors1;

        private CellColorGroup dataColors2;

        private CellColorGroup headerColors;

        private CacheableRowItemProperties rowItemFormats;

        /// <summary>
        /// Each instance creates and owns its own font. It is disposed in Dispose or when FontToUse
        /// is replaced.
        /// </summary>
        private Font fontToUse = new Font("Lucida Console", 8F);

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintOptions"/> class.
        /// </summary>
        public PrintOptions()
        {
            // Default print layout: scale the grid to the page width, with 2 units of padding
            // around each cell text.
            this.FitToWidth = true;
            this.CellPadding = 2;
            this.LineColor = Color.Black;

            // The header row uses white as its first colour and the two darkest shades.
            this.HeaderColors = new CellColorGroup(Color.White, ColorTranslator.FromHtml("#444444"), ColorTranslator.FromHtml("#222222"));

            // Data rows come in two colour groups. The second shade of the first group is the
            // first shade of the second group, so each alternate group steps one shade darker.
            this.DataColors1 = new CellColorGroup(Color.Black, ColorTranslator.FromHtml("#7788cc"), ColorTranslator.FromHtml("#6677bb"));
            this.DataColors2 = new CellColorGroup(Color.Black, ColorTranslator.FromHtml("#6677bb"), ColorTranslator.FromHtml("#5566aa"));
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="PrintOptions"/> class.
        /// </summary>
        ~PrintOptions()
        {
            // The finalizer passes false so the font is not touched. Only Dispose(true) releases
            // it.
            this.Dispose(false);
        }

        /// <summary>
        /// Gets or sets the cell padding.
        /// </summary>
        /// <value>The cell padding.</value>
        public int CellPadding { get; set; }

        /// <summary>
        /// Gets or sets the data colors.
        /// </summary>
        /// <value>The data colors.</value>
        public CellColorGroup DataColors1
        {
            get
            {
                return this.dataColors1;
            }

            set
            {
                this.dataColors1 = value;
            }
        }

        /// <summary>
        /// Gets or sets the alternating (odd) data colors.
        /// </summary>
        /// <value>The alternating data colors.</value>
        public CellColorGroup DataColors2
        {
            get
            {
                return this.dataColors2;
            }

            set
            {
                this.dataColors2 = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [fit to width].
        /// </summary>
        /// <value><c>true</c> if [fit to width]; otherwise, <c>false</c>.</value>
        public bool FitToWidth { get; set; }

        /// <summary>
        /// Gets or sets the font to use.
        /// </summary>
        /// <value>The font to use.</value>
        public Font FontToUse
        {
            get
            {
                return this.fontToUse;
            }

            set
            {
                // Assigning the same instance again does nothing. Any other value, including null,
                // disposes the current font first. A caller must not keep using a font it has
                // handed over once that font is replaced.
                if (this.fontToUse != value)
                {
                    if (this.fontToUse != null)
                    {
                        this.fontToUse.Dispose();
                    }

                    this.fontToUse = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the header colors.
        /// </summary>
        /// <value>The header colors.</value>
        public CellColorGroup HeaderColors
        {
            get
            {
                return this.headerColors;
            }

            set
            {
                this.headerColors = value;
            }
        }

        /// <summary>
        /// Gets or sets the color of the line.
        /// </summary>
        /// <value>The color of the line.</value>
        public Color LineColor { get; set; }

        /// <summary>
        /// Gets or sets the row item formats.
        /// </summary>
        /// <value>The row item formats.</value>
        public CacheableRowItemProperties RowItemFormats
        {
            get
            {
                return this.rowItemFormats;
            }

            set
            {
                this.rowItemFormats = value;
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Disposes this instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // The font is already released, so the finalizer call is skipped.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes of this object.
        /// </summary>
        /// <param name="disposing">Whether to dispose of managed resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.fontToUse != null)
                {
                    this.fontToUse.Dispose();
                    // Setting the field to null makes a second Dispose do nothing. After disposal
                    // FontToUse returns null.
                    this.fontToUse = null;
                }
            }
        }

        #endregion
    }
}
