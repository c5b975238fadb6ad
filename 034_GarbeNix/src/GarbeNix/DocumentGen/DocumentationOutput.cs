using System;
using System.IO;
using GarbeNix.DocumentGen.Renderers;
using GarbeNix.DocumentGen.Renderers.Html;
using GarbeNix.DocumentGen.Renderers.OpenXml;
using GarbeNix.DocumentGen.Renderers.Rtf;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// One requested documentation output: its type ("OpenXml", "Rtf", "Chm", "Html",
    /// "HtmlFrameset") and target file or folder. It creates the matching renderer, which reports
    /// back whether it completed.
    /// </summary>
    public class DocumentationOutput
    {
        private readonly string _target;

        public DocumentationOutput(string documentationType, string target)
        {
            if (documentationType == null)
                throw new ArgumentNullException("documentationType");

            this.DocumentationType = documentationType;
            _target = target;
        }

        /// <summary>
        /// Gets or sets the help compiler used by CHM output.
        /// </summary>
        public string ChmCompilerFileName { get; set; }

        /// <summary>
        /// Gets or sets whether HTML output first removes the files of an earlier run.
        /// </summary>
        public bool ClearFolderContents { get; set; }

        public bool CompletedSuccessfully { get; set; }

        public string DocumentationType { get; private set; }

        /// <summary>
        /// Gets the file to open: the output file, or the start page of a folder-based output.
        /// </summary>
        public string ExecutableOutput
        {
            get { return this.IsHtml ? Path.Combine(_target, "index.html") : _target; }
        }

        private bool IsHtml
        {
            get { return this.DocumentationType == "Html" || this.DocumentationType == "HtmlFrameset"; }
        }

        /// <summary>
        /// Creates the renderer for this output and associates it with this output.
        /// </summary>
        public IRenderer CreateRenderer()
        {
            Renderer renderer;
            switch (this.DocumentationType)
            {
                case "OpenXml":
                    renderer = new OpenXmlRenderer(new OpenXmlRenderOptions(_target));
                    break;
                case "Rtf":
                    renderer = new RtfRenderer(new RtfRenderOptions(_target));
                    break;
                case "Chm":
                    renderer = new ChmRenderer(new ChmRenderOptions(_target, this.ChmCompilerFileName));
                    break;
                case "Html":
                    renderer = new HtmlRenderer(new HtmlRenderOptions(_target) { CleanOutputFolder = this.ClearFolderContents });
                    break;
                case "HtmlFrameset":
                    renderer = new HtmlFramesetRenderer(new HtmlRenderOptions(_target) { CleanOutputFolder = this.ClearFolderContents });
                    break;
                default:
                    throw new NotSupportedException("Unknown documentation type '" + this.DocumentationType + "'.");
            }

            renderer.AssociatedOutput = this;
            return renderer;
        }
    }
}
