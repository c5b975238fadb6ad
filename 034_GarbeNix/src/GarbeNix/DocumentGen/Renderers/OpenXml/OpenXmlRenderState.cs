/*
 * Holds the mutable state used while writing a Word document through the OpenXml SDK. It keeps the
 * open WordprocessingDocument, a stack of parent elements that new content is appended under,
 * counters for image, bookmark and numbering ids, and a cache of image relationship ids.
 * CreateDocument must run first: it creates the file and pushes the body as the root parent.
 * AddParent and RemoveParent then nest containers, and CurrentParent tells callers where to
 * append. CreateList registers a numbering instance against one of two shared abstract list
 * definitions, CreateListItem builds paragraphs bound to it, and CreateImage embeds PNG image
 * parts as inline drawings.
 */
#pragma warning disable 3003, 3008, 3009, 1591, 1573
#define CODE_ANALYSIS
using DocumentFormat.OpenXml;
using System.ComponentModel;
using DocumentFormat.OpenXml.Packaging;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using System.IO;
using System.Diagnostics.CodeAnalysis;

using App.Support;
using GarbeNix.Common.Helper;
using DocumentFormat.OpenXml.Drawing.Pictures;
using DocumentFormat.OpenXml.Drawing;
using DocumentFormat.OpenXml.Wordprocessing;
using MediaPictures = DocumentFormat.OpenXml.Drawing;
using Pictures = DocumentFormat.OpenXml.Drawing.Pictures;
using GarbeNix.DocumentGen.Enumerations;
using ListStyle = GarbeNix.DocumentGen.Enumerations.ListStyle;
using DocumentFormat.OpenXml.Drawing.Wordprocessing;
using System.Drawing;

namespace GarbeNix.DocumentGen.Renderers.OpenXml {
  [Localizable(false)]
  [SuppressMessage(
      "Microsoft.Maintainability",
      "CA1506:AvoidExcessiveClassCoupling",
      Justification = "Necessary because of OpenXml's design")]
  public class OpenXmlRenderState : RenderState {
    #region Constants
    /// <summary>
    /// Abstract numbering ids of the two shared list definitions; each numbering instance made by
    /// CreateListStyleInstance points at one of them.
    /// </summary>
    private const Int32 BulletedListId = 99998;
    private const Int32 NumberedListId = 99999;
    #endregion
    #region Fields
    /// <summary>
    /// Maps a caller-supplied repeat key, ignoring case, to the relationship id of an image part
    /// already added, so a repeated image is stored once in the package.
    /// </summary>
    private readonly Dictionary<string, string> _imageParts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    /// <summary>
    /// The top of this stack is where new content goes; once CreateDocument has run, the document
    /// body sits at the bottom.
    /// </summary>
    private readonly Stack<OpenXmlCompositeElement> _parents = new Stack<OpenXmlCompositeElement>();

    /// <summary>
    /// Starts at 0; NextBookmarkId returns the current value and then increments it, so ids run
    /// "0", "1", "2".
    /// </summary>
    private Int32 _bookMarkId;
    /// <summary>
    /// Incremented before each use, so the first image gets id 1 and the name "Picture 1".
    /// </summary>
    private UInt32 _currentImageId;
    /// <summary>
    /// Numbering id of the list most recently created; each CreateList call replaces it and
    /// CreateListItem reads it.
    /// </summary>
    private Int32 _currentListNumberingId;
    private WordprocessingDocument _document;

    /// <summary>
    /// Pre-incremented in CreateListStyleInstance, so the first numbering instance gets id 1.
    /// </summary>
    private Int32 _lastNumberingId;
    #endregion
    #region Constructors
    public OpenXmlRenderState(Document document) : base(document) { }
    #endregion
    #region Properties
    public Int32 CurrentListLevel { get; set; }

    internal OpenXmlCompositeElement CurrentParent {
      // Stack.Peek throws InvalidOperationException when the stack is empty, which is the case
      // before CreateDocument.
      get { return _parents.Peek(); }
    }

