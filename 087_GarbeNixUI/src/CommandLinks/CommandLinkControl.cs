/*
 * Draws a button-like command link: a rounded, gradient-filled frame, a glyph on the left, a large
 * caption and an optional smaller wrapping sub-instruction beneath it. The glyph is centred
 * instead when both texts are empty. Glyph setters call ReviewGlyphs, which builds cloned normal,
 * hot and disabled images owned by the control and then calls InvalidateSizeCalculation. That call
 * clears the cached content size, so DoLayout measures again through DrawCommandLinkText and
 * resizes according to AutoSize, AutoSizeMode, AutoWidthAdjust and MinimumSize. OnPaint draws the
 * settled state at full opacity and overlays the combined transition state at the transition
 * alpha; mouse handlers add and remove state flags through the base class.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Helper;
using AutoSizeMode = System.Windows.Forms.AutoSizeMode;

namespace GarbeNix.UI.CommandLinks
{
   public class CommandLinkControl : CommandLinkBase
   {
      /// <summary>
      /// Pixel sizes for the border pen, the gap between the glyph and the text column, and the gap
      /// between the caption and the sub-instruction.
      /// </summary>
      private const int ButtonBorderWidth = 1;
      private const int ImageToTextSpacing = 8;
      private const int TextToInstructionSpacing = 8;
      private Image _defaultDisabledGlyph;
      private Image _defaultGlyph;

      private Image _defaultHotGlyph;
      private AutoSizeMode _autoSizeMode;
      private bool _autoSize = true;
      private bool _autoWidthAdjust;
      /// <summary>
      /// Cached content size. A height of zero means not measured, which makes DoLayout measure
      /// again; OnPaint also overwrites both values on every text draw.
      /// </summary>
      private int _contentHeight;
      private int _contentWidth;
      private Image _disabledGlyph;
      private Color? _focusRectColor;
      private bool _forceDesaturatedGlyph;
      private bool _forceFocusRect;
      private Image _glyph;
      private Point _imageOffset = new Point(0, 0);
      /// <summary>
      /// Stays at 10 on every side and is used only in the content-size sums, while the drawing
      /// rectangles use the InnerPadding property instead.
      /// </summary>
      private Padding _innerPadding = new Padding(10);
      private Image _hotGlyph;

      private string _subInstruction;

      /// <summary>
      /// ReviewGlyphs runs first so the normal glyph copy exists before the layout it triggers
      /// reads that copy's size.
      /// </summary>
      public CommandLinkControl()
      {
         ReviewGlyphs();
         Width = 100;
      }

	   [Category("Layout"), DefaultValue(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(true)]
	   public override bool AutoSize
	   {
		   get
		   {
			   return _autoSize;
		   }
		   set
		   {
			   _autoSize = value;
			   // Every layout setting re-measures and resizes immediately instead of waiting for
			   // the next paint.
			   InvalidateSizeCalculation();
		   }
	   }

	   [Category("Layout"), Description("Specifies the mode by which the command link automatically resizes itself.")]
      [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Property has the most appropriate name")]
      public AutoSizeMode AutoSizeMode
      {
         get
         {
            return _autoSizeMode;
         }
         set
         {
            _autoSizeMode = value;
            InvalidateSizeCalculation();
         }
      }

	   [Category("Layout"), Description("Whether the control will automatically adjust it's width")]
	   public bool AutoWidthAdjust
	   {
		   get
		   {
			   return _autoWidthAdjust;
		   }
		   set
		   {
			   _autoWidthAdjust = value;
			   InvalidateSizeCalculation();
		   }
	   }

	   [Description("Image displayed when disabled. (none) = normal glyph grayscaled and opacity reduced to 50%."), Category("Glyph")]
      public Image DisabledGlyph
      {
         get
         {
            return _disabledGlyph;
         }
         set
         {
            _disabledGlyph = value;
            // A null value makes ReviewGlyphs generate the disabled image from the normal glyph
            // copy.
            ReviewGlyphs();
            Invalidate();
         }
      }

      /// <summary>
      /// The setter owns the stored image: it disposes the copy it held before and keeps a clone of
      /// the new value (null stays null), so the caller's image is not disposed by this setter.
      /// </summary>
      private Image _defaultDisabledGlyph_result
      {
         get
         {
            return _defaultDisabledGlyph;
         }
         set
         {
            if (_defaultDisabledGlyph != null)
            {
               _defaultDisabledGlyph.Dispose();
            }
            _defaultDisabledGlyph = value == null ? null : value.Clone() as Image;
         }
      }

      /// <summary>
      /// Same clone-and-dispose ownership as above, for the normal glyph.
      /// </summary>
      private Image _defaultGlyph_result
      {
         get
         {
            return _defaultGlyph;
         }
         set
         {
            if (_defaultGlyph != null)
            {
               _defaultGlyph.Dispose();
            }
            _defaultGlyph = value == null ? null : value.Clone() as Image;
         }
      }

      /// <summary>
      /// Same clone-and-dispose ownership as above, for the hot glyph.
      /// </summary>
      private Image _defaultHotGlyph_result
      {
         get
         {
            return _defaultHotGlyph;
         }
         set
         {
            if (_defaultHotGlyph != null)
            {
               _defaultHotGlyph.Dispose();
            }
            _defaultHotGlyph = value == null ? null : value.Clone() as Image;
         }
      }

      /// <summary>
      /// Zero when the glyph is centred, so it centres within the whole padded client area;
      /// otherwise 10 pixels on each side.
      /// </summary>
      private Padding InnerPadding
      {
         get
         {
            return ShouldCentreImage ? new Padding(0) : new Padding(10);
         }
      }

      /// <summary>
      /// True only when both the caption and the sub-instruction are null or empty.
      /// </summary>
      private bool ShouldCentreImage
      {
         get
         {
            return string.IsNullOrEmpty(Text) && string.IsNullOrEmpty(SubInstruction);
         }
      }

      /// <summary>
      /// Null means CornflowerBlue is used for the dotted focus border.
      /// </summary>
      [Category("Appearance"), Description("The colour of the rectangle drawn round the control when it has focus")]
      public Color? FocusRectColor
      {
         get
         {
            return _focusRectColor;
         }
         set
         {
            _focusRectColor = value;
            Invalidate();
         }
      }

      /// <summary>
      /// When true, the dotted focus border is drawn in every state, overriding the hot and pressed
      /// borders.
      /// </summary>
      [Description("Whether to always display the focus rect.")]
      public bool FocusRectForced
      {
         get
         {
            return _forceFocusRect;
         }
         set
         {
            _forceFocusRect = value;
            Invalidate();
         }
      }

      [Description("Whether to force desaturation of the glyph even if a hot glyph is set.")]
      [Category("Glyph")]
      [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Desaturated", Justification = "Spelling is correct.")]
      public bool ForceDesaturatedGlyph
      {
         get
         {
            return _forceDesaturatedGlyph;
         }
         set
         {
            _forceDesaturatedGlyph = value;
            // Only matters for the built-in arrow or a user glyph that also has a HotGlyph,
            // because a user glyph without a hot glyph is desaturated anyway.
            ReviewGlyphs();
            Invalidate();
         }
      }

      [Description("Image to be displayed on the command link. (none) = default green arrow.")]
      [Category("Glyph")]
      public Image Glyph
      {
         get
         {
            return _glyph;
         }
         set
         {
            _glyph = value;
            ReviewGlyphs();
            Invalidate();
         }
      }

	   /// <summary>
	   /// Added to the glyph position after padding and centring; it only repaints because it is
	   /// not part of the measured size.
	   /// </summary>
	   [Category("Glyph"), DefaultValue(typeof(Point), "{X=0,Y=0}"), Description("Adjusts the position of the glyph, relative to where it would naturally sit.")]
	   public Point GlyphOffset
	   {
		   get
		   {
			   return _imageOffset;
		   }
		   set
		   {
			   _imageOffset = value;
			   Invalidate();
		   }
	   }

      [Description("Image displayed on mouse over. (none) = normal glyph with normal glyph itself rendering with reduced saturation.")]
      [Category("Glyph")]
      public Image HotGlyph
      {
         get
         {
            return _hotGlyph;
         }
         set
         {
            _hotGlyph = value;
            ReviewGlyphs();
            Invalidate();
         }
      }

	   [Description("Smaller-formatted text which will appear under the Text property and will wrap."), Category("Appearance")]
	   public string SubInstruction
	   {
		   get
		   {
			   return _subInstruction;
		   }
		   set
		   {
			   _subInstruction = value;
			   InvalidateSizeCalculation();
		   }
	   }

      /// <summary>
      /// Caption changes re-measure. An empty caption together with an empty sub-instruction also
      /// switches to the centred glyph layout.
      /// </summary>
      public override string Text
      {
         get
         {
            return base.Text;
         }

         set
         {
            base.Text = value;
            InvalidateSizeCalculation();
         }
      }

      /// <summary>
      /// Returns the control's copy of the hot glyph, so it follows HotGlyph or its fallbacks.
      /// </summary>
      protected override Image ToolTipGlyph
      {
         get
         {
            return _defaultHotGlyph_result;
         }
      }

      protected override void Dispose(bool disposing)
      {
         if (disposing)
         {
            _glyph = null;
            _hotGlyph = null;
            _disabledGlyph = null;

            // Assigning null through the _result setters disposes the clones the control owns.
            _defaultGlyph_result = null;
            _defaultHotGlyph_result = null;
            _defaultDisabledGlyph_result = null;

            if (_glyph != null) _glyph.Dispose();
            if (_hotGlyph != null) _hotGlyph.Dispose();
            if (_disabledGlyph != null) _disabledGlyph.Dispose();

            if (_defaultGlyph != null) _defaultGlyph.Dispose();
            if (_defaultHotGlyph != null) _defaultHotGlyph.Dispose();
            if (_defaultDisabledGlyph != null) _defaultDisabledGlyph.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Measures only when the cache is empty, using a temporary Graphics and the normal glyph's
      /// size; the measuring pass also draws the text onto that Graphics.
      /// </summary>
      protected override void DoLayout()
      {
         if (_contentHeight == 0)
         {
            using (Graphics g = CreateGraphics())
            {
               DrawCommandLinkText(g, ActiveState, 255, _defaultGlyph.Size, out _contentHeight, out _contentWidth);
            }
		   }

		   if (_autoSize)
		   {
			   // Example: height 40 with content 64 becomes 64 in both modes, while height 80
			   // shrinks to 64 under GrowAndShrink but stays 80 under GrowOnly. Width changes only
			   // with AutoWidthAdjust, and other modes leave the size alone.
			   switch (_autoSizeMode)
			   {
				   case AutoSizeMode.GrowAndShrink:
					   Height = _contentHeight;
					   if (_autoWidthAdjust) Width = _contentWidth;
					   break;

				   case AutoSizeMode.GrowOnly:
					   if (Height < _contentHeight) Height = _contentHeight;
					   if (_autoWidthAdjust && Width < _contentWidth) Width = _contentWidth;
					   break;
			   }
		   }

		   // A zero MinimumSize component means no limit. Nonzero components are applied after
		   // autosizing, so they take precedence over it.
		   if (MinimumSize.Height != 0)
		   {
			   if (Height < MinimumSize.Height) Height = MinimumSize.Height;
		   }
		   if (MinimumSize.Width != 0)
		   {
			   if (Width < MinimumSize.Width) Width = MinimumSize.Width;
		   }

		   Invalidate();
      }

      protected override void InvalidateSizeCalculation()
      {
         // Zeroing the cache is what makes DoLayout measure again; calling DoLayout alone would
         // reuse the old size.
         _contentHeight = 0;
         _contentWidth = 0;
         DoLayout();
      }

      /// <summary>
      /// The mouse handlers keep the Hot and MousePressed flags in step with the pointer: enter and
      /// down add them, leave and up remove them, before the event is passed to the base class.
      /// </summary>
      protected override void OnMouseDown(MouseEventArgs e)
      {
         AddTransitionTo(ActiveStates.MousePressed);
         base.OnMouseDown(e);
      }

      protected override void OnMouseEnter(EventArgs e)
      {
         AddTransitionTo(ActiveStates.Hot);
         base.OnMouseEnter(e);
      }

      protected override void OnMouseLeave(EventArgs e)
      {
         RemoveTransitionFrom(ActiveStates.Hot);
         base.OnMouseLeave(e);
      }

      protected override void OnMouseUp(MouseEventArgs e)
      {
         RemoveTransitionFrom(ActiveStates.MousePressed);
         base.OnMouseUp(e);
      }

      [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
      protected override void OnPaint(PaintEventArgs e)
      {
         Size imageSize;
         // The settled state's frame and glyph are drawn opaque, and the glyph size returned here
         // indents the text.
         DrawActiveState(e.Graphics, ActiveState, 255, out imageSize);

         // During a transition the combined state is drawn over the settled one at the transition
         // alpha, and the text is drawn once, in the combined state; otherwise the text uses the
         // settled state.
         if (TransitionAlpha > 0 && CurrentTransitionState != null)
         {
            DrawActiveState(e.Graphics, ActiveState | CurrentTransitionState.Value, TransitionAlpha, out imageSize);

            // Each text pass also refreshes the cached content size from this paint.
            DrawCommandLinkText(e.Graphics, ActiveState | CurrentTransitionState.Value, TransitionAlpha, imageSize, out _contentHeight, out _contentWidth);
         }
         else
         {
            DrawCommandLinkText(e.Graphics, ActiveState, 255, imageSize, out _contentHeight, out _contentWidth);
         }

         base.OnPaint(e);
      }

      private void DrawActiveState(Graphics g, ActiveStates activeStates, int alpha, out Size glyphSize)
      {
         glyphSize = new Size();

         // Zero alpha draws nothing and reports an empty glyph size.
         if (alpha == 0) return;

         // The frame and glyph are composed on an off-screen bitmap the size of the client area,
         // then blended onto g once at the requested alpha.
         using (Bitmap bmp = new Bitmap(ClientSize.Width, ClientSize.Height, g))
         using (Graphics tempG = Graphics.FromImage(bmp))
         {
            tempG.SmoothingMode = SmoothingMode.HighQuality;

            Color borderColor = Color.Transparent;
            Color topColor = Color.Transparent;
            Color bottomColor = Color.Transparent;
            bool dottedBorder = false;

            // Later checks override earlier ones: focus gives a dotted border in the focus colour,
            // hover and mouse-button states give a solid darker border with a gradient, and
            // FocusRectForced brings back the dotted focus border over all of them.
            if (HaveActiveState(activeStates, ActiveStates.Focused))
            {
               dottedBorder = true;
               borderColor = _focusRectColor.HasValue
                                ? _focusRectColor.Value
                                : Color.CornflowerBlue;
            }

            if (HaveActiveState(activeStates, ActiveStates.Hot))
            {
               dottedBorder = false;
               // The hot and pressed colours are derived from the parent's background, so these
               // states need the control to have a parent.
               borderColor = ColorHelper.Darken(Parent.BackColor, 64);
               topColor = Parent.BackColor;
               bottomColor = Color.FromArgb(200, ColorHelper.Darken(Parent.BackColor, 20));
            }

            if ((activeStates & (ActiveStates.MouseDown | ActiveStates.MousePressed | ActiveStates.MouseUp)) > ActiveStates.None)
            {
               dottedBorder = false;
               borderColor = ColorHelper.Darken(Parent.BackColor, 64);
               // The pressed gradient reverses the hot one: darker at the top and the parent
               // colour at the bottom.
               topColor = ColorHelper.Darken(Parent.BackColor, 30);
               bottomColor = Color.FromArgb(200, Parent.BackColor);
            }

            if (_forceFocusRect)
            {
               dottedBorder = true;
               borderColor = _focusRectColor.HasValue
                                ? _focusRectColor.Value
                                : Color.CornflowerBlue;
            }

            // A resting, unfocused control gets a faint solid border derived from the parent
            // background; a dotted border keeps its colour.
            if (!dottedBorder && borderColor == Color.Transparent)
            {
               borderColor = ColorHelper.Darken(Parent.BackColor, 16);
            }

            using (Pen borderPen = new Pen(borderColor, ButtonBorderWidth))
            {
               if (dottedBorder)
               {
                  borderPen.DashStyle = DashStyle.Dot;
               }

               using (Brush bgBrush = new LinearGradientBrush(ClientRectangle, topColor, bottomColor, LinearGradientMode.Vertical))
               {
                  tempG.RenderRoundedRect(ClientRectangle, borderPen, bgBrush, true, true);
               }
            }

            // The glyph rectangle uses the same Padding and InnerPadding insets as the text
            // rectangle, so the two line up.
            Rectangle imgRect = ClientRectangle.ApplyPadding(Padding);
            imgRect = imgRect.ApplyPadding(InnerPadding);

            Image theImage;
            // Disabled takes precedence over hover and press. Any of the three mouse-button flags
            // selects the hot glyph, just as hovering does.
            if (HaveActiveState(activeStates, ActiveStates.Disabled))
            {
               theImage = _defaultDisabledGlyph_result;
            } else if (HaveActiveState(activeStates, ActiveStates.Hot) || (activeStates & (ActiveStates.MouseDown | ActiveStates.MousePressed | ActiveStates.MouseUp)) > ActiveStates.None)
            {
               theImage = _defaultHotGlyph_result;
            } else
            {
               theImage = _defaultGlyph_result;
            }

            int x = imgRect.Left + _imageOffset.X;
            int y = imgRect.Top + _imageOffset.Y;
            // Example: a 100x40 area with a 16x16 glyph adds 42 to x and 12 to y, on top of
            // GlyphOffset.
            if (ShouldCentreImage)
            {
               x += (imgRect.Width - theImage.Width)/2;
               y += (imgRect.Height - theImage.Height)/2;
            }
            tempG.DrawImage(theImage, x, y, theImage.Size.Width, theImage.Size.Height);

            ImageHelper.DrawAlphaImage(g, bmp, alpha, new Rectangle(0, 0, bmp.Width, bmp.Height));

            glyphSize = theImage.Size;
         }
      }

      /// <summary>
      /// Draws the caption and the optional sub-instruction to the right of the glyph and reports
      /// the size the content needs; DoLayout calls it only to get that measurement.
      /// </summary>
      private void DrawCommandLinkText(Graphics g, ActiveStates activeStates, int alpha, Size imageSize, out int contentHeight, out int contentWidth)
      {
         contentHeight = 0;
         int textWidth;
         int instructionWidth = 0;

         Rectangle textRect = ClientRectangle.ApplyPadding(Padding);
         textRect = textRect.ApplyPadding(InnerPadding);
         // The text starts after the glyph width plus the 8-pixel gap. With a 16-pixel glyph that
         // is 10 + 16 + 8 = 34 pixels inside the Padding.
         textRect = textRect.ApplyPadding(new Padding(imageSize.Width + ImageToTextSpacing, 0, 0, 0));

         Color textColor = ColorTranslator.FromHtml("#4C4C4C");
         // The base colour is merged toward the system GrayText when disabled, or toward a second
         // fixed colour when hot or pressed, using the given alpha.
         if (HaveActiveState(activeStates, ActiveStates.Disabled))
         {
            textColor = textColor.MergeTo(Color.FromKnownColor(KnownColor.GrayText), alpha);
         }
         else if (HaveActiveState(activeStates, ActiveStates.Hot) || (activeStates & (ActiveStates.MouseDown | ActiveStates.MousePressed | ActiveStates.MouseUp)) > ActiveStates.None)
         {
            textColor = textColor.MergeTo(ColorTranslator.FromHtml("#0032C2"), alpha);
         }

         // The 12 and 9 point font sizes are multiplied by this factor, so the text follows the
         // form's scaling.
         float autoScaleModeFontSizeFactor = this.GetAutoScaleModeFontSizeFactor(g);

         using (Font textFont = new Font("Segoe UI", 12*autoScaleModeFontSizeFactor, FontStyle.Regular, GraphicsUnit.Point))
         {
            TextRenderer.DrawText(g, Text, textFont, textRect, textColor, TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);

            Size textSize;
            // With AutoWidthAdjust the caption is measured without word wrapping to get the width
            // it wants; otherwise it is measured wrapped to the current text width, so only its
            // height grows.
            if (_autoWidthAdjust)
            {
               textSize = TextRenderer.MeasureText(g, Text, textFont, new Size(0, 0), TextFormatFlags.NoPadding);
               contentHeight = contentHeight + textSize.Height;
               textWidth = textSize.Width;
            }
            else
            {
               textSize = TextRenderer.MeasureText(g, Text, textFont, new Size(textRect.Width, 0), TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
               contentHeight = contentHeight + textSize.Height;
               textWidth = textSize.Width;
            }

            // Moves the drawing rectangle below the caption. The 8-pixel gap that follows is
            // counted in the height even when there is no sub-instruction.
            textRect = textRect.ApplyPadding(new Padding(0, textSize.Height, 0, 0));
         }

         textRect = textRect.ApplyPadding(new Padding(0, TextToInstructionSpacing, 0, 0));
         contentHeight = contentHeight + TextToInstructionSpacing;

         // A null or empty sub-instruction is neither drawn nor measured, so instructionWidth
         // stays zero.
         if (!string.IsNullOrEmpty(_subInstruction))
         {
            using (Font instructionFont = new Font("Segoe UI", 9*autoScaleModeFontSizeFactor, FontStyle.Regular, GraphicsUnit.Point))
            {
               TextRenderer.DrawText(g, _subInstruction, instructionFont, textRect, textColor, TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);

               Size instructionSize;
               if (AutoWidthAdjust)
               {
                  instructionSize = TextRenderer.MeasureText(g, _subInstruction, instructionFont, new Size(0, 0), TextFormatFlags.NoPadding);
                  contentHeight = contentHeight + instructionSize.Height;
                  instructionWidth = instructionSize.Width;
               }
               else
               {
                  instructionSize = TextRenderer.MeasureText(g, _subInstruction, instructionFont, new Size(textRect.Width, 0), TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                  contentHeight = contentHeight + instructionSize.Height;
                  instructionWidth = instructionSize.Width;
               }
            }
         }

         // Example: caption 150, instruction 120 and glyph 16 give 166 before the padding is
         // added.
         contentWidth = textWidth > instructionWidth ? textWidth : instructionWidth;
         contentWidth = contentWidth + imageSize.Width;

         contentWidth = contentWidth + Padding.Horizontal + _innerPadding.Horizontal;

         // The glyph height is a minimum for the content height; for example, a 32-pixel glyph
         // beside 29 pixels of text gives 32.
         if (contentHeight < imageSize.Height) contentHeight = imageSize.Height;
         if (contentWidth < imageSize.Width) contentWidth = imageSize.Width;

         // Example: caption 21 + gap 8 + instruction 15 = 44, then a Padding.Vertical of 0 plus an
         // _innerPadding.Vertical of 20 gives 64.
         contentHeight = contentHeight + Padding.Vertical + _innerPadding.Vertical;
         contentWidth = contentWidth + Padding.Horizontal + _innerPadding.Horizontal;
      }

      /// <summary>
      /// Rebuilds the control's normal, hot and disabled glyph copies from the user images and the
      /// built-in arrow resources, then re-measures.
      /// </summary>
      private void ReviewGlyphs()
      {
         bool hasUserSuppliedGlyph = false;

         // hasUserSuppliedGlyph becomes true only on this branch, that is, when no Glyph is set
         // and the built-in arrow is used.
         if (_glyph == null)
         {
            _defaultGlyph_result = Properties.Resources._16_x_16_x_16m___arrow_right_n;

            hasUserSuppliedGlyph = true;
         }
         else
         {
            _defaultGlyph_result = _glyph;
         }

         _defaultHotGlyph_result = _hotGlyph ?? Properties.Resources._16_x_16_x_16m___arrow_right_h;

         // A user Glyph without a HotGlyph becomes the hot image itself, and the normal image is
         // generated from it; otherwise ForceDesaturatedGlyph applies that same generation to the
         // current normal image.
         if (!hasUserSuppliedGlyph && _hotGlyph == null)
         {
            _defaultHotGlyph_result = _defaultGlyph_result;
            _defaultGlyph_result = ImageHelper.GenerateNormalFromHot(_defaultGlyph_result);
         }
         else if (_forceDesaturatedGlyph)
         {
            _defaultGlyph_result = ImageHelper.GenerateNormalFromHot(_defaultGlyph_result);
         }

         // A null DisabledGlyph falls back to an image generated from the final normal copy, so
         // this step must come after the normal glyph is settled.
         _defaultDisabledGlyph_result = _disabledGlyph ?? _defaultGlyph.GenerateDisabledImage();

         // Layout runs last because DoLayout reads the normal glyph's size.
         InvalidateSizeCalculation();
      }
   }
}
