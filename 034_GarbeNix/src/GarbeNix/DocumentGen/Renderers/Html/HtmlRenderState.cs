using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Text;
using GarbeNix.Common.Helper;
using Image = System.Drawing.Image;

namespace GarbeNix.DocumentGen.Renderers.Html
{
	/// <summary>
	/// Represents basic information about the current HTML rendering operation.
	/// </summary>
	[Localizable(false)]
	public class HtmlRenderState : RenderState
	{
		/// <summary>
		/// Stores the current page writer.
		/// </summary>
		private TextWriter _currentPageWriter;

		/// <summary>
		/// Stores the current index of the image that is being processed for the current page.
		/// </summary>
		private int _currentDocumentPageImageIndex;

		/// <summary>
		/// Stores the current document page's file name.
		/// </summary>
		private string _currentDocumentPageFileName;

		/// <summary>
		/// Stores the current document page's hierarchy level.
		/// </summary>
		private string _currentDocumentPageLevel;

		/// <summary>
		/// Stores the images that have already been written to file.
		/// </summary>
		private readonly Dictionary<string, string> _imageLinks = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

		/// <summary>
		/// Initializes a new instance of the HtmlRenderState class.
		/// </summary>
		/// <param name="document">The document that is being rendered.</param>
		/// <param name="injectToc">Indicates whether a TOC should be injected into the <paramref name="document"/>.</param>
		public HtmlRenderState(Document document, bool injectToc)
			: base(document)
		{
			// Only this flag is stored here; the document itself is handed to the base state.
			InjectToc = injectToc;
		}

		/// <summary>
		/// Gets the writer responsible for acting on the current page's output.
		/// </summary>
		public TextWriter CurrentPageWriter
		{
			get { return _currentPageWriter; }
            protected set { _currentPageWriter = value; }
		}

		/// <summary>
		/// Gets a boolean value that indicates whether the current HTML renderer should automatically inject a
		/// table of contents at the beginning of each DocumentPage object.
		/// </summary>
		public bool InjectToc { get; internal set; }

		/// <summary>
		/// Gets the relative path link to the root directory.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "s", Justification = "Necessary")]
		public string RootLink
		{
			// The prefix climbs one directory per segment of the current page's level. For a level
			// of "guide\setup" the split yields two parts, so this returns "../../". An empty
			// level, as for pages written straight into the output root, gives an empty string.
			get
			{
				if (!string.IsNullOrEmpty(_currentDocumentPageLevel))
				{
					var sb = new StringBuilder();

					// The loop variable is unused on purpose; only the number of segments matters,
					// which is why the unused-local warning is suppressed on this property.
					foreach (var s in _currentDocumentPageLevel.Split('\\'))
					{
						sb.Append("../");
					}

					return sb.ToString();
				}

				return string.Empty;
			}
		}

        /// <summary>
        /// Closes the current writer, if one exists.
        /// </summary>
        public virtual void ClosePageWriter()
        {
            // Calling this when no writer is open does nothing, so it is safe to call before
            // opening a page and again during disposal.
            if (CurrentPageWriter != null)
            {
                CurrentPageWriter.Close();
                CurrentPageWriter.Dispose();
                // Clearing the field keeps a later close or dispose from acting on a writer that
                // has already been closed.
                CurrentPageWriter = null;
            }
        }

		/// <summary>
		/// Returns the path to the HTML file for the <paramref name="documentPageObject"/> using the given
		/// <paramref name="options"/> for determining the output path.
		/// </summary>
		/// <param name="options">The options used to determine the output path.</param>
		/// <param name="documentPageObject">The document object that is determining which HTML file name to return.</param>
		/// <returns>
		/// The path to the HTML file for the <paramref name="documentPageObject"/>.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="options"/> is null.<br/>-or-<br/><paramref name="documentPageObject"/> is null.
		/// </exception>
		public string GetHtmlFileName(HtmlRenderOptions options, DocumentPage documentPageObject)
		{
			if (options == null)
			{
				throw new ArgumentNullException("options");
			}

			if (documentPageObject == null)
			{
				throw new ArgumentNullException("documentPageObject");
			}

			// The options path is concatenated as it stands, with no separator added, so it has to
			// end with a directory separator. The relative path has to do the same whenever it is
			// not empty.
			return options.Path + GetRelativePath(documentPageObject) + GetDocumentPageFileName(documentPageObject) + ".html";
		}

		public string GetHtmlLinkFileName(DocumentPage documentPageObject)
		{
			if (documentPageObject == null)
			{
				throw new ArgumentNullException("documentPageObject");
			}

			// This is the same name as GetHtmlFileName without the output root, which makes it
			// usable as a link relative to the root.
			return GetRelativePath(documentPageObject) + GetDocumentPageFileName(documentPageObject) + ".html";
		}

