using System;
using System.ComponentModel;
using System.IO;
using System.Threading;

namespace GarbeNix.DocumentGen.Renderers.Html {
    /// <summary>
    ///     Represents a set of options for an instance of an <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderer" />.
    /// </summary>
    [Localizable(false)]
    public class ChmRenderOptions : RenderOptions {
        private String helpCompilerFileName;
        private String outputFileName;
        private String styleSheet;
        private String temporaryPath;

        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderOptions" /> class with a given set of options and the default style sheet.
        /// </summary>
        /// <param name="outputFileName">
        ///     A <see cref="System.String" /> representing the fully-qualified output file name of the result of the HTML Help Compiler's output (.chm file).
        /// </param>
        /// <param name="helpCompilerFileName">
        ///     A <see cref="System.String" /> representing the fully-qualified file name to the HTML Help Compiler utility.
        /// </param>
        public ChmRenderOptions(String outputFileName, String helpCompilerFileName)
            : this(outputFileName, helpCompilerFileName, @"style/defaultStyle.css") {
            DefaultStyleSheet = true;
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderOptions" /> class with a given set of options.
        /// </summary>
        /// <param name="outputFileName">
        ///     A <see cref="System.String" /> representing the fully-qualified output file name of the result of the HTML Help Compiler's output (.chm file).
        /// </param>
        /// <param name="helpCompilerFileName">
        ///     A <see cref="System.String" /> representing the fully-qualified file name to the HTML Help Compiler utility.
        /// </param>
        /// <param name="styleSheet">
        ///     A <see cref="System.String" /> representing the CSS style sheet file name to use (such as "style/defaultStyle.css").
        /// </param>
        public ChmRenderOptions(String outputFileName, String helpCompilerFileName, String styleSheet) {
            // The output and compiler file names are required. A null style sheet is not checked
            // here.
            if (outputFileName == null) {
                throw new ArgumentNullException("outputFileName");
            }
            if (helpCompilerFileName == null) {
                throw new ArgumentNullException("helpCompilerFileName");
            }

            HelpCompilerFileName = helpCompilerFileName;
            OutputFileName = outputFileName;
            StyleSheet = styleSheet;
            // GetTempFileName creates an empty file with a unique name. That file is then deleted
            // so the same path can serve as the staging directory name.
            TemporaryPath = Path.GetTempFileName();
            // Deletion is tried up to 5 times, 100 ms apart, which waits at most about half a
            // second when the new file is briefly locked. Only IOException leads to a retry.
            var retryCount = 5; // 5 retries
            while (retryCount > 0) {
                try {
                    File.Delete(TemporaryPath);
                }
                catch (IOException) {
                    Thread.Sleep(100); // sleep for a 100 ms;
                    retryCount--;
                    continue;
                }
                break;
            }
        }

        /// <summary>
        ///     Gets a Boolean value indicating whether the renderer uses the default style sheet rather than a user-specified one.
        /// </summary>
        public Boolean DefaultStyleSheet { get; private set; }

        /// <summary>
        ///     Gets a <see cref="System.String" /> representing the fully-qualified file name to the HTML Help Compiler utility.
        /// </summary>
        /// <returns>
        ///     A <see cref="System.String" /> representing the fully-qualified file name to the HTML Help Compiler utility.
        /// </returns>
        public String HelpCompilerFileName {
            get { return helpCompilerFileName; }
            private set { helpCompilerFileName = value; }
        }

        /// <summary>
        ///     Gets the HTML rendering options required by the <see cref="GarbeNix.DocumentGen.Renderers.Html.ChmRenderOptions" /> instance.  
        /// </summary>
        /// <returns>
        ///     An <see cref="GarbeNix.DocumentGen.Renderers.Html.HtmlRenderOptions" /> object instance containing options to pass to the HTML rendering portion of this renderer.
        /// </returns>
        public HtmlRenderOptions HtmlRenderOptions {
            get {
                // Both branches force page headers off and the collapsible tree off, and pass the
                // outlining setting through. Only the style sheet argument differs.
                return DefaultStyleSheet
                           ? new HtmlRenderOptions(TemporaryPath) {
                               EmitOutliningNumbers = EmitOutliningNumbers,
                               EmitPageHeaders = false,
                               UseCollapsibleToc = false
                           }
                           : new HtmlRenderOptions(TemporaryPath, StyleSheet) {
                               EmitOutliningNumbers = EmitOutliningNumbers,
                               EmitPageHeaders = false,
                               UseCollapsibleToc = false
                           };
            }
        }

        /// <summary>
        ///     Gets or sets a <see cref="System.String" /> representing the fully-qualified output file name of the result of the HTML Help Compiler's output (.chm file).
        /// </summary>
        /// <returns>
        ///     A <see cref="System.String" /> representing the fully-qualified output file name of the result of the HTML Help Compiler's output (.chm file).
        /// </returns>
        public String OutputFileName {
            get { return outputFileName; }
            set { outputFileName = value; }
        }

        /// <summary>
        ///     Gets a <see cref="System.String" /> representing the CSS style sheet file name referenced by the rendered pages.  
        /// </summary>
        /// <returns>
        ///     A <see cref="System.String" /> representing the CSS style sheet file name.
        /// </returns>
        public String StyleSheet {
            get { return styleSheet; }
            private set { styleSheet = value; }
        }

        /// <summary>
        ///     Gets a <see cref="System.String" /> representing the path to put intermediate, staging files in, such as raw HTML files, before compilation.
        /// </summary>
        public String TemporaryPath {
            get { return temporaryPath; }
            private set { temporaryPath = value; }
        }
    }
}