    internal Boolean FirstPageEmitted { get; set; }
    #endregion
    #region Methods
    #region Static
    /// <summary>
    /// Builds the numbering root with a bullet definition and a decimal definition, each with nine
    /// levels (0 to 8). Each level starts 360 + 360 * i twips in with a 360 hanging indent, so
    /// level 0 starts at 360 and level 2 at 1080.
    /// </summary>
    private static Numbering CreateNumberingStyle() {
      var style = new Numbering();

      var numId = new AbstractNum { AbstractNumberId = BulletedListId };

      for (Int32 i = 0; i < 9; i++) {
        var lvl = new Level { LevelIndex = i };
        lvl.AppendChild(new StartNumberingValue { Val = 1 });
        lvl.AppendChild(new NumberingFormat { Val = NumberFormatValues.Bullet });
        lvl.AppendChild(new LevelText { Val = "·" });
        lvl.AppendChild(new LevelJustification { Val = LevelJustificationValues.Left });
        var pPr = new PreviousParagraphProperties();
        pPr.AppendChild(new Indentation { Start = (360 + (360 * i)).ToString(CultureInfo.InvariantCulture), Hanging = "360" });
        lvl.AppendChild(pPr);
        var rPr = new NumberingSymbolRunProperties();
        // The bullet level text is rendered in the Symbol font set here.
        rPr.AppendChild(new RunFonts { Hint = FontTypeHintValues.Default, Ascii = "Symbol", HighAnsi = "Symbol" });
        lvl.AppendChild(rPr);
        numId.AppendChild(lvl);
      }

      style.AppendChild(numId);

      var nnumId = new AbstractNum { AbstractNumberId = NumberedListId };

      for (Int32 i = 0; i < 9; i++) {
        var lvl = new Level { LevelIndex = i };
        lvl.AppendChild(new StartNumberingValue { Val = 1 });
        lvl.AppendChild(new NumberingFormat { Val = NumberFormatValues.Decimal });
        // Level 0 gets "%1." and level 2 gets "%3.", so each level shows only its own counter
        // followed by a dot.
        lvl.AppendChild(new LevelText { Val = "%" + (i + 1).ToString(CultureInfo.InvariantCulture) + "." });
        lvl.AppendChild(new LevelJustification { Val = LevelJustificationValues.Left });
        var pPr = new PreviousParagraphProperties();
        pPr.AppendChild(new Indentation { Start = (360 + (360 * i)).ToString(CultureInfo.InvariantCulture), Hanging = "360" });
        lvl.AppendChild(pPr);
        nnumId.AppendChild(lvl);
      }

      style.AppendChild(nnumId);

      return style;
    }
    #endregion
    #region Image
    /// <summary>
    /// With a non-empty repeat key already cached, the stored id is returned and the image is not
    /// saved again; otherwise a new PNG part is added and its id is cached under the key. A null or
    /// empty key never uses the cache.
    /// </summary>
    private String GetImagePart(System.Drawing.Image image, String repeatKey) {
      String part;
      if (!String.IsNullOrEmpty(repeatKey) && _imageParts.TryGetValue(repeatKey, out part)) return part;

      MainDocumentPart mainPart = _document.MainDocumentPart;
      ImagePart imagePart = mainPart.AddImagePart(ImagePartType.Png);

      using (var stream = new MemoryStream()) {
        image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
        // Rewinds the stream after Save so FeedData reads the PNG from the start rather than from
        // the end.
        stream.Position = 0;
        imagePart.FeedData(stream);
      }

      var relId = mainPart.GetIdOfPart(imagePart);

      if (!String.IsNullOrEmpty(repeatKey)) _imageParts[repeatKey] = relId;

      return relId;
    }
    #endregion
    #region Render
    /// <summary>
    /// Appends straight to the body, not to CurrentParent.
    /// </summary>
    public void AddPageBreak() {
      (_document.MainDocumentPart.Document.Body).AppendChild(WordDocumentBuilder.CreatePageBreakParagraph());
    }