		/// <summary>
		/// Opens a new writer for the <paramref name="documentPageObject"/> using the given <paramref name="options"/>
		/// for determining the output path.
		/// </summary>
		/// <param name="options">The options used to determine the output path.</param>
		/// <param name="documentPageObject">The document object that is determining which HTML file name to open.</param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="options"/> is null.<br/>-or-<br/><paramref name="documentPageObject"/> is null.
		/// </exception>
		public virtual void OpenPageWriter(HtmlRenderOptions options, DocumentPage documentPageObject)
		{
			if (options == null)
			{
                throw new ArgumentNullException("options");
			}

            // The previous page's file has to be flushed and released before a new one is opened.
            // Otherwise the last page's output could be lost.
            ClosePageWriter();

			var path = this.GetHtmlFileName(options, documentPageObject);

			// The page name is captured before any image is written. WriteImage uses it to name
			// image files, and the index restarts at zero, so each page numbers its images from 1.
			_currentDocumentPageFileName = (this.GetRelativePath(documentPageObject) + this.GetDocumentPageFileName(documentPageObject)).Replace('\\', '/');
			_currentDocumentPageImageIndex = 0;

			var directory = Path.GetDirectoryName(path);

			if (directory != null && !Directory.Exists(directory))
			{
				Directory.CreateDirectory(directory);
			}

			// The page level is the part of the output directory below options.Path. It relies on
			// path starting with options.Path, which holds because GetHtmlFileName builds it that
			// way. A page directly in the root leaves the directory no longer than the root, so
			// the level becomes empty.
			if (directory != null && directory.Length > options.Path.Length)
			{
				_currentDocumentPageLevel = directory.Substring(options.Path.Length);
			}
			else
			{
				_currentDocumentPageLevel = string.Empty;
			}

            // An existing file is overwritten rather than appended to, and the text is encoded as
            // UTF-8.
            CurrentPageWriter = new StreamWriter(path, false, Encoding.UTF8);
		}

		/// <summary>
		/// Writes the given <paramref name="image"/> to file and returns the formatted path.
		/// </summary>
		/// <param name="options">Options to use when handling images.</param>
		/// <param name="image">The image to write to file.</param>
		/// <param name="repeatKey">
		/// The key that is used when caching the image file path.
		/// </param>
		/// <returns>
		/// The formatted path to the <paramref name="image"/> file.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="options"/> is null.<br/>-or-<br/><paramref name="image"/> is null.
		/// </exception>
		public virtual string WriteImage(HtmlRenderOptions options, Image image, string repeatKey)
		{
			if (options == null)
			{
				throw new ArgumentNullException("options");
			}

			if (image == null)
			{
				throw new ArgumentNullException("image");
			}

			string cachedPath;
			// A non-empty repeat key that has already been saved returns the earlier path without
			// writing again, and it does not advance the image index. Keys are compared ignoring
			// case. The cache lives for the whole render, not for one page, so a picture saved on
			// one page is reused by later pages.
			if (!string.IsNullOrEmpty(repeatKey) && _imageLinks.TryGetValue(repeatKey, out cachedPath))
			{
				return cachedPath;
			}

			if (!Directory.Exists(options.Path + "images"))
			{
				Directory.CreateDirectory(options.Path + "images");
			}

			// The index is incremented before use, so a page's first image is number 1. For a page
			// "intro" the files are images/intro.1.png, images/intro.2.png, and so on.
			_currentDocumentPageImageIndex++;
			var name = _currentDocumentPageFileName;
			if (string.IsNullOrEmpty(name))
			{
				// Images saved before any page writer was opened have no page name, so they are
				// grouped under "root".
				name = "root";
			}

			// The returned path is relative to the output root and uses forward slashes so it can
			// go straight into a link. Pages below the root presumably need RootLink placed in
			// front of it.
			var imagePath = string.Format(CultureInfo.InvariantCulture, "images/{0}.{1}.png", name, _currentDocumentPageImageIndex);
			var filePath = options.Path + imagePath;
			var imageDirectory = Path.GetDirectoryName(filePath);
			if (imageDirectory != null && !Directory.Exists(imageDirectory))
			{
				Directory.CreateDirectory(imageDirectory);
			}

			// Every image is saved as PNG whatever its original format, matching the extension in
			// the name.
			image.Save(filePath, ImageFormat.Png);

			if (!string.IsNullOrEmpty(repeatKey))
			{
				_imageLinks[repeatKey] = imagePath;
			}

			return imagePath;
		}

		/// <summary>
		/// Disposes of all resources used by the current render object.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Call before the writers are disposed so that we can make use of them.
			base.Dispose(disposing);

			// The base class is disposed first so its cleanup can still write to the open page
			// writer. Only after that is the writer closed.
			if (disposing)
			{
                // Close and dispose of the page writer, if it exists.
                ClosePageWriter();
			}
		}

		/// <summary>
		/// Gets the file name for the given <paramref name="documentPageObject"/>.
		/// </summary>
		/// <param name="documentPageObject">The document object whose file name to return.</param>
		/// <returns>
		/// The file name of the given <paramref name="documentPageObject"/>.
		/// </returns>
		protected virtual string GetDocumentPageFileName(DocumentPage documentPageObject)
		{
			if (documentPageObject == null)
			{
				throw new ArgumentNullException("documentPageObject");
			}

			var safeFileName = documentPageObject.FileTitle;
			// A page titled "_default" is written as index.html so it becomes the directory's
			// default page.
			if (safeFileName == "_default")
			{
				safeFileName = "index";
			}

			// Characters that are not allowed in file names are replaced with '_' so the title can
			// be used as a file name.
			return safeFileName.GetSafeFileName('_');
		}

		/// <summary>
		/// Gets the relative path (including preceding directories) where the given <paramref name="documentPageObject"/>
		/// should be saved.
		/// </summary>
		/// <param name="documentPageObject">The document object whose hierarchical position should be determined.</param>
		/// <returns>
		/// The relative path (including preceding directories) where the given
		/// <paramref name="documentPageObject"/> should be saved.
		/// </returns>
		protected virtual string GetRelativePath(DocumentPage documentPageObject)
		{
			if (documentPageObject == null)
			{
				throw new ArgumentNullException("documentPageObject");
			}

			// Whatever the page stores is used verbatim. GetHtmlFileName expects it to be empty or
			// to end with a directory separator.
			return documentPageObject.RelativePath;
		}
	}
}
