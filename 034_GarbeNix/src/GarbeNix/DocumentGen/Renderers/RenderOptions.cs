namespace GarbeNix.DocumentGen.Renderers
{
    /// <summary>
    /// Represents a set of configurable options to render a document by a renderer.
    /// </summary>
    public class RenderOptions
    {
        /// <summary>
        /// Gets or sets a value indicating whether the renderer emits outlining numbers.
        /// </summary>
        /// <value><c>true</c> if the renderer emits outlining numbers; otherwise, <c>false</c>.</value>
        public bool EmitOutliningNumbers { get; set; }
    }
}