    [SuppressMessage(
        "Microsoft.Maintainability",
        "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Necessary through OpenXml's hideous nature")]
    public DocumentFormat.OpenXml.Wordprocessing.Drawing CreateImage(System.Drawing.Image image, String repeatKey) {
      if (image == null) throw new ArgumentNullException("image");
      var relId = GetImagePart(image, repeatKey);
      _currentImageId++;
      // Pixels are multiplied by 10000 to get EMUs. Wider than 5,500,000, both sides are divided
      // by the same ratio: 800x600 px gives 8,000,000 by 6,000,000, r is about 1.4545, and the
      // result is 5,500,000 by 4,125,000.
      Int64 width = image.Width * 10000;
      Int32 height = image.Height;
      Int64 heightEmus = (height * 10000);
      if (width > 5500000) {
        //keep same aspect
        Double r = width/5500000.0;
        width = (Int64) (width/r);
        heightEmus = (Int64) (heightEmus/r);
      }

      return new DocumentFormat.OpenXml.Wordprocessing.Drawing(
          new Inline(
              new Extent {Cx = width, Cy = heightEmus},
              new EffectExtent {LeftEdge = 0, TopEdge = 0, RightEdge = 0, BottomEdge = 0},
              new DocProperties { Id = _currentImageId, Name = "Picture " + _currentImageId.ToString(CultureInfo.InvariantCulture) },
              new DocumentFormat.OpenXml.Drawing.Wordprocessing.NonVisualGraphicFrameDrawingProperties(
                  new GraphicFrameLocks { NoChangeAspect = true }),
              new Graphic(
                  new GraphicData(
                      new Pictures.Picture(
                          new Pictures.NonVisualPictureProperties(
                              new Pictures.NonVisualDrawingProperties { Id = 0U, Name = "Image.png" },
                              new Pictures.NonVisualPictureDrawingProperties()),
                          new Pictures.BlipFill(
                              new Blip(
                                  new BlipExtensionList(
                                      new BlipExtension { Uri = "{28A0092B-C50C-407E-A947-70E740481C1C}" })) { Embed = relId, CompressionState = BlipCompressionValues.Print },
                              new Stretch(new FillRectangle())),
                          new Pictures.ShapeProperties(
                              new MediaPictures.Transform2D(
                                  new Offset { X = 0L, Y = 0L },
                                  new Extents { Cx = width, Cy = heightEmus }),
                              new PresetGeometry(new AdjustValueList()) { Preset = ShapeTypeValues.Rectangle }))) { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" })) { DistanceFromTop = (UInt32Value) 0U, DistanceFromBottom = (UInt32Value) 0U, DistanceFromLeft = (UInt32Value) 0U, DistanceFromRight = (UInt32Value) 0U } );
    }
    #endregion
    #region Render

    public void CreateList(ListStyle listStyle) {
      // Ordered selects the decimal definition; every other style selects the bullet one.
      _currentListNumberingId = CreateListStyleInstance(listStyle == ListStyle.Ordered ? NumberedListId : BulletedListId);
    }

    public OpenXmlCompositeElement CreateListItem() {
      // Levels above 8 are reduced to 8 because the definitions only have levels 0 to 8.
      return WordDocumentBuilder.CreateNumberedParagraph(_currentListNumberingId, Math.Min(CurrentListLevel, 8));
    }

    /// <summary>
    /// Appends the new container to the current parent before pushing it, so it becomes the target
    /// for later content until RemoveParent pops it.
    /// </summary>
    internal void AddParent(OpenXmlCompositeElement parent) {
      CurrentParent.AppendChild(parent);
      _parents.Push(parent);
    }

    /// <summary>
    /// Ensures the directory exists and deletes any existing file. An IOException or
    /// UnauthorizedAccessException from the delete is wrapped in an InvalidOperationException
    /// naming the path; other exceptions are rethrown unchanged.
    /// </summary>
    internal void CreateDocument(String targetFileName) {
      FileHelper.EnsureDirectoryExistsForFile(targetFileName);

      if (File.Exists(targetFileName))
        try { File.Delete(targetFileName); } catch (Exception ex) {
          if (ex is IOException || ex is UnauthorizedAccessException) throw new InvalidOperationException(String.Format(CultureInfo.CurrentCulture, "The target file '{0}' existed and could not be deleted: '{1}'.", targetFileName, ex.Message), ex);
          throw;
        }

      _document = WordDocumentBuilder.CreateDocument(targetFileName);

      // The body is pushed as the root parent so that CurrentParent works.
      _parents.Push(_document.MainDocumentPart.Document.Body);
    }

    internal String NextBookmarkId() {
      var result = _bookMarkId.ToString(CultureInfo.InvariantCulture);
      _bookMarkId ++;
      return result;
    }

    internal void RemoveParent() {
      _parents.Pop();
    }
    #endregion
    #region InternalMethods
    protected override void Dispose(Boolean disposing) {
      base.Dispose(disposing);

      // Only managed disposal closes the document; clearing the field makes a second Dispose do
      // nothing.
      if (disposing && _document != null) {
        _document.Dispose();
        _document = null;
      }
    }
    #endregion
    #region PrivateMethods
    /// <summary>
    /// Reuses the first numbering part or adds one, and creates the Numbering root on first use. It
    /// then appends a numbering instance with the next id that refers to the given abstract
    /// definition, and returns that id.
    /// </summary>
    private Int32 CreateListStyleInstance(Int32 typeId) {
      MainDocumentPart mainPart = _document.MainDocumentPart;

      NumberingDefinitionsPart numPart = mainPart.GetPartsOfType<NumberingDefinitionsPart>().FirstOrDefault() ?? mainPart.AddNewPart<NumberingDefinitionsPart>("documentGenNumberingPart");

      if (numPart.Numbering == null) numPart.Numbering = CreateNumberingStyle();

      var id = ++_lastNumberingId;

      numPart.Numbering.AppendChild(new NumberingInstance(new AbstractNumId { Val = typeId }) { NumberID = id });

      return id;
    }
    #endregion
    #endregion
  }
}
